/*
 * Serves CDL diagnostic requests in two families: list requests that return every matching code as
 * three-byte entries, and per-code requests that name a CID and FMI. The per-code requests ask for
 * information, an ASCII label, a histogram or a clear. The logged family reads active and logged
 * codes, and the event family reads previously active, cleared and not-active codes, both through
 * CDiagnosticCodesPlugin. ProcessMessage routes by the full PID. Replies are written into the
 * first PID record of the incoming message and sent through the plugin host, several times over
 * when the data is split into chunks.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Common.States;
using Common.Static.Managers;

using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

using UnversionedData.Functions;

namespace DiagnosticCodesManager
{
    public class CCDLDiagnostics : CState
    {
        /// <summary>
        /// Common request kinds that both member-code numberings are mapped to, so the reply code
        /// below needs only one branch per kind.
        /// </summary>
        private enum RequestInfoType
        {
            REQUEST_ASCII = 0,
            REQUEST_CLEAR = 1,
            REQUEST_CLEARALL = 2,
            REQUEST_INFORMATION = 3,
            REQUEST_HISTOGRAM = 4
        }

        /// <summary>
        /// Two-bit member codes taken from the top bits of the fourth data byte of a 0x83 request.
        /// </summary>
        private const int m_REQUEST_LOGGED_ASCII = 0;
        private const int m_REQUEST_LOGGED_CLEARCOUNT = 1;
        private const int m_REQUEST_LOGGED_CLEARALLCOUNT = 2;
        private const int m_REQUEST_LOGGED_INFORMATION = 3;
        
        /// <summary>
        /// Three-bit member codes for a 0x8C request. Values 2 to 5 match none of these and leave
        /// the request treated as an information request.
        /// </summary>
        private const int m_REQUEST_EVENT_INFORMATION = 0;
        private const int m_REQUEST_EVENT_HISTOGRAM = 1;
        private const int m_REQUEST_EVENT_ASCII = 6;
        private const int m_REQUEST_EVENT_CLEARCOUNT = 7;

        public CCDLDiagnostics( Common.States.IStateManager Manager )
            : base( Manager, -1L )
        {
        }

        public override bool CanProcessMessage( IDataLinkMessageV1 MessageToProcess )
        {
            List< IPIDBaseV1 > PIDs;
            ulong PID = 0L;
            bool bProcessMessage = false;

            ICDLMessageV1 CDLMessage = MessageToProcess as ICDLMessageV1;

            PIDs = MessageToProcess.GetPIDDataList();
            // Only messages that expose ICDLMessageV1 and have at least one PID record are
            // considered.
            if( CDLMessage != null && PIDs.Count > 0 )
            {
                PID = PIDs[0].PID;

                if( MessageToProcess.IsReadRequest )
                {
                    switch( PID )
                    {
                        case 0x82:            //  CDL Logged Diagnostic Code Request
                        case 0x8B:            //  CDL Historic Diagnostic Code Request
                            bProcessMessage = true;
                            break;

                        default:
                            break;
                    }
                }
                else if( (int)CDLMessage.CommandCode == -65535 )
                {
                    switch( PID )
                    {
                        case 0x83:            //  CDL Logged Diagnostic Code Request with Code
                        case 0x8C:            //  CDL Historic Diagnostic Code Request with Code
                            bProcessMessage = true;
                            break;

                        default:
                            break;
                    }
                }
            }

            return bProcessMessage;
        }

        public CState ProcessDiagnosticListRequest( IDataLinkMessageV1 MessageToProcess )
        {
            CState State = this;
            List<byte> Data = null;
            ulong ulPID;
            List< IPIDBaseV1 > PIDs;
            List< IDiagnosticCodesV1 > Codes = null;
            byte bFMIData = 0;

            PIDs = MessageToProcess.GetPIDDataList();
            if( PIDs.Count > 0 )
            {
                // The PID is masked to its low byte here, while ProcessMessage routes on the full
                // value.
                ulPID = PIDs[ 0 ].PID & 0xff;

                switch( ulPID )
                {
                    case 0x82:          //  Logged Diagnostic Codes
                        Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics( new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.STATUS_ACTIVECODE,
                                CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE,
                                CDLATAStatusCodes.STATUS_LOGGEDCODE
                            } );
                        break;

                    case 0x8B:          //  ECM Invented Codes
                        Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics( new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.previouslyActive,
                                CDLATAStatusCodes.STATUS_ANYCLEAREDCODE,
                                CDLATAStatusCodes.STATUS_NOTACTIVECODE
                            } );
                        break;

                    default:
                        break;
                }

                if( Codes != null && Data == null )
                {
                    Data = new List<byte>( Codes.Count + 1 );

                    foreach( IDiagnosticCodesV1 CurrentCode in Codes )
                    {
                        // Each entry is three bytes: CID high byte, CID low byte, then a
                        // status/FMI byte.
                        Data.Add( (byte)( CurrentCode.CID.CID >> 8 ) );
                        Data.Add( (byte)CurrentCode.CID.CID );
                        
                        if( ulPID == 0x8b )
                        {
                            // Event entries set bit 5 when the code has any histogram data and
                            // keep five FMI bits. Example: FMI 0x12 with histogram data gives 0x20
                            // | 0x12 = 0x32.
                            Data.Add( (byte)( ( Convert.ToInt32( CurrentCode.HistogramData.Count > 0 ) << 5 ) | ( CurrentCode.FMI.FMI & 0x1f ) ) );
                        }
                        else
                        {
                            // Logged entries keep four FMI bits and mark active-only codes with
                            // 0x20 and logged-only codes with 0x40. Logged-and-active codes get
                            // neither bit.
                            bFMIData = (byte)( CurrentCode.FMI.FMI & 0x0f );

                            if( CurrentCode.Status == (int)CDLATAStatusCodes.STATUS_ACTIVECODE )
                            {
                                bFMIData |= 0x20;
                            }
                            else if( CurrentCode.Status == (int)CDLATAStatusCodes.STATUS_LOGGEDCODE )
                            {
                                bFMIData |= 0x40;            
                            }

                            Data.Add( bFMIData );
                        }

                        // After the seventh entry Data holds 21 bytes, so each reply carries seven
                        // codes. The rest follow in further replies on the same message.
                        if( Data.Count > 20 )
                        {
                            PIDs[ 0 ].UpdateData( Data, false );
                            Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response( MessageToProcess );

                            Data.Clear();
                        }
                    }

                    // If the code count is an exact multiple of seven, the last chunk was already
                    // sent, so the trailing empty reply is suppressed. An empty code list still
                    // sends one empty reply.
                    if( Data.Count == 0 && Codes.Count > 0 )
                    {
                        Data = null;
                    }
                }
                else if( Data == null )
                {
                    // Reached only when the PID is neither list PID, since both list PIDs set
                    // Codes.
                    Data = new List<byte>( 1 ) { 0 };
                }

                if( Data != null )
                {
                    PIDs[ 0 ].UpdateData( Data, false );
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response( MessageToProcess );
                }
            }

            return State;
        }

        private CState ProcessAdditionalDataMessage( IDataLinkMessageV1 MessageToProcess )
        {
            /*  Additional Data message is broken into several status commands:
             *      Request Diagnostic Log ASCII String
             *      Clear Diagnostic Log
             *      Clear All Codes
             *      Request Information
             *  
             *  The request contains 0x83 (or 0x8C) with PID data that contains
             *  the CID code for the desired command.
             *  
             *  The request is updated with 0x84 (or 0x8D) and additional, command-specific
             *  data.
             */

            CState State = this;
            List<byte> Data = null;
            ulong ulPID;
            List< IPIDBaseV1 > PIDs;
            IPIDBaseV1 PIDData = null;
            List< IDiagnosticCodesV1 > Codes = null;
            IDiagnosticCodesV1 Code = null;
            byte bFMIData = 0;
            ushort wCID = 0;
            int nMemberCode = 0;
            byte bFMIMask = 0;
            bool ClearAll = false;
            RequestInfoType RequestInfo = RequestInfoType.REQUEST_INFORMATION;
            CDLATAStatusCodes StatusCode = CDLATAStatusCodes.STATUS_LOGGEDCODE;
            string sCodeName = string.Empty;

            PIDs = MessageToProcess.GetPIDDataList();
            if( PIDs.Count > 0 )
            {
                PIDData = PIDs[ 0 ];
                ulPID = PIDData.PID & 0xff;

                // At least four data bytes are needed: bytes 1 and 2 form the CID, and byte 3
                // holds the member code and FMI; byte 0 is not read. A shorter request leaves Code
                // null and gets an empty reply under its original PID.
                if( PIDData.DataLength > 3 )
                {
                    wCID = (ushort)( ( PIDData[ 1 ] << 8 ) | PIDData[ 2 ] );
                    bFMIData = PIDData[ 3 ];

                    if( ulPID == 0x83 )
                    {
                        // CDL sent  a CommandStatus
                        sCodeName = @"Code Name";
                        StatusCode = CDLATAStatusCodes.STATUS_LOGGEDCODE;

                        // Example: a byte 3 of 0x85 gives member code 2, a clear-all, and FMI 5.
                        nMemberCode = bFMIData >> 6;
                        bFMIMask = 0x0f;
                        bFMIData &= bFMIMask;

                        switch( nMemberCode )
                        {
                            case m_REQUEST_LOGGED_ASCII:
                                RequestInfo = RequestInfoType.REQUEST_ASCII;
                                break;

                            case m_REQUEST_LOGGED_CLEARALLCOUNT:
                                ClearAll = true;
                                RequestInfo = RequestInfoType.REQUEST_CLEARALL;
                                break;

                            case m_REQUEST_LOGGED_CLEARCOUNT:
                                RequestInfo = RequestInfoType.REQUEST_CLEAR;
                                break;

                            case m_REQUEST_LOGGED_INFORMATION:
                                RequestInfo = RequestInfoType.REQUEST_INFORMATION;
                                break;

                            default:
                                break;
                        }

                        // Respond with a command status message
                        MessageToProcess.PID = 0x84;

                        // Get a list of any logged codes
                        Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics( new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.STATUS_ACTIVECODE,
                                CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE,
                                CDLATAStatusCodes.STATUS_LOGGEDCODE
                            } );
                    }
                    else if( ulPID == 0x8C )
                    {
                        // CDL sent an Event message
                        sCodeName = "ECM Invented Code";
                        StatusCode = CDLATAStatusCodes.STATUS_NOTACTIVECODE;

                        // Example: a byte 3 of 0xC3 gives member code 6, an ASCII request, and FMI
                        // 3.
                        nMemberCode = bFMIData >> 5;
                        bFMIMask = 0x1f;
                        bFMIData &= bFMIMask;

                        switch( nMemberCode )
                        {
                            case m_REQUEST_EVENT_INFORMATION:
                                RequestInfo = RequestInfoType.REQUEST_INFORMATION;
                                break;

                            case m_REQUEST_EVENT_HISTOGRAM:
                                RequestInfo = RequestInfoType.REQUEST_HISTOGRAM;
                                break;

                            case m_REQUEST_EVENT_ASCII:
                                RequestInfo = RequestInfoType.REQUEST_ASCII;
                                break;

                            case m_REQUEST_EVENT_CLEARCOUNT:
                                RequestInfo = RequestInfoType.REQUEST_CLEAR;
                                break;

                            default:
                                break;
                        }

                        // Respond with a command status message
                        MessageToProcess.PID = 0x8D;

                        // Get a list of any event codes
                        Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics( new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.previouslyActive,
                                CDLATAStatusCodes.STATUS_ANYCLEAREDCODE,
                                CDLATAStatusCodes.STATUS_NOTACTIVECODE
                            } );
                    }
                }

                if( Codes != null )
                {
                    foreach( IDiagnosticCodesV1 CurrentCode in Codes )
                    {
                        // Clear-all saves every code whose status matches StatusCode: logged only
                        // for 0x83, not active for 0x8C. Code ends up as the last code in the
                        // list, and the reply header still uses the request's CID.
                        if( RequestInfo == RequestInfoType.REQUEST_CLEARALL )
                        {
                            Code = CurrentCode;
                            if( CurrentCode.Status == (int)StatusCode )
                            {
                                /*  We can't remove, nor change the ID to previous active, because the CDL
                                 *  may have moved on to a different code, which would break our reference
                                 *  and link to the original CDL Code.
                                 */
                                Code.Status = (int)CDLATAStatusCodes.STATUS_NOTACTIVECODE;
                                CDiagnosticCodesPlugin.SetATACDLDiagnostic( CurrentCode );
                            }
                        }
                        else
                        {
                            // Other requests take the first code whose CID equals the requested
                            // one and whose FMI, masked to the family's width, equals the
                            // requested FMI.
                            if( CurrentCode.CID.CID == wCID && (CurrentCode.FMI.FMI & bFMIMask) == bFMIData )
                            {
                                Code = CurrentCode;
                                break;
                            }
                        }
                    }
                }

                if( Code != null )
                {
                    Data = new List<byte>();

                    Data.Add( (byte)( wCID >> 8 ) );
                    Data.Add( (byte)wCID );

                    if( RequestInfo == RequestInfoType.REQUEST_CLEAR )
                    {
                        // A clear changes the code only when its status matches the family's
                        // StatusCode; otherwise ClearAll keeps its earlier value.
                        if( Code.Status == (int)StatusCode )
                        {
                            /*  We can't remove, nor change the ID to previous active, because the CDL
                             *  may have moved on to a different code, which would break our reference
                             *  and link to the original CDL Code.
                             */
                            Code.Status = (int)CDLATAStatusCodes.STATUS_NOTACTIVECODE;
                            // ClearAll takes the result of the save and feeds the status bit of
                            // the reply byte below.
                            ClearAll = CDiagnosticCodesPlugin.SetATACDLDiagnostic( Code );
                        }
                    }

                    if( ulPID == 0x83 )
                    {
                        // Logged reply byte: member code in bits 6-7, bit 5 set when ClearAll is
                        // false, and FMI in the low nibble. Example: member 1, a save returning
                        // true, FMI 5 gives 0x45; if the save is skipped it gives 0x65. A
                        // clear-all always leaves bit 5 clear.
                        Data.Add( (byte)( ( nMemberCode << 6 ) | ( (byte)Convert.ToInt32( !ClearAll ) << 5 ) | ( bFMIData & 0x0f ) ) );
                    }
                    else if( ulPID == 0x8C )
                    {
                        // In the event family ClearAll is set only by the save, so a clear whose
                        // save is skipped or returns false replies with member code 5 instead of
                        // 7.
                        if( RequestInfo == RequestInfoType.REQUEST_CLEAR && !ClearAll )
                        {
                            nMemberCode = 5;
                        }

                        Data.Add( (byte)( ( nMemberCode << 5 ) | ( bFMIData & 0x1f ) ) );
                    }

                    // Information adds six bytes after the three-byte header: count, first value
                    // high and low, last value high and low, and the level, each truncated to one
                    // byte. The ASCII branch instead appends a label such as "Code Name 1A3-05"
                    // for CID 0x1A3 and FMI 5, converted by HelperFunctions.AsciiStringToByteList.
                    if( RequestInfo == RequestInfoType.REQUEST_INFORMATION)
                    {
                        //  0x84 Message
                        //(~ --- N Occurrences
                        Data.Add( (byte)Code.Count );
                        
                        //(~ --- Earliest Occurrence (Hours hi and lo)
                        Data.Add( (byte)( Code.First >> 8 ) );
                        Data.Add( (byte)Code.First );

                        //(~ --- Latest Occurrence (Hours hi and lo)
                        Data.Add( (byte)( Code.Last >> 8 ) );
                        Data.Add( (byte)Code.Last );

                        //(~ --- Detection level (value from enum)
                        Data.Add( (byte)Code.SecurityLevel );
                    }
                    else if( RequestInfo == RequestInfoType.REQUEST_ASCII )
                    {
                        // 0x84 message
                        //(~ Additional information : Characters (send only if requested)
                        Data.AddRange( HelperFunctions.AsciiStringToByteList( string.Format( "{0} {1:X2}-{2:X2}", sCodeName, wCID, bFMIData ) ) );
                    }
                    else if( RequestInfo == RequestInfoType.REQUEST_HISTOGRAM )
                    {
                        // for each histogram range, send...
                        List<byte> ContinuingData;
                        // The three-byte header is saved so that every histogram chunk starts with
                        // it again.
                        ContinuingData = new List<byte>();
                        ContinuingData.AddRange( Data );

                        foreach( IEventHistogramDataV1 HistogramData in Code.HistogramData )
                        {
                            Data.Add( (byte)( HistogramData.Range >> 8 ) );
                            Data.Add( (byte)HistogramData.Range );
                            Data.Add( (byte)HistogramData.Occurrence );

                            // Each range adds three bytes, so a chunk is sent after six ranges (3
                            // + 18 = 21 bytes) and the next chunk restarts from the header.
                            if( Data.Count > 20 )
                            {
                                PIDs[ 0 ].UpdateData( Data, false );
                                Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response( MessageToProcess );

                                Data.Clear();
                                Data.AddRange( ContinuingData );
                            }
                        }

                        // Three 0xFF bytes close the final chunk, which is sent even when the code
                        // has no ranges. Data is then set to null so the common send below does
                        // not repeat it.
                        Data.Add( 0xff );
                        Data.Add( 0xff );
                        Data.Add( 0xff );

                        PIDs[ 0 ].UpdateData( Data, false );
                        Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response( MessageToProcess );

                        Data = null;
                    }
                }
                else
                {
                    // When no code matches, the reply is empty; it goes out as 0x84 or 0x8D when
                    // the request was long enough to set that PID.
                    Data = new List< byte >( 1 );
                }

                if( Data != null )
                {
                    PIDs[ 0 ].UpdateData( Data, false );
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response( MessageToProcess );
                }
            }

            return State;
        }

        public override CState ProcessMessage( IDataLinkMessageV1 MessageToProcess )
        {
            CState State = this;
            ulong ulPID;
            List< IPIDBaseV1 > PIDs;

            PIDs = MessageToProcess.GetPIDDataList();
            if( PIDs.Count > 0 )
            {
                // Routing uses the whole PID with no masking, the same values CanProcessMessage
                // accepts.
                ulPID = PIDs[ 0 ].PID;

                switch( ulPID )
                {
                    case 0x82:           // Logged diagnostic code list
                    case 0x8B:           // ECM Invented codes
                        State = ProcessDiagnosticListRequest( MessageToProcess );
                        break;

                    case 0x83:            // Logged diagnostic codes
                    case 0x8C:            // Historical codes
                        State = ProcessAdditionalDataMessage( MessageToProcess );
                        break;

                    default:
                        break;
                }
            }

            return State;
        }
    }
}
