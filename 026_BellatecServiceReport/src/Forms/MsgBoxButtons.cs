namespace Bellatec.ServiceReport.Forms
{
	/// <summary>
	/// The buttons MsgBox shows.
	/// </summary>
	public enum MsgBoxButtons
	{
		OK,
		YesNo
	}
}
