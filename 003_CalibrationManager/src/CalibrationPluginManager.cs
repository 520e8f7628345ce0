/*
 * Plugin entry point that stores the host, database, settings and object factory in static Manager
 * slots, where the calibration states read them, and routes every incoming message to one
 * CStateManager. Initialize must run first, because it fills those slots and subscribes to data
 * link changes. Each change of data link rebuilds the set of states for the new link.
 * ProcessMessage hands each message to all current states and turns any exception into
 * DoNotSendResponse.
 */
namespace CalibrationManager
{
    using System;
    using Common.Static.Managers;
    using Common.States;
    using ECMPlugin.Views;

    public class CalibrationPluginManager : CPluginViewV1
    {
        private CStateManager m_StateManager;

        public CalibrationPluginManager() : base()
        {
            m_StateManager = new CStateManager();
        }

        public override void Initialize(ECMPlugin.Views.Interfaces.IPluginHostV1 Host, ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database, ECMPlugin.Views.Interfaces.ISettingsV1 Settings)
        {
            // Arguments are checked in the order host, database, settings, and nothing is stored
            // or subscribed unless all three are present.
            if (Host == null)
                throw new ArgumentNullException("IPluginHostV1 Host");
            else if (Database == null)
                throw new ArgumentNullException("IPluginDatabaseInterfaceV1 Database");
            else if (Settings == null)
                throw new ArgumentNullException("ISettingsV1 Settings");

            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CalibrationPluginManager>.ManagedObject = Host;
            Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject = Database;
            Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CalibrationPluginManager>.ManagedObject = Settings;
            // The object factory comes from the host rather than from a parameter.
            Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, CalibrationPluginManager>.ManagedObject = Host.GetObjectFactory();
            Settings.DataLinkChanged += new EventHandler<ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>>(Settings_DataLinkChanged);

        }

        public override void Dispose()
        {
            // A newly built delegate for the same method on the same instance compares equal, so
            // this removes the handler added in Initialize; it reads the settings object that
            // Initialize stored.
            Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLinkChanged -= new EventHandler<ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>>(Settings_DataLinkChanged);
            base.Dispose();
        }

        private void Settings_DataLinkChanged(object sender, ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK> e)
        {
            OnDLChange(e.Setting);
        }

        private void OnDLChange(ECMPlugin.Views.Enums.DATALINK NewDL)
        {
            // The previous link's states are cleared first so that no state built for another link
            // sees later messages.
            m_StateManager.ClearStates();
            switch (NewDL)
            {
                // Only the CDL link gets more than one state, started in this order; a link not
                // listed here is left with no states at all.
                case ECMPlugin.Views.Enums.DATALINK.CDL:
                    m_StateManager.StartNewState(new CCDLSpecialCalManager(m_StateManager));
                    m_StateManager.StartNewState(new CInjectionActuation(m_StateManager));
                    m_StateManager.StartNewState(new CCDLInactiveTest(m_StateManager));
                    break;
                case ECMPlugin.Views.Enums.DATALINK.ATA:
                    m_StateManager.StartNewState(new CATAInactiveTest(m_StateManager));
                    break;
                case ECMPlugin.Views.Enums.DATALINK.J1939:
                    m_StateManager.StartNewState(new CJ1939InactiveTest(m_StateManager));
                    break;
            }
        }

        public override ECMPlugin.Views.Enums.MessageProcessingInstructions ProcessMessage(ECMPlugin.Views.Interfaces.IDataLinkMessageV1 MessageToProcess)
        {
            // The default stays DoNotSendResponse if the states throw, so a failing state never
            // makes the plugin reply.
            ECMPlugin.Views.Enums.MessageProcessingInstructions Instructions = ECMPlugin.Views.Enums.MessageProcessingInstructions.DoNotSendResponse;
            try
            {
                Instructions = m_StateManager.SendMessageToAllStates(MessageToProcess);
            }
            catch (Exception ex)
            {
                var s = ex.Message;
            }
            return Instructions;
        }
    }
}
