namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines available configurable settings of CBT application.
    /// </summary>
    public enum CBTSettings
    {
        /// <summary>
        /// GlobalDataPref
        /// </summary>
        GlobalDataPref,
        /// <summary>
        /// CBTWebPath in preferences
        /// </summary>
        CBTWebPath,
        /// <summary>
        /// CBTNetworkDataUNCPath in preferences
        /// </summary>
        CBTNetworkDataUNCPath,
        /// <summary>
        /// CBTDVDAppFilesUNCPath in preferences
        /// </summary>
        CBTDVDAppFilesUNCPath,
        /// <summary>
        /// CBTNetworkAppFilesUNCPath in preferences
        /// </summary>
        CBTNetworkAppFilesUNCPath,
        /// <summary>
        /// SISNetwork Path in preferences.
        /// </summary>
        SISNetworkPath,
        /// <summary>
        /// SISWebPath in preferences
        /// </summary>
        SISWebPath,
        /// <summary>
        /// ETSNPrefix in preferences
        /// </summary>
        ETSNPrefix,
        /// <summary>
        /// ETCode in preferences
        /// </summary>
        ETCode,
        /// <summary>
        /// Keys of CBTSettings.xml (install and flash-drive locations, ET instance) and of
        /// STWSettings.xml (ET disk change), spelled as stored.
        /// </summary>
        InstalLocation,
        FlashDrive,
        FlashDriveIndex,
        ETInstalLocation,
        ETFDLocation,
        AutoChangeETSelDisk
    }

}
