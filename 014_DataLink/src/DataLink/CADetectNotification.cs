/*
 * Receives device-detection callbacks from the communication adapter server. When device setup
 * finishes, it asks the wrapped adapter to create its transport; test results are ignored.
 */
using ECMPlugin.VersionedData;

namespace DataLink
{
    public class CADetectNotification : COMMUNICATIONADAPTERSERVERLib.ICommunicationAdapterDetectNotification
    {
        private DataLink.CCommAdapterWrapper m_pCA;

        public CADetectNotification(CCommAdapterWrapper pCA)
        {
            m_pCA = pCA;
        }

        //Called when SetupDevice is complete        
        public void SetupComplete(int Result)
        {
            // Runs for every SetupComplete call; the Result value is not examined.
            m_pCA.CreateTransport();
        }


        //Called when device test is complete            
        public void TestComplete(int Success)
        {
        }
    }
}
