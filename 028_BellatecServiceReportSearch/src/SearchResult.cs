/*
 * Holds one matching file for display; FilePathName rejoins the parts, so FilePath "C:\Reports"
 * and FileName "a.xml" give "C:\Reports\a.xml", and ToString shows only the name.
 */
namespace Bellatec.ServiceReportSearch
{
	public class SearchResult
	{
		string	_fileName;
		string	_dateModified;
		string	_filePath;

		public string FileName
		{
			get { return _fileName; }
			set { _fileName = value; }
		}

		public string DateModified
		{
			get { return _dateModified; }
			set { _dateModified = value; }
		}

		public string FilePath
		{
			get { return _filePath; }
			set { _filePath = value; }
		}

		public string FilePathName
		{
			get { return System.IO.Path.Combine(_filePath, _fileName); }
		}

		public override string ToString()
		{
			return FileName;
		}
	}
}
