using Bellatec.CBT.Common;

namespace Bellatec.CBT.BusinessLayer
{
    public static class CBTModeFactory
    {
        /// <summary>
        /// Only network gets the network manager. dvd, web and any other mode fall back to the
        /// disc manager.
        /// </summary>
        public static CBTModeManager GetModeManager()
        {
            CBTMode cbtMode = CBTCommon.GetCurrentExecutionMode();
            if (cbtMode == CBTMode.dvd)
            {
                return new DVDManager();
            }
            else if (cbtMode == CBTMode.network)
            {
                return new NetworkManager();
            }

            return new DVDManager();
        }
    }
}
