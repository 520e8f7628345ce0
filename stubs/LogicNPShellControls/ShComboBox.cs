// Stand-in for the LogicNP ShComboBox shell control: a combo box showing the path of the folder
// selected in its FolderView; choosing or typing a path (Enter) selects that folder.
using System;
using System.Windows.Forms;

namespace LogicNP.ShComboBoxControl
{
    public enum TooltipTypes { None, ToolTip, InfoTip }

    public class ShComboBox : ComboBox
    {
        private LogicNP.FolderViewControl.FolderView folderView;

        public bool ShowFullPath { get; set; }
        /// <summary>
        /// IncludeUrls, ShowOverlayIcon, ShowVirtualFolders and TooltipType are only stored in this
        /// stub, and nothing here reads them.
        /// </summary>
        public bool IncludeUrls { get; set; }
        public bool ShowOverlayIcon { get; set; }
        public bool ShowVirtualFolders { get; set; }
        public TooltipTypes TooltipType { get; set; }

        public LogicNP.FolderViewControl.FolderView FolderView
        {
            get { return folderView; }
            set
            {
                if (folderView != null) folderView.AfterSelect -= FolderSelected;
                folderView = value;
                if (folderView != null) { folderView.AfterSelect += FolderSelected; ShowPath(); }
            }
        }

        private void FolderSelected(object sender, TreeViewEventArgs e) { ShowPath(); }

        private void ShowPath()
        {
            string path = folderView.SelectedNode.Path;
            Text = ShowFullPath ? path : System.IO.Path.GetFileName(path);
            if (!Items.Contains(path)) Items.Insert(0, path);
        }

        protected override void OnSelectionChangeCommitted(EventArgs e)
        {
            base.OnSelectionChangeCommitted(e);
            if (folderView != null && SelectedItem != null) folderView.SelectNode(SelectedItem.ToString(), folderView.StartingPIDL, true);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Enter && folderView != null) folderView.SelectNode(Text, folderView.StartingPIDL, true);
        }
    }
}
