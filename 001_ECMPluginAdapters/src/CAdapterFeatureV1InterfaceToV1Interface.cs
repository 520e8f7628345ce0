/*
 * Wraps an IFeatureV1 object and passes reads and writes of FeatureTag and FeatureID straight
 * through to it. The constructor unwraps an adapter of this same class first, which stops adapters
 * from nesting.
 */
using ECMPlugin.Views.Interfaces;
using System;
namespace ECMPlugin.Adapters {
    [Serializable]
    [Adapter]
    public class CAdapterFeatureV1InterfaceToV1Interface : IFeatureV1 {
        private IFeatureV1 m_Feature;
       
        public CAdapterFeatureV1InterfaceToV1Interface(IFeatureV1 Feature) {
            m_Feature = ConvertAdapterViewToSourceView(Feature);
        }
        
        /// <summary>
        /// Gets or sets the FeatureTag.
        /// </summary>
        public string FeatureTag {
            get {
                return m_Feature.FeatureTag;
            }
            set {
                m_Feature.FeatureTag = value;
            }
        }
        
        /// <summary>
        /// Gets or sets the FeatureID.
        /// </summary>
        public short FeatureID {
            get {
                return m_Feature.FeatureID;
            }
            set {
                m_Feature.FeatureID = value;
            }
        }
        
        internal static IFeatureV1 ConvertAdapterViewToSourceView(IFeatureV1 Feature) {
            // For example, adapter B built from adapter A, which wraps source S, stores S rather
            // than A. Any other value, including null, is returned unchanged.
            CAdapterFeatureV1InterfaceToV1Interface Result = Feature as CAdapterFeatureV1InterfaceToV1Interface;
            IFeatureV1 FeatureResult = Feature;
            if ((Result != null)) {
                FeatureResult = Result.m_Feature;
            }
            return FeatureResult;
        }
    }
}
