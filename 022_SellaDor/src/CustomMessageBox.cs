using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace SellaDor
{
    /// <summary>A message box with a link under the message; clicking the link opens it.</summary>
    public class CustomMessageBox : Form
    {
        public CustomMessageBox(string title, string message, string hyperlinkMessage)
        {
            Text = title;
            ClientSize = new System.Drawing.Size(440, 170);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = false;

            Label MessageLbl = new Label();
            MessageLbl.Name = "MessageLbl";
            MessageLbl.Text = message;
            MessageLbl.SetBounds(12, 12, 416, 70);
            LinkLabel HyperlinkLbl = new LinkLabel();
            HyperlinkLbl.Name = "HyperlinkLbl";
            HyperlinkLbl.Text = hyperlinkMessage;
            HyperlinkLbl.SetBounds(12, 88, 416, 36);
            HyperlinkLbl.LinkClicked += delegate
            {
                try { Process.Start(hyperlinkMessage); }
                catch (Exception ex) { Program.ShowError(ex); }
            };
            Button OkBtn = new Button();
            OkBtn.Name = "OkBtn";
            OkBtn.Text = "OK";
            OkBtn.DialogResult = DialogResult.OK;
            OkBtn.SetBounds(348, 134, 80, 26);
            Controls.AddRange(new Control[] { MessageLbl, HyperlinkLbl, OkBtn });
            AcceptButton = OkBtn;
        }
    }
}
