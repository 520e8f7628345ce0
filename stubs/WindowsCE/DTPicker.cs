// Stand-in for TimePickerControlSample.DTPicker, the Windows CE sample date/time picker control.
// Here a WinForms DateTimePicker takes the place (parent, bounds, font) of the label it is given.
using System;
using System.Windows.Forms;

namespace TimePickerControlSample
{
    public class DTPicker : DateTimePicker
    {
        /// <param name="format">TimePickerControlSample.DTPickerFormat (kept with the program): DatePicker = 0, TimePicker = 9.</param>
        public DTPicker(Control label, Enum format)
        {
            if (Convert.ToUInt32(format) == 9)
            {
                Format = DateTimePickerFormat.Time;
                ShowUpDown = true;
            }
            else
            {
                Format = DateTimePickerFormat.Short;
            }
            Bounds = label.Bounds;
            Font = label.Font;
            label.Visible = false;
            label.Parent.Controls.Add(this);
        }
    }
}
