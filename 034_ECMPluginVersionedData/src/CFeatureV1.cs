using System;
using System.Linq;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// This is a plain serialisable pair of feature tag and ID. Both properties are settable after
    /// construction.
    /// </summary>
    [Serializable()]
    public class CFeatureV1 : IFeatureV1
    {
        #region Member Variables

        /// <summary>
        /// This member stores the feature tag
        /// </summary>
        private string m_FeatureTag;

        /// <summary>
        /// This member stores the featureID
        /// </summary>
        private Int16 m_FeatureID;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="FeatureTag">The tag for the feature.  From here, the full mapping may be performed.</param>
        /// <param name="FeatureID">The feature ID table from here may also be derived via a different mapping.</param>
        public CFeatureV1(string FeatureTag, Int16 FeatureID)
        {
            m_FeatureTag = FeatureTag;
            m_FeatureID = FeatureID;
        }

        #endregion

        #region IFeatureV1 Members

        public string FeatureTag
        {
            get { return m_FeatureTag; }
            set { m_FeatureTag = value; }
        }

        /// <summary>
        /// The property is declared as short, the same type as Int16, so it matches the field and
        /// the constructor parameter.
        /// </summary>
        public short FeatureID
        {
            get { return m_FeatureID; }
            set { m_FeatureID = value; }
        }

        #endregion
    }
}
