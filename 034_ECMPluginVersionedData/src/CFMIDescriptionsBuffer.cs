/*
 * Pairs an AftermarketID and a byte FMI with the FMI's description text in plain fields. FMI has
 * the same byte type as CDiagnosticCodeExceptionsBuffer.FMI, so the two compare directly.
 */
namespace ECMPlugin.VersionedData
{
	internal class CFMIDescriptionsBuffer
	{
		//private members
		private short m_AftermarketID;
		private byte m_FMI;
		private string m_FMIDescription;

		public short AftermarketID
		{
			get
			{
				return m_AftermarketID;
			}
			set
			{
				m_AftermarketID = value;
			}
		}
		public byte FMI
		{
			get
			{
				return m_FMI;
			}
			set
			{
				m_FMI = value;
			}
		}
		public string FMIDescription
		{
			get
			{
				return m_FMIDescription;
			}
			set
			{
				m_FMIDescription = value;
			}
		}
	}
}
