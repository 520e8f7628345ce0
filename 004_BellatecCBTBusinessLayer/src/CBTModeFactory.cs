using Bellatec.CBT.Common;

namespace Bellatec.CBT.BusinessLayer
{
    public static class CBTModeFactory
    {
        /// <summary>
        /// Only Network gets the network manager. Disc, Web and any other mode fall back to the
        /// disc manager.
        /// </summary>
        public static CBTModeManager GetModeManager()
        {
            CBTMode cbtMode = CBTCommon.GetCurrentExecutionMode();
            if (cbtMode == CBTMode.Disc)
            {
                return new DVDManager();
            }
            else if (cbtMode == CBTMode.Network)
            {
                return new NetworkManager();
            }

            return new DVDManager();
        }
    }
}
