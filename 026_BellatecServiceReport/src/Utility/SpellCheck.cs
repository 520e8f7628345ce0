using System;
using System.Windows.Forms;
using AxWSPELLLib;

namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Runs the spelling dialog over report text and reports the outcome as 1 (changed), 0 (nothing
	/// done or error) or -17 (cancelled).
	/// </summary>
	public class SpellCheck
	{
		private const int SPELLING_CANCELLED = -17;

		public SpellCheck()
		{
		}
		/// <summary>
		/// Returns
		/// 1 if any spelling changes made
		/// 0 if no changes made
		/// -17 if user cancelled the SpellingForm dialog
		/// </summary>
		public static int CheckSpelling(ref string strText, ref AxWSPELLLib.AxWSpell objAxWSpell)
		{
			// Any exception, including a null strText, is logged and reported as 0, so an error
			// looks like "no changes".
			try
			{
				//if there is no text to check then return
				if(strText.Trim().Length == 0)
				{
					return 0;
				}

				Forms.SpellingDialogForm theSpellingDialogForm = new Bellatec.ServiceReport.Forms.SpellingDialogForm(ref objAxWSpell);
				// Start returning false means the dialog is not shown and the text is left as it
				// was.
				if(theSpellingDialogForm.Start(ref strText))
				{
					theSpellingDialogForm.ShowDialog();
					if(theSpellingDialogForm.bCancel)
					{
						return SPELLING_CANCELLED;
					}
					else
					{
						// The corrected text is taken from the dialog's phrase control, not from
						// strText passed to Start.
						strText = theSpellingDialogForm.CheckPhrase.Text;
						return 1;
					}
				}
				else
				{
					return 0;
				}
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog(ExceptionCategories.REPORT_UTILITY_EXE,ExceptionTypes.RPT_CONFIG_RegHelper,System.Reflection.MethodBase.GetCurrentMethod().Name, err.Message);
				return 0;
			}
		}
		/// <summary>
		/// Unlike the ref overload this one catches nothing, and cancel is decided by DialogResult
		/// instead of the form's bCancel flag. The box receives the corrected text from the dialog's
		/// phrase control.
		/// </summary>
		public static int CheckSpelling(TextBox theTextBox, AxWSPELLLib.AxWSpell objAxWSpell)
		{
			//if there is no text to check then return
			if(theTextBox.Text.Trim().Length == 0)
			{
				return 0;
			}
			
			Forms.SpellingDialogForm theSpellingDialogForm = new Bellatec.ServiceReport.Forms.SpellingDialogForm(ref objAxWSpell);

			string strText = "";
			strText = theTextBox.Text;
			if (theSpellingDialogForm.Start(ref strText))
			{
				if (theSpellingDialogForm.ShowDialog() == DialogResult.Cancel)
				{
					return SPELLING_CANCELLED;
				}
				else
				{
					theTextBox.Text = theSpellingDialogForm.CheckPhrase.Text;
					return 1;
				}
			}
			else
			{
				return 0;
			}

		}
	}	
}
