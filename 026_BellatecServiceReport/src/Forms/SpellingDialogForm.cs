/*
 * Runs an interactive spell check through a spelling control and copies its edits into a text box.
 * A caller calls Start with either its own TextBox or a string. Start loads the text into the
 * control and starts it, and the control then raises an event for each problem word. Those
 * handlers fill the labels, the suggestions and the Change To box through problemWord, and they
 * highlight the word. Each button tells the control what to do with the word and then calls Resume
 * to go on, while replace, delete and undo events copy each change into checkTextBox.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using AxWSPELLLib;
using Bellatec.ServiceReport.BusinessLayer;

namespace Bellatec.ServiceReport.Forms
{
    public class SpellingDialogForm : Form
    {
        /// <summary>
        /// Keys looked up through LanguageManager.GetBaseLanguageLabel in SetLabelNames;
        /// LBL_SUGGESTIONS labels both the list and the Suggest button.
        /// </summary>
        private const string LBL_NOTINDICTIONARY = "str-7127";
        private const string LBL_CHANGETO = "str-7128";
        private const string LBL_SUGGESTIONS = "str-7129";
        private const string LBL_IGNORE = "str-7130";
        private const string LBL_IGNOREALL = "str-7131";
        private const string LBL_ADD = "str-7132";
        private const string LBL_CHANGE = "str-7133";
        private const string LBL_CHANGEALL = "str-7134";
        private const string LBL_COMPLETE = "str-7135";
        private const string LBL_DOUBLEWORD = "str-7136";
        private const string LBL_CONSIDER = "str-7137";
        private const string LBL_CANCEL = "str-1101";
        internal System.Windows.Forms.Button CloseBtn;
        internal System.Windows.Forms.Button AddBtn;
        internal System.Windows.Forms.Button SuggestBtn;
        internal System.Windows.Forms.Button ChangeAllBtn;
        internal System.Windows.Forms.Button ChangeBtn;
        internal System.Windows.Forms.Button IgnoreAllBtn;
        internal System.Windows.Forms.Button IgnoreBtn;
        internal System.Windows.Forms.ListBox SuggestionsList;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.TextBox ChangeToText;
        internal System.Windows.Forms.TextBox ProblemText;
        internal System.Windows.Forms.Label ProblemLbl;
		internal System.Windows.Forms.TextBox CheckPhrase;
		/// <summary>
		/// The box that the control's edits are copied into: the caller's TextBox, or CheckPhrase
		/// for the string overload of Start.
		/// </summary>
		private System.Windows.Forms.TextBox checkTextBox;
		private System.Windows.Forms.Button UndoBtn;
		private AxWSpell AxWSpell1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components;

		/// <summary>
		/// Set by the EndOfText handler; each Start clears it before checking and returns its
		/// negation.
		/// </summary>
		private bool endOfText;
		/// <summary>
		/// Set only by the Cancel button, so afterwards a caller can tell a cancel apart from
		/// reaching the end of the text.
		/// </summary>
		public bool bCancel = false;
        internal System.Windows.Forms.Label lblChange;

        public SpellingDialogForm()
        {
            //
            // Required for Windows Form Designer support
            //
            AxWSpell1 = new AxWSpell();
            // Turned on before InitializeComponent, which wires this form's handlers to the
            // control.
            AxWSpell1.AutoCorrect = true;

            InitializeComponent();
        }

        /// <summary>
        /// Uses the caller's control instead of creating one; InitializeComponent then attaches
        /// this form's event handlers to it and adds it to this form's Controls.
        /// </summary>
        public SpellingDialogForm(ref AxWSpell AxSpell)
        {
            this.AxWSpell1 = AxSpell;
            AxWSpell1.AutoCorrect = true;

            InitializeComponent();
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                if (components != null)
                {
                    components.Dispose();
                }
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Runs on Load and replaces the designer's English captions with looked-up labels;
		/// problemWord later overwrites ProblemLbl for each problem word.
		/// </summary>
		public void SetLabelNames()
		{
			this.Text = "Service Report";
			this.ProblemLbl.Text = LanguageManager.GetBaseLanguageLabel(LBL_NOTINDICTIONARY);
			this.Label2.Text = LanguageManager.GetBaseLanguageLabel(LBL_SUGGESTIONS);
            this.lblChange.Text = LanguageManager.GetBaseLanguageLabel(LBL_CHANGETO);
			this.IgnoreBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_IGNORE);
			this.IgnoreAllBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_IGNOREALL);
			this.AddBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_ADD);
			this.ChangeBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_CHANGE);
			this.ChangeAllBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_CHANGEALL);
			this.SuggestBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_SUGGESTIONS);
			this.CloseBtn.Text = LanguageManager.GetBaseLanguageLabel(LBL_CANCEL);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SpellingDialogForm));
			this.CloseBtn = new System.Windows.Forms.Button();
			this.AddBtn = new System.Windows.Forms.Button();
			this.SuggestBtn = new System.Windows.Forms.Button();
			this.ChangeAllBtn = new System.Windows.Forms.Button();
			this.ChangeBtn = new System.Windows.Forms.Button();
			this.IgnoreAllBtn = new System.Windows.Forms.Button();
			this.IgnoreBtn = new System.Windows.Forms.Button();
			this.SuggestionsList = new System.Windows.Forms.ListBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.ChangeToText = new System.Windows.Forms.TextBox();
            this.lblChange = new System.Windows.Forms.Label();
			this.ProblemText = new System.Windows.Forms.TextBox();
			this.ProblemLbl = new System.Windows.Forms.Label();
			this.UndoBtn = new System.Windows.Forms.Button();
			this.CheckPhrase = new System.Windows.Forms.TextBox();
			((System.ComponentModel.ISupportInitialize)(this.AxWSpell1)).BeginInit();
			this.SuspendLayout();
			// 
			// CloseBtn
			// 
			this.CloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.CloseBtn.Location = new System.Drawing.Point(104, 288);
			this.CloseBtn.Name = "CloseBtn";
			this.CloseBtn.Size = new System.Drawing.Size(96, 24);
			this.CloseBtn.TabIndex = 14;
			this.CloseBtn.Text = "C&ancel";
			this.CloseBtn.Click += new System.EventHandler(this.CloseBtn_Click);
			// 
			// AddBtn
			// 
			this.AddBtn.Location = new System.Drawing.Point(344, 88);
			this.AddBtn.Name = "AddBtn";
			this.AddBtn.Size = new System.Drawing.Size(128, 24);
			this.AddBtn.TabIndex = 7;
			this.AddBtn.Text = "&Add";
			this.AddBtn.Click += new System.EventHandler(this.AddBtn_Click);
			// 
			// SuggestBtn
			// 
			this.SuggestBtn.Location = new System.Drawing.Point(344, 184);
			this.SuggestBtn.Name = "SuggestBtn";
			this.SuggestBtn.Size = new System.Drawing.Size(128, 24);
			this.SuggestBtn.TabIndex = 10;
			this.SuggestBtn.Text = "S&uggest";
			this.SuggestBtn.Click += new System.EventHandler(this.SuggestBtn_Click);
			// 
			// ChangeAllBtn
			// 
			this.ChangeAllBtn.Location = new System.Drawing.Point(344, 152);
			this.ChangeAllBtn.Name = "ChangeAllBtn";
			this.ChangeAllBtn.Size = new System.Drawing.Size(128, 24);
			this.ChangeAllBtn.TabIndex = 9;
			this.ChangeAllBtn.Text = "C&hange All";
			this.ChangeAllBtn.Click += new System.EventHandler(this.ChangeAllBtn_Click);
			// 
			// ChangeBtn
			// 
			this.ChangeBtn.Location = new System.Drawing.Point(344, 120);
			this.ChangeBtn.Name = "ChangeBtn";
			this.ChangeBtn.Size = new System.Drawing.Size(128, 24);
			this.ChangeBtn.TabIndex = 8;
			this.ChangeBtn.Text = "&Change";
			this.ChangeBtn.Click += new System.EventHandler(this.ChangeBtn_Click);
			// 
			// IgnoreAllBtn
			// 
			this.IgnoreAllBtn.DialogResult = System.Windows.Forms.DialogResult.None;
			this.IgnoreAllBtn.Location = new System.Drawing.Point(344, 56);
			this.IgnoreAllBtn.Name = "IgnoreAllBtn";
			this.IgnoreAllBtn.Size = new System.Drawing.Size(128, 24);
			this.IgnoreAllBtn.TabIndex = 6;
			this.IgnoreAllBtn.Text = "I&gnore All";
			this.IgnoreAllBtn.Click += new System.EventHandler(this.IgnoreAllBtn_Click);
			// 
			// IgnoreBtn
			// 
			this.IgnoreBtn.Location = new System.Drawing.Point(344, 24);
			this.IgnoreBtn.Name = "IgnoreBtn";
			this.IgnoreBtn.Size = new System.Drawing.Size(128, 24);
			this.IgnoreBtn.TabIndex = 5;
			this.IgnoreBtn.Text = "&Ignore";
			this.IgnoreBtn.Click += new System.EventHandler(this.IgnoreBtn_Click);
			// 
			// SuggestionsList
			// 
			this.SuggestionsList.Location = new System.Drawing.Point(8, 184);
			this.SuggestionsList.Name = "SuggestionsList";
			this.SuggestionsList.Size = new System.Drawing.Size(320, 95);
			this.SuggestionsList.TabIndex = 3;
			this.SuggestionsList.SelectedIndexChanged += new System.EventHandler(this.SuggestionsList_SelectedIndexChanged);
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(8, 168);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(320, 13);
			this.Label2.TabIndex = 3;
			this.Label2.Text = "&Suggestions:";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// ChangeToText
			// 
			this.ChangeToText.Location = new System.Drawing.Point(8, 144);
			this.ChangeToText.Name = "ChangeToText";
			this.ChangeToText.Size = new System.Drawing.Size(320, 20);
			this.ChangeToText.TabIndex = 2;
			this.ChangeToText.Text = "";
			// 
			// lblChange
			// 
			this.lblChange.Location = new System.Drawing.Point(8, 128);
			this.lblChange.Name = "lblChange";
			this.lblChange.Size = new System.Drawing.Size(312, 16);
			this.lblChange.TabIndex = 17;
			this.lblChange.Text = "Change To:";
			// 
			// ProblemText
			// 
			this.ProblemText.Location = new System.Drawing.Point(8, 24);
			this.ProblemText.Name = "ProblemText";
			this.ProblemText.Size = new System.Drawing.Size(320, 20);
			this.ProblemText.TabIndex = 13;
			this.ProblemText.Text = "";
			// 
			// ProblemLbl
			// 
			this.ProblemLbl.Location = new System.Drawing.Point(7, 7);
			this.ProblemLbl.Name = "ProblemLbl";
			this.ProblemLbl.Size = new System.Drawing.Size(321, 14);
			this.ProblemLbl.TabIndex = 12;
			this.ProblemLbl.Text = "Not in dictionary:";
            this.ProblemLbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// UndoBtn
			// 
			this.UndoBtn.Location = new System.Drawing.Point(344, 216);
			this.UndoBtn.Name = "UndoBtn";
			this.UndoBtn.Size = new System.Drawing.Size(128, 24);
			this.UndoBtn.TabIndex = 11;
			this.UndoBtn.Text = "&Undo";
			this.UndoBtn.Visible = false;
			this.UndoBtn.Click += new System.EventHandler(this.UndoBtn_Click);
			// 
			// AxWSpell1
			// 
			this.AxWSpell1.DoubledWord += new System.EventHandler(this.AxWSpell1_DoubledWord);
			this.AxWSpell1.UndoChange += new System.EventHandler(this.AxWSpell1_UndoChange);
			this.AxWSpell1.DeleteWordEvent += new AxWSPELLLib._DWSpellEvents_DeleteWordEventHandler(this.AxWSpell1_DeleteWordEvent);
			this.AxWSpell1.ConditionallyChangeWord += new System.EventHandler(this.AxWSpell1_ConditionallyChangeWord);
			this.AxWSpell1.EndOfText += new System.EventHandler(this.AxWSpell1_EndOfText);
			this.AxWSpell1.MixedCaseWord += new System.EventHandler(this.AxWSpell1_MixedCaseWord);
			this.AxWSpell1.Capitalization += new System.EventHandler(this.AxWSpell1_Capitalization);
			this.AxWSpell1.ReplaceWordEvent += new System.EventHandler(this.AxWSpell1_ReplaceWordEvent);
			this.AxWSpell1.MisspelledWordEvent += new System.EventHandler(this.AxWSpell1_MisspelledWordEvent);
			this.AxWSpell1.WordWithDigits += new System.EventHandler(this.AxWSpell1_WordWithDigits);
			// 
			// CheckPhrase
			// 
			this.CheckPhrase.Location = new System.Drawing.Point(8, 48);
			this.CheckPhrase.Multiline = true;
			this.CheckPhrase.Name = "CheckPhrase";
			this.CheckPhrase.Size = new System.Drawing.Size(320, 72);
			this.CheckPhrase.TabIndex = 1;
			this.CheckPhrase.Text = "";
			// 
			// SpellingDialogForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(488, 317);
			this.Controls.Add(this.CheckPhrase);
			this.Controls.Add(this.AxWSpell1);
			this.Controls.Add(this.ChangeToText);
			this.Controls.Add(this.ProblemText);
			this.Controls.Add(this.UndoBtn);
			this.Controls.Add(this.CloseBtn);
			this.Controls.Add(this.AddBtn);
			this.Controls.Add(this.SuggestBtn);
			this.Controls.Add(this.ChangeAllBtn);
			this.Controls.Add(this.ChangeBtn);
			this.Controls.Add(this.IgnoreAllBtn);
			this.Controls.Add(this.IgnoreBtn);
			this.Controls.Add(this.SuggestionsList);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.lblChange);
			this.Controls.Add(this.ProblemLbl);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "SpellingDialogForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "SpellingDialogForm";
			this.Load += new System.EventHandler(this.SpellingDialogForm_Load);
			((System.ComponentModel.ISupportInitialize)(this.AxWSpell1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Checks the caller's TextBox in place, so CheckPhrase is hidden. Returns false if
		/// EndOfText was raised before the control's Start returned, and true otherwise.
		/// </summary>
		public bool Start (System.Windows.Forms.TextBox theTextBox)
		{
			CheckPhrase.Visible = false;
			checkTextBox = theTextBox;
			AxWSpell1.Text = checkTextBox.Text;
			AxWSpell1.ShowDialog = false;
			endOfText = false;
			AxWSpell1.Start();
			return !endOfText;
		}	// Start (TextBox)

		/// <summary>
		/// Checks a string through the CheckPhrase box, which stays visible, and writes the
		/// control's final text back into strText once the control's Start returns.
		/// </summary>
		public bool Start (ref string strText)
		{
			CheckPhrase.Text = strText;
			checkTextBox = this.CheckPhrase;
			AxWSpell1.Text = checkTextBox.Text;
			AxWSpell1.ShowDialog = false;
			endOfText = false;
			AxWSpell1.Start();
			strText = AxWSpell1.Text;
			return !endOfText;
		}	// Start (string)

		/// <summary>
		/// When at least one suggestion comes back, the first is selected and copied to
		/// ChangeToText, overriding the replacement that problemWord put there; with none, the list
		/// is empty and that replacement stays.
		/// </summary>
		private void fillSuggestionsList ()
		{
			AxWSpell1.Suggest();
			SuggestionsList.Items.Clear();
			// The index is a short because get_Suggestion takes one.
			for (short i = 0 ; i < AxWSpell1.SuggestionCount ; i++)
			{
				SuggestionsList.Items.Add (AxWSpell1.get_Suggestion (i));
			}
			if (SuggestionsList.Items.Count > 0)
			{
				SuggestionsList.SelectedIndex = 0;
				ChangeToText.Text = AxWSpell1.get_Suggestion (0);
			}				
		}	// fillSuggestionsList ()

		/// <summary>
		/// Shows one problem: desc becomes the label, the word and its replacement fill the boxes,
		/// and the word is selected in checkTextBox at WordOffset over its length, so offset 10 and
		/// length 4 select characters 10 to 13.
		/// </summary>
		private void problemWord (string desc, string replacement, bool getSuggestions, bool enableIgnoreAll)
		{
			this.ProblemLbl.Text = desc;
			this.ProblemText.Text = AxWSpell1.MisspelledWord;
			this.ChangeToText.Text = replacement;
			if (getSuggestions)
			{
				fillSuggestionsList();
			}
			// Doubled and mixed-case words pass false here, so Ignore All is turned off for them.
			IgnoreAllBtn.Enabled = enableIgnoreAll;

			checkTextBox.Focus();
			checkTextBox.SelectionStart = AxWSpell1.WordOffset;
			checkTextBox.SelectionLength = AxWSpell1.MisspelledWord.Length;
			checkTextBox.ScrollToCaret();
		}	// problemWord (desc, replacement, getSuggestions, enableIgnoreAll)

		private void IgnoreBtn_Click(object sender, System.EventArgs e)
		{
			AxWSpell1.IgnoreWord();
			AxWSpell1.Resume();
		}

		private void IgnoreAllBtn_Click(object sender, System.EventArgs e)
		{
			AxWSpell1.IgnoreAllWord();
			AxWSpell1.Resume();
		}

		private void ChangeBtn_Click(object sender, System.EventArgs e)
		{
			// An empty Change To box deletes the word instead of replacing it.
			if (this.ChangeToText.Text.Length > 0)
			{
				AxWSpell1.ReplacementWord = this.ChangeToText.Text;
				AxWSpell1.ReplaceWord();
			}
			else
			{
				AxWSpell1.DeleteWord();
			}
			AxWSpell1.Resume();
			// Keeps the form open after the click; only Cancel and the end of the text hide it.
			this.DialogResult = DialogResult.None;
		}

		private void ChangeAllBtn_Click(object sender, System.EventArgs e)
		{
			// Unlike Change, an empty box here changes nothing and checking just resumes.
			if (this.ChangeToText.Text.Length > 0)
			{
				AxWSpell1.ReplacementWord = this.ChangeToText.Text;
				AxWSpell1.ReplaceAllWord();
			}
			AxWSpell1.Resume();
		}

		private void SuggestBtn_Click(object sender, System.EventArgs e)
		{
			fillSuggestionsList();
		}

		private void AddBtn_Click(object sender, System.EventArgs e)
		{
			// Adds the word only to the first user dictionary; if that name is empty, the word is
			// not added but checking still resumes.
			string dictName = AxWSpell1.get_UserDictionary (0);
			if (dictName.Length > 0)
			{
				AxWSpell1.AddToUserDictionary (dictName,AxWSpell1.MisspelledWord, 105, "");
			}
			AxWSpell1.Resume();
		}

		private void UndoBtn_Click(object sender, System.EventArgs e)
		{
			AxWSpell1.Undo();
			AxWSpell1.Resume();
		}

		private void SuggestionsList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// SelectedIndex is -1 when nothing is selected, and this guard skips that case.
			if (SuggestionsList.SelectedIndex >= 0)
			{
				this.ChangeToText.Text = (string)SuggestionsList.Items[SuggestionsList.SelectedIndex];
			}
		}

		/// <summary>
		/// The button's DialogResult is also Cancel, so a modal showing ends with Cancel.
		/// </summary>
		private void CloseBtn_Click(object sender, System.EventArgs e)
		{
			bCancel = true;
			onClose();
		}
		private void AxWSpell1_Capitalization(object sender, System.EventArgs e)
		{
			problemWord ("Capitalization:", AxWSpell1.ReplacementWord, true, true);
		}

		private void AxWSpell1_ConditionallyChangeWord(
			object sender, System.EventArgs e)
		{
			problemWord ("Consider replacing:", AxWSpell1.ReplacementWord, true, true);
		}

		private void AxWSpell1_DeleteWordEvent(
			object sender, AxWSPELLLib._DWSpellEvents_DeleteWordEvent e)
		{
			// Removes the word from checkTextBox at the offset the event gives, over the length of
			// the current misspelled word.
			checkTextBox.SelectionStart = e.offset;
			checkTextBox.SelectionLength = AxWSpell1.MisspelledWord.Length;
			checkTextBox.SelectedText = "";
		}

		private void AxWSpell1_DoubledWord(object sender, System.EventArgs e)
		{
			problemWord ("Doubled word:", "", false, false);
		}	
		/// <summary>
		/// Set before closing so that Start returns false.
		/// </summary>
		private void AxWSpell1_EndOfText(object sender, System.EventArgs e)
		{
			endOfText = true;
			onClose();		// Close when we get to the end
		}

		private void AxWSpell1_MisspelledWordEvent(
			object sender, System.EventArgs e)
		{
			problemWord ("Not in dictionary:", AxWSpell1.ReplacementWord, true, true);
		}

		private void AxWSpell1_MixedCaseWord(object sender, System.EventArgs e)
		{
			problemWord ("Unusual case:", AxWSpell1.ReplacementWord, true, false);
		}

		private void AxWSpell1_ReplaceWordEvent(
			object sender, System.EventArgs e)
		{
			// Copies the control's replacement into checkTextBox by selecting the old word and
			// overwriting it, which keeps the box's text matching the control's so that later word
			// offsets select the right span.
			checkTextBox.SelectionStart = AxWSpell1.WordOffset;
			checkTextBox.SelectionLength = AxWSpell1.MisspelledWord.Length;
			checkTextBox.SelectedText = AxWSpell1.ReplacementWord;
		}

		private void AxWSpell1_UndoChange(object sender, System.EventArgs e)
		{
			// Reverses a change by selecting the new text where it was put and writing the old
			// text back: undoing "the" for "teh" at offset 5 selects 3 characters at 5 and
			// restores "teh".
			checkTextBox.SelectionStart = AxWSpell1.UndoOffset;
			checkTextBox.SelectionLength = AxWSpell1.UndoNewText.Length;
			checkTextBox.SelectedText = AxWSpell1.UndoOldText;
		}

		private void AxWSpell1_WordWithDigits(object sender, System.EventArgs e)
		{

		}

		/// <summary>
		/// Both Cancel and EndOfText come here; the Visible check skips a form that is already
		/// hidden.
		/// </summary>
		private void onClose()
		{
			if (this.Visible)
            {
				this.Hide();
				// Mono leaves the other windows disabled when a modal dialog ends by hiding.
				foreach (Form form in Application.OpenForms) form.Enabled = true;
            }
		}

        private void SpellingDialogForm_Load(object sender, System.EventArgs e)
        {
            this.SetLabelNames();
        }
    }
}
