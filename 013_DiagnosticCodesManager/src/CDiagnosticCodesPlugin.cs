/*
 * Keeps one static list of diagnostic rows and one static grid window, reloads the rows from the
 * database whenever the data link setting changes, and rebuilds the state machine with the
 * protocol states for that link. Initialize must run first, because it checks and stores the host,
 * database, settings and object factory in the Manager slots that the other methods read, and it
 * subscribes to data-link changes. Each incoming message goes to the state manager. Grid edits are
 * passed on through the static DiagnosticChanged event. The static Set and Get methods update or
 * read rows by CID and FMI.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Common.States;
using Common.Static.Managers;

namespace DiagnosticCodesManager
{
    public class CDiagnosticCodesPlugin : ECMPlugin.Views.CPluginViewV1
    {
        public CDiagnosticCodesPlugin()
        {
            // The state manager belongs to each instance, unlike the static row list and grid, so
            // each plug-in object starts and clears its own protocol states.
            m_StateManager = new CStateManager();
        }

        /// <summary>
        /// First function that gets called by CSpringsManagerDebugConsole.MainPluginBase.Initialize().  Used to initialize cross cutting concerns done in this Assembly
        /// </summary>
        /// <param name="Host"></param>
        /// <param name="Database"></param>
        /// <param name="Settings"></param>
        public override void Initialize(ECMPlugin.Views.Interfaces.IPluginHostV1 Host,ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database,ECMPlugin.Views.Interfaces.ISettingsV1 Settings)
        {
            // All three arguments are checked before any is stored, so a null throws without
            // leaving the Manager slots partly filled.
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

            // These static slots are keyed by this plug-in type. Dispose, ShowDialog, OnDLChange
            // and SetATACDLDiagnostic read them back, so they must be filled before any of those
            // run.
            Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject = Host;
            Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, CDiagnosticCodesPlugin>.ManagedObject = Database;
            Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject = Settings;
            Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject = Host.GetObjectFactory();
            // The row list stays empty until this event first fires, because only OnDLChange fills
            // it.
            Settings.DataLinkChanged += new EventHandler<ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>>(Settings_DataLinkChanged);
        }

        //this is to prevent memory leaks
        public override void Dispose()
        {
            // A new delegate over the same target and method compares equal to the one subscribed,
            // so this removes it. Because the settings are read from the Manager slot, Dispose
            // needs Initialize to have run.
            Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DataLinkChanged -= new EventHandler<ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>>(Settings_DataLinkChanged);
            base.Dispose();
        }

        void Settings_DataLinkChanged(object sender, ECMPlugin.Views.Interfaces.CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK> e)
        {
            // Only the new data-link value is forwarded; nothing else from the event arguments is
            // used.
            OnDLChange(e.Setting);
        }
        /// <summary>
        /// This is called when the plugin toolstrip icon is clicked in the ECMManager.
        /// </summary>
        public override void ShowDialog(IWin32Window Parent)
        {
            // The window is created once and kept in a static field, so later calls reuse it. It
            // is built over the shared row list and set up for the data link current at creation.
            if (m_DiagnosticGrid == null)
            {
                m_DiagnosticGrid = new frmDiagnosticCodes(m_DiagnosticRows);
                m_DiagnosticGrid.InitializeGrid(Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DataLink);
            }

            // An already visible window is only focused and is not shown again.
            if(m_DiagnosticGrid.Visible)
            {
                m_DiagnosticGrid.Focus();
                return;
            }

            m_DiagnosticGrid.Show(Parent);
        }


        /// <summary>
        /// The grid window is shown through ShowDialog, so the host gives this plug-in its toolstrip icon.
        /// </summary>
        public override bool IsDialog()
        {
            return true;
        }

        public override void HideDialog()
        {
            if (m_DiagnosticGrid != null)
            {
                // Hiding keeps the form, so the next ShowDialog reuses it with its rows.
                m_DiagnosticGrid.Hide();
            }
        }
        #region Communication between Grid and State Machine

        /// <summary>
        /// Raised only from the static GridChanged, so subscribers get grid edits no matter which
        /// instance owns the window.
        /// </summary>
        public static event EventHandler<CDiagnosticsChanged> DiagnosticChanged;

        /// <summary>
        /// Handles DL changes.
        /// </summary>
        /// <param name="NewDL"></param>
        void OnDLChange(ECMPlugin.Views.Enums.DATALINK NewDL)
        {
            // For example, switching to J1939 fetches that link's codes, replaces every row, sets
            // up an open grid again, then starts the two J1939 states.
            List<ECMPlugin.Views.Interfaces.IDiagnosticCodesV1> Codes = Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, CDiagnosticCodesPlugin>.ManagedObject.GetDiagnosticCodes(NewDL);

            // The rows are cleared before they are refilled, so the list never mixes codes from
            // two data links.
            m_DiagnosticRows.Clear();

            ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 NewDiag;

            foreach (ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 Diag in Codes)
            {
                // Codes without a CID or FMI are skipped, since rows are later matched on both
                // values.
                if ((Diag != null) &&
                  (Diag.CID != null) &&
                  (Diag.FMI != null))
                {
                    Diag.Copy(out NewDiag);
                    m_DiagnosticRows.Add(new CDiagnosticRow(NewDiag));
                }
            }

            if (m_DiagnosticGrid != null)
            {
                // An open grid is set up again for the new link. A grid not yet created picks up
                // the link when ShowDialog creates it.
                m_DiagnosticGrid.InitializeGrid(NewDL);
            }

            // States for the old link are cleared first so they stop getting messages. ATA starts
            // two states, CDL three and J1939 two. Any other link value leaves no states.
            m_StateManager.ClearStates();
            switch (NewDL)
            {
                case ECMPlugin.Views.Enums.DATALINK.ATA:
                    m_StateManager.StartNewState(new ATAPublicDiagnostic(m_StateManager));
                    m_StateManager.StartNewState(new CATADiagnostics(m_StateManager));
                    break;

                case ECMPlugin.Views.Enums.DATALINK.CDL:
                    m_StateManager.StartNewState(new CCDLDiagnostics(m_StateManager));
                    m_StateManager.StartNewState(new CCDLEventDiagProtocol(m_StateManager));
                    m_StateManager.StartNewState(new CCDLEventDiagAdditionalInfoProtocol(m_StateManager));
                    break;

                case ECMPlugin.Views.Enums.DATALINK.J1939:
                    m_StateManager.StartNewState(new CJ1939EventDiagProtocol(m_StateManager));
                    m_StateManager.StartNewState(new CJ1939EventDiagAdditionalInfoProtocol(m_StateManager));
                    break;
            }
        }

        /// <summary>
        /// Used to process the messages sent to ECMManager to decode them and parse out diagnostic codes.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        /// <returns></returns>
        public override ECMPlugin.Views.Enums.MessageProcessingInstructions ProcessMessage(ECMPlugin.Views.Interfaces.IDataLinkMessageV1 MessageToProcess)
        {
            // If the state manager throws, the exception is caught here and None is returned to
            // the host.
            ECMPlugin.Views.Enums.MessageProcessingInstructions Result = ECMPlugin.Views.Enums.MessageProcessingInstructions.None;

            try
            {
                Result = m_StateManager.SendMessageToAllStates(MessageToProcess);
            }
            catch (Exception ex)
            {
                string Error = ex.Message;
            }

            return Result;
        }


        /// <summary>
        /// This is called when the grid that shows the dtc state machine codes is changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="TypeOfChange">Type of change that was done to dtc in the grid.</param>
        /// <param name="NewCode"></param>
        /// <param name="OldCode"></param>
        public static void GridChanged(object sender,ChangeType TypeOfChange,ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 NewCode,ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 OldCode)
        {
            // Nothing is raised when there are no subscribers, and a TypeOfChange outside the
            // three cases raises nothing.
            if (DiagnosticChanged != null)
            {
                switch (TypeOfChange)
                {
                    case ChangeType.Add:
                        DiagnosticChanged(sender, new CDiagnosticsChanged(NewCode, null, TypeOfChange));
                        break;

                    // For Delete, the removed code comes in through NewCode but is passed as the
                    // second argument, with null first. Add does the reverse.
                    case ChangeType.Delete:
                        DiagnosticChanged(sender, new CDiagnosticsChanged(null, NewCode, TypeOfChange));
                        break;

                    case ChangeType.Update:
                        DiagnosticChanged(sender, new CDiagnosticsChanged(NewCode, OldCode, TypeOfChange));
                        break;
                }
            }
        }

        #endregion
        #region Public Access

        
        /// <summary>
        /// This is called to set custom ATA CDL Diagnostics
        /// </summary>
        /// <param name="DiagCode"></param>
        /// <returns></returns>
        static public bool SetATACDLDiagnostic(ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 DiagCode)
        {
            // Returns true only when a row with the same CID and FMI is found. Only the first
            // matching row is updated, and then the search stops.
            bool Result = false;
            int Index = 0;
            if ((DiagCode != null) &&
               (DiagCode.CID != null) &&
               (DiagCode.FMI != null))
            {
                ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 NewDiag;

                foreach (CDiagnosticRow Row in m_DiagnosticRows)
                {
                    // The row's CID and FMI values are compared with the CID.CID and FMI.FMI
                    // members of the incoming code.
                    if ((Row.CID == DiagCode.CID.CID) &&
                        (Row.FMI == DiagCode.FMI.FMI))
                    {
                        try
                        {
                            if (m_DiagnosticGrid != null)
                            {
                                // Layout is suspended before the change and resumed in finally, so
                                // it resumes even if Copy or the database write throws.
                                m_DiagnosticGrid.SuspendLayout();
                            }
                            DiagCode.Copy(out NewDiag);
                            Row.DiagnosticCode = NewDiag;
                            // The change is written back to the database under the data link in
                            // the current settings, using the matched row's CID and FMI.
                            Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, CDiagnosticCodesPlugin>.ManagedObject.SetDiagnosticCodes(Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DataLink, Row.CID, Row.FMI, Row.DiagnosticCode, false);
                            if (m_DiagnosticGrid != null)
                            {
                                m_DiagnosticGrid.InvalidateGrid();
                            }
                        }
                        finally
                        {
                            if (m_DiagnosticGrid != null)
                            {
                                 m_DiagnosticGrid.ResumeLayout();
                            }
                           
                        }
                        Result = true;
                        break;
                    }
                    Index++;
                }
            }
            return Result;
        }

        /// <summary>
        /// This is called to get all CDL ATAC Diagnostics in the plugin.
        /// </summary>
        /// <param name="StatusCodesArray">A list of only the status codes you want returned.</param>
        /// <returns></returns>
        static public List<ECMPlugin.Views.Interfaces.IDiagnosticCodesV1> GetATACDLDiagnostics(params ECMPlugin.Views.Enums.CDLATAStatusCodes[] StatusCodesArray)
        {
            // A null or empty filter returns every row. Otherwise only rows whose CDLATAStatus is
            // in the filter are returned. For example, passing one status returns entries only for
            // rows with that status.
            List<ECMPlugin.Views.Interfaces.IDiagnosticCodesV1> DiagCodeList = new List<ECMPlugin.Views.Interfaces.IDiagnosticCodesV1>();
            bool Add = false;

            Dictionary<ECMPlugin.Views.Enums.CDLATAStatusCodes, ECMPlugin.Views.Enums.CDLATAStatusCodes> StatusCodeList = null;
            if (StatusCodesArray != null)
            {
                // Dictionary.Add throws on a duplicate key, so passing the same status twice
                // raises an ArgumentException before any row is read.
                StatusCodeList = new Dictionary<ECMPlugin.Views.Enums.CDLATAStatusCodes, ECMPlugin.Views.Enums.CDLATAStatusCodes>(StatusCodesArray.Length);
                foreach (ECMPlugin.Views.Enums.CDLATAStatusCodes Status in StatusCodesArray)
                {
                    StatusCodeList.Add(Status, Status);
                }
            }

            ECMPlugin.Views.Interfaces.IDiagnosticCodesV1 DiagCode;
            foreach (CDiagnosticRow Row in m_DiagnosticRows)
            {
                if ((StatusCodeList == null) ||
                    (StatusCodeList.Count == 0))
                {
                    Add = true;
                }
                else if (StatusCodeList.ContainsKey(Row.CDLATAStatus))
                {
                    Add = true;
                }
                else
                {
                    Add = false;
                }

                if (Add == true)
                {
                    // Each returned entry is the output of the row code's Copy, not the reference
                    // stored in the row.
                    Row.DiagnosticCode.Copy(out DiagCode);
                    DiagCodeList.Add(DiagCode);
                }
            }
            return DiagCodeList;
        }

        #endregion
        #region Data Members
        /// <summary>
        /// Static, so it is shared by all instances, the grid and the static Set and Get methods.
        /// BindingList raises list-changed notifications when rows are added or cleared.
        /// </summary>
        static private BindingList<CDiagnosticRow> m_DiagnosticRows = new  BindingList<CDiagnosticRow>();

        CStateManager m_StateManager;
        /// <summary>
        /// Static, so the static Set method can suspend and redraw it. It stays null until
        /// ShowDialog first runs.
        /// </summary>
        static frmDiagnosticCodes m_DiagnosticGrid = null;

        #endregion
    }
}
