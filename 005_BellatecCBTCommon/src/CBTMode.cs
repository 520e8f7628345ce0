namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines the data source preference for CBT application's
    /// settings such as DVD/Network. 
    /// </summary>
    public enum CBTMode
    {
        /// <summary>
        /// Zero default before startup chooses a mode; GetCurrentExecutionMode maps it to dvd.
        /// </summary>
        none = 0,
        /// <summary>
        /// Defines data source mode as DVD.
        /// </summary>
        dvd = 1,
        /// <summary>
        /// Defines data source mode as network.
        /// </summary>
        network = 2,
        /// <summary>
        /// Defines data source mode as web.
        /// </summary>
        web = 3,
        /// <summary>
        /// Default data source written to a new STWSettings.xml; read back, it runs as dvd.
        /// </summary>
        External = 4,
    }

}
