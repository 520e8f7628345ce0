// Stand-in for the LogicNP FolderView shell control: a TreeView of the file system folders
// (root "/"), with the members 015 DBSUpload calls. Selecting a folder fills the attached FileView.
using System;
using System.IO;
using System.Windows.Forms;

namespace LogicNP.FolderViewControl
{
    public class FolderNode : TreeNode
    {
        public FolderNode(string path, string text) : base(text) { Path = path; }
        public string Path { get; private set; }
        internal bool Filled;
    }

    public class FolderView : TreeView
    {
        private LogicNP.FileViewControl.FileView fileView;
        private readonly FolderNode root;

        public FolderView()
        {
            HideSelection = false;
            root = new FolderNode(System.IO.Path.DirectorySeparatorChar.ToString(), System.IO.Path.DirectorySeparatorChar.ToString());
            Nodes.Add(root);
            AddPlaceholder(root);
        }

        /// <summary>
        /// AutoUpdate, QueryHasSubFolders and ShowInfoTips are only stored in this stub. Every
        /// folder gets a placeholder child, so it shows as expandable whether or not it has
        /// subfolders.
        /// </summary>
        public bool AutoUpdate { get; set; }
        public bool QueryHasSubFolders { get; set; }
        public bool ShowInfoTips { get; set; }
        /// <summary>The folder the tree starts from (the file system root here).</summary>
        public object StartingPIDL { get { return root.Path; } }

        public LogicNP.FileViewControl.FileView FileView
        {
            get { return fileView; }
            set { fileView = value; if (fileView != null) fileView.Folder = SelectedNode.Path; }
        }

        /// <summary>The selected folder; the root until another is selected.</summary>
        public new FolderNode SelectedNode
        {
            get { return (base.SelectedNode as FolderNode) ?? root; }
        }

        /// <summary>Opens the tree down to an existing folder and selects it; false when it does not exist.</summary>
        public bool SelectNode(string path, object startingPidl, bool expand)
        {
            // This stub ignores startingPidl, and paths are always resolved from the file system
            // root.
            if (string.IsNullOrEmpty(path) || !Directory.Exists(path)) return false;
            string full = System.IO.Path.GetFullPath(path).TrimEnd(System.IO.Path.DirectorySeparatorChar);
            FolderNode node = root;
            foreach (string part in full.Split(new[] { System.IO.Path.DirectorySeparatorChar }, StringSplitOptions.RemoveEmptyEntries))
            {
                Fill(node);
                FolderNode next = null;
                foreach (TreeNode child in node.Nodes)
                {
                    FolderNode f = child as FolderNode;
                    if (f != null && f.Text == part) { next = f; break; }
                }
                if (next == null) return false;
                node = next;
            }
            if (expand) { Fill(node); node.Expand(); }
            base.SelectedNode = node;
            return true;
        }

        protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
        {
            Fill(e.Node as FolderNode);
            base.OnBeforeExpand(e);
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            if (fileView != null) fileView.Folder = SelectedNode.Path;
        }

        private static void AddPlaceholder(FolderNode node) { node.Nodes.Add(new TreeNode()); }

        private static void Fill(FolderNode node)
        {
            if (node == null || node.Filled) return;
            node.Filled = true;
            node.Nodes.Clear();
            string[] dirs;
            try { dirs = Directory.GetDirectories(node.Path); }
            catch (Exception) { return; }
            Array.Sort(dirs, StringComparer.OrdinalIgnoreCase);
            foreach (string dir in dirs)
            {
                FolderNode child = new FolderNode(dir, System.IO.Path.GetFileName(dir));
                AddPlaceholder(child);
                node.Nodes.Add(child);
            }
        }
    }
}
