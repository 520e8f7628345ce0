// Stand-in for the Wintertree WSpell ActiveX spelling control (AxWSPELLLib.AxWSpell), which cannot be had
// here. Only the members the Service Report calls. Words are checked with WeCantSpell.Hunspell against the
// system Hunspell dictionary (hunspell-en-us); user dictionaries are plain word lists, one word a line.
// As with the control's ShowDialog=false mode, Start/Resume stop at each problem word and raise an event;
// EndOfText is raised when the text is done.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using WeCantSpell.Hunspell;

namespace AxWSPELLLib
{
    /// <summary>
    /// Derives from Control rather than from AxHost, as an imported ActiveX wrapper does, so no
    /// ActiveX control is ever created. The Hunspell word list is loaded once and shared by every
    /// instance.
    /// </summary>
    public delegate void _DWSpellEvents_DeleteWordEventHandler(object sender, _DWSpellEvents_DeleteWordEvent e);

    public class _DWSpellEvents_DeleteWordEvent
    {
        public int offset;
        public _DWSpellEvents_DeleteWordEvent(int offset) { this.offset = offset; }
    }

    public class AxWSpell : Control, ISupportInitialize
    {
        public const string DictionaryFolder = "/usr/share/hunspell";
        private static WordList mainWords;
        private static readonly Regex WordPattern = new Regex(@"[\p{L}\p{N}']+");

        private string text = "";
        private int position;
        private string previousWord;
        private readonly HashSet<string> ignoreAll = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> userWords = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string> replaceAll = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly List<string> userDictionaries = new List<string>();
        private List<string> suggestions = new List<string>();

        public event EventHandler DoubledWord, UndoChange, ConditionallyChangeWord, EndOfText, MixedCaseWord,
            Capitalization, ReplaceWordEvent, MisspelledWordEvent, WordWithDigits;
        public event _DWSpellEvents_DeleteWordEventHandler DeleteWordEvent;

        public Control ContainingControl { get; set; }
        /// <summary>
        /// Only stored and never read here, whereas an AxHost wrapper applies the control's saved
        /// properties from it.
        /// </summary>
        public AxHost.State OcxState { get; set; }
        public bool ShowDialog { get; set; }
        public bool AutoCorrect { get; set; }
        public string MainDictionaryFiles { get; set; } = "";
        public string MisspelledWord { get; private set; } = "";
        public string ReplacementWord { get; set; } = "";
        public int WordOffset { get; private set; }
        public int UndoOffset { get; private set; }
        public string UndoOldText { get; private set; } = "";
        public string UndoNewText { get; private set; } = "";
        public short SuggestionCount { get { return (short)suggestions.Count; } }

        public override string Text { get { return text; } set { text = value ?? ""; } }

        public string UserDictionaryFiles
        {
            get { return string.Join(",", userDictionaries); }
            set
            {
                userDictionaries.Clear();
                userWords.Clear();
                foreach (string f in (value ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)) AddUserDictionary(f);
            }
        }

        public void BeginInit() { }
        public void EndInit() { }

        private static WordList Words
        {
            get
            {
                if (mainWords == null)
                    mainWords = WordList.CreateFromFiles(Path.Combine(DictionaryFolder, "en_US.dic"), Path.Combine(DictionaryFolder, "en_US.aff"));
                return mainWords;
            }
        }

        public void AddUserDictionary(string file)
        {
            userDictionaries.Add(file);
            if (File.Exists(file))
                foreach (string line in File.ReadAllLines(file))
                    if (line.Trim().Length > 0) userWords.Add(line.Split('\t')[0].Trim());
        }

        public string get_UserDictionary(int index)
        {
            return index < userDictionaries.Count ? userDictionaries[index] : "";
        }

        public void AddToUserDictionary(string file, string word, int action, string otherWord)
        {
            userWords.Add(word);
            File.AppendAllText(file, word + Environment.NewLine);
        }

        public void Start()
        {
            position = 0;
            previousWord = null;
            Resume();
        }

        /// <summary>Goes on from the current position to the next problem word, or to the end of the text.</summary>
        public void Resume()
        {
            for (Match m = WordPattern.Match(text, position); m.Success; m = WordPattern.Match(text, position))
            {
                string word = m.Value.Trim('\'');
                int offset = m.Index + m.Value.IndexOf(word, StringComparison.Ordinal);
                position = m.Index + m.Length;
                bool doubled = previousWord != null && string.Equals(previousWord, word, StringComparison.OrdinalIgnoreCase);
                previousWord = word;
                if (word.Length == 0) continue;
                if (word.Any(char.IsDigit)) { WordWithDigits?.Invoke(this, EventArgs.Empty); continue; }
                string replacement;
                if (replaceAll.TryGetValue(word, out replacement))
                {
                    SetProblem(word, offset, replacement);
                    ReplaceWord();
                    continue;
                }
                if (doubled)
                {
                    SetProblem(word, offset, "");
                    DoubledWord?.Invoke(this, EventArgs.Empty);
                    return;
                }
                if (ignoreAll.Contains(word) || userWords.Contains(word) || Words.Check(word)) continue;
                SetProblem(word, offset, "");
                MisspelledWordEvent?.Invoke(this, EventArgs.Empty);
                return;
            }
            MisspelledWord = "";
            EndOfText?.Invoke(this, EventArgs.Empty);
        }

        private void SetProblem(string word, int offset, string replacement)
        {
            MisspelledWord = word;
            WordOffset = offset;
            ReplacementWord = replacement;
            suggestions.Clear();
        }

        public void Suggest()
        {
            suggestions = MisspelledWord.Length == 0 ? new List<string>() : Words.Suggest(MisspelledWord).ToList();
        }

        public string get_Suggestion(short index)
        {
            return index < suggestions.Count ? suggestions[index] : "";
        }

        public void IgnoreWord() { position = WordOffset + MisspelledWord.Length; }

        public void IgnoreAllWord()
        {
            ignoreAll.Add(MisspelledWord);
            IgnoreWord();
        }

        public void ReplaceWord()
        {
            ReplaceWordEvent?.Invoke(this, EventArgs.Empty);
            Change(WordOffset, MisspelledWord, ReplacementWord);
        }

        public void ReplaceAllWord()
        {
            replaceAll[MisspelledWord] = ReplacementWord;
            ReplaceWord();
        }

        public void DeleteWord()
        {
            DeleteWordEvent?.Invoke(this, new _DWSpellEvents_DeleteWordEvent(WordOffset));
            Change(WordOffset, MisspelledWord, "");
        }

        public void Undo()
        {
            if (UndoOldText.Length == 0 && UndoNewText.Length == 0) return;
            UndoChange?.Invoke(this, EventArgs.Empty);
            text = text.Remove(UndoOffset, UndoNewText.Length).Insert(UndoOffset, UndoOldText);
            position = UndoOffset;
            UndoOldText = UndoNewText = "";
        }

        private void Change(int offset, string oldText, string newText)
        {
            text = text.Remove(offset, oldText.Length).Insert(offset, newText);
            UndoOffset = offset;
            UndoOldText = oldText;
            UndoNewText = newText;
            position = offset + newText.Length;
            previousWord = newText.Length > 0 ? newText : null;
        }
    }
}
