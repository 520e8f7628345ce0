/*
 * Walks a folder tree on a BackgroundWorker thread and collects report files whose header fields
 * and last-write time match a SearchCriteria. bgWorker_DoWork stores the worker, then
 * RetrieveResults resets the shared result list and starts ScanFolder. ScanFolder picks files by
 * extension and hands them to CheckAgainstCriteria. That method checks the date, then FoundInFile
 * parses the XML and calls CheckField per criterion. Progress reports carry clones of the list, so
 * the receiver gets a snapshot while the worker keeps adding.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Xml;

namespace Bellatec.ServiceReportSearch
{
	public class ProcessSearch
	{
		SearchCriteria		_searchCriteria;
		BackgroundWorker	_bgWorker;
		ArrayList			_resultArray;

		/// <summary>
		/// Needs _bgWorker to be set already, as bgWorker_DoWork does; the report at 0% carries an
		/// empty list before any folder is read.
		/// </summary>
		public ArrayList RetrieveResults(SearchCriteria searchCriteria)
		{
			_searchCriteria = searchCriteria;
			_resultArray = new ArrayList();	
			_bgWorker.ReportProgress(0, _resultArray.Clone());
			ScanFolder(searchCriteria.Path, true);
			return _resultArray;
		}

		// Search the directory tree
		private void ScanFolder(string startingPath, bool recursiveFolderSearch)
		{
			// Returning here unwinds the whole recursion, since every nested call checks the same
			// flag on entry.
			if (_bgWorker.CancellationPending)
				return;
			try
			{
				// Plain listing triggers UnauthorizedAccessException early, so a locked folder is
				// skipped as a whole; the report files are picked from it by extension, in any case.
				string[] starting = Directory.GetFiles(startingPath);		// Check for access denied

				if (_searchCriteria.FileTypeSTW)
				{
					string[] stw = Array.FindAll(starting, f => f.EndsWith(".stw", StringComparison.OrdinalIgnoreCase));
					CheckAgainstCriteria(stw);
				}
				if (_searchCriteria.FileTypeXML)
				{
					string[] xml = Array.FindAll(starting, f => f.EndsWith(".xml", StringComparison.OrdinalIgnoreCase));
					CheckAgainstCriteria(xml);
				}

				// 50% => for some indication of progress.  Don't want to pass all the parameters by reference, classic threading issue.
				if (_resultArray.Count > 0)
					_bgWorker.ReportProgress(50, _resultArray.Clone());

				// Depth-first: a folder's own files are checked and reported before its
				// subfolders, and a subfolder that throws drops only its own branch.
				if (recursiveFolderSearch)
				{
					string[] subDirArray = Directory.GetDirectories(startingPath);
					foreach (string subdir in subDirArray)
					ScanFolder(subdir, recursiveFolderSearch);
				}
			}
			catch (UnauthorizedAccessException)		{ /* do nothing */ }
			catch (DirectoryNotFoundException)		{ /* do nothing */ }
		}

		private void CheckAgainstCriteria(string[] fileArray)
		{
			SearchResult sr;
			foreach (string fileName in fileArray)
			{
				// The date test only reads file metadata and comes first, so with && the XML is
				// parsed only for files in range.
				if (WithinDateRange(fileName) && FoundInFile(fileName))
				{
					sr = new SearchResult();
					sr.FileName = Path.GetFileName(fileName);
					sr.FilePath = Path.GetDirectoryName(fileName);
					sr.DateModified = File.GetLastWriteTime(fileName).ToString();
					_resultArray.Add(sr);
				}

				// Cancellation is checked per file; ScanFolder stops walking folders too.
				if (_bgWorker.CancellationPending)
					break;
			}
		}

		// 1/1/1000 -> 12/31/9999
		private bool WithinDateRange(string filePathName)
		{
			// With the full default range no metadata is read at all; both bounds are inclusive,
			// so a file written exactly at EndDate passes.
			if (_searchCriteria.StartDate == DateTime.MinValue && _searchCriteria.EndDate == DateTime.MaxValue)
				return true;

			DateTime dt = File.GetLastWriteTime(filePathName);
			if (dt >= _searchCriteria.StartDate && dt <= _searchCriteria.EndDate)
				return true;

			return false;
		}

		private bool FoundInFile(string fileName)
		{
			bool bRet = true;
			XmlDocument xrd = new XmlDocument();
			try
			{        
				// A null resolver keeps Load from fetching external DTDs or entities named in the
				// file.
				xrd.XmlResolver = null;
				using (FileStream fileStream = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
				{
					xrd.Load(fileStream); 
				}
			}
			catch (Exception)
			{
				// A file that cannot be opened or is not well-formed XML counts as not matching.
				return false;
			}

			// Criteria are combined with AND: each non-empty field must match, and with all fields
			// empty every readable XML file passes; fields must not be null, as Equals is called
			// on them.
			if (!_searchCriteria.DealerCode.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/DEALERCODE", _searchCriteria.DealerCode))
					bRet = false;

			if (!_searchCriteria.WorkOrder.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/WORKORDER", _searchCriteria.WorkOrder))
					bRet = false;

			if (!_searchCriteria.EmployeeId.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/EMPLOYEEID", _searchCriteria.EmployeeId))
					bRet = false;

			if (!_searchCriteria.SerialNumber.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/SERIALNUMBER", _searchCriteria.SerialNumber))
					bRet = false;

			if (!_searchCriteria.Model.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/MODEL", _searchCriteria.Model))
					bRet = false;

			if (!_searchCriteria.Customer.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/CUSTOMER", _searchCriteria.Customer))
					bRet = false;

			if (!_searchCriteria.EquipmentLocation.Equals(String.Empty))
				if (!CheckField(xrd, @"REPHEADER/EQUIPMENTLOCATION", _searchCriteria.EquipmentLocation))
					bRet = false;

			return bRet;		// if any of the individual field checks fails, then this attribute fails
		}

		private bool CheckField(XmlDocument xDoc, string selectNode, string findWhat)
		{
			string field = "";
			bool foundIt = false;
			XmlNodeList xnl;

			try
			{
				// The path is relative to the root element, so REPHEADER must be its direct child;
				// an XPath error gives false.
				xnl = xDoc.DocumentElement.SelectNodes(selectNode);
			} 
			catch
			{
				return false;
			}

			foreach (XmlNode xn in xnl)
			{
				// InnerText holds only the value, so tag names in the markup are not matched.
				field = xn.InnerText;
				// Upper-casing both sides makes a case-insensitive substring match: "ab12" finds a
				// field holding "XAB123"; one matching node is enough, and no nodes gives false.
				field = field.ToUpper();
				findWhat = findWhat.ToUpper();
				if (field.IndexOf(findWhat) >= 0)
					foundIt = true;
		   }

			return foundIt;
		}

		/// <summary>
		/// DoWork handler; the worker needs WorkerReportsProgress enabled, since ReportProgress
		/// throws otherwise, and the argument must be a SearchCriteria.
		/// </summary>
		public void  bgWorker_DoWork(object sender, DoWorkEventArgs e)
		{
			_bgWorker = (BackgroundWorker)sender;
			_resultArray = RetrieveResults((SearchCriteria)e.Argument);
			if (_bgWorker.CancellationPending)
			{
				// A cancelled run skips the 100% report, so partial results reach the receiver
				// only through the earlier snapshots.
				e.Cancel = true;
				return;
			}
			_bgWorker.ReportProgress(100, _resultArray);
		}
	}
}
