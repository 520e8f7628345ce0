/*
 * Holds one plugin record: its ID, name, description, path, priority and a Required value, all as
 * plain get/set properties. Required is kept as a string rather than a bool. Nothing here parses
 * or checks any value, so unset strings stay null and Priority stays 0.
 */
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    public class PluginsBuffer
    {     
        // Required by  RunTime Data Mapper
        private string m_PluginID;
        public string PluginID
        {
            get { return m_PluginID; }
            set { m_PluginID = value; }
        }

        private string m_PluginName;
        public string PluginName
        {
            get { return m_PluginName; }
            set { m_PluginName = value; }
        }

        private string m_PluginDescription;
        public string PluginDescription
        {
            get { return m_PluginDescription; }
            set { m_PluginDescription = value; }
        }

        private string m_PluginPath;
        public string PluginPath
        {
            get { return m_PluginPath; }
            set { m_PluginPath = value; }
        }

        private int m_Priority;
        public int Priority
        {
            get { return m_Priority; }
            set { m_Priority = value; }
        }


        private string m_Required;
        public string Required
        {
            get { return m_Required; }
            set { m_Required = value; }
        }
    }
}
