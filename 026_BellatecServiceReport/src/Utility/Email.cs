using System;
using System.Reflection;
using System.Security;
using System.IO;

using Bellatec.ServiceReport.Utility.MAPI;

namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Class for sending email
	/// </summary>
	public class Email
	{
		private string mRecipient;
		private string mRecipientDisplayName;
		private string mSubject;
		private string mAttachment;
		/// <summary>
		/// Stays 0 until a logon or send fails, and is not reset between calls to Send.
		/// </summary>
		private int errorCode = 0;
		/// <summary>
		/// Constructor for Email Class
		/// </summary>
		public Email()
		{
		}

		/// <summary>
		/// Gets or sets the recipient
		/// </summary>
		public string Recipient
		{
			get {return mRecipient;}
			set {mRecipient = value;}
		}

		/// <summary>
		/// Gets or sets the recipient display name
		/// </summary>
		public string RecipientDisplayName
		{
			get {return mRecipientDisplayName;}
			set {mRecipientDisplayName = value;}
		}

		/// <summary>
		/// Gets or sets the email subject
		/// </summary>
		public string Subject
		{
			get {return mSubject;}
			set {mSubject = value;}
		}

		/// <summary>
		/// Gets the error code
		/// </summary>
		public int ErrorCode
		{
			get {return errorCode;}
		}
		
		/// <summary>
		/// Attach a document to an email
		/// </summary>
		/// <param name="AttachFileName">Attachment's fully qualified file name</param>
		/// <returns>True if attachment file exist</returns>
		public Boolean Attach(string AttachFileName)
		{
			// The stored attachment only changes when the file exists; a missing file leaves the
			// earlier attachment in place.
			if (File.Exists(AttachFileName) == false)
			{
				return false;
			}
			else
			{
				mAttachment = AttachFileName;
				return true;
			}
		}
		
		/// <summary>
		/// Remove Attachment
		/// </summary>
		public void RemoveAttachment()
		{
			mAttachment = "";
		}

		/// <summary>
		/// Send Email for service manager / serial number
		/// </summary>
		/// <returns>True if mail is sent successsfully</returns>
		public Boolean Send()
		{
			// Every failure is logged and turned into a false return, so callers should check
			// ErrorCode or the log for the reason.
			try
			{
				//Create new Mapi object
				Mapi mapi = new Mapi();

				//Attempt a logon - no user/password dialog
				if(!mapi.Logon(System.IntPtr.Zero))
				{
					errorCode = mapi.ErrorCode();
					throw new Exception("MAPILogon failed! : " + mapi.Error());
				}				
	
				// Adding attachment to email
				mapi.Attach(mAttachment);

				//Send the message - with no dialog
				if(!mapi.Send(mSubject, "", false))
				{
					errorCode = mapi.ErrorCode();
					throw new Exception("MAPISendMail failed! : " + mapi.Error()); ;
				}

				//Log off
				mapi.Logoff();

				return true;
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.EmailException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				return false;
			}
		}
	}
}
