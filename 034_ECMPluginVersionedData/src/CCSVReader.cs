using System;
using System.Collections.Generic;
using System.Text;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Splits one line at commas; a field that starts with a quote may contain commas and ends at a
    /// quote followed by a comma.
    /// </summary>
    public class CCSVReader
    {
        private const Char m_DELIMITER = ',';
        private const Char m_ESCAPEDDELIMITER = '"';

        private Char[] m_StringBuffer;
        private Int32 m_Count;
        private Int32 m_Iterator;

        private List<Char> Delimiters;

        public CCSVReader()
        {
            Delimiters = new List<Char>();
            Delimiters.Add(m_DELIMITER);
            m_Count = m_Iterator = 0;
            m_StringBuffer = null;
        }

        public void SetCSV(
            String CSV
            )
        {
            m_Iterator = 0;
            m_Count = CSV.Length;
            m_StringBuffer = CSV.ToCharArray();
        }

        /// <summary>
        /// Returns true while a field remains; a trailing comma yields one more empty field, after
        /// which the call returns false.
        /// </summary>
        public Boolean GetNextString(
            out String NextString
            )
        {
            // Validity is decided before reading, so the call that runs past the end still returns
            // true with an empty string.
            Boolean IsValid = m_Iterator <= m_Count;
            StringBuilder s = new StringBuilder(100);
            Boolean Escaped = false;
            Boolean FirstCharInString = true;
            Int32 Start = m_Iterator;

            // Quote characters are kept in the output, except a closing quote before a comma,
            // which is consumed with that comma.
            while(m_Iterator < m_Count)
            {
                if(FirstCharInString)
                {
                    FirstCharInString = false;
                    if(m_StringBuffer[m_Iterator] == m_ESCAPEDDELIMITER)
                    {
                        Escaped = true;
                    }
                }

                // found delimiter in the correct place (an escaped string ends at a quote followed by a delimiter)
                // also delimiters can be in the middle of escaped strings...
                if ((!Escaped && m_StringBuffer[m_Iterator] == m_DELIMITER) 
                    || (Escaped && m_StringBuffer[m_Iterator] == m_ESCAPEDDELIMITER
                        && m_Iterator + 1 < m_Count && m_StringBuffer[m_Iterator + 1] == m_DELIMITER))
                {
                    if (Escaped && m_StringBuffer[m_Iterator] == m_ESCAPEDDELIMITER)
                    {
                        ++m_Iterator; // skip the closing quote
                    }
                    ++m_Iterator; // skip the delimiter
                    break;
                }

                // anything else, append to the string
                s.Append(m_StringBuffer[m_Iterator]);
                ++m_Iterator;
            }

            // we didn't have a trailing comma, but the last entry is still missing
            if(m_Iterator == m_Count)
            {
                // sanity check the buffer while appending
                if(m_StringBuffer.Length == 0 || Start == m_Count || m_StringBuffer[m_Iterator-1] != m_DELIMITER)
                {
                    ++m_Iterator;
                }
            }

            NextString = s.ToString();
            return IsValid;
        }
    }
}
