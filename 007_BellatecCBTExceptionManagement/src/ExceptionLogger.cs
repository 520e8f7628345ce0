using System;
using System.IO;
using Microsoft.Win32;



namespace Bellatec.CBT.ExceptionManagement
{
	public class ExceptionLogger
	{
		/// <summary>
		/// Appends the exception, with the time, to the monthly log CBTLOG_MMyyyy.log in the folder
		/// of registry value Log_Location under HKLM\SOFTWARE\Bellatec\CBT (else
		/// &lt;CommonApplicationData&gt;\Bellatec\CBT\Log). A failing write is ignored.
		/// </summary>
		public void LogException(Exception ex)
		{
			try
			{
				string strLogFolder = null;
				using (RegistryKey regKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Bellatec\CBT", false))
				{
					if (regKey != null)
					{
						strLogFolder = Convert.ToString(regKey.GetValue("Log_Location"));
					}
				}
				if (string.IsNullOrEmpty(strLogFolder))
				{
					strLogFolder = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec"), "CBT"), "Log");
				}
				Directory.CreateDirectory(strLogFolder);
				DateTime dtNow = DateTime.Now;
				string strLogFile = Path.Combine(strLogFolder, "CBTLOG_" + dtNow.ToString("MM") + dtNow.Year.ToString() + ".log");
				File.AppendAllText(strLogFile, dtNow.ToString("yyyy-MM-dd HH:mm:ss") + " " + Convert.ToString(ex) + Environment.NewLine);
			}
			catch (Exception)
			{
			}
		}
	}
}
