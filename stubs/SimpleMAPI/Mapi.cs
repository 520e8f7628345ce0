// Stand-in for the Simple MAPI wrapper class that the Service Report (026, Utility/Email.cs) calls:
// Logon/Attach/Send/Logoff, ErrorCode/Error. Send writes the message to the outbox (Outbox.cs).
using System;
using System.Collections.Generic;
using SimpleMAPI;

namespace Bellatec.ServiceReport.Utility.MAPI
{
    public class Mapi
    {
        private readonly List<string> attachments = new List<string>();
        private int error;
        private string errorText = "";

        public bool Logon(IntPtr hwnd)
        {
            error = 0;
            return true;
        }

        public void Attach(string file)
        {
            if (!string.IsNullOrEmpty(file)) attachments.Add(file);
        }

        public bool Send(string subject, string body, bool dialog)
        {
            try
            {
                Outbox.Write(new string[0], subject, body, attachments);
                attachments.Clear();
                return true;
            }
            catch (Exception e)
            {
                error = 2; // MAPI_E_FAILURE
                errorText = e.Message;
                return false;
            }
        }

        public void Logoff() { }

        public int ErrorCode() { return error; }

        public string Error() { return errorText; }
    }
}
