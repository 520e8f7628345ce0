using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;

namespace SpecialServices
{
	/// <summary>
	/// Lets one copy of the program run: the first instance owns a named mutex made from the key;
	/// a later one finds it taken and brings the running copy's window forward.
	/// </summary>
	public class SingleProgramInstance : IDisposable
	{
		private readonly Mutex mutex;
		private readonly bool owned;

		public SingleProgramInstance(string identifier)
		{
			mutex = new Mutex(true, Process.GetCurrentProcess().ProcessName + identifier, out owned);
		}

		public bool IsSingleInstance
		{
			get { return owned; }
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
		}
	}
}
