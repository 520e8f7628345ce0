/*
 * Fills the first wizard page with localized text. The constructor builds the designer controls
 * and a ResourceManager over this assembly's resources. When the Load event fires, the read-only
 * rich text box is rebuilt by appending resource blocks one after another, with bulleted and
 * colored sections, and then the welcome label is set.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Resources;
using System.Reflection;

namespace SellaDor
{
    public partial class WizFirstStep : UserControl
    {

        const string BASENAME = "SellaDor.Resources";

        //WELCOME string from resource file
        const string WIZARD_MEMO_BLOCK_1    = "RC_WIZARD_MEMO_BLOCK_1";
        const string WIZARD_MEMO_BLOCK_2    = "RC_WIZARD_MEMO_BLOCK_2";
        const string WIZARD_MEMO_BLOCK_3    = "RC_WIZARD_MEMO_BLOCK_3";
        const string WIZARD_MEMO_BLOCK_4    = "RC_WIZARD_MEMO_BLOCK_4";
        const string WIZARD_MEMO_BLOCK_5    = "RC_WIZARD_MEMO_BLOCK_5";
        const string WIZARD_MEMO_BLOCK_6    = "RC_WIZARD_MEMO_BLOCK_6";
        const string WELCOME                = "RC_WELCOME";
        //-------End string from resource file

        System.Resources.ResourceManager m_RM;

        public WizFirstStep()
        {
            // This must run first: it creates the label and text box that the Load handler writes
            // to and wires up that handler.
            InitializeComponent();
            // GetString returns null for a missing key, so an absent block adds only its trailing
            // newlines.
            m_RM = new System.Resources.ResourceManager(
                            "SellaDor.Properties.Resources",
             this.GetType().Assembly);
            return;
        }

        private void WizFirstStep_Load(object sender, EventArgs e)
        {

            // After clearing, each SelectedText assignment inserts at the caret and moves past the
            // text, so the blocks append in order.
            WizardMemoTxtBox.Clear();

            //Get rich text from resouce file and add it to the textbox
            WizardMemoTxtBox.SelectedText = m_RM.GetString(WIZARD_MEMO_BLOCK_1) + "\n\n";
            WizardMemoTxtBox.SelectedText = m_RM.GetString(WIZARD_MEMO_BLOCK_2) + "\n\n";

            //Append bullets
            WizardMemoTxtBox.SelectionBullet = true;
            // The bullet applies to text inserted while it is on; turning it off keeps the
            // following spacing unbulleted.
            WizardMemoTxtBox.SelectedText = m_RM.GetString(WIZARD_MEMO_BLOCK_3) + "\n";
            WizardMemoTxtBox.SelectionBullet = false;

            //Append a bit of white space
            WizardMemoTxtBox.SelectedText = "\n\n";

            //Append bullets
            WizardMemoTxtBox.SelectionBullet = true;
            WizardMemoTxtBox.SelectedText = m_RM.GetString(WIZARD_MEMO_BLOCK_4) + "\n";
            WizardMemoTxtBox.SelectionBullet = false;

            WizardMemoTxtBox.SelectedText = "\n\n";

            WizardMemoTxtBox.SelectionColor = System.Drawing.Color.Red;
            // The support address fills the block 5 format placeholders; a missing block 5 string
            // makes String.Format throw.
            WizardMemoTxtBox.SelectedText = String.Format(m_RM.GetString(WIZARD_MEMO_BLOCK_5),Program.BRIDEMEXSupportEmailAddress) + "\n\n";

            WizardMemoTxtBox.SelectedText = "\n\n\n\n" + m_RM.GetString(WIZARD_MEMO_BLOCK_6);

            //Get the welcome text from resouce file and display it on the welcome label
            WelcomeTxtBox.Text = m_RM.GetString(WELCOME);

            return;
        }
    }
}
