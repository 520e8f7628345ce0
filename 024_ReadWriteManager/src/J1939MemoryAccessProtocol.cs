/*
 * Serves J1939 memory-access requests: a DM14 of at least 8 bytes is decoded into a read or write
 * command and a 24-bit address from bytes 2 to 4. Reads are answered at once from CDL storage
 * (byte 5 is 0x80) or J1939 storage (byte 5 is 0), with a status reply before and after the DM16
 * data. Writes go to a new J1939MemoryAccessProtocolWriteDM16 state that waits for the DM16
 * holding the data. GetCDLPID maps an address onto a database parameter and is shared with the
 * write and password states.
 */
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.J1939PGNs;
using UnversionedData.Functions;
using System.Collections.Generic;

namespace ReadWriteManager
{
	class J1939MemoryAccessProtocol : ReadWriteBase
	{
		public J1939MemoryAccessProtocol(IStateManager StateManager) : base(StateManager, -1L)
		{
		}
		protected J1939MemoryAccessProtocol(IStateManager StateManager, long Timeout) : base(StateManager, Timeout)
		{
		}
		
		#region CStateBase OverrideMethods
		
		public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			bool CanProcessMessage = false;
			List<IPIDBaseV1> DataList = MessageToProcess.GetPIDDataList();
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			if ( DataList.Count > 0 && J1939Message != null )
			{
				if ( (int)J1939Message.PGN == 55552 ) //DM14
				{
					CanProcessMessage = true;
				}
			}
			
			return CanProcessMessage;
		}
		
