using System;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Grid column whose cells are CalendarCell; the template setter rejects other cell types.
	/// </summary>
	public class CalendarColumn : DataGridViewColumn 
	{
		public CalendarColumn():base(new CalendarCell())
		{}

		public override DataGridViewCell CellTemplate 
		{
			get 
			{
				return base.CellTemplate;
			}
			set
			{
				//Ensure that user sets the Cell Template with a Calendar cell
				if (value != null && !value.GetType().IsAssignableFrom(typeof(CalendarCell)))
				{
					throw new InvalidCastException("Must be a CalendarCell");
				}
					
				base.CellTemplate = value;
			}
		}
	}
}
