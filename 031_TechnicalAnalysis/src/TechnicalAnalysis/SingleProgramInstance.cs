using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace SpecialServices
{
	/// <summary>
	/// Lets one copy of the program run: the first instance owns a named mutex made from the key;
	/// a later one finds it taken and brings the running copy's window forward. Mono keeps a named
	/// mutex inside one process, so the first instance also locks a file of that name, which the
	/// other processes see and which is let go when the process ends.
	/// </summary>
	public class SingleProgramInstance : IDisposable
	{
		private readonly Mutex mutex;
		private readonly bool owned;
		private readonly FileStream lockFile;
		private readonly bool locked = true;

		public SingleProgramInstance(string identifier)
		{
			string name = Process.GetCurrentProcess().ProcessName + identifier;
			mutex = new Mutex(true, name, out owned);
			lockFile = new FileStream(Path.Combine(Path.GetTempPath(), name + "." + Environment.UserName), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
			try
			{
				lockFile.Lock(0, 1);
			}
			catch (IOException)
			{
				locked = false;
			}
		}

		public bool IsSingleInstance
		{
			get { return owned && locked; }
		}

		public void RaiseOtherProcess()
		{
			Process current = Process.GetCurrentProcess();
			foreach (Process other in Process.GetProcessesByName(current.ProcessName))
			{
				if (other.Id == current.Id || other.MainWindowHandle == IntPtr.Zero) continue;
				try
				{
					SetForegroundWindow(other.MainWindowHandle);
				}
				catch (DllNotFoundException)
				{
					// No window manager call of this kind outside Windows.
				}
				catch (EntryPointNotFoundException)
				{
				}
				break;
			}
		}

		[DllImport("user32.dll")]
		private static extern bool SetForegroundWindow(IntPtr hWnd);

		public void Dispose()
		{
			if (owned) mutex.ReleaseMutex();
			mutex.Close();
			lockFile.Close();
		}
	}
}