		public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			CState NextState = this;
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			if ( J1939Message != null )
			{
				List<IPIDBaseV1> DataList = MessageToProcess.GetPIDDataList();
				if ( (int)J1939Message.PGN == 55552 && DataList.Count > 0 ) //DM14
				{
					IPIDBaseV1 PID = DataList[0];
					if ( PID.DataLength >= 8 )
					{
						// Bits 1 to 3 of byte 1 hold the command: 0x02 gives (2 & 14) >> 1 = 1, a
						// read, 0x04 gives 2, a write, and any other value is ignored.
						if ( ((PID[1] & 14) >> 1) == 1 ) //Read Request
						{
							HandleRead(J1939Message, PID);
						}
						else if ( ((PID[1] & 14) >> 1) == 2 ) //Write Request
						{
							HandleWrite(J1939Message, PID);
						}
					}
				}
			}
			// Stays in this state for every message.
			return NextState;
		}
		#endregion

		public static ulong GetCDLPID(uint PGN)
		{
			ulong CDLPIDToReturn = 0UL;
			// Address 0x1234 becomes 0x04001234; the first parameter registered under it supplies
			// the tag, and with none the combined value itself is returned.
			uint CDLPGN = 0x04000000 | PGN;
			List<IParameterInfoV1> ParametersWithSamePGN = Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParametersFromPGN(CDLPGN);
			if ( ParametersWithSamePGN.Count > 0 )
			{
				CDLPIDToReturn = ParametersWithSamePGN[0].PIDTag;
			}
			else
			{
				CDLPIDToReturn = CDLPGN;
			}
			
			return CDLPIDToReturn;
		}
		
		protected void HandleWrite(IJ1939MessageV1 J1939Message, IPIDBaseV1 PID)
		{
			IDataLinkMessageV1 DM14Message;
			// The write state gets a copy of the DM14, which its Start uses to decide whether it
			// starts.
			J1939Message.Copy(out DM14Message);
			
			Manager.StartNewState(new J1939MemoryAccessProtocolWriteDM16(Manager, (IJ1939MessageV1)DM14Message));
		}
		
		protected void HandleRead(IJ1939MessageV1 J1939Message, IPIDBaseV1 PID)
		{
			bool SendMapResponse = false;
			IDataLinkMessageV1 DM16Message;
			// A copy carries the status replies, so J1939Message itself can be turned into the
			// DM16 data reply.
			J1939Message.Copy(out DM16Message);
			
			if ( PID[5] == 0x80 ) //CDL Storage location
			{
				// Bytes 2 to 4 form the address, low byte first: 0x34, 0x12, 0x00 give 0x1234.
				ulong RequestedPID = (ulong)(PID[4] << 16 | PID[3] << 8 | PID[2]);
				
				GetCDLPIDValue(RequestedPID, PID);
				
				// Multi-byte map entries get their own length byte here, capped at 0xFF, ahead of
				// the common length byte added below.
				if ( HelperFunctions.IsJ1939MapMultiByte(RequestedPID) )
				{
					if ( PID.DataLength > 0xFF )
					{
						PID.Insert(0, 0xFF);
					}
					else
					{
						PID.Insert(0, (byte)PID.DataLength);
					}
				}
				
				SendMapResponse = true;
			}
			else if ( PID[5] == 0 ) //J1939 Storage location
			{
				ulong RequestedPID = (ulong)(PID[4] << 16 | PID[3] << 8 | PID[2]);
				uint PGN = 0;
				bool InESecureArea = false;
				bool StopReadEvent = false;

				// CJ1939Manager also reports whether the address is in the secure area; only then
				// is a reply sent, though the grid is always updated.
				PID.Copy(CJ1939Manager.GetJ1939PIDValue(RequestedPID, out InESecureArea, out StopReadEvent));

				IParameterInfoV1 ParameterInfo;

				if ( Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(RequestedPID, out ParameterInfo) )
				{
					PGN = ParameterInfo.PGNTag;
				}
				ReadWritePluginManager.UpdateGrid(DATALINK.CDL, RequestedPID, PGN, PID.GetAllData());
				
				if ( InESecureArea )
				{
					SendMapResponse = true;
				}
			}
			// No reply goes out when byte 5 is neither 0x80 nor 0, or for J1939 storage outside
			// the secure area.
			if ( SendMapResponse )
			{
				SendMapResponseMessage(DM16Message as IJ1939MessageV1, "0111FFFFFFFFFFFF");
				
				// The DM16 data gets a length byte, 0xFF when over 7 bytes, then 0xFF padding up
				// to 7 bytes: 2 value bytes become 02 v v FF FF FF FF.
				if ( PID.DataLength > 7 )
				{
					PID.Insert(0, 0xFF);
				}
				else
				{
					PID.Insert(0, (byte)PID.DataLength);
				}
				
				while ( PID.DataLength < 7 )
				{
					PID.Add(0xFF);
				}
				J1939Message.PGN = (PGN)55040;   //DM16
				Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(J1939Message);
				SendMapResponseMessage(DM16Message as IJ1939MessageV1, "0019FFFFFFFF0000");
			}
		}
		
		protected virtual void SendMapResponseMessage(IJ1939MessageV1 J1939Message, string Message)
		{
			List<IPIDBaseV1> DataList = J1939Message.GetPIDDataList();
			if ( DataList.Count == 0 )
			{
				// An empty list gets a new PID entry so the status string has somewhere to go.
				DataList.Add(Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IPIDBaseV1, ulong>(0));
				J1939Message.SetPIDDataList(DataList);
			}
			IPIDBaseV1 PID = DataList[0];
			PID.UpdateData(Message, false);
			// Every status reply goes out with PGN 55296, whatever PGN the message had.
			J1939Message.PGN = (PGN)55296;
			Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(J1939Message);
		}
		
		protected void GetCDLPIDValue(ulong PID, IPIDBaseV1 PIDData)
		{
			// The address is mapped to a parameter tag; two tags are built live instead of read
			// from storage.
			uint CDLPGN = (uint)(0x04000000 | PID);
			PID = GetCDLPID(CDLPGN);
			if ( PID == 0xFFFFFFA3 ) //Security Level
			{
				PIDData.ClearData();
				PIDData.Add((byte)Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel);
			}
			else if ( PID == 0xFFFFF4E5 ) //J1939-71 Time
			{
				IByteDataV1 RTCData = CDateTimeManager.GetRealTimeClock(DATALINK.CDL, PID);
				PIDData.ClearData();
				if ( RTCData != null )
				{
					PIDData.PIDData.Copy(RTCData);
				}
				else
				{
					// With no clock value a single 0 byte is returned.
					PIDData.Add(0);
				}
			}
			else
			{
				PIDData.Copy(GetPID(DATALINK.CDL, PID));
			}
			// The grid is updated under the mapped tag, not the raw address.
			ReadWritePluginManager.UpdateGrid(DATALINK.CDL, PID, CDLPGN, PIDData.GetAllData());
		}
	}
}
