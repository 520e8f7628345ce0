// Stand-in for the SendFileTo.MAPI mail wrapper that the STW Log Utility (018 GetLogs) calls: attach
// files, then "send with popup" (the mail client's compose window). Here the message is written to the
// outbox (Outbox.cs) with no recipient, as the compose window would start it.
using System.Collections.Generic;

namespace SendFileTo
{
    public class MAPI
    {
        private readonly List<string> attachments = new List<string>();

        public void AddAttachment(string strAttachmentFileName)
        {
            attachments.Add(strAttachmentFileName);
        }

        public void SendMailPopup(string strSubject, string strBody)
        {
            SimpleMAPI.Outbox.Write(new string[0], strSubject, strBody, attachments);
        }
    }
}
