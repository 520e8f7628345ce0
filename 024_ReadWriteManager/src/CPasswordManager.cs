/*
 * Runs a one-shot state that finishes a password login. It waits for a write request to the
 * second-password PID and stores those bytes. It then compares them, together with the first
 * password given by the constructor, against fixed level-1 bytes, customer passwords read from the
 * database and factory bytes. The first matching pair sets the security level through the base
 * class, and the state then ends. Start must run before any message is processed, because it fills
 * every comparison list except the two passwords.
 */
using Common.States;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Common.Static.Managers;
using System.Collections.Generic;
using UnversionedData.Functions;

namespace ReadWriteManager
{
    /// <summary>
    /// Holds the password pair and the comparison lists; Start rebuilds the comparison lists each
    /// time it runs.
    /// </summary>
    class CPasswordManager : ReadWriteBase
    {
        #region Members

        /// <summary>
        /// Selects the only write requests this state accepts; the two customer PIDs are read once
        /// in Start.
        /// </summary>
        private ulong m_PIDPassword2;
        private ulong m_PIDCustomerPassword1, m_PIDCustomerPassword2;
        /// <summary>
        /// m_Password1 is the caller's list reference, not a copy. m_Password2 comes from the
        /// accepted write or from the Password2 setter.
        /// </summary>
        private List<byte> m_Password1, m_Password2;
        private List<byte> m_Level1Pass, m_Level1Pass2;
        private List<byte> m_CustomerPassword1, m_CustomerPassword2;
        /// <summary>
        /// These stay empty unless the security mode is Level2_and_3 when Start runs.
        /// </summary>
        private List<byte> m_FactoryPassword1, m_FactoryPassword2;
        private readonly byte[] m_Level1Password1 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'1', (byte)'A' };
        private readonly byte[] m_Level1Password2 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'1', (byte)'B' };
        private readonly byte[] m_TrainerCustomerPassword1 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'1', (byte)'A' };
        private readonly byte[] m_TrainerCustomerPassword2 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'1', (byte)'B' };
        private readonly byte[] m_TrainerFactoryPassword1 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'3', (byte)'A' };
        private readonly byte[] m_TrainerFactoryPassword2 = new byte[] { (byte)'P', (byte)'L', (byte)'A', (byte)'C', (byte)'E', (byte)'H', (byte)'3', (byte)'B' };
        /// <summary>
        /// Eight space bytes. In the fallback branch of DetermineSecurityLevel, a password equal to
        /// this does not count as a real entry.
        /// </summary>
        private readonly byte[] m_BlankPasswords = new byte[] { (byte)' ', (byte)' ', (byte)' ', (byte)' ', (byte)' ', (byte)' ', (byte)' ', (byte)' ' };
        #endregion

        #region Constructors

        public CPasswordManager(IStateManager StateManager,
            List<byte> Password1, ulong PIDPassword2, ulong PIDCustomerPassword1, ulong PIDCustomerPassword2)
            : base(StateManager) 
        {
            // The list is stored as given, so later changes the caller makes to it are seen by
            // DetermineSecurityLevel.
            m_Password1 = Password1;
            m_PIDPassword2 = PIDPassword2;
            m_PIDCustomerPassword1 = PIDCustomerPassword1;
            m_PIDCustomerPassword2 = PIDCustomerPassword2;
        }
        #endregion

        public override bool Start()
        {
            m_FactoryPassword1 = new List<byte>(8);
            m_FactoryPassword2 = new List<byte>(8);
            // Factory bytes are loaded only in Level2_and_3 mode; in every other mode the factory
            // lists remain empty.
            if (Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityMode == SECURITYMODE.Level2_and_3)
            {
                m_FactoryPassword1.AddRange(m_TrainerFactoryPassword1);
                m_FactoryPassword2.AddRange(m_TrainerFactoryPassword2);
            }
            // GetPID trims or pads the stored value to the PID's length, so the comparison uses
            // that sized value, not raw database bytes.
            m_CustomerPassword1 = GetPID(Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DataLink, m_PIDCustomerPassword1).GetAllData();
            m_CustomerPassword2 = GetPID(Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DataLink, m_PIDCustomerPassword2).GetAllData();
            m_Level1Pass = new List<byte>();
            m_Level1Pass.AddRange(m_Level1Password1);
            m_Level1Pass2 = new List<byte>();
            m_Level1Pass2.AddRange(m_Level1Password2);
            return base.Start();
        }

        #region Properties

        public List<byte> Password2
        {
            get { return m_Password2; }
            set { m_Password2 = value; }
        }

        #endregion

        #region CState

        /// <summary>
        /// Claims a message only if it is a write request and its first PID entry is the
        /// second-password PID; later entries in the list are not checked.
        /// </summary>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool CanProcess = false;
            List<IPIDBaseV1> PIDData;

            if (MessageToProcess.IsWriteRequest)
            {
                PIDData = MessageToProcess.GetPIDDataList();
                if (PIDData.Count > 0 && PIDData[0].PID == m_PIDPassword2)
                    CanProcess = true;
            }
            return CanProcess;
        }

        /// <summary>
        /// Returns this state, so it keeps waiting, unless an accepted write carries at least one
        /// data byte. In that case the password is evaluated and the state is ended.
        /// </summary>
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState ns = this;
            if (MessageToProcess.IsWriteRequest)
            {
                List<IPIDBaseV1> PIDData = MessageToProcess.GetPIDDataList();
                if (PIDData.Count > 0)
                {
                    if (PIDData[0].PID == m_PIDPassword2 && (PIDData[0].DataLength > 0))
                    {
                        // Copies every data byte of the first PID entry, from offset 0 up to its
                        // DataLength.
                        m_Password2 = PIDData[0].GetAt(0, (uint)PIDData[0].DataLength);
                        DetermineSecurityLevel();                        
                        // Ends this state after a single accepted password write, whether or not
                        // any level matched.
                        ns = Manager.EndState(StateID);
                    }
                }
            }
            return ns;
        }
        #endregion
        /// <summary>
        /// Checks four cases in order and stops at the first match: level-1 pair gives Level1,
        /// customer pair gives Level2, factory pair gives Level3. Outside Level2_and_3 mode, any
        /// other non-empty, non-blank pair also gives Level3, which SetSecurityLevel caps at Level2
        /// in Level2_Only mode. If nothing matches, the current level is left as it was.
        /// </summary>
        public void DetermineSecurityLevel()
        {
            // If either password has not been set yet, nothing is evaluated.
            if (m_Password1 != null && m_Password2 != null)
            {
                if (HelperFunctions.ListCompare(m_Password1, m_Level1Pass) &&
                        HelperFunctions.ListCompare(m_Password2, m_Level1Pass2))
                {
                    SetSecurityLevel(SECURITYLEVEL.Level1);
                    return;
                }
                else if (HelperFunctions.ListCompare(m_Password1, m_CustomerPassword1) &&
                    HelperFunctions.ListCompare(m_Password2, m_CustomerPassword2))
                {
                    SetSecurityLevel(SECURITYLEVEL.Level2);
                    return;
                }
                else if (HelperFunctions.ListCompare(m_Password1, m_FactoryPassword1) &&
                    HelperFunctions.ListCompare(m_Password2, m_FactoryPassword2))
                {
                    SetSecurityLevel(SECURITYLEVEL.Level3);
                    return;
                }
                else if(m_Password1.Count > 0 && m_Password2.Count > 0 &&
                    !HelperFunctions.ListAndByteArrayCompare(m_Password1, m_BlankPasswords) &&
                    !HelperFunctions.ListAndByteArrayCompare(m_Password2, m_BlankPasswords) &&
                    (Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityMode != SECURITYMODE.Level2_and_3))
                {
                    SetSecurityLevel(SECURITYLEVEL.Level3);
                }
            }
        }
    }
}
