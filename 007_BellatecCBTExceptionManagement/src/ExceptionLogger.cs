using System;



namespace Bellatec.CBT.ExceptionManagement
{
	public class ExceptionLogger
	{
		/// <summary>
		/// The body is empty, so every exception passed here, including null, is discarded.
		/// </summary>
		public void LogException(Exception ex)
		{
		}
	}
}
