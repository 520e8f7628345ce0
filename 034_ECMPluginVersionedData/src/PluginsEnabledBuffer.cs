using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// This is just kept for existing users config files 11/4/2013
    /// </summary>
    public class PluginsEnabledBuffer
    {
        // Required by  RunTime Data Mapper
        private string m_PluginID;
        [DBField(true, "'{0}'")]
        public string PluginID
        {
            get { return m_PluginID; }
            set { m_PluginID = value; }
        }

        private string m_Enabled;
        [DBField(false, "'{0}'")]
        public string Enabled
        {
            get { return m_Enabled; }
            set { m_Enabled = value; }
        }
    }
}
