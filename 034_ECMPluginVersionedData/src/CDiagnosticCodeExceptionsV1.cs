/*
 * Holds one diagnostic code exception record as a serializable value for
 * IDiagnosticCodeExceptionsV1: a short AftermarketID, an int CID, a byte FMI and a description
 * string. The constructor sets all four, and each read-write property maps to its own field.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
	/// <summary>
	/// Summary description for CDiagnosticCodeExceptionsV1.
	/// </summary>
	[Serializable()]
	public class CDiagnosticCodeExceptionsV1 : IDiagnosticCodeExceptionsV1
	{
        private short   m_AftermarketID;
        private int     m_CID;
        private byte    m_FMI;
        private string  m_Description;

		/// <summary>
		/// Stores each argument as given, with no range or null checks, so a null Description stays
		/// null.
		/// </summary>
		public CDiagnosticCodeExceptionsV1(short AftermarketID, int CID, byte FMI, string Description)
		{
            m_AftermarketID = AftermarketID;
            m_CID           = CID;
            m_FMI           = FMI;
            m_Description   = Description;
		}

        public short AftermarketID
        {
            get{ return m_AftermarketID;}
            set{ m_AftermarketID = value;}
        }

        public Int32 CID
        {
            get{ return m_CID;}
            set{ m_CID = value;}
        }

        public byte FMI
        {
            get{ return m_FMI;}
            set{ m_FMI = value;}
        }

        public string Description
        {
            get{ return m_Description;}
            set{ m_Description = value;}
        }
	}
}
