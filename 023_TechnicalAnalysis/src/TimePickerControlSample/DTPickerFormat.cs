/*
 * Formats for a date/time picker, stored as unsigned integers.
 */
namespace TimePickerControlSample
{
	public enum DTPickerFormat : uint
	{
		DatePicker = 0,
		TimePicker = 9,
	}
}
