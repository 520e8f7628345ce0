/*
 * A separate ApplicationException subclass whose three constructors just forward the message and
 * inner exception to the base.
 */
using System;

namespace Bellatec.CBT.ExceptionManagement
{		
	public class CBTMsgLogException : System.ApplicationException	
	{
		public CBTMsgLogException () : base () {}
		public CBTMsgLogException (string s) : base (s) {}
		public CBTMsgLogException (string s, Exception ex) : base(s, ex){}
	}
}
