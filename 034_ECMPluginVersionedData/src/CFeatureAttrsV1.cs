/*
 * Holds four feature attributes, set together by the constructor and each readable and writable
 * through a plain property.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Every field is a string or a primitive, so runtime serialization of an instance needs no
    /// extra handling.
    /// </summary>
    [Serializable()]
    public class CFeatureAttrsV1 : IFeatureAttrsV1
    {
        #region Member Variables

        private string m_FeatureTag;
        /// <summary>
        /// Unsigned 16-bit, so the range is 0 to 65535, unlike the signed FeatureID kept by
        /// CFeatureV1.
        /// </summary>
        private UInt16 m_FeatureID;
        private Int16 m_CalDiagID;
        private Int16 m_NumCalSteps;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public CFeatureAttrsV1(string FeatureTag, UInt16 FeatureID, Int16 CalDiagID, Int16 NumCalSteps)
        {
            // Values are stored as given, with no checks, so a null tag or a negative step count
            // passes through unchanged.
            m_FeatureTag = FeatureTag;
            m_FeatureID = FeatureID;
            m_CalDiagID = CalDiagID;
            m_NumCalSteps = NumCalSteps;
        }

        #endregion

        #region IFeatureAttrsV1 Members

        public string FeatureTag
        {
            get { return m_FeatureTag; }
            set { m_FeatureTag = value; }
        }

        public UInt16 FeatureID
        {
            get { return m_FeatureID; }
            set { m_FeatureID = value; }
        }

        public Int16 CalDiagID
        {
            get { return m_CalDiagID; }
            set { m_CalDiagID = value; }
        }

        public Int16 NumCalSteps
        {
            get { return m_NumCalSteps; }
            set { m_NumCalSteps = value; }
        }

        #endregion
    }
}
