// Stand-in for Simple MAPI's MAPISendMail as the log-sending wizard (022 WizMainForm) calls it: one
// message to one recipient with attachments, written to the outbox (Outbox.cs).
using System;
using System.Collections.Generic;

namespace SimpleMAPI
{
    public static class MapiMail
    {
        /// <summary>Returns false, as MAPISendMail fails with no mail client set up, when the message cannot be written.</summary>
        public static bool Send(string to, string subject, string body, IEnumerable<string> attachments)
        {
            try
            {
                Outbox.Write(new[] { to }, subject, body, attachments);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
