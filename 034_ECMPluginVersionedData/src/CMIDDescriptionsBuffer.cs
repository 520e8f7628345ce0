/*
 * Pairs a short MID with its description text in plain get/set fields, checking neither.
 */
namespace ECMPlugin.VersionedData
{
	internal class CMIDDescriptionsBuffer
	{
		//private members
		private short m_MID;
		private string m_MIDDescription;

		public short MID
		{
			get
			{
				return m_MID;
			}
			set
			{
				m_MID = value;
			}
		}
		public string MIDDescription
		{
			get
			{
				return m_MIDDescription;
			}
			set
			{
				m_MIDDescription = value;
			}
		}
	}
}
