/*
 * Application exception type offering parameterless, message, and message-with-inner-exception
 * constructors.
 */
using System;

namespace Bellatec.CBT.ExceptionManagement
{
	public class CBTMsgException : System.ApplicationException	
	{
		public CBTMsgException () : base () {}
		public CBTMsgException (string s) : base (s) {}
		public CBTMsgException (string s, Exception ex) : base(s, ex){}
	}
}
