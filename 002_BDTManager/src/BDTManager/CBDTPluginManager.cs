namespace BDTManager
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Text;

    using ECMPlugin.Views;
    using UnversionedData.BDT;
    using ECMPlugin.Views.Interfaces;
    using ECMPlugin.Views.Enums;
    using Common.Static.Managers;
    using Common;
    using Common.States;
    using UnversionedData.Functions;

    /// <summary>
    /// The main plugin class
    /// </summary>
    /// <remarks>
    /// Required Assembly/Dll(s):
    ///     - Common
    ///     - ECMPlugin
    ///     - System.ComponentModel
    ///     - System.Windows.Forms
    ///     - System.Text
    /// </remarks>
    public class CBDTPluginManager : CPluginViewV1
    {
        // *************************************************************************
        // *** Private Members
        // *************************************************************************
        #region Private Members
        public static UInt16 m_DATATRANSPORTBLOCKID = 0xCF80;
        /// <summary>
        /// Hex templates for the data transport header and for one dependency entry per block ID.
        /// </summary>
        private static string m_DATATRANSPORTCF80 = "CF80{0:X4}{1:X8}{2:X4}{3:X4}{4:X2}";
        private static string m_DATATRANSPORTCF90 = "CF90{0:X4}{1:X4}{2:X4}{3:X4}{4:X4}{5:X2}";


        BDTRecords m_RecordManager;
        Common.States.CStateManager m_StateManager;
        BindingList<CBDTFileParser> m_BDTFiles;
        Dictionary<uint, CBDTFile> m_BDTDefinitions;
        #endregion

        // *************************************************************************
        // *** Public Methods
        // *************************************************************************
        #region Public Methods
        /// <summary>
        /// Default constructor for the CBDTPluginManager object
        /// </summary>
        public CBDTPluginManager()
        {
            this.m_StateManager = new CStateManager();
            this.m_BDTFiles = new BindingList<CBDTFileParser>();
            this.m_BDTDefinitions = new Dictionary<uint, CBDTFile>();
            // The handler rebuilds the data transport file on any change to the list, including
            // edits made from the dialog.
            this.m_BDTFiles.ListChanged += new ListChangedEventHandler(m_BDTFiles_ListChanged);
        }

        public override void Initialize(ECMPlugin.Views.Interfaces.IPluginHostV1 Host, ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database, ECMPlugin.Views.Interfaces.ISettingsV1 Settings)
        {
            if (Host == null)
            {
                throw new System.ArgumentNullException("IPluginHostV1 Host");
            }
            if (Database == null)
            {
                throw new System.ArgumentNullException("IPluginDatabaseInterfaceV1 Database");
            }

            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IPluginHostV1, CBDTPluginManager>.ManagedObject = Host;
            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject = Database;
            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CBDTPluginManager>.ManagedObject = Settings;

            // Must be set before the definitions are loaded, because parsing uses this object
            // factory.
            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, CBDTPluginManager>.ManagedObject = Host.GetObjectFactory();

            this.FillBDTFileAndParser(Database, Settings);

            Settings.DataLinkChanged += new EventHandler<CSettingsChangeEventArgsV1<DATALINK>>(Settings_DataLinkChanged);
        }

        /// <summary>
        /// Disposes any allocated memory
        /// </summary>
        /// <remarks>
        /// Notes:
        ///   - If the plugin implements IDisposable
        /// </remarks>
        public override void Dispose()
        {
            Common.Static.Managers.Manager<ECMPlugin.Views.Interfaces.ISettingsV1, CBDTPluginManager>.ManagedObject.DataLinkChanged -= new EventHandler<CSettingsChangeEventArgsV1<DATALINK>>(Settings_DataLinkChanged);

            base.Dispose();
        }

        private void FillBDTFileAndParser(ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1 Database, ECMPlugin.Views.Interfaces.ISettingsV1 Settings)
        {
            CBDTFile Definition;
            CBDTFileParser Parser;

            StringBuilder Definitions = new System.Text.StringBuilder();

            // Append all definitions
            this.m_BDTDefinitions.Clear();
            this.m_BDTFiles.Clear();
            foreach (IBDTDefinitionV1 CurDef in Database.GetBDTDefinitions())
            {
                Definitions.Append(CurDef.Definition);
            }
            try
            {
                // All definitions are wrapped in one root element and parsed in one call; if
                // parsing throws, the existing dictionary is kept.
                CBDTFile.Parse("<BDTFiles>" + Definitions.ToString() + "</BDTFiles>", 
                    Common.Static.Managers.Manager<IObjectFactoryV1, CBDTPluginManager>.ManagedObject, Database, out this.m_BDTDefinitions);
            }
            catch (BDTInformationException)
            {                
            }

            // Read in all BDT Files

            this.m_BDTFiles.ListChanged -= new ListChangedEventHandler(m_BDTFiles_ListChanged);
            // Files whose block ID has no definition, or that fail to parse, are skipped.
            foreach (IBDTFileV1 CurFile in Database.GetBDTFiles())
            {
                if (this.m_BDTDefinitions.TryGetValue((uint)CurFile.BlockID, out Definition))
                {
                    if (Definition.TryParse(CurFile.File, out Parser))
                    {
                        this.m_BDTFiles.Add(Parser);
                    }
                }
            }
            this.m_BDTFiles.ListChanged += new ListChangedEventHandler(m_BDTFiles_ListChanged);
            this.m_BDTFiles_ListChanged(this, new ListChangedEventArgs(ListChangedType.Reset, 0));
        }

        void Settings_DataLinkChanged(object sender, CSettingsChangeEventArgsV1<DATALINK> e)
        {
            this.OnDLChange(e.Setting);
        }

        // PRE: None
        // POST: OnDLChange has updated the DLToUse data member
        private void OnDLChange(DATALINK NewDL)
        {
            // Every running state is dropped, so a transfer in progress ends when the data link
            // changes.
            this.m_StateManager.ClearStates();
            // Data links not listed here start no state.
            switch (NewDL)
            {
                case DATALINK.CDL: // PT1
                case DATALINK.ATA: // PT2
                    this.m_StateManager.StartNewState(
                        new BDTProtocolConnectionState(NewDL, this.m_StateManager, this.m_BDTFiles));
                    break;

                case DATALINK.J1939: // RP1210 Primary
                    // Start the Transport Protocol for J1939  
                    this.m_StateManager.StartNewState(
                        new CBDTJ1939Server(this.m_StateManager, this.m_BDTFiles));
                    break;
            }
        }
        #endregion

        // *************************************************************************
        // *** CPluginView<CPluginHost> Override Methods
        // *************************************************************************
        #region CPluginView<CPluginHost> Override Methods        
        
        /// <summary>
        /// Can be used before calling ProcessMessage to determine if the 
        /// plugin manager will need to process the message.  As long 
        /// </summary>
        /// <param name="MessageToProcess">Message to determine if the plugin
        /// manager needs to process.</param>
        /// <returns>Returns true, if the plugin manager wants to process the
        /// message; otherwise, false.</returns>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            return true;
        }

        /// <summary>
        /// When ever a message needs processes, it will call this method.  Currently
        /// the only Message that can be processes was one that was sent out by the 
        /// server and to display that information to the user.
        /// </summary>
        /// <param name="MessageToProcess">The message to be processed.</param>
        /// <returns>MessageProcessingInstructions values on how to handle this
        /// message between other plugins.</returns>
        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            MessageProcessingInstructions ReturnValue = MessageProcessingInstructions.None;

            try
            {
                // Exceptions from the states are swallowed, and the result becomes None.
                ReturnValue = this.m_StateManager.SendMessageToAllStates(MessageToProcess);
            }
            catch (Exception Exp)
            {
                string Result = Exp.Message;
            }

            return ReturnValue;
        }

        /// <summary>
        /// ShowDialog - When called, will create or bring to focus the BDT
        /// Manager dialog.  This dialog can be used to edit BDT Files, create
        /// new ones, or review default files.
        /// </summary>
        /// <param name="Parent">A Windows handle to your parent window</param>
        public override void ShowDialog(IWin32Window Parent)
        {      
            this.InitializeRecordManager();  

            // A single dialog instance is kept, so a second request only brings it to the front.
            if (this.m_RecordManager.Visible)
            {
                this.m_RecordManager.Focus();
            }
            else
            {
                this.m_RecordManager.Show(Parent);
            }            
        }

        /// <summary>
        /// Used to determine if a form is a dialog.
        /// </summary>
        /// <returns>True if the dialog should be closed when the ECMFlash closes.</returns>
        public override bool IsDialog()
        {
            return true;
        }

        /// <summary>
        /// Kills the window if it is visible.
        /// </summary>
        public override void HideDialog()
        {
            // Creates the dialog if needed so that hiding before it was ever shown does not fail.
            this.InitializeRecordManager();
            this.m_RecordManager.Hide();
        }

        private void InitializeRecordManager()
        {
            if (this.m_RecordManager == null)
            {
                this.m_RecordManager = new BDTRecords(this.m_BDTFiles, this.m_BDTDefinitions);
            }
        }

        /// <summary>
        /// Rebuilds the data transport file whenever the list of BDT files changes.
        /// </summary>
        /// <param name="sender">The calling object.</param>
        /// <param name="e">The change event args.</param>
        void m_BDTFiles_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Nothing is rebuilt if no data transport definition was loaded.
            if (this.m_BDTDefinitions.ContainsKey(CBDTPluginManager.m_DATATRANSPORTBLOCKID))
            {
                // Detached because the removes and adds below would otherwise call this handler
                // again.
                this.m_BDTFiles.ListChanged -= new ListChangedEventHandler(this.m_BDTFiles_ListChanged);

                // First Remove any data transport definitions
                int Index = 0;
                Dictionary<uint, UInt16> BTDList = new Dictionary<uint,UInt16>();
                UInt16 Version;

                //Update the dependent id list                
                while (Index < this.m_BDTFiles.Count)
                {
                    if (this.m_BDTFiles[Index].BlockID == CBDTPluginManager.m_DATATRANSPORTBLOCKID)
                    {
                        this.m_BDTFiles.RemoveAt(Index);
                    }
                    else
                    {
                        // Create Dependent BDT List
                        if (BTDList.ContainsKey(this.m_BDTFiles[Index].BlockID))
                        {
                            // Update Version
                            if (this.m_BDTFiles[Index].TryGetVariableAsWord("Version", out Version))
                            {
                                // Keeps the highest version seen for each block ID; a file with no
                                // readable version counts as 0 only when it is the first file seen
                                // for that ID.
                                if (BTDList[this.m_BDTFiles[Index].BlockID] < Version)
                                {
                                    BTDList[this.m_BDTFiles[Index].BlockID] = Version;
                                }
                            }
                        }
                        else
                        {
                            if (!this.m_BDTFiles[Index].TryGetVariableAsWord("Version", out Version))
                            {
                                Version = 0;
                            }

                            BTDList.Add(this.m_BDTFiles[Index].BlockID, Version);
                        }

                        Index++;
                    }
                }

                List<Byte> DependentLists = new List<byte>(200);

                // Create Dependent List for Transfer
                foreach (KeyValuePair<uint, UInt16> CurDP in BTDList)
                {
                    // One entry for each distinct block ID, in dictionary order.
                    DependentLists.AddRange(HelperFunctions.HexStringToByteList(String.Format(
                        CBDTPluginManager.m_DATATRANSPORTCF90,
                        CurDP.Key, CurDP.Value, 0x00, 0x00, 0x00, 0x00)));
                }

                UnversionedData.BDT.CBDTFileParser Parser;

                // Insert the data transport header at the begining.
                DependentLists.InsertRange(
                    0,
                    HelperFunctions.HexStringToByteList(String.Format(
                    CBDTPluginManager.m_DATATRANSPORTCF80,
                        0x02, 0x01, DependentLists.Count + 13, 0x00, this.m_BDTFiles.Count)));

                // Add the data transport file.
                if (this.m_BDTDefinitions[CBDTPluginManager.m_DATATRANSPORTBLOCKID].TryParse(DependentLists, out Parser))
                {
                    this.m_BDTFiles.Add(Parser);
                }

                this.m_BDTFiles.ListChanged += new ListChangedEventHandler(this.m_BDTFiles_ListChanged);
            }
        }
        #endregion
    }
}
