/*
 * Carries a J1939 memory-access write across two messages. Started with a stored DM14, it decides
 * in Start whether the write may go ahead and sends the first status reply, then waits for the
 * DM16 holding the data. ProcessDM14Message records the address in m_PID and the targeted storage
 * in m_CDLMessage. ProcessDM16Message strips the length framing and stores the data, after which
 * the state ends itself, or hands over to J1939MemoryAccessPasswordProtocol when the address maps
 * to the first password parameter.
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
	class J1939MemoryAccessProtocolWriteDM16 : J1939MemoryAccessProtocol
	{
		/// <summary>
		/// The DM14 copy this state was created for; null when built through the second
		/// constructor, which leaves ProcessDM14Message nothing to check.
		/// </summary>
		protected IJ1939MessageV1 m_MessageToProcess = null;
		/// <summary>
		/// True for CDL storage (byte 5 of the DM14 is 0x80), false for J1939 storage; it decides
		/// how the DM16 data is unpacked.
		/// </summary>
		protected bool m_CDLMessage = false;
		/// <summary>
		/// 24-bit address from bytes 2 to 4 of the DM14, set by ProcessDM14Message.
		/// </summary>
		protected ulong m_PID = 0;
		
		public J1939MemoryAccessProtocolWriteDM16(IStateManager StateManager, IJ1939MessageV1 MessageToProcess) : base(StateManager, 5000L)
		{
			m_MessageToProcess = MessageToProcess;
			m_CDLMessage = true;
		}
		
		public J1939MemoryAccessProtocolWriteDM16(IStateManager StateManager) : base(StateManager, 5000L)
		{
			m_MessageToProcess = null;
			m_CDLMessage = true;
		}

		/// <summary>
		/// Lets subclasses run the plain state start without the DM14 check in Start.
		/// </summary>
		public bool StartBase()
		{
			return base.Start();
		}
		
		public override bool Start()
		{
			
			bool StartedSuccessfully = false;

			// The state starts only when the DM14 is accepted: any CDL address, or a J1939 address
			// in the secure area.
			if ( ProcessDM14Message(m_MessageToProcess) )
			{
				StartedSuccessfully = base.Start();
			}
					
			return StartedSuccessfully;
		}
		
		#region CStateBase OverrideMethods
		public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			bool IsDM17Message = false;
			List<IPIDBaseV1> DataList = MessageToProcess.GetPIDDataList();
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			if ( DataList.Count > 0 && J1939Message != null )
			{
				if ( (int)J1939Message.PGN == 55040 ) //DM16
				{
					IsDM17Message = true;
				}
			}
			
			return IsDM17Message;
		}
		
		public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			CState NextState = null;
			if ( ProcessDM16Message(MessageToProcess) )
			{
				// When the written address maps to 0xFFFFFFA6, the DM16 bytes become Password1 of
				// a new password state, started here and returned as the next state.
				if ( J1939MemoryAccessProtocol.GetCDLPID((uint)(0x04000000 | m_PID)) == 0xFFFFFFA6 ) //Password
				{
					NextState = new J1939MemoryAccessPasswordProtocol(Manager, MessageToProcess.GetPIDDataList()[0].GetAllData(), 0xFFFFFFA5, 0xFFFFFFA8, 0xFFFFFFA7);
					NextState.Start();
				}
				else
				{
					// Any other completed write ends this state and null is returned.
					Manager.EndState(this.StateID);
				}
			}
			return NextState;
		}

		#endregion

		protected bool ProcessDM16Message(IDataLinkMessageV1 MessageToProcess)
		{
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			if ( J1939Message != null )
			{
				List<IPIDBaseV1> DataList = MessageToProcess.GetPIDDataList();
				if ( (int)J1939Message.PGN == 55040 && DataList.Count > 0 ) //DM16
				{
					IPIDBaseV1 PID = DataList[0];
					if ( PID.DataLength > 1 )
					{
						int PIDLength = 0;
						if ( m_CDLMessage )
						{
							if ( HelperFunctions.IsJ1939MapMultiByte(m_PID) )
							{
								// Multi-byte map values carry an extra leading byte, dropped
								// before the length byte is read.
								PID.RemoveAt(0);
							}
							// For CDL data the length byte is removed and the rest cut to that
							// length, so 03 A B C FF FF FF becomes A B C.
							PIDLength = PID[0];
							PID.RemoveAt(0);
							if ( PID.DataLength > PIDLength )
							{
								PID.RemoveRange(PIDLength, PID.DataLength - PIDLength);
							}
							SetCDLPIDValue(m_PID, PID.GetAllData());
						}
						else
						{
							IParameterInfoV1 ParameterInfo;
							uint PGN = 0;
							if ( Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(m_PID, out ParameterInfo) )
							{
								PGN = ParameterInfo.PGNTag;
							}
							// J1939 data keeps its length byte: 02 A B FF FF FF FF is cut to 02 A
							// B, which is what the grid and WritePID receive.
							PIDLength = PID[0];
							if ( PID.DataLength > PIDLength + 1 )
							{
								PID.RemoveRange(PIDLength + 1, PID.DataLength - (PIDLength + 1));
							}
							
							ReadWritePluginManager.UpdateGrid(DATALINK.CDL, m_PID, PGN, PID.GetAllData());

							WritePID(DATALINK.CDL, m_PID, PID, true);
						}
					}
					// The completed status is sent even when the DM16 held one byte or less and
					// nothing was written. It goes out on a copy, so the written data stays in the
					// message for the password state.
					IDataLinkMessageV1 StatusMessage;
					J1939Message.Copy(out StatusMessage);
					SendMapResponseMessage(StatusMessage as IJ1939MessageV1, "0019FFFFFFFF0000");
					return true;
				}
			}
			return false;
		}
		
		protected bool ProcessDM14Message(IDataLinkMessageV1 MessageToProcess)
		{
			bool SendMapResponse = false;
			bool InESecureArea = false;
			bool StopReadEvent = false;

			// Reads the stored request, and returns false when none is stored or its first PID has
			// fewer than 8 bytes.
			if ( m_MessageToProcess != null )
			{
				List<IPIDBaseV1> DataList = m_MessageToProcess.GetPIDDataList();
				if ( DataList.Count > 0 && DataList[0].DataLength >= 8 )
				{
					IPIDBaseV1 PID = DataList[0];
					if ( PID[5] == 0x80 ) //CDL Storage location
					{
						m_CDLMessage = true;
						m_PID = (ulong)(PID[4] << 16 | PID[3] << 8 | PID[2]);
						SendMapResponse = true;
					}
					else
					{
						SendMapResponse = true;
						m_CDLMessage = false;
						m_PID = (ulong)(PID[4] << 16 | PID[3] << 8 | PID[2]);
						// Only the secure-area flag is used; a J1939 address outside that area is
						// declined without a status reply.
						CJ1939Manager.GetJ1939PIDValue(m_PID, out InESecureArea, out StopReadEvent);
						if ( !InESecureArea )
						{
							SendMapResponse = false;
						}
					}
					if ( SendMapResponse )
					{
						// The first status reply goes out on the stored DM14 itself.
						SendMapResponseMessage(m_MessageToProcess, "0111FFFFFFFFFFFF");
					}
				}
			}
			return SendMapResponse;
		}
		
		protected virtual void SetCDLPIDValue(ulong PID, List<byte> Data)
		{
			uint CDLPGN = (uint)(0x04000000 | PID);
			// The address is mapped to its parameter tag, the grid updated, and the bytes wrapped
			// in an IByteDataV1 for WritePID.
			PID = J1939MemoryAccessProtocol.GetCDLPID(CDLPGN);
			ReadWritePluginManager.UpdateGrid(DATALINK.CDL, PID, CDLPGN, Data);
			IByteDataV1 PIDData = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IByteDataV1, List<byte> > (Data);
			WritePID(DATALINK.CDL, PID, PIDData, true);
		}
	}
}
