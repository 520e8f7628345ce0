/*
 * Receives the DM16 carrying the second password after a write to the first password parameter,
 * and hands its bytes to the password manager as Password2 instead of storing a parameter. It
 * reuses the DM14 and DM16 handling of J1939MemoryAccessProtocolWriteDM16 but suppresses every
 * status reply that handling sends. Each message is then passed to the base ProcessMessage, which
 * chooses the next state.
 */
using System.Collections.Generic;
using Common.States;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.J1939PGNs;

namespace ReadWriteManager
{
	class J1939MemoryAccessPasswordProtocol : J1939MemoryAccessProtocolWriteDM16
	{
		/// <summary>
		/// Built in the constructor, started in Start and fed the second password through
		/// SetCDLPIDValue.
		/// </summary>
		CPasswordManager m_PasswordManager = null;
		
		public J1939MemoryAccessPasswordProtocol(IStateManager StateManager, List<byte>Password1, ulong PIDPassword2, ulong PIDCustomerPassword1, ulong PIDCustomerPassword2) : base(StateManager)
		{
			m_PasswordManager = new CPasswordManager(StateManager, Password1, PIDPassword2, PIDCustomerPassword1, PIDCustomerPassword2);
		}
		
		public override bool Start()
		{
			// Skips the DM14 handling in the base Start, because this state is created from a DM16
			// with no stored request. The password manager is started here, as it loads the passwords
			// the second one is checked against.
			m_PasswordManager.Start();
			return StartBase();
		}

		public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			bool CanProcessMessage = false;
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			if ( MessageToProcess.GetPIDDataList().Count > 0 && J1939Message != null )
			{
				// Both DM14 and DM16 are accepted, unlike the base, which takes only DM16; a
				// message with no PID entries is declined.
				if ( (int)J1939Message.PGN == 55552 //DM14
				    || (int)J1939Message.PGN == 55040 ) //DM16
				{
					CanProcessMessage = true;
				}
			}
			
			return CanProcessMessage;
		}
		
		public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
		{
			IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;
			List<IPIDBaseV1> DataList;

			if ( J1939Message != null )
			{
				DataList = MessageToProcess.GetPIDDataList();
				if ( (int)J1939Message.PGN == 55552 //DM14
				    && DataList.Count > 0 )
				{
					if ( ProcessDM14Message(MessageToProcess) )
					{
						// A successful DM14 aimed at the address mapping to 0xFFFFFFA5 resets the
						// kill timer, so the state keeps waiting for the matching DM16.
						if ( GetCDLPID((uint)(0x04000000 | m_PID)) == 0xFFFFFFA5 )//Password2
						{
							ResetKillTimer();
						}
					}
				}
				else if ( GetCDLPID((uint)(0x04000000 | m_PID)) == 0xFFFFFFA5 //Password2
				         && (int)J1939Message.PGN == 55040 ) //DM16
				{
					// A DM16 is taken as Password2 only while the stored address maps to
					// 0xFFFFFFA5.
					ProcessDM16Message(MessageToProcess);
				}
			}
			
			// The next state is always decided by the base ProcessMessage, whatever was done
			// above.
			return base.ProcessMessage(MessageToProcess);
		}
		
		protected override void SetCDLPIDValue(ulong PID, List<byte> Data)
		{
			// The DM16 bytes become Password2 and the security level is recomputed, in place of
			// writing a parameter.
			m_PasswordManager.Password2 = Data;
			m_PasswordManager.DetermineSecurityLevel();
		}
		
		/// <summary>
		/// Left empty so this state sends no status replies, including those from the inherited
		/// DM16 handling.
		/// </summary>
		protected override void SendMapResponseMessage(IJ1939MessageV1 J1939Message, string Message)
		{
			//do nothing
		}
		

	}
}
