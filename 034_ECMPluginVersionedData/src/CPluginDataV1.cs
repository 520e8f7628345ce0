/*
 * Holds one plugin's path, name and ID, all fixed at construction, along with a priority and a
 * loaded flag that callers may change later.
 */
using System;
using ECMPlugin.Views.Interfaces;


namespace ECMPlugin.VersionedData
{
    [Serializable()]
    public class CPluginDataV1 : IPluginDataV1
    {
        public CPluginDataV1(string PluginPath, string PluginName, Guid PluginID, int Priority)
        {
            m_PluginID = PluginID;
            m_PluginName = PluginName;
            m_PluginPath = PluginPath;
            m_Priority = Priority;
            // A new instance always starts as not loaded; only the IsLoaded setter changes that.
            m_Loaded = false;
        }

        #region IPluginData Members

        public bool IsLoaded
        {
            get
            {
                return m_Loaded;
            }
            set
            {
                m_Loaded = value;
            }
        }

        /// <summary>
        /// PluginID, PluginPath and PluginName have no setters, so they keep their constructor
        /// values for the object's lifetime.
        /// </summary>
        public Guid PluginID
        {
            get
            {
                return m_PluginID;
            }
        }

        public string PluginPath
        {
            get
            {
                return m_PluginPath;
            }
        }
        
        public string PluginName
        {
            get
            {
                return m_PluginName;
            }
        }
        
        /// <summary>
        /// No range is enforced here or in the constructor, so any int, negative included, is
        /// stored as given.
        /// </summary>
        public int Priority
        {
            get
            {
                return m_Priority;
            }
            set
            {
                m_Priority = value;
            }
        }

        #endregion

        #region Member Data
        private Guid m_PluginID;
        private string m_PluginName;
        private string m_PluginPath;
        private bool m_Loaded;
        private int m_Priority;
        #endregion
    }
}
