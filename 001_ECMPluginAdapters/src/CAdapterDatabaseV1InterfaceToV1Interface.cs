using System;
using System.Collections.Generic;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// Wraps a host database so a plugin sees adapter objects instead of the host's records. Every
    /// record it returns is wrapped, so plugin code never holds the host's own instances.
    /// </summary>
    [Adapter]
    public class CAdapterDatabaseV1InterfaceToV1Interface : MarshalByRefObject, IPluginDatabaseInterfaceV1
    {
        /// <summary>
        /// Owned by this adapter and built once in the constructor. All PID change subscriptions
        /// are routed through it so the host sees only one handler per PID tag.
        /// </summary>
        CAdapterPIDChanges m_PIDChangedList;

        IPluginDatabaseInterfaceV1 m_Database;

        // Keep the object alive
        public override object InitializeLifetimeService()
        {
            // Returning null gives this remoted object an unlimited lease, so it is not
            // disconnected while a plugin still holds it. It lives until its AppDomain is
            // unloaded.
            return null;
        }

        public CAdapterDatabaseV1InterfaceToV1Interface(IPluginDatabaseInterfaceV1 Database)
        {
            m_Database = Database;
            // Built after m_Database is assigned because the change list registers with that same
            // database.
            m_PIDChangedList = new CAdapterPIDChanges(m_Database);
        }

        #region Pass-Through Methods

        #region Unit/Scaling

        /// <summary>
        /// Gets the Units/Scaling/Offset
        /// </summary>
        /// <param name="Index">The matching id for the units to get</param>
        /// <param name="ScaleFactor">The scale factor  -- Return Param</param>
        /// <param name="Offset">The Offset  -- Return Param</param>
        /// <returns>True if found, False if not</returns>
        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            // Forwarded directly because only value types are returned, so there is nothing to
            // wrap.
            return m_Database.GetUnitScalingAndOffset(Index, out ScaleFactor, out Offset);
        }

        /// <summary>
        /// Gets the scale factor
        /// </summary>
        /// <param name="Index">The index into the table to get the data</param>
        /// <param name="ScaleFactor">The scale factor -- Return Param</param>
        /// <returns>True if found, False if not</returns>
        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            return m_Database.GetScaleFactor(Index, out ScaleFactor);
        }

        #endregion

        #region CID, SPN, PGN, PID, IMID, FMI, etc.

        /// <summary>
        /// Returns the CID Descriptions
        /// </summary>
        /// <param name="Datalink">The datalink to get the descriptions from</param>
        /// <returns>An array of CIDDescriptions</returns>
        public List<ICIDDescriptionsV1> GetCIDDescriptions(DATALINK Datalink)
        {
            // A new list is built on every call, so a caller may change the result without
            // affecting the database.
            List<ICIDDescriptionsV1> CIDDescription = new List<ICIDDescriptionsV1>();

            // Each item is wrapped in the loop below. If the database returns null, the foreach
            // throws NullReferenceException.
            IEnumerable<ICIDDescriptionsV1> CIDDsc = m_Database.GetCIDDescriptions(Datalink);

            foreach (ICIDDescriptionsV1 Current in CIDDsc)
            {
                CIDDescription.Add(new CAdapterCIDDescriptionsV1InterfaceToV1Interface(Current));
            }

            return CIDDescription;
        }

        /// <summary>
        /// Returns the SPN Descriptions
        /// </summary>
        /// <returns>An array of SPN Descriptions</returns>
        public List<ISPNDescriptionsV1> GetSPNDescriptions()
        {
            List<ISPNDescriptionsV1> SPNDescriptions = new List<ISPNDescriptionsV1>();

            IEnumerable<ISPNDescriptionsV1> SPNDsc = m_Database.GetSPNDescriptions();
            foreach (ISPNDescriptionsV1 Current in SPNDsc)
            {
                SPNDescriptions.Add(new CAdapterSPNDescriptionsV1InterfaceToV1Interface(Current));
            }

            return SPNDescriptions;
        }

        /// <summary>
        /// Returns the FMI Descriptions
        /// </summary>
        /// <returns>An array of FMI Descriptions</returns>
        public List<IFMIDescriptionsV1> GetFMIDescriptions()
        {
            List<IFMIDescriptionsV1> FMIDescriptions = new List<IFMIDescriptionsV1>();

            IEnumerable<IFMIDescriptionsV1> FMIDsc = m_Database.GetFMIDescriptions();
            foreach (IFMIDescriptionsV1 Current in FMIDsc)
            {
                FMIDescriptions.Add(new CAdapterFMIDescriptionsV1InterfaceToV1Interface(Current));
            }

            return FMIDescriptions;
        }      
    
        /// <summary>
        /// Returns the IMID Descriptions
        /// </summary>
        /// <param name="Datalink">The datalink to get the descriptions from</param>
        /// <returns>An array of IMID Descriptions</returns>
        public List<IMIDDescriptionsV1> GetMIDDescriptions(DATALINK Datalink)
        {
            List<IMIDDescriptionsV1> MIDDescriptions = new List<IMIDDescriptionsV1>();

            IEnumerable<IMIDDescriptionsV1> MIDDsc = m_Database.GetMIDDescriptions(Datalink);
            foreach (IMIDDescriptionsV1 Current in MIDDsc)
            {
                MIDDescriptions.Add(new CAdapterMIDDescriptionsV1InterfaceToV1Interface(Current));
            }

            return MIDDescriptions;
        }

        /// <summary>
        /// Gets the Diagnostic Code Exceptions
        /// </summary>
        /// <param name="Datalink">The datalink to get the descriptions from</param>
        /// <returns>An array of Diagnostic Code Exception Descriptions with the found code exception</returns>
        public List<IDiagnosticCodeExceptionsV1> GetDiagnosticCodeExceptions(DATALINK Datalink)
        {
            List<IDiagnosticCodeExceptionsV1> DiagCodeExps = new List<IDiagnosticCodeExceptionsV1>();

            // The host returns an IList here, but the result is still copied and wrapped like the
            // other lookups.
            IList<IDiagnosticCodeExceptionsV1> CodeExps = m_Database.GetDiagnosticCodeExceptions(Datalink);
            foreach (IDiagnosticCodeExceptionsV1 Current in CodeExps)
            {
                DiagCodeExps.Add(new CAdapterDiagnosticCodeExceptionsV1InterfaceToV1Interface(Current));
            }

            return DiagCodeExps;
        }

        /// <summary>
        /// Get the Parameter Information based on a given PID
        /// </summary>
        /// <param name="PIDTag">The PID to find</param>
        /// <param name="ParamInfo">The parameter information -- Return Param</param>
        /// <returns>True if found, false if not</returns>
        public bool GetParameterInfo(ulong PIDTag, out IParameterInfoV1 ParamInfo)
        {
            // Set to null first so a miss returns false with a null out value, never an unwrapped
            // host object.
            ParamInfo = null;

            IParameterInfoV1 Info;
            // Info is wrapped only when the lookup succeeds, because its value on failure is up to
            // the database.
            bool RetVal = m_Database.GetParameterInfo(PIDTag, out Info);
            if (RetVal == true)
            {
                ParamInfo = new CAdapterParameterInfoV1InterfaceToV1Interface(Info);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets information about each Parameter within a specific group.
        /// </summary>
        /// <returns>A Map of Parameter Information. An empty map is return for not found.</returns>
        public List<IParameterInfoV1> GetParametersFromPGN(uint PGNTag)
        {
            List<IParameterInfoV1> ParameterInfo = new List<IParameterInfoV1>();

            // An empty list from the database gives an empty list here, which means the group was
            // not found.
            IList<IParameterInfoV1> ParamInfo = m_Database.GetParametersFromPGN(PGNTag);
            foreach (IParameterInfoV1 Current in ParamInfo)
            {
                ParameterInfo.Add(new CAdapterParameterInfoV1InterfaceToV1Interface(Current));
            }

            return ParameterInfo;
        }

        /// <summary>
        /// Get the PGN Information based on a given PGN
        /// </summary>
        /// <param name="PGNTag">The PGN to find</param>
        /// <param name="PGNInfo">The PGN information -- Return Param</param>
        /// <returns>True if found, false if not</returns>
        public bool GetPGNInfo(uint PGNTag, out IPGNInfoV1 PGNInfo)
        {
            PGNInfo = null;

            IPGNInfoV1 Info;
            bool RetVal = m_Database.GetPGNInfo(PGNTag, out Info);
            if (RetVal == true)
            {
                PGNInfo = new CAdapterPGNInfoV1InterfaceToV1Interface(Info);
            }

            return RetVal;
        }

        #endregion

        #region Item Attributes

        /// <summary>
        /// Gets Item Attributes based on PID
        /// </summary>
        /// <param name="Datalink">The datalink to get the item from</param>
        /// <param name="PIDTag">The PID to get the item for</param>
        /// <param name="Item">The item -- Return Param</param>
        /// <returns>True if found false if not</returns>
        public bool GetItemAttributeFromPID(DATALINK Datalink, ulong PIDTag, out IItemAttributeV1 Item)
        {
            Item = null;

            IItemAttributeV1 FoundItem;
            bool RetVal = m_Database.GetItemAttributeFromPID(Datalink, PIDTag, out FoundItem);
            if (RetVal == true)
            {
                Item = new CAdapterItemAttributeV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets item attributes based on ItemTag
        /// </summary>
        /// <param name="Datalink">The datalink to get the item from</param>
        /// <param name="ItemTag">The ItemTag to search for</param>
        /// <param name="Item">The item -- Return Param</param>
        /// <returns>True if found false if not</returns>
        public bool GetItemAttributesFromItemTag(DATALINK Datalink, uint ItemTag, out IItemAttributeV1 Item)
        {
            Item = null;

            IItemAttributeV1 FoundItem;
            bool RetVal = m_Database.GetItemAttributesFromItemTag(Datalink, ItemTag, out FoundItem);
            if (RetVal == true)
            {
                Item = new CAdapterItemAttributeV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets item attributes based on ItemTag and ItemID
        /// </summary>
        /// <param name="Datalink">The datalink to get the item from</param>
        /// <param name="ItemTag">The ItemTag to search for</param>
        /// <param name="ItemID">The Item Id to search for</param>
        /// <param name="Item">The item -- Return Param</param>
        /// <returns>True if found false if not</returns>
        public bool GetItemAttributesFromItemAndID(DATALINK Datalink, uint ItemTag, UInt16 ItemID, out IItemAttributeV1 Item)
        {
            Item = null;

            IItemAttributeV1 FoundItem;
            bool RetVal = m_Database.GetItemAttributesFromItemAndID(Datalink, ItemTag, ItemID, out FoundItem);
            if (RetVal == true)
            {
                Item = new CAdapterItemAttributeV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets wether a given PID has an item database entry
        /// </summary>
        /// <param name="PIDTag">The PIDTag</param>
        /// <returns>True if the item exist, false if it doesnt</returns>
        public bool IsPIDWithNoItem(ulong PIDTag)
        {
            return m_Database.IsPIDWithNoItem(PIDTag);
        }

        /// <summary>
        /// Gets ECMTag Attributes
        /// </summary>
        /// <param name="Datalink">The datalink to get the attributes from</param>
        /// <param name="ECMTag">The ECMTag to look for</param>
        /// <param name="ECMAttribute">The ECM Tag Attributes -- Return Param</param>
        /// <returns>Found or not found</returns>
        public bool GetECMTagAttributes(DATALINK Datalink, uint ECMTag, out IECMTagAttributeV1 ECMAttribute)
        {
            ECMAttribute = null;

            IECMTagAttributeV1 FoundItem;
            bool RetVal = m_Database.GetECMTagAttributes(Datalink, ECMTag, out FoundItem);
            if (RetVal == true)
            {
                ECMAttribute = new CAdapterECMTagAttributeV1InterfaceToV1Interface(FoundItem);
            }
            
            return RetVal;
        }

        /// <summary>
        /// Gets the PIDAttributes
        /// </summary>
        /// <param name="Datalink">The datalink to get the attributes from</param>
        /// <param name="PIDTag">The PIDTag to look for</param>
        /// <param name="PIDAttribute">The PID Tag Attributes -- Return Param</param>
        /// <returns>Found or not found</returns>
        public bool GetPIDAttributes(DATALINK Datalink, ulong PIDTag, out IPIDAttributeV1 PIDAttribute)
        {
            PIDAttribute = null;

            IPIDAttributeV1 FoundItem;
            bool RetVal = m_Database.GetPIDAttributes(Datalink, PIDTag, out FoundItem);
            if (RetVal == true)
            {
                PIDAttribute = new CAdapterPIDAttributeV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets PID Descriptions
        /// </summary>
        /// <param name="Datalink">The datalink to get the description from</param>
        /// <param name="PIDTag">The PIDTag</param>
        /// <param name="PIDDescription">THe PID Description -- Return Param</param>
        /// <returns>Found or not found</returns>
        public bool GetPIDDescription(DATALINK Datalink, ulong PIDTag, out IPIDDescriptionV1 PIDDescription)
        {
            PIDDescription = null;

            IPIDDescriptionV1 FoundItem;
            bool RetVal = m_Database.GetPIDDescription(Datalink, PIDTag, out FoundItem);
            if (RetVal == true)
            {
                PIDDescription = new CAdapterPIDDescriptionV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        #endregion

        #region Feature

        /// <summary>
        /// Gets the Feature Attribute
        /// </summary>
        /// <param name="Datalink">The datalink to get the attributes from</param>
        /// <param name="FeatureTag">The features tag</param>
        /// <param name="FeatureAttr">The Feature Attribute -- Return Param</param>
        /// <returns>True if found, false if not found</returns>
        public bool GetFeatureAttr(DATALINK Datalink, string FeatureTag, out IFeatureAttrsV1 FeatureAttr)
        {
            FeatureAttr = null;

            IFeatureAttrsV1 FoundItem;
            bool RetVal = m_Database.GetFeatureAttr(Datalink, FeatureTag, out FoundItem);
            if (RetVal == true)
            {
                FeatureAttr = new CAdapterFeatureAttrsV1InterfaceToV1Interface(FoundItem);
            }

            return RetVal;
        }

        /// <summary>
        /// Gets a list of all the Feature Attributes
        /// </summary>
        /// <param name="Datalink">The datalink to get the attributes from</param>
        /// <returns>The Feature Attribute</returns>
        public List<IFeatureAttrsV1> GetFeatureAttrs(DATALINK Datalink)
        {
            List<IFeatureAttrsV1> FeatureAttrs = new List<IFeatureAttrsV1>();

            IEnumerable<IFeatureAttrsV1> FAttributes = m_Database.GetFeatureAttrs(Datalink);
            foreach (IFeatureAttrsV1 Current in FAttributes)
            {
                FeatureAttrs.Add(new CAdapterFeatureAttrsV1InterfaceToV1Interface(Current));
            }

            return FeatureAttrs;
        }

        /// <summary>
        /// Gets the Feature Group Items
        /// </summary>
        /// <param name="Datalink">The datalink to get the group items from</param>
        /// <param name="FeatureTag">The Feature Tag</param>
        /// <param name="FeatureGroupItems">The Feature Group Item -- Return Param</param>
        /// <returns>True if found, false if not</returns>
        public bool GetFeatureGroupItems(DATALINK Datalink, string FeatureTag, out List<IFeatureGroupItemsV1> FeatureGroupItems)
        {
            // A miss leaves this null rather than an empty list. Callers must check the return
            // value before using the list.
            FeatureGroupItems = null;

            List<IFeatureGroupItemsV1> FoundItems;
            bool RetVal = m_Database.GetFeatureGroupItems(Datalink, FeatureTag, out FoundItems);
            if (RetVal == true)
            {
                // The list is sized to FoundItems.Count. This assumes FoundItems is non-null
                // whenever RetVal is true.
                FeatureGroupItems = new List<IFeatureGroupItemsV1>(FoundItems.Count);

                foreach (IFeatureGroupItemsV1 Current in FoundItems)
                {
                    FeatureGroupItems.Add(new CAdapterFeatureGroupItemsV1InterfaceToV1Interface(Current));
                }
            }

            return RetVal;
        }

        #endregion

        #region PID

        /// <summary>
        /// Gets the PID. This is the entire class for all
        /// PID that removes the need for PIDInt, PIDFloat, and PID&lt;Type&gt;
        /// Using this method or the IPID will allow Link to set the PID at the source
        /// and the database.
        /// </summary>
        /// <param name="Datalink">The datalink to get the PID from</param>
        /// <param name="PIDTag">The tag to find</param>
        /// <param name="PID">The PID -- Return Param</param>
        /// <returns>True if the PID was found false if not</returns>
        public bool GetPIDValue(DATALINK Datalink, ulong PIDTag, out IPIDBaseV1 PID)
        {
            PID = null;

            IPIDBaseV1 FoundPID;
            // Overload resolution on the out type picks the IPIDBaseV1 lookup, not the IByteDataV1
            // one below.
            bool RetVal = m_Database.GetPIDValue(Datalink, PIDTag, out FoundPID);
            if (RetVal == true)
            {
                PID = new CAdapterPIDV1InterfaceToV1Interface(FoundPID);
            }

            return RetVal;
        }
        /// <summary>
        /// Sets the PID. This is the entire class for all PID that removes the need
        /// for PIDInt, PIDFloat, and PID&lt;Type&gt;
        /// Using this method or the IPID will allow Link to set the PID at the source
        /// and the database.
        /// </summary>
        /// <param name="Datalink">The datalink to get the PID from</param>
        /// <param name="PIDTag">The tag to find</param>
        /// <param name="PID">The PID to set</param>
        /// <param name="SaveToDatabase">Save to the database</param>
        public void SetPIDValue(DATALINK Datalink, ulong PIDTag, IPIDBaseV1 PID, bool SaveToDatabase)
        {
            // The PID is passed on unwrapped, unlike in SetDiagnosticCodes, so the database
            // receives whatever object the caller gave.
            m_Database.SetPIDValue(Datalink, PIDTag, PID, SaveToDatabase);
        }

        /// <summary>
        /// Gets the PID by using ByteData
        /// </summary>
        /// <param name="Datalink">The datalink for the pid</param>
        /// <param name="PIDTag">The pid tag</param>
        /// <param name="Data">The byte data if found -- Return Param</param>
        /// <returns>True if found, false if no</returns>
        public bool GetPIDValue(DATALINK Datalink, ulong PIDTag, out IByteDataV1 Data)
        {
            Data = null;

            IByteDataV1 FoundPID;
            // The same tag is read through the IByteDataV1 overload and wrapped in a byte data
            // adapter.
            bool RetVal = m_Database.GetPIDValue(Datalink, PIDTag, out FoundPID);
            if (RetVal == true)
            {
                Data = new CAdapterByteDataV1InterfaceToV1Interface(FoundPID);
            }

            return RetVal;
        }

        /// <summary>
        /// Sets the PID by using ByteData
        /// </summary>
        /// <param name="Datalink">The datalink for the pid</param>
        /// <param name="PIDTag">The pid tag</param>
        /// <param name="Data">The byte data to set</param>
        /// <param name="SaveToDatabase">True to save, False to Not</param>
        public void SetPIDValue(DATALINK Datalink, ulong PIDTag, IByteDataV1 Data, bool SaveToDatabase)
        {
            m_Database.SetPIDValue(Datalink, PIDTag, Data, SaveToDatabase);
        }

        #endregion

        #region Diagnostic Codes

        /// <summary>
        /// Gets the Diagnostic codes for a given datalink
        /// </summary>
        /// <param name="Datalink">The datalink to get the codes for</param>
        /// <returns>List of Diagnostic codes</returns>
        public List<IDiagnosticCodesV1> GetDiagnosticCodes(DATALINK Datalink)
        {
            List<IDiagnosticCodesV1> DiagnosticCodes = new List<IDiagnosticCodesV1>();

            IEnumerable<IDiagnosticCodesV1> DiagCodes = m_Database.GetDiagnosticCodes(Datalink);
            foreach (IDiagnosticCodesV1 CurrentCode in DiagCodes)
            {
                DiagnosticCodes.Add(new CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface(CurrentCode));
            }

            return DiagnosticCodes;
        }

        /// <summary>
        /// Updates the Diagnostic Code
        /// </summary>
        /// <param name="Datalink">The datalink for the diagnostic codes</param>
        /// <param name="CID">The CID for the diagnostic code</param>
        /// <param name="FMI">The FMI for the diagnostic code</param>
        /// <param name="DiagnosticCode">The diagnostic code to update</param>
        /// <param name="DeleteRow">Delete the row if it exist</param>
        public void SetDiagnosticCodes(DATALINK Datalink, int CID, byte FMI, IDiagnosticCodesV1 DiagnosticCode, bool DeleteRow)
        {
            // The incoming code is wrapped before it is passed on. An existing adapter is
            // unwrapped inside that constructor, so the database never receives an adapter wrapped
            // in another adapter.
            m_Database.SetDiagnosticCodes(Datalink, CID, FMI, new CAdapterDiagnosticCodesInterfaceV1InterfaceToV1Interface(DiagnosticCode), DeleteRow);
        }

        #endregion
        
        #region BDT

        /// <summary>
        /// Gets the BDT Files
        /// </summary>
        /// <returns>A list of BDT Files</returns>
        public List<IBDTFileV1> GetBDTFiles()
        {
            List<IBDTFileV1> BDTFiles = new List<IBDTFileV1>();

            IEnumerable<IBDTFileV1> Files = m_Database.GetBDTFiles();
            foreach (IBDTFileV1 Current in Files)
            {
                BDTFiles.Add(new CAdapterBDTFileV1InterfaceToV1Interface(Current));
            }

            return BDTFiles;
        }

        /// <summary>
        /// Sets the BDT Files
        /// </summary>
        /// <param name="BlockID">Sets the bloc id</param>
        /// <param name="Index">Sets the index</param>
        /// <param name="BDTFile">The bdt file to set</param>
        /// <param name="DeleteRow">Delete the row if set to true</param>
        public void SetBDTFile(int BlockID, int Index, IBDTFileV1 BDTFile, bool DeleteRow)
        {
            // BDTFile is passed on unwrapped.
            m_Database.SetBDTFile(BlockID, Index, BDTFile, DeleteRow);
        }

        /// <summary>
        /// Gets the BDT Defintions
        /// </summary>
        /// <returns>A list of BDT Definitions</returns>
        public List<IBDTDefinitionV1> GetBDTDefinitions()
        {
            List<IBDTDefinitionV1> BDTDefinitions = new List<IBDTDefinitionV1>();

            IEnumerable<IBDTDefinitionV1> Definitions = m_Database.GetBDTDefinitions();
            foreach (IBDTDefinitionV1 Current in Definitions)
            {
                BDTDefinitions.Add(new CAdapterBDTDefinitionV1InterfaceToV1Interface(Current));
            }

            return BDTDefinitions;
        }

        #endregion

        #region PID Changed

        /// <summary>
        /// Register for pid changed events
        /// </summary>
        /// <param name="PIDTag">The pid tag to watch for changes</param>
        /// <param name="NewEventHandler">The event handler to call when pid changed</param>
        public void RegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            // Delegated so that repeated registrations share a single host subscription per tag.
            m_PIDChangedList.RegisterForPIDChange(PIDTag, NewEventHandler);
        }

        /// <summary>
        /// UnRegister for pid changed events
        /// </summary>
        /// <param name="PIDTag">The pid tag to watch for changes</param>
        /// <param name="NewEventHandler">The event handler to call when pid changed</param>
        public void UnRegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            m_PIDChangedList.UnRegisterForPIDChange(PIDTag, NewEventHandler);
        }

        /// <summary>
        /// UnRegisters all of the events that were sent to the handler
        /// that are not currently handling events for this object.
        /// </summary>
        /// <param name="NewEventHandler">The Event Handler to remove</param>
        public void UnRegisterAllPIDChangeEvents(EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            // Removes only NewEventHandler from each tag. See
            // CAdapterPIDChanges.UnRegisterAllPIDChangeEvents.
            m_PIDChangedList.UnRegisterAllPIDChangeEvents(NewEventHandler);
        }

        #endregion

        #region Tests

        /// <summary>
        /// Gets the Test Command
        /// </summary>
        /// <param name="Datalink">The Datalink for the test command to look for</param>
        /// <param name="Feature">The feature to look for</param>
        /// <param name="FoundTest">The test command found -- Return Param</param>
        /// <returns>True Command is found, False is not</returns>
        public bool GetTestCommand(DATALINK Datalink, string Feature, out ITestCommandV1 FoundTest)
        {
            FoundTest = null;

            ITestCommandV1 Found;
            // The test command is looked up by feature name on the datalink. It is wrapped only
            // when found.
            bool RetVal = m_Database.GetTestCommand(Datalink, Feature, out Found);
            if (RetVal == true)
            {
                FoundTest = new CAdapterTestCommandV1InterfaceToV1Interface(Found);
            }

            return RetVal;
        }

        #endregion

        #endregion
    }
}
