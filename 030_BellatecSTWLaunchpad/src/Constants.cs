/*
 * Holds shared fixed strings and integers: settings file and folder names, preference keys, an
 * ordered list of category XML files, resource and caption names, URL schemes and default web
 * addresses, and pixel sizes for the main window and its buttons.
 */
namespace Bellatec.STWLaunchpad
{
    #region References


    #endregion

    /// <summary>
    /// This class has all constant variables
    /// </summary>
    internal class Constants
    {
        #region Constants

        public const string STWSettingsFileName = "STWSettings.xml";
        public const string BellatecFolder = "bellatec";
        public const string STWFolder = "STW";
        /// <summary>
        /// Begins and ends with a backslash, so it fits between a base folder and a file name with
        /// no extra separator.
        /// </summary>
        public const string AllUserProfilePath = @"\Bellatec\STW\";
        public const string Yes = "yes";
        public const string Cancel = "Cancel";
        public const string Null = "";
        public const string OpenCurlyBraces = "{{";
        public const string CloseCurlyBraces = "}}";
        public const string URL = "url";
        public const string LaunchpadExPolicyName = "LaunchpadPolicy";
        public const string Comma = ",";
        public const string Value = "value";
        public const string Key = "key";
        public const string Parameters = "parameters";
        public const string SearchPattern = "*.xml";
        public const string GlobalDataPref = "GlobalDataPref";
        public const string CBTWebPath = "CBTWebPath";
        public const string SISWebPath = "SISWebPath";
        public const string SISNetworkPath = "SISNetworkPath";
        public const string ApplicationOrder = "ApplicationOrder";
        public const string WEB = "web";
        public const string DVD = "dvd";
        public const string NETWORK = "network";
        /// <summary>
        /// Splitting on '|' yields eleven names in a set order: cat03 through cat06 come before
        /// cat01 and cat02.
        /// </summary>
        public const string APPXMLORDER = "cat03.xml|cat04.xml|cat05.xml|cat06.xml|cat01.xml|cat02.xml|cat07.xml|cat08.xml|cat09.xml|cat10.xml|cat11.xml";
        public const string BaseName = "Bellatec.STWLaunchpad.Resources.STWLaunchpad";
        public const string Caption = "STW";
        public const string DTSTWSettings = "Setting";
        public const string DSSTWSettings = "STWSettings";
        public const string CBTWeb = "https://cbt.example";
        public const string SISWeb = "https://sis.example";
        /// <summary>
        /// Scheme names only, without "://".
        /// </summary>
        public const string Http = "http";
        public const string Https = "https";
        public const int ApplicationButtonWidth = 45;
        public const int ApplicationButtonHeight = 41;
        public const int ApplicationButtonPositionX = 14;
        public const int ApplicationButtonPositionY = 0;
        /// <summary>
        /// Exceeds the button height of 41 by 3, so buttons placed this far apart vertically leave
        /// a 3-pixel gap.
        /// </summary>
        public const int ApplicationButtonOffsetY = 44;
        /// <summary>
        /// A button at X 14 with width 45 ends at 59, inside this width.
        /// </summary>
        public const int MainWindowWidth = 76;
        public const int MainWindowInitialHeight = 185;

        #endregion
    }
}
