/*
 * Carries a diagnostic code exception: a short AftermarketID, an int CID, a byte FMI and free
 * description text, each a plain get/set pair.
 */
namespace ECMPlugin.VersionedData
{
	internal class CDiagnosticCodeExceptionsBuffer
	{
		//private members
		private short m_AftermarketID;
		private int m_CID;
		/// <summary>
		/// FMI is a byte here but an int in the diagnostic code buffers, so copying from those
		/// needs a cast, and only 0 to 255 fit.
		/// </summary>
		private byte m_FMI;
		private string m_Description;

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
		public int CID
		{
			get
			{
				return m_CID;
			}
			set
			{
				m_CID = value;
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
