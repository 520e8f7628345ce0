/*
 * Lets the user pick English or Spanish and stores the choice in Registry.xml. The constructor
 * loads the file and preselects the stored language name. The click handler shows a restart notice
 * when the choice differs. It then rewrites the name, a code and a language file name in the
 * second table's first row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;


namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TAPreferences.
	/// </summary>
	public class TAPreferences : System.Windows.Forms.Form
	{
		#region Member Variables

		/// <summary>
		/// This dataset is a holder for Registry.xml contents
		/// </summary>
		public DataSet dsRegistryXML;
		private string strRegistryXMLLocation;
		private System.Windows.Forms.Panel pnlPreferences;
		private System.Windows.Forms.Label lblPreferences;
		private System.Windows.Forms.ComboBox cboLanguagePreference;
		private System.Windows.Forms.Button btnSetPreference;
		
		//Boolean variable used to identify whether Registry.xml needs to be updated.
		private bool blnWriteRegistry;

		#endregion
	
		#region Windows Form Designer generated code
		public TAPreferences()
		{
			// The combo items must exist before SelectedItem is set from the registry. The stored
			// name only takes effect if it matches one of the items.
			InitializeComponent();
			dsRegistryXML = new System.Data.DataSet();
			strRegistryXMLLocation = "\\Program Files\\Pocket TA\\Registry.xml";
			dsRegistryXML.ReadXml(strRegistryXMLLocation);
			cboLanguagePreference.SelectedItem = dsRegistryXML.Tables[1].Rows[0][0].ToString();
			blnWriteRegistry = false;
		}

		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		/// <summary>
		/// Each new TALanguage in here reads Registry.xml and the language file again.
		/// </summary>
		private void InitializeComponent()
		{
			TALanguage objLanguage = new TALanguage();

			this.cboLanguagePreference = new System.Windows.Forms.ComboBox();
			this.btnSetPreference = new System.Windows.Forms.Button();
			this.pnlPreferences = new System.Windows.Forms.Panel();
			this.lblPreferences = new System.Windows.Forms.Label();
			// 
			// cboLanguagePreference
			// 
			this.cboLanguagePreference.Items.Add("English");
			this.cboLanguagePreference.Items.Add("Spanish");
			this.cboLanguagePreference.Location = new System.Drawing.Point(48, 72);
			this.cboLanguagePreference.Size = new System.Drawing.Size(152, 22);
			// 
			// btnSetPreference
			// 
			this.btnSetPreference.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold); //Set default font as Tahoma - Bold - size 8.25
			this.btnSetPreference.Location = new System.Drawing.Point(16, 152);
			this.btnSetPreference.Size = new System.Drawing.Size(208, 24);
			this.btnSetPreference.Text = new TALanguage().RetrieveCaption("TA:TA-034");
			this.btnSetPreference.Click += new System.EventHandler(this.btnSetPreference_Click);
			// 
			// pnlPreferences
			// 
			this.pnlPreferences.BackColor = System.Drawing.Color.Gold;
			this.pnlPreferences.Controls.Add(this.lblPreferences);
			this.pnlPreferences.Size = new System.Drawing.Size(240, 24);
			// 
			// lblPreferences
			// 
			this.lblPreferences.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold); //Set default font as Tahoma - Bold - size 9
			this.lblPreferences.Location = new System.Drawing.Point(8, 4);
			this.lblPreferences.Size = new System.Drawing.Size(208, 16);
			this.lblPreferences.Text = " " + objLanguage.RetrieveCaption("TA:TA-045"); //Preferences
			// 
			// TAPreferences
			// 
			this.BackColor = System.Drawing.Color.Beige;
			this.Controls.Add(this.btnSetPreference);
			this.Controls.Add(this.cboLanguagePreference);
			this.Controls.Add(this.pnlPreferences);
			
			this.Text = objLanguage.RetrieveCaption("TA:TA-045"); //Preferences
		}
	#endregion

		#region Form Event Handlers

		private void btnSetPreference_Click(object sender, System.EventArgs e)
		{
			if (cboLanguagePreference.SelectedItem.ToString() != dsRegistryXML.Tables[1].Rows[0][0].ToString())
			{
				TALanguage objLanguage = new TALanguage();

				objLanguage.ShowMessage("TA:TA-027"); //Your change will take effect the next time you start the application.
			}
			if (cboLanguagePreference.SelectedItem.ToString() == "English" && dsRegistryXML.Tables[1].Rows[0][0].ToString() != "English")
			{
				blnWriteRegistry = true;
				dsRegistryXML.Tables[1].Rows[0][0] = cboLanguagePreference.SelectedItem.ToString();
				// The file name is built from the code, for example "000a" gives TA_LANG_000a.xml.
				dsRegistryXML.Tables[1].Rows[0][1] = "0009";
				dsRegistryXML.Tables[1].Rows[0][2] = "TA_LANG_" + dsRegistryXML.Tables[1].Rows[0][1].ToString() + ".xml";
			}
			if (cboLanguagePreference.SelectedItem.ToString() == "Spanish" && dsRegistryXML.Tables[1].Rows[0][0].ToString() != "Spanish")
			{
				blnWriteRegistry = true;
				dsRegistryXML.Tables[1].Rows[0][0] = cboLanguagePreference.SelectedItem.ToString();
				dsRegistryXML.Tables[1].Rows[0][1] = "000a";
				dsRegistryXML.Tables[1].Rows[0][2] = "TA_LANG_" + dsRegistryXML.Tables[1].Rows[0][1].ToString() + ".xml";
			}
			// The flag is never reset, so after one change every later click writes the file
			// again.
			if (blnWriteRegistry)
			{
				dsRegistryXML.AcceptChanges();
				dsRegistryXML.WriteXml(strRegistryXMLLocation);
			}
		}

		#endregion		
	}
}
