/*
 * Holds a PGN tag and a signed 16-bit data size behind IPGNInfoV1 as plain read-write properties,
 * marked Serializable; the constructor stores both values unchecked.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable]
    public class CPGNInfoV1 : IPGNInfoV1
    {
        private UInt32 m_PGNTag;
        private Int16 m_DataSize;

        public CPGNInfoV1(UInt32 PGNTag, Int16 DataSize)
        {
            m_PGNTag = PGNTag;
            m_DataSize = DataSize;
        }

        public UInt32 PGNTag
        {
            get { return m_PGNTag; }
            set { m_PGNTag = value; }
        }

        public Int16 DataSize
        {
            get { return m_DataSize; }
            set { m_DataSize = value; }
        }
    }
}
