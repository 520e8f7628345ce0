/*
 * Plugin entry point that hosts the flash state machines. Initialize publishes the host, database,
 * settings and object factory in the static Manager slots that the state classes read, then
 * subscribes to data-link changes. Each change clears the state manager and starts the normal-mode
 * state for the new link. ProcessMessage hands every incoming message to all active states.
 * Initialize must run first, since the state handlers depend on those slots.
 */
using System;

using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

using Common;
using Common.States;
using Common.Logging;
using Common.Static.Managers;

namespace FlashManager
{
    public class CFlashPluginManager : CPluginViewV1
    {
        /// <summary>
        /// Holds the states for the current data link; OnDLChange clears it on every link change.
        /// </summary>
        CStateManager m_StateManager;

        public CFlashPluginManager() : base()
        {
            m_StateManager = new CStateManager();
        }

        public override void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
        {
            //Verify the passed-in objects are not null. If they are, throw an exception.
            if (Host == null)
            {
                throw new ArgumentNullException("IPluginHostV1 Host");
            }
            if (Database == null)
            {
                throw new ArgumentNullException("IPluginDatabaseInterfaceV1 Database");
            }
            if (Settings == null)
            {
                throw new ArgumentNullException("ISettingsV1 Settings");
            }

            //Store the passed-in objects.
            Manager<IPluginHostV1, CFlashPluginManager>.ManagedObject = Host;
            Manager<IPluginDatabaseInterfaceV1, CFlashPluginManager>.ManagedObject = Database;
            Manager<ISettingsV1, CFlashPluginManager>.ManagedObject = Settings;
            Manager<IObjectFactoryV1, CFlashPluginManager>.ManagedObject = Host.GetObjectFactory();

            Settings.DataLinkChanged += new EventHandler<CSettingsChangeEventArgsV1<DATALINK>>(Settings_DataLinkChanged);
        }

        public override void Dispose()
        {
            // Removing a new delegate for the same instance method unsubscribes the handler added
            // in Initialize, because delegates with the same target and method compare equal.
            Manager<ISettingsV1, CFlashPluginManager>.ManagedObject.DataLinkChanged -= new EventHandler<CSettingsChangeEventArgsV1<DATALINK>>(Settings_DataLinkChanged);
            base.Dispose();
        }

        void Settings_DataLinkChanged(object sender, CSettingsChangeEventArgsV1<DATALINK> e)
        {
            OnDLChange(e.Setting);
        }

        void OnDLChange(DATALINK NewDL)
        {
            // Clearing first keeps the previous link's states from handling further messages.
            // Links other than ATA, CDL and J1939 leave no state started.
            m_StateManager.ClearStates();

            CState Initial = null;
            switch(NewDL)
            {
                case DATALINK.ATA:
                    Initial = new CATAFlash(m_StateManager);
                    break;
                case DATALINK.CDL:
                    Initial = new CCDLNormalMode(m_StateManager);
                    break;
                case DATALINK.J1939:
                    Initial = new CJ1939NormalMode(m_StateManager);
                    break;
                default:
                    break;
            }

            if(Initial != null)
            {
                m_StateManager.StartNewState(Initial);
            }
        }

        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            MessageProcessingInstructions Return = 0;
            // Any exception thrown by the states is caught, and the method then returns 0.
            try
            {
                Return = m_StateManager.SendMessageToAllStates(MessageToProcess);
            }
            catch (Exception e)
            {
                string Test = e.Message;
            }

            return Return;
        }
    }
}
