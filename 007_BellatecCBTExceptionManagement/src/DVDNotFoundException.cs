/*
 * A separate exception type for catch filtering; its constructors pass the message and optional
 * inner exception straight to ApplicationException.
 */
using System;

namespace Bellatec.CBT.ExceptionManagement 
{
	public class DVDNotFoundException : System.ApplicationException
	{
		public DVDNotFoundException () : base () {}
		public DVDNotFoundException (string s) : base (s) {}
		public DVDNotFoundException (string s, Exception ex) : base(s, ex){}
	}
}
