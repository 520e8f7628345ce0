/*
 * Holds the layout of one parameter as a serializable value for IParameterInfoV1: two unsigned
 * tags, a start bit and bit length, a segment number and a parameter number. The constructor
 * stores each argument unchanged, and every property reads and writes its own field. The object
 * does no validation and keeps no derived state.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
	/// <summary>
	/// Summary description for CParameterInfoV1.
	/// </summary>
	[Serializable()]
	public class CParameterInfoV1 : IParameterInfoV1
	{
        private uint m_PIDTag;
        private uint m_PGNTag;
        private short m_DataStartBit;
        private short m_DataBitLength;
        private short m_SegmentNumber;
        private int   m_ParameterNumber;

		/// <summary>
		/// No check ties DataStartBit to DataBitLength, so negative or overlapping values are kept
		/// exactly as passed.
		/// </summary>
		public CParameterInfoV1(uint PIDTag, uint PGNTag, short DataStartBit, short DataBitLength,
                                short SegmentNumber, int ParameterNumber)
		{
            m_PIDTag         = PIDTag;
            m_PGNTag         = PGNTag;
            m_DataStartBit   = DataStartBit;
            m_DataBitLength  = DataBitLength;
            m_SegmentNumber  = SegmentNumber;
            m_ParameterNumber = ParameterNumber;
		}

        public uint PIDTag
        {
            get{ return m_PIDTag;}
            set{ m_PIDTag = value;}
        }

        public uint PGNTag
        {
            get{ return m_PGNTag;}
            set{ m_PGNTag = value;}
        }

        public short DataStartBit
        {
            get{ return m_DataStartBit;}
            set{ m_DataStartBit = value;}
        }

        public short DataBitLength
        {
            get{ return m_DataBitLength;}
            set{ m_DataBitLength = value;}
        }

        public short SegmentNumber
        {
            get{ return m_SegmentNumber;}
            set{ m_SegmentNumber = value;}
        }

        public int ParameterNumber
        {
            get{ return m_ParameterNumber;}
            set{ m_ParameterNumber = value;}
        }
    }
}
