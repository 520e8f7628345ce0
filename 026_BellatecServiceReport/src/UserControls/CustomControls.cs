using System;
using System.Drawing;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Button of the report sections. A section title shows its expand/collapse image by index;
	/// while its image list holds no images, blank placeholders stand in for the two icons.
	/// </summary>
	public class FrmCustomButton : Button
	{
		protected override void OnPaint(PaintEventArgs pevent)
		{
			if (this.ImageList != null && this.ImageList.Images.Count == 0)
			{
				this.ImageList.Images.Add(new Bitmap(16, 16));
				this.ImageList.Images.Add(new Bitmap(16, 16));
			}
			base.OnPaint(pevent);
		}
	}

	/// <summary>Single-line text box of the report sections.</summary>
	public class FrmTextBoxCustom : TextBox
	{
	}

	/// <summary>Multi-line text box of the report sections.</summary>
	public class FrmCustomMultiLineTB : TextBox
	{
		public FrmCustomMultiLineTB()
		{
			this.Multiline = true;
			this.ScrollBars = ScrollBars.Vertical;
			this.AcceptsReturn = true;
		}
	}

	/// <summary>
	/// Grid of the report sections. Rows are added only through the section's New and Copy
	/// buttons, so the grid has no append row of its own.
	/// </summary>
	public class DataGridViewCustom : DataGridView
	{
		public DataGridViewCustom()
		{
			this.AllowUserToAddRows = false;
		}
	}

	/// <summary>Grid cell that edits its date with a date picker (the cell of CalendarColumn).</summary>
	public class CalendarCell : DataGridViewTextBoxCell
	{
		public CalendarCell()
		{
			this.Style.Format = "d";
		}

		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			DateTimePicker ctl = (DateTimePicker)DataGridView.EditingControl;
			object value = this.Value;
			ctl.Value = (value is DateTime) ? (DateTime)value : DateTime.Now;
		}

		public override Type EditType
		{
			get { return typeof(CalendarEditingControl); }
		}

		public override Type ValueType
		{
			get { return typeof(DateTime); }
		}

		public override object DefaultNewRowValue
		{
			get { return DateTime.Now; }
		}
	}

	/// <summary>Grid column whose cells edit a time of day.</summary>
	public class TimeColumn : DataGridViewColumn
	{
		public TimeColumn() : base(new TimeCell())
		{
		}
	}

	/// <summary>Grid cell that edits its time with a time picker.</summary>
	public class TimeCell : CalendarCell
	{
		public TimeCell()
		{
			this.Style.Format = "t";
		}

		public override Type EditType
		{
			get { return typeof(TimeEditingControl); }
		}
	}

	/// <summary>Date picker hosted in a grid cell.</summary>
	public class CalendarEditingControl : DateTimePicker, IDataGridViewEditingControl
	{
		private DataGridView dataGridView;
		private bool valueChanged;
		private int rowIndex;

		public CalendarEditingControl()
		{
			this.Format = DateTimePickerFormat.Short;
		}

		public object EditingControlFormattedValue
		{
			get { return this.Value.ToString(this.Format == DateTimePickerFormat.Time ? "t" : "d"); }
			set
			{
				if (value is string) this.Value = DateTime.Parse((string)value);
			}
		}

		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return EditingControlFormattedValue;
		}

		public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
		{
			this.Font = dataGridViewCellStyle.Font;
			this.CalendarForeColor = dataGridViewCellStyle.ForeColor;
			this.CalendarMonthBackground = dataGridViewCellStyle.BackColor;
		}

		public int EditingControlRowIndex
		{
			get { return rowIndex; }
			set { rowIndex = value; }
		}

		public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
		{
			switch (key & Keys.KeyCode)
			{
				case Keys.Left: case Keys.Up: case Keys.Down: case Keys.Right:
				case Keys.Home: case Keys.End: case Keys.PageDown: case Keys.PageUp:
					return true;
				default:
					return !dataGridViewWantsInputKey;
			}
		}

		public void PrepareEditingControlForEdit(bool selectAll)
		{
		}

		public bool RepositionEditingControlOnValueChange
		{
			get { return false; }
		}

		public DataGridView EditingControlDataGridView
		{
			get { return dataGridView; }
			set { dataGridView = value; }
		}

		public bool EditingControlValueChanged
		{
			get { return valueChanged; }
			set { valueChanged = value; }
		}

		public Cursor EditingPanelCursor
		{
			get { return base.Cursor; }
		}

		protected override void OnValueChanged(EventArgs eventargs)
		{
			valueChanged = true;
			if (dataGridView != null) dataGridView.NotifyCurrentCellDirty(true);
			base.OnValueChanged(eventargs);
		}
	}

	/// <summary>Time picker hosted in a grid cell.</summary>
	public class TimeEditingControl : CalendarEditingControl
	{
		public TimeEditingControl()
		{
			this.Format = DateTimePickerFormat.Time;
			this.ShowUpDown = true;
		}
	}
}
