/*
 * Holds a PGNTag and a short DataSize. PGNTag is an int, as in CParameterInfoBuffer, so the two
 * compare directly.
 */
namespace ECMPlugin.VersionedData
{
	internal class CPGNInfoBuffer
	{
		//private members
		private int	 m_PGNTag;
		private short m_DataSize;

		public int PGNTag
		{
			get
			{
				return m_PGNTag;
			}
			set
			{
				m_PGNTag = value;
			}
		}
		public short DataSize
		{
			get
			{
				return m_DataSize;
			}
			set
			{
				m_DataSize = value;
			}
		}
	}
}
