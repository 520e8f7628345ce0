/*
 * Builds a small fixed-size modal dialog in code, with one box for a name and one for a
 * description, and reads both boxes back once it closes. Callers use only the static Show methods.
 * Show constructs the dialog, shows it modally, copies the two texts and the OK flag into an
 * InputBoxResult, and disposes the form.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.Forms
{
	/// <summary>What the user entered in an InputBox: OK or not, the name and its description.</summary>
	public class InputBoxResult
	{
		/// <summary>
		/// True only when the dialog closed through the OK button or the Enter key. Text and Desc
		/// are filled in either way, so callers must check this first.
		/// </summary>
		public bool OK;
		public string Text;
		public string Desc;
	}

	/// <summary>
	/// Asks for a name and an optional description (segment and operation names).
	/// </summary>
	public class InputBox : Form
	{
		private readonly Label lblPrompt = new Label();
		private readonly TextBox txtInput = new TextBox();
		private readonly Label lblDesc = new Label();
		private readonly TextBox txtDesc = new TextBox();
		private readonly Button btnOK = new Button();
		private readonly Button btnCancel = new Button();

		private InputBox(string prompt, string title, string defaultText, string defaultDesc, CancelEventHandler validator)
		{
			this.Text = title;
			this.Name = "InputBox";
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.StartPosition = FormStartPosition.CenterParent;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			this.ShowInTaskbar = false;
			this.ClientSize = new Size(360, 150);
			lblPrompt.SetBounds(10, 10, 340, 18);
			lblPrompt.Text = prompt;
			txtInput.SetBounds(10, 30, 340, 20);
			txtInput.Name = "txtInput";
			txtInput.Text = defaultText;
			lblDesc.SetBounds(10, 56, 340, 18);
			lblDesc.Text = "Description";
			txtDesc.SetBounds(10, 76, 340, 20);
			txtDesc.Name = "txtDesc";
			txtDesc.Text = defaultDesc;
			btnOK.SetBounds(194, 112, 75, 24);
			btnOK.Text = "OK";
			btnOK.DialogResult = DialogResult.OK;
			btnCancel.SetBounds(275, 112, 75, 24);
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			// The caller's handler runs when focus leaves the name box; setting e.Cancel there
			// keeps focus in the box.
			if (validator != null)
			{
				txtInput.Validating += validator;
			}
			this.Controls.AddRange(new Control[] { lblPrompt, txtInput, lblDesc, txtDesc, btnOK, btnCancel });
			this.AcceptButton = btnOK;
			this.CancelButton = btnCancel;
		}

		public static InputBoxResult Show(string prompt, string title, string defaultText)
		{
			// This short form starts with an empty description and no name check.
			return Show(prompt, title, defaultText, String.Empty, null);
		}

		public static InputBoxResult Show(string prompt, string title, string defaultText, string defaultDesc, CancelEventHandler validator)
		{
			using (InputBox box = new InputBox(prompt, title, defaultText, defaultDesc, validator))
			{
				InputBoxResult result = new InputBoxResult();
				// ShowDialog only hides the form, so its text boxes can still be read here; the
				// using block disposes the form afterwards.
				result.OK = box.ShowDialog() == DialogResult.OK;
				result.Text = box.txtInput.Text;
				result.Desc = box.txtDesc.Text;
				return result;
			}
		}
	}
}
