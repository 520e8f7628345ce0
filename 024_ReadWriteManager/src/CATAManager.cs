/*
 * Answers ATA read and write requests and the SEND_ID command for a simulated ECU, and returns
 * itself as the next state for every message. CanProcessMessage claims any read or write request
 * whose first PID is outside a fixed exclusion list, leaving those PIDs to other states.
 * ProcessMessage fills or stores that first PID through the ReadWriteBase helpers, mirrors the
 * value to the grid and replies through the plugin host. A few PIDs are special: the ECU ID and
 * security level come from settings, a password write and the supported-packets read hand off to
 * new states, and two write PIDs edit the locked parameter list.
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
	class CATAManager : ReadWriteBase
	{
		public CATAManager(IStateManager StateManager) : base(StateManager, -1L)
		{
		}
		
		#region CStateBase OverrideMethods
		
		public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			bool CanProcessMessage = false;
			List<IPIDBaseV1> DataList;
			ulong PID;
			
			IATAMessageV1 ATAMessage = MessageToProcess as IATAMessageV1;
		
			if ( MessageToProcess.IsReadRequest || MessageToProcess.IsWriteRequest )
			{
				DataList = MessageToProcess.GetPIDDataList();
				if ( DataList.Count > 0 )
				{
					PID = DataList[0].PID;
					// When bits 8 to 15 equal 0xFB, only the low byte is kept for the switch, so
					// 0xFB2E is matched as 0x2E and declined.
					if ( (PID & 0xFF00) == 0xFB00 )
					{
						PID &= 0xFF;
					}
					// Listed PIDs are declined so that another state can handle them, and any
					// other first PID is accepted; a request with an empty PID list is declined.
					switch ( PID )
					{
						case 0x2E:
						case 0x36:
						case 0x34:
						case 0x90:
						case 0x91:
						case 0x92:
						case 0x95:
						case 0x96:
						case 0x98:
						case 0x99:
						case 0x9A:
						case 0x9C:
							CanProcessMessage = false;
							break;
						default:
							CanProcessMessage = true;
							break;
					}
				}
			}
			else if ( ATAMessage != null )
			{
				// Messages that are neither read nor write requests are accepted only when they
				// are ATA messages carrying SEND_ID.
				if ( ATAMessage.CommandCode == ECMPlugin.Views.ATACommandCodes.CommandCodes.SEND_ID ) //VCI module configuration
				{
					CanProcessMessage = true;
				}
			}

			return CanProcessMessage;
		}
		
		public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			CState NextState = this;

			IPIDBaseV1 PID;
			List<IPIDBaseV1> DataList;
			IPIDAttributeV1 PIDAttributes;

			IATAMessageV1 ATAMessage = MessageToProcess as IATAMessageV1;

			bool SendATAResponse = false;
			
			if ( ATAMessage != null && ATAMessage.CommandCode == ECMPlugin.Views.ATACommandCodes.CommandCodes.SEND_ID ) //VCI module configuration
			{
				// SEND_ID is answered by passing the message straight back to the host.
				Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageToProcess);
			}
			else if ( MessageToProcess.IsReadRequest )
			{
				DataList = MessageToProcess.GetPIDDataList();
				if ( DataList.Count > 0 )
				{
					PID = DataList[0];
					// The first PID is emptied so each branch below starts from no bytes.
					PID.ClearData();
					if ( PID.PID == 0xFB0F ) //J1939 ECU ID
					{
						ulong ECUID = Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DeviceID;
						// DeviceID is sent as its low six bytes, most significant first;
						// 0x0000A1B2C3D4E5F6 gives A1 B2 C3 D4 E5 F6, and bits 48 to 63 are
						// dropped.
						PID.Add((byte)(ECUID >> 40));
						PID.Add((byte)(ECUID >> 32));
						PID.Add((byte)(ECUID >> 24));
						PID.Add((byte)(ECUID >> 16));
						PID.Add((byte)(ECUID >> 8));
						PID.Add((byte)ECUID);
					}
					else if ( PID.PID == 0xFB42 ) //ECU Security Level
					{
						PID.Add((byte)Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel);
					}
					else  if ( PID.PID == 0xFC74 ) //List of supported packets
					{
						// The supported-packet list is left to a new ATAMultiIOPackets state, so
						// this returns before any grid update or response.
						Manager.StartNewState(new ATAMultiIOPackets(Manager));
						SendATAResponse = false;
						return NextState;
					}
					else
					{
						PID.Copy(GetPID(DATALINK.ATA, PID.PID));
						SendATAResponse = true;
					}
					// Only the generic stored-value path mirrors the read to the grid; the ECU ID
					// and security level replies are not shown there.
					if ( SendATAResponse )
					{
						ReadWritePluginManager.UpdateGrid(DATALINK.ATA, PID.PID, 0, PID.GetAllData());
					}
					// For a PID the database flags as tattle-tale, the low 8 bits of its
					// TattleTale counter are appended after the value and after the grid update.
					if ( Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDAttributes(DATALINK.ATA, PID.PID, out PIDAttributes) )
					{
						if ( PIDAttributes.TattleTale )
						{
							PID.Add((byte)PID.TattleTale);
						}
					}

					// Replies with the original message, whose first PID entry was filled in
					// above.
					Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageToProcess);
				}
			}
			else if ( MessageToProcess.IsWriteRequest )
			{
				DataList = MessageToProcess.GetPIDDataList();
				if ( DataList.Count > 0 )
				{
					PID = DataList[0];
					if ( PID.PID == 0xFB43 ) //Enter Password
					{
						if ( DataList[0].DataLength > 0 )
						{
							// A password write with data starts a CPasswordManager state at
							// MediumHigh priority with the written bytes; the write below still
							// runs either way.
							Manager.StartNewState(new CPasswordManager(Manager, PID.GetAllData(), 0xFB44, 0xFB45, 0xFB46), StatePriority.MediumHigh);
						}
					}
					else if ( PID.PID == 0xFC06 ) //CDL Locked Parameters RAM Requests Access
					{
						// FC06 and FC07 add to or remove from the locked list kept under 0xFC05
						// using the written bytes, and the value is then stored like any other
						// write.
						HandleLockedParameterList(DATALINK.ATA, PID.GetAllData(), 0xFC05, ParamOperation.Add);
					}
					else if( PID.PID == 0xFC07 )//CDL Locked Parameters ECU Requests Access
					{
						HandleLockedParameterList(DATALINK.ATA, PID.GetAllData(), 0xFC05, ParamOperation.Remove);
					}
					// Every write is stored and then read back, so the grid and reply show the
					// stored value rather than the request bytes.
					WritePID(DATALINK.ATA, PID.PID, DataList[0], true);
					PID.Copy(GetPID(DATALINK.ATA, PID.PID));//GET updated PID. i.e. Get the new PID Values
					ReadWritePluginManager.UpdateGrid(DATALINK.ATA, PID.PID, 0, PID.GetAllData());
					if ( Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDAttributes(DATALINK.ATA, PID.PID, out PIDAttributes) )
					{
						if ( PIDAttributes.TattleTale )
						{
							// Each write of a flagged PID appends the tattle-tale byte and updates
							// the total kept under 0xFB41.
							PID.Add((byte)PID.TattleTale);
							UpdateTotalTattleTale(DATALINK.ATA, 0xFB41);
						}
					}
				}

				// The write is answered even when the PID list was empty.
				Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageToProcess);
			}
			return NextState;
		}
		
		#endregion
	}
}
