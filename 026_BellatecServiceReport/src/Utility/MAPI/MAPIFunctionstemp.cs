using System;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.Utility.MAPI
{
    #region common data structures
    /// <summary>
    /// Holds the summary fields of one mail message, so a message list can be shown without loading
    /// the body. The atts field stores only a count; each attachment is described by a MailAttach.
    /// </summary>
    public class MailEnvelop
    {
        /// <summary>
        /// id
        /// </summary>
        public string id;
        /// <summary>
        /// date send
        /// </summary>
        public DateTime date;
        /// <summary>
        /// from <email,name>
        /// </summary>
        public string from;
        /// <summary>
        /// subject
        /// </summary>
        public string subject;
        /// <summary>
        /// if mail is not read <true> else <false>
        /// </summary>
        public bool unread;
        /// <summary>
        /// number of attachments
        /// </summary>
        public int atts;
    }

    /// <summary>
    /// Describes one attachment of a message. The position field ties it back to its slot in that
    /// message's attachment array.
    /// </summary>
    public class MailAttach
    {
        /// <summary>
        /// index in attachment array on MAIL
        /// </summary>
        public int position;
        /// <summary>
        /// path to attachment
        /// </summary>
        public string path;
        /// <summary>
        /// name of attachment
        /// </summary>
        public string name;
    }
    #endregion
}
