/*
 * Holds a PIDTag and a PGNTag, both ints matching the PID and PGN buffers, with three short bit
 * and segment fields and an int ParameterNumber, all as plain get/set pairs.
 */
namespace ECMPlugin.VersionedData
{
	internal class CParameterInfoBuffer
	{
		//private members
		private int	 m_PIDTag;
		private int	 m_PGNTag;
		/// <summary>
		/// The setters keep any short, so a negative start bit or a length of 0 is stored
		/// unchanged. Nothing checks start plus length against CPGNInfoBuffer.DataSize.
		/// </summary>
		private short m_DataStartBit;
		private short m_DataBitLength;
		private short m_SegmentNumber;
		private int	  m_ParameterNumber;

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
		public short DataStartBit
		{
			get
			{
				return m_DataStartBit;
			}
			set
			{
				m_DataStartBit = value;
			}
		}
		public short DataBitLength
		{
			get
			{
				return m_DataBitLength;
			}
			set
			{
				m_DataBitLength = value;
			}
		}
		public short SegmentNumber
		{
			get
			{
				return m_SegmentNumber;
			}
			set
			{
				m_SegmentNumber = value;
			}
		}
		public int ParameterNumber
		{
			get
			{
				return m_ParameterNumber;
			}
			set
			{
				m_ParameterNumber = value;
			}
		}
	}
}
