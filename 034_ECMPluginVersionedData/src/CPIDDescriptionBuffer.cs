/*
 * Pairs an int PIDTag with its Description text in plain get/set fields, checking neither value.
 */
namespace ECMPlugin.VersionedData
{
	internal class CPIDDescriptionBuffer
	{
		//private members
		private int	   m_PIDTag;
		private string m_Description;

		public int PIDTag
		{
			get
			{
				return m_PIDTag;
			}
			set
			{
				m_PIDTag = value;
			}
		}
		public string Description
		{
			get
			{
				return m_Description;
			}
			set
			{
				m_Description = value;
			}
		}
	}
}
