/*
 * Runs SearchForm as the application's one message loop.
 */
using System;
using System.Windows.Forms;

namespace Bellatec.ServiceReportSearch
{
	static class Program
	{
		[STAThread]
		static void Main()
		{
			Application.EnableVisualStyles();
			Application.Run(new SearchForm());
		}
	}
}
