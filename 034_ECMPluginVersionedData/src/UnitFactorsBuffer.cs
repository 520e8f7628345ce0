/*
 * Holds a unit index alongside two doubles, a multiplication factor and a unit offset; each
 * property only reads or writes its field, and all three default to zero.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    public class UnitFactorsBuffer
    {     
        // Required by  RunTime Data Mapper
        private int m_UnitIndex;
        public int UnitIndex
        {
            get { return m_UnitIndex; }
            set { m_UnitIndex = value; }
        }

        private double m_MultiplicationFactor;
        public double MultiplicationFactor
        {
            get { return m_MultiplicationFactor; }
            set { m_MultiplicationFactor = value; }
        }

        private double m_UnitOffset;
        public double UnitOffset
        {
            get { return m_UnitOffset; }
            set { m_UnitOffset = value; }
        }
    }
}
