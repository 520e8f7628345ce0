/*
 * Serves as the plugin's entry point. Initialize publishes the host, database, settings and object
 * factory into static Manager slots that the states read, and subscribes to data-link changes.
 * Each data-link change clears the state manager, starts the state for that link plus a date/time
 * state, and re-initialises the grid window. Incoming messages are passed to every state, and any
 * exception is swallowed. States start only when the settings raise DataLinkChanged.
 */
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Common.States;
using Common.Static.Managers;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ReadWriteManager
{
    public class ReadWritePluginManager : CPluginViewV1
    {
        #region Members

        /// <summary>
        /// The grid is static, so all instances share one window; states push values into it
        /// through UpdateGrid.
        /// </summary>
        private static frmReadGrid m_DataGrid = null;
        private CStateManager m_StateManager;
        #endregion
        
        #region Constructor

        public ReadWritePluginManager()
        {
            m_StateManager = new CStateManager();
        }
        #endregion

        #region PluginView

        /// <summary>
        /// Must run before any state touches the Manager slots; a null argument throws before any
        /// slot is assigned.
        /// </summary>
        public override void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
        {
            if (Host == null)
                throw new System.ArgumentNullException("IPluginHostV1 Host");
            if (Database == null)
                throw new System.ArgumentNullException("IPluginDatabaseInterfaceV1 Database");
            if (Settings == null)
                throw new System.ArgumentNullException("ISettingsV1 Settings");

            Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject = Host;
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject = Database;
            Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject = Settings;
            Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject = Host.GetObjectFactory();
            Settings.DataLinkChanged += Settings_DataLinkChanged;
        }

        public override void Dispose()
        {
            // Reads the settings from the Manager slot, so Dispose relies on Initialize having
            // run.
            Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DataLinkChanged -= Settings_DataLinkChanged;
            if (m_DataGrid != null)
                m_DataGrid.PluginClosing();
            base.Dispose();
        }

        private void Settings_DataLinkChanged(object sender, CSettingsChangeEventArgsV1<DATALINK> e)
        {
            OnDLChange(e.Setting);
        }

        public override void ShowDialog(IWin32Window Parent)
        {
            // The grid is created on the first call, and later calls reuse it or just give it
            // focus.
            if (m_DataGrid == null)
            {
                m_DataGrid = new frmReadGrid();                
                m_DataGrid.Initialize(Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DataLink);
            }
            if (m_DataGrid.Visible)
            {
                m_DataGrid.Focus();
            }            
            else
            {
                m_DataGrid.Show(Parent);
            }            
        }

        public override bool IsDialog()
        {
            return true;
        }

        public override void HideDialog()
        {
            if (m_DataGrid != null)
                m_DataGrid.Hide();
        }

        private void OnDLChange(DATALINK NewDL)
        {
            // Old states are dropped before new ones start, so no state built for the previous
            // data link keeps receiving messages.
            m_StateManager.ClearStates();
            if (m_DataGrid != null)
            {
                m_DataGrid.Initialize(NewDL);
            }
            // For any data link other than ATA, CDL or J1939, only the date/time state is started.
            switch (NewDL)
            {
                case DATALINK.ATA:
                    m_StateManager.StartNewState(new CATAManager(m_StateManager));
                    break;
                case DATALINK.CDL:
                    m_StateManager.StartNewState(new CCDLManager(m_StateManager));
                    break;
                case DATALINK.J1939:
                    m_StateManager.StartNewState(new CJ1939Manager(m_StateManager));
                    break;
            }
            m_StateManager.StartNewState(new CDateTimeManager(m_StateManager, NewDL), StatePriority.MediumHigh);
        }

        public static void UpdateGrid(DATALINK DataLink, ulong PID, uint PGNTag, List<byte> PIDValue)
        {
            if (m_DataGrid != null)
            {
                m_DataGrid.SetPID(DataLink, PID, PGNTag, PIDValue);
            }
        }

        /// <summary>
        /// If a state throws, the exception is discarded and ContinueProcessingMessage is returned.
        /// </summary>
        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            MessageProcessingInstructions mpi = MessageProcessingInstructions.ContinueProcessingMessage;
            try
            {
                mpi = m_StateManager.SendMessageToAllStates(MessageToProcess);
            }
            catch (System.Exception)
            {
            }

            return mpi;
        }
        #endregion
    }
}
