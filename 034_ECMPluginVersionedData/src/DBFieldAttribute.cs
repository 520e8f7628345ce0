using System;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Describes how a property maps to a database field.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    class DBFieldAttribute : Attribute
    {
        #region Constructor

        /// <summary>
        /// Formatter is a composite format string. "'{0}'" wraps the value in single quotes, so the
        /// value 5 becomes '5'.
        /// </summary>
        public DBFieldAttribute(bool DefinesRowUniqueness, string Formatter)
        {
            m_DefinesRowUniqueness = DefinesRowUniqueness;
            m_Formatter = Formatter;
        }

        #endregion

        #region Properties and Members

        private bool m_DefinesRowUniqueness;
        // not all fields in a table define the uniqueness of that row. but in some cases they do define the uniqueness and must be used in a select,insert,update in inovking logger

        public bool DefinesRowUniqueness
        {
            get { return m_DefinesRowUniqueness; }
            set { m_DefinesRowUniqueness = value; }
        }

        private string m_Formatter;

        public string Formatter
        {
            get { return m_Formatter; }
            set { m_Formatter = value; }
        }

        #endregion


    }
}
