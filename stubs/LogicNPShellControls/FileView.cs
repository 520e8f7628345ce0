// Stand-in for the LogicNP FileView shell control: a details ListView of the files of one folder
// that match FilePattern, with built-in Name/Size/Type/Modified columns, custom columns and the
// events and members 015 DBSUpload uses.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace LogicNP.FileViewControl
{
    public enum ColumnTextJustificationStyles { Left, Right, Center }
    public enum ViewStyles { LargeIcons, SmallIcons, List, Details }

    public class FileViewEventArgs : EventArgs
    {
        public FileViewEventArgs(ListItem item) { Item = item; }
        public ListItem Item { get; private set; }
    }

    public class ColumnAddEventArgs : EventArgs
    {
        public ColumnAddEventArgs(string name) { ColumnName = name; }
        public string ColumnName { get; private set; }
        public bool Cancel { get; set; }
    }

    /// <summary>One listed file.</summary>
    public class ListItem
    {
        private readonly FileView owner;
        internal readonly ListViewItem Row;

        internal ListItem(FileView owner, ListViewItem row) { this.owner = owner; Row = row; }

        public string Path { get { return (string)Row.Tag; } }

        public void Delete() { owner.Items.Remove(Row); }

        /// <summary>Sets the text of the column of that name; with no name, adds the text to the column at that index.</summary>
        public void SetColumnText(string columnName, int index, string text)
        {
            int col = string.IsNullOrEmpty(columnName) ? index : owner.ColumnIndex(columnName);
            if (col < 0 || col >= owner.Columns.Count) return;
            while (Row.SubItems.Count <= col) Row.SubItems.Add("");
            Row.SubItems[col].Text = string.IsNullOrEmpty(columnName) ? Row.SubItems[col].Text + text : text;
        }
    }

    public class FileView : ListView
    {
        private static readonly string[] BuiltIn = { "Name", "Size", "Type", "Modified" };
        private readonly List<KeyValuePair<string, int>> custom = new List<KeyValuePair<string, int>>();
        private readonly Dictionary<string, string> renamed = new Dictionary<string, string>();
        private string folder;
        private int selectedCursor;
        private bool autoUpdate;
        private FileSystemWatcher watcher;
        private int refreshQueued;

        public FileView() { View = View.Details; FullRowSelect = true; HideSelection = false; }
        public FileView(IContainer container) : this() { if (container != null) container.Add(this); }

        public event EventHandler<FileViewEventArgs> AfterItemAdd;
        public event EventHandler<ColumnAddEventArgs> BeforeColumnAdd;
        public event EventHandler AfterFill;

        /// <summary>While set, the list follows its folder: files added, removed, renamed or rewritten there are listed again.</summary>
        public bool AutoUpdate
        {
            get { return autoUpdate; }
            set { autoUpdate = value; Watch(); }
        }
        /// <summary>
        /// AllowFileExecution, ShowFolders and ShowInfoTips are only stored in this stub and
        /// nothing here reads them, so the list never shows subfolders or tooltips and
        /// double-clicking an item runs nothing.
        /// </summary>
        public bool AllowFileExecution { get; set; }
        public bool ShowFolders { get; set; }
        public bool ShowInfoTips { get; set; }
        public string FilePattern { get; set; } = "*";

        public ViewStyles ViewStyle
        {
            // Reading ViewStyle back in this stub gives only Details or List, so a view set to
            // LargeIcons or SmallIcons reads as List.
            get { return View == View.Details ? ViewStyles.Details : ViewStyles.List; }
            set { View = value == ViewStyles.Details ? View.Details : value == ViewStyles.List ? View.List : value == ViewStyles.LargeIcons ? View.LargeIcon : View.SmallIcon; }
        }

        /// <summary>The folder shown; set by the FolderView.</summary>
        public string Folder
        {
            get { return folder; }
            set { folder = value; Watch(); RefreshView(); }
        }

        private void Watch()
        {
            if (watcher != null) watcher.Dispose();
            watcher = null;
            if (!autoUpdate || string.IsNullOrEmpty(folder) || !Directory.Exists(folder)) return;
            watcher = new FileSystemWatcher(folder);
            FileSystemEventHandler changed = (s, e) => QueueRefresh();
            watcher.Created += changed;
            watcher.Deleted += changed;
            watcher.Changed += changed;
            watcher.Renamed += (s, e) => QueueRefresh();
            watcher.EnableRaisingEvents = true;
        }

        /// <summary>Called on the watcher's thread: one refresh at a time is queued to the window's thread.</summary>
        private void QueueRefresh()
        {
            if (System.Threading.Interlocked.Exchange(ref refreshQueued, 1) == 1) return;
            try { BeginInvoke(new MethodInvoker(() => { refreshQueued = 0; if (!IsDisposed) RefreshView(); })); }
            catch (InvalidOperationException) { refreshQueued = 0; }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && watcher != null) watcher.Dispose();
            base.Dispose(disposing);
        }

        public ListItem FirstSelectedItem
        {
            get { selectedCursor = 0; return NextSelectedItem(); }
        }

        public ListItem NextSelectedItem()
        {
            if (selectedCursor >= SelectedItems.Count) return null;
            return new ListItem(this, SelectedItems[selectedCursor++]);
        }

        public void AddCustomColumn(string name, ColumnTextJustificationStyles justification, int width)
        {
            custom.Add(new KeyValuePair<string, int>(name, width));
            Columns.Add(name, width, justification == ColumnTextJustificationStyles.Right ? HorizontalAlignment.Right : justification == ColumnTextJustificationStyles.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left);
        }

        /// <summary>Removes the custom column of that name; an empty name removes them all.</summary>
        public void DeleteCustomColumn(string name)
        {
            foreach (var c in custom.Where(c => name.Length == 0 || c.Key == name).ToList())
            {
                custom.Remove(c);
                int i = ColumnIndex(c.Key);
                if (i >= 0) Columns.RemoveAt(i);
            }
        }

        public void SetColumnName(string oldName, int index, string newName)
        {
            int i = ColumnIndex(oldName);
            if (i < 0) return;
            Columns[i].Text = newName;
            renamed[oldName] = newName;
        }

        /// <summary>Width of the column of that name; -1 when there is none.</summary>
        public int GetColumnWidth(string name, int index)
        {
            // This stub ignores the index argument and finds the column only by its shown text, so
            // after SetColumnName renames a column it is found only under the new name.
            int i = ColumnIndex(name);
            return i < 0 ? -1 : Columns[i].Width;
        }

        public void SetColumnWidth(string name, int index, int width)
        {
            int i = ColumnIndex(name);
            if (i >= 0) Columns[i].Width = width;
        }

        internal int ColumnIndex(string name)
        {
            for (int i = 0; i < Columns.Count; i++)
                if (Columns[i].Text == name) return i;
            return -1;
        }

        private string ShownName(string builtIn)
        {
            string shown;
            return renamed.TryGetValue(builtIn, out shown) ? shown : builtIn;
        }

        /// <summary>Lists the folder again: built-in columns (each may be cancelled), custom columns, matching files.</summary>
        public void RefreshView()
        {
            var wanted = new List<KeyValuePair<string, int>>();
            var widths = Columns.Cast<ColumnHeader>().GroupBy(c => c.Text).ToDictionary(g => g.Key, g => g.First().Width);
            foreach (string b in BuiltIn)
            {
                var e = new ColumnAddEventArgs(b);
                if (BeforeColumnAdd != null) BeforeColumnAdd(this, e);
                if (e.Cancel) continue;
                string text = ShownName(b);
                wanted.Add(new KeyValuePair<string, int>(text, widths.ContainsKey(text) ? widths[text] : 100));
            }
            foreach (var c in custom) wanted.Add(new KeyValuePair<string, int>(c.Key, widths.ContainsKey(c.Key) ? widths[c.Key] : c.Value));
            if (!wanted.Select(w => w.Key).SequenceEqual(Columns.Cast<ColumnHeader>().Select(c => c.Text)))
            {
                Columns.Clear();
                foreach (var w in wanted) Columns.Add(w.Key, w.Value);
            }
            var selected = new HashSet<string>(SelectedItems.Cast<ListViewItem>().Select(i => (string)i.Tag));
            BeginUpdate();
            Items.Clear();
            if (!string.IsNullOrEmpty(folder) && Directory.Exists(folder))
            {
                var files = FilePattern.Split(';').SelectMany(p => SafeFiles(folder, p.Trim())).Distinct().OrderBy(f => f, StringComparer.OrdinalIgnoreCase);
                foreach (string file in files)
                {
                    var info = new FileInfo(file);
                    var row = new ListViewItem(info.Name) { Tag = info.FullName };
                    for (int i = 1; i < Columns.Count; i++) row.SubItems.Add("");
                    var item = new ListItem(this, row);
                    item.SetColumnText(ShownName("Size"), -1, (info.Length + 1023) / 1024 + " KB");
                    item.SetColumnText(ShownName("Modified"), -1, info.LastWriteTime.ToString("g"));
                    Items.Add(row);
                    row.Selected = selected.Contains(info.FullName);
                    if (AfterItemAdd != null) AfterItemAdd(this, new FileViewEventArgs(item));
                }
            }
            EndUpdate();
            if (AfterFill != null) AfterFill(this, EventArgs.Empty);
        }

        private static IEnumerable<string> SafeFiles(string dir, string pattern)
        {
            try { return Directory.GetFiles(dir, pattern.Length == 0 ? "*" : pattern); }
            catch (Exception) { return new string[0]; }
        }
    }
}
