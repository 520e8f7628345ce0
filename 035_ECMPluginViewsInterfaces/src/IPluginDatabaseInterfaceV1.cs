/*
 * Database services handed to a plug-in at Initialize. They cover lookups of descriptions,
 * attributes, parameters and PGN info keyed by data link and tag, PID value storage,
 * diagnostic-code and BDT file rows, and PID-change subscriptions. Single-row lookups return a
 * bool and pass the row through an out parameter, while list lookups return the collection
 * directly.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Inteface to Database Object.
  /// </summary>
  public interface IPluginDatabaseInterfaceV1
  {
    /// <summary>
    /// Index selects the scaling entry, and both scale and offset come back through out parameters.
    /// </summary>
    bool GetUnitScalingAndOffset( int Index, out double ScaleFactor, out double Offset );
    bool GetScaleFactor( int Index, out double ScaleFactor );

    List<ICIDDescriptionsV1> GetCIDDescriptions( DATALINK Datalink );
    List<ISPNDescriptionsV1> GetSPNDescriptions();
    bool GetTestCommand( DATALINK Datalink, string Feature, out ITestCommandV1 FoundTestCommand );
    List<IFMIDescriptionsV1> GetFMIDescriptions();
    List<IMIDDescriptionsV1> GetMIDDescriptions( DATALINK Datalink );
    List<IDiagnosticCodeExceptionsV1> GetDiagnosticCodeExceptions( DATALINK Datalink );
    bool GetParameterInfo( UInt64 PIDTag, out IParameterInfoV1 ParamInfo );
    List<IParameterInfoV1> GetParametersFromPGN( UInt32 PGNTag );
    bool GetPGNInfo( UInt32 PGNTag, out IPGNInfoV1 PGNInfo );
    bool GetItemAttributeFromPID( DATALINK Datalink, UInt64 PIDTag, out IItemAttributeV1 Item );
    bool GetItemAttributesFromItemAndID( DATALINK Datalink, UInt32 ItemTag, UInt16 ItemID, out IItemAttributeV1 Item );
    bool GetItemAttributesFromItemTag( DATALINK Datalink, UInt32 ItemTag, out IItemAttributeV1 Item );
    bool GetPIDDescription( DATALINK Datalink, UInt64 PIDTag, out IPIDDescriptionV1 PIDDescription );
    bool IsPIDWithNoItem( UInt64 PIDTag );
    bool GetECMTagAttributes( DATALINK Datalink, UInt32 ECMTag, out IECMTagAttributeV1 ECMAttribute );
    bool GetPIDAttributes( DATALINK Datalink, UInt64 PIDTag, out IPIDAttributeV1 PIDAttribute );
    bool GetFeatureAttr( DATALINK Datalink, string FeatureTag, out IFeatureAttrsV1 FeatureAttr );
    List<IFeatureAttrsV1> GetFeatureAttrs( DATALINK Datalink );
    bool GetFeatureGroupItems( DATALINK Datalink, string FeatureTag, out List<IFeatureGroupItemsV1> FeatureGroupItems );
    /// <summary>
    /// The two overloads read the same PID tag either as a full IPIDBaseV1 or as bare bytes;
    /// SetPIDValue mirrors them and adds a SaveToDatabase flag.
    /// </summary>
    bool GetPIDValue( DATALINK Datalink, UInt64 PIDTag, out IPIDBaseV1 PID );
    bool GetPIDValue( DATALINK Datalink, UInt64 PIDTag, out IByteDataV1 Data );
    void SetPIDValue( DATALINK Datalink, UInt64 PIDTag, IPIDBaseV1 PID, bool SaveToDatabase );
    void SetPIDValue( DATALINK Datalink, UInt64 PIDTag, IByteDataV1 Data, bool SaveToDatabase );
    List<IDiagnosticCodesV1> GetDiagnosticCodes( DATALINK Datalink );
    /// <summary>
    /// CID and FMI together address the diagnostic row, and DeleteRow is passed along with the row
    /// object.
    /// </summary>
    void SetDiagnosticCodes( DATALINK Datalink, int CID, byte FMI, IDiagnosticCodesV1 DiagnosticCode, bool DeleteRow );

    /// <summary>
    /// Subscriptions take a PID tag and a handler, so unregistering needs the same pair, while
    /// UnRegisterAllPIDChangeEvents takes only the handler and so is not limited to one tag.
    /// </summary>
    void RegisterForPIDChange( UInt64 PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler );
    void UnRegisterForPIDChange( UInt64 PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler );
    void UnRegisterAllPIDChangeEvents( EventHandler<CPIDChangeEventArgsV1> NewEventHandler );

    List<IBDTFileV1> GetBDTFiles();
    List<IBDTDefinitionV1> GetBDTDefinitions();
    /// <summary>
    /// BDT rows are addressed by BlockID and Index, matching the IBDTFileV1 properties.
    /// </summary>
    void SetBDTFile( int BlockID, int Index, IBDTFileV1 BDTFile, bool DeleteRow );
  }//End Interface

}//End NameSpace
