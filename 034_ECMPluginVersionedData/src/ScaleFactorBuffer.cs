/*
 * Pairs a scale index with a multiplication factor; both are plain get/set values with no range
 * checks, defaulting to 0 and 0.0.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    public class ScaleFactorBuffer
    {     
        // Required by  RunTime Data Mapper
        private int m_ScaleIndex;
        public int ScaleIndex
        {
            get { return m_ScaleIndex; }
            set { m_ScaleIndex = value; }
        }

        private double m_MultiplicationFactor;
        public double MultiplicationFactor
        {
            get { return m_MultiplicationFactor; }
            set { m_MultiplicationFactor = value; }
        }
    }
}
