/*
 * A Windows Forms section control with three Yes/No/No Answer drop-downs and a multiline comments
 * box, all bound to the table of an AdditionalOpportunities business object. On load, label text
 * is fetched by key from LanguageManager, each combo gets its list, and F1 help is wired if a help
 * file path exists. Assigning the AdditionalOpportunities property removes the old bindings and
 * binds to the new object's table. EndEdit and CheckSpelling first push pending control edits into
 * that table. CheckSpelling then runs each non-deleted row's Comments through the spell checker
 * and writes the result back, stopping if the user cancels.
 */
namespace Bellatec.ServiceReport.UserControls
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Data;
	using System.Reflection;
	using AxWSPELLLib;
	using Bellatec.ServiceReport.Utility;
	using Bellatec.ServiceReport.BusinessLayer;

	/// <summary>
	/// A UserControl which displays "Additional Opportunity" section
	/// </summary>
	internal class AdditionalOppurtunitiesUC : Bellatec.ServiceReport.UserControls.BaseUserCtrl
	{
		#region Class Level Variables
		//Label field variables
		private const string LBL_ADDITIONALSERVICE = "str-ADDITIONALSERVICE";
		private const string LBL_QUOTEAS = "str-QUOTEAS";
		private const string LBL_PSSR = "str-PSSR";
		private const string LBL_ADDITIONALCOMMENTS = "str-ADDITIONALCOMMENTS";
		private const string LBL_ADDITIONAL = "str-ADDITIONAL";
		private const string LBL_YES = "str-YES";
		private const string LBL_NO = "str-NO";
		private const string LBL_NO_ANSWER = "str-NOANSWER";
		/// <summary>
		/// Result code from SpellCheck.CheckSpelling that signals a user cancel; CheckSpelling
		/// returns it to its caller unchanged.
		/// </summary>
		private const int SPELL_CHECKER_CANCEL = -17;

		//Controls
		private System.Windows.Forms.Label lblAdditionalService;
		private System.Windows.Forms.Label lblRequestAdditionalService;
		private System.Windows.Forms.Label lblPSSR;
		private System.Windows.Forms.Label lblComments;
		private System.Windows.Forms.ComboBox cmbRequestPSSR;
		private FrmCustomMultiLineTB txtComments;
		private System.Windows.Forms.ComboBox cmbAdditionalRequest;
		private System.Windows.Forms.ComboBox cmbRequestAdditionalService;
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Starting language; the CurrentLanguage setter compares against it with Equals, so
		/// assigning an equal language does not reload the labels.
		/// </summary>
		private Language mCurrentLanguage = new Language("English", 
			"09", 
			"0009",
			true);
		/// <summary>
		/// Null means no bindings are active; EndEdit then does nothing.
		/// </summary>
		private AdditionalOpportunities mAdditionalOpportunities;

		#endregion

		#region Constructor
		public AdditionalOppurtunitiesUC()
		{
			InitializeComponent();
		}
		#endregion

		#region Dispose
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
		#endregion

		#region Event Handlers
		/// <summary>
		/// Errors during label setup are logged to the database log rather than thrown, so the
		/// control still opens, showing the designer's default text.
		/// </summary>
		private void AdditionalOppurtunitiesUC_Load(object sender, System.EventArgs e)
		{
			try
			{
				SetLabelNames();
			}
			catch (Exception ex)
			{ 
				ExceptionWriter.WriteToDBLog((int)UserInterface.AdditionalOpportunities,(int)ExceptionLog.ServiceReportException, MethodBase.GetCurrentMethod().Name,ex.Message);
			}
		}
		#endregion

		#region Helper Functions
		/// <summary>
		/// This method sets the label fieldnames for this control.
		/// </summary>
		private void SetLabelNames()
		{
			lblAdditionalService.Text = LanguageManager.GetCurrentLanguageLabel(LBL_ADDITIONALSERVICE);
			lblRequestAdditionalService.Text = LanguageManager.GetCurrentLanguageLabel(LBL_QUOTEAS);
			lblPSSR.Text = LanguageManager.GetCurrentLanguageLabel(LBL_PSSR);
			lblComments.Text = LanguageManager.GetCurrentLanguageLabel(LBL_ADDITIONALCOMMENTS);
			lblSectionTitle.Text = LanguageManager.GetCurrentLanguageLabel(LBL_ADDITIONAL);
			// Each call builds a separate list, so the three combos do not share one currency
			// position and selecting in one does not move the others.
			SetComboDataSource(cmbAdditionalRequest);
			SetComboDataSource(cmbRequestAdditionalService);
			SetComboDataSource(cmbRequestPSSR);

			//F1 help activation
			string HelpFilePath = RegHelper.GetHelpFilePath();
			// An empty path leaves F1 help switched off for the section.
			if(HelpFilePath != string.Empty)
			{
				helpProvider.HelpNamespace = RegHelper.GetHelpFilePath();
				helpProvider.SetHelpKeyword(grpContainer, "1200");
				helpProvider.SetHelpNavigator(grpContainer,System.Windows.Forms.HelpNavigator.Index);
				helpProvider.SetShowHelp(grpContainer,true);
				helpProvider.SetShowHelp(this,true);
			}
		}
		#endregion

		#region Properties
		public Bellatec.ServiceReport.BusinessLayer.AdditionalOpportunities AdditionalOpportunities
		{
			get{return mAdditionalOpportunities;}
			// Bindings are cleared before new ones are added, because adding a second binding to
			// the same control property throws. Assigning null simply unbinds.
			set
			{
				mAdditionalOpportunities = value;
				ClearDataBinding();
				if(mAdditionalOpportunities != null)
				{
					SetDataBinding();
				}
			}
		}

		protected override UserInterface UserInterfaceModule
		{
			get
			{
				return UserInterface.AdditionalOpportunities;
			}
		}		

		public Bellatec.ServiceReport.BusinessLayer.Language CurrentLanguage
		{

			get
			{
				return mCurrentLanguage;
			}

			set
			{
				// SetLabelNames reads text through LanguageManager rather than from value, so
				// LanguageManager must already be on the new language for the labels to change.
				if (!mCurrentLanguage.Equals(value))
				{
					mCurrentLanguage = value;
					SetLabelNames();
				}
			}
		}		
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblAdditionalService = new System.Windows.Forms.Label();
			this.lblRequestAdditionalService = new System.Windows.Forms.Label();
			this.lblPSSR = new System.Windows.Forms.Label();
			this.lblComments = new System.Windows.Forms.Label();
			this.cmbAdditionalRequest = new System.Windows.Forms.ComboBox();
			this.cmbRequestAdditionalService = new System.Windows.Forms.ComboBox();
			this.cmbRequestPSSR = new System.Windows.Forms.ComboBox();
			this.txtComments = new Bellatec.ServiceReport.UserControls.FrmCustomMultiLineTB();
			this.grpContainer.SuspendLayout();
			// 
			// grpContainer
			// 
			this.grpContainer.Controls.Add(this.txtComments);
			this.grpContainer.Controls.Add(this.cmbRequestPSSR);
			this.grpContainer.Controls.Add(this.cmbRequestAdditionalService);
			this.grpContainer.Controls.Add(this.cmbAdditionalRequest);
			this.grpContainer.Controls.Add(this.lblComments);
			this.grpContainer.Controls.Add(this.lblPSSR);
			this.grpContainer.Controls.Add(this.lblRequestAdditionalService);
			this.grpContainer.Controls.Add(this.lblAdditionalService);
			this.grpContainer.Name = "grpContainer";
			this.grpContainer.Size = new System.Drawing.Size(885, 256);
			// 
			// lblSectionTitle
			// 
			this.lblSectionTitle.Name = "lblSectionTitle";
			this.lblSectionTitle.Text = "      Additional Opportunities";
			// 
			// lblAdditionalService
			// 
			this.lblAdditionalService.Location = new System.Drawing.Point(14, 25);
			this.lblAdditionalService.Name = "lblAdditionalService";
			this.lblAdditionalService.Size = new System.Drawing.Size(486, 14);
			this.lblAdditionalService.TabIndex = 0;
			this.lblAdditionalService.Text = "Is there additional service to be done?";
			this.lblAdditionalService.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblRequestAdditionalService
			// 
			this.lblRequestAdditionalService.Location = new System.Drawing.Point(14, 63);
			this.lblRequestAdditionalService.Name = "lblRequestAdditionalService";
			this.lblRequestAdditionalService.Size = new System.Drawing.Size(486, 14);
			this.lblRequestAdditionalService.TabIndex = 1;
			this.lblRequestAdditionalService.Text = "Did the customer request a quote for additinal service?";
			this.lblRequestAdditionalService.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblPSSR
			// 
			this.lblPSSR.Location = new System.Drawing.Point(14, 100);
			this.lblPSSR.Name = "lblPSSR";
			this.lblPSSR.Size = new System.Drawing.Size(486, 14);
			this.lblPSSR.TabIndex = 2;
			this.lblPSSR.Text = "Did the Customer request a PSSR to contact him?";
			this.lblPSSR.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblComments
			// 
			this.lblComments.Location = new System.Drawing.Point(24, 128);
			this.lblComments.Name = "lblComments";
			this.lblComments.Size = new System.Drawing.Size(104, 56);
			this.lblComments.TabIndex = 3;
			this.lblComments.Text = "Comments";
			this.lblComments.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// cmbAdditionalRequest
			// 
			this.cmbAdditionalRequest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbAdditionalRequest.Location = new System.Drawing.Point(508, 24);
			this.cmbAdditionalRequest.Name = "cmbAdditionalRequest";
			this.cmbAdditionalRequest.TabIndex = 4;
			// 
			// cmbRequestAdditionalService
			// 
			this.cmbRequestAdditionalService.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbRequestAdditionalService.Location = new System.Drawing.Point(508, 58);
			this.cmbRequestAdditionalService.Name = "cmbRequestAdditionalService";
			this.cmbRequestAdditionalService.TabIndex = 5;
			// 
			// cmbRequestPSSR
			// 
			this.cmbRequestPSSR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbRequestPSSR.Location = new System.Drawing.Point(508, 95);
			this.cmbRequestPSSR.Name = "cmbRequestPSSR";
			this.cmbRequestPSSR.TabIndex = 6;
			// 
			// txtComments
			// 
			this.txtComments.AcceptsReturn = true;
			this.txtComments.Location = new System.Drawing.Point(136, 128);
			this.txtComments.Multiline = true;
			this.txtComments.Name = "txtComments";
			this.txtComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtComments.Size = new System.Drawing.Size(494, 120);
			this.txtComments.TabIndex = 7;
			this.txtComments.Text = "";
			// 
			// AdditionalOppurtunitiesUC
			// 
			this.Name = "AdditionalOppurtunitiesUC";
			this.Size = new System.Drawing.Size(885, 288);
			this.Load += new System.EventHandler(this.AdditionalOppurtunitiesUC_Load);
			this.grpContainer.ResumeLayout(false);

		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Takes care of data binding with the controls on this user control.
		/// </summary>
		private void SetDataBinding()
		{
			// SelectedValue is bound, so a column value must equal one of the Value strings in
			// CreateYesNoList ("Yes", "No", "No Answer") for the combo to show a selection.
			DataTable dtableAdditionalOppurtunity = mAdditionalOpportunities.AdditionalOpportunitiesTable;
			cmbAdditionalRequest.DataBindings.Add("SelectedValue",dtableAdditionalOppurtunity,"AdditionalServiceReqd");
			cmbRequestAdditionalService.DataBindings.Add("SelectedValue",dtableAdditionalOppurtunity,"CustRequestForQuote");
			cmbRequestPSSR.DataBindings.Add("SelectedValue",dtableAdditionalOppurtunity,"CustRequestPSSRToContact");
			txtComments.DataBindings.Add("Text",dtableAdditionalOppurtunity,"Comments");
		}

		/// <summary>
		/// Takes care of clearing of the binding 
		/// </summary>
		private void ClearDataBinding()
		{
			this.cmbAdditionalRequest.DataBindings.Clear();
			this.cmbRequestAdditionalService.DataBindings.Clear();
			this.cmbRequestPSSR.DataBindings.Clear();
			txtComments.DataBindings.Clear();
		}

		/// <summary>
		/// Assigns the current value in the bound controls to the underlying objects 
		/// </summary>
		public void EndEdit()
		{
			if (mAdditionalOpportunities != null && mAdditionalOpportunities.AdditionalOpportunitiesTable != null)
			{
				// EndCurrentEdit commits the value still held in the edited control into the
				// current row. Without it, text typed but not yet validated would be missing from
				// the table.
				this.BindingContext[mAdditionalOpportunities.AdditionalOpportunitiesTable].EndCurrentEdit();
			}
		}

		/// <summary>
		///  Name Value List generation
		/// </summary>
		private NameValueList CreateYesNoList()
		{
			// Display names are localized, but the stored values stay fixed, so saved data does
			// not depend on the interface language.
			NameValueList objYesNoList = new NameValueList();
			objYesNoList.Add(new NameValuePair( LanguageManager.GetCurrentLanguageLabel(LBL_YES), "Yes"));
			objYesNoList.Add(new NameValuePair( LanguageManager.GetCurrentLanguageLabel(LBL_NO),   "No"));
			objYesNoList.Add(new NameValuePair( LanguageManager.GetCurrentLanguageLabel(LBL_NO_ANSWER), "No Answer"));

			return objYesNoList;
		}

		/// <summary>
		/// Used for setting the datasource of the combos.
		/// </summary>
		private void SetComboDataSource(ComboBox cboYesNo)
		{
			cboYesNo.DataSource = CreateYesNoList();
			// These are the NameValuePair property names the combo reads for the visible text and
			// for SelectedValue.
			cboYesNo.DisplayMember = "Name";
			cboYesNo.ValueMember = "Value";
		}
		#endregion

		#region Spell Check


		/// <summary>
		/// Checks the spelling of the comments in the additional opportunities UC
		/// </summary>
		/// <param name="objAxWSpell">Spell check object</param>
		/// <returns>0 when the check has finished and (-17) if the spelling check was cancelled</returns>
		public int CheckSpelling(AxWSpell objAxWSpell)
		{
            // Stays 0 unless the user cancels; after a logged exception the method also returns 0.
            int spellStatus = 0;
            //Ensure that the changes are written out to the objects
            this.BindingContext[mAdditionalOpportunities.AdditionalOpportunitiesTable].EndCurrentEdit();

            DataTable dtCommon = mAdditionalOpportunities.AdditionalOpportunitiesTable;
            DataRow aRow;

            string temp = "";
			try
			{
                
                // An index loop is used so the corrected text can be written back through Rows[i],
                // which is the same row as aRow.
                for (int i = 0; i < dtCommon.Rows.Count; i++)
                {
                    aRow = dtCommon.Rows[i];
                    //Its not deleted
                    if (aRow.RowState != DataRowState.Deleted)
                    {
                        aRow.BeginEdit();
                        temp = aRow["Comments"].ToString();
                        // SpellCheck may change temp through the ref parameter. On cancel, rows
                        // already corrected keep their new text, and this row's Comments is left
                        // untouched.
                        if (SpellCheck.CheckSpelling(ref temp, ref objAxWSpell) == SPELL_CHECKER_CANCEL)
                        {
                            aRow.EndEdit();
                            return SPELL_CHECKER_CANCEL;
                        }
                        else
                        {
                            //Set the value back to the table
                            mAdditionalOpportunities.AdditionalOpportunitiesTable.Rows[i]["Comments"] = temp;
                           
                        }
                        aRow.EndEdit();
                    }
                }
            }
			catch(Exception exp)
			{ 
				// Exceptions are logged and not rethrown, so rows handled before the failure keep
				// their corrections.
				ExceptionWriter.WriteToDBLog((int)UserInterface.AdditionalOpportunities,(int)ExceptionLog.ServiceReportException, MethodBase.GetCurrentMethod().Name,exp.Message);
            }
            finally
            {
                //Reset the selection to the start of the text box.
                txtComments.Select(0, 0);
            }
            
            // The finally block has already run here, and it also runs on the early cancel return,
            // so the comments box caret always ends at the start.
            return spellStatus;
        }
        #endregion
    }
}
