/*
 * A serializable holder of five settable values with no validation or defaults, so each value
 * stays null until it is assigned.
 */
using System;

namespace Bellatec.CBT.ExceptionManagement
{
	[Serializable]
	public class DVDNotFoundExceptionData
	{
		private string strDVDLabelDesc;
		private string strTagFileName;
		private string strDVDRelativePath;
		private string[] strSISDataLocations;
		private string strCodePage;

		public string CodePage
		{
			get{return strCodePage;}
			set{strCodePage = value;}
		}

		/// <summary>
		/// The getter returns the stored array itself, so a caller changing its elements changes
		/// this object's data.
		/// </summary>
		public string[] SISDataLocations
		{
			get{return strSISDataLocations;}
			set{strSISDataLocations = value;}
		}

		public string DVDRelativePath
		{
			get{return strDVDRelativePath;}
			set{strDVDRelativePath = value;}
		}
			
		public string DVDLabelDesc
		{
			get{return strDVDLabelDesc;}
			set{strDVDLabelDesc = value;}
		}

		public string TagFileName
		{
			get{return strTagFileName;}
			set{strTagFileName = value;}
		}
	}
}
