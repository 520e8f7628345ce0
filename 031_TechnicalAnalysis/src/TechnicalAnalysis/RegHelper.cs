/*
 * Declares a class that holds only a private database-file-not-found message constant and an empty
 * constructor.
 */
using System.Windows.Forms;
using Microsoft.Win32;
using CrystalDecisions.CrystalReports.Engine;

namespace TechnicalAnalysis
{
	public class RegHelper
	{
		const string ERR_DB_FILE_NF = "Database file not found";
		public RegHelper()
		{}
	}
}
