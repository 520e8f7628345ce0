/*
 * Holds a field name, its value and a format string together; the constructor stores all three as
 * given, and every property can be reassigned afterwards.
 */
using System;

namespace ECMPlugin.VersionedData
{
    class UniqueFields
    {
        #region Constructor

        public UniqueFields(
            string FieldName,
            object Value,
            string Formatter)
        {
            m_FieldName = FieldName;
            m_Value = Value;
            m_Formatter = Formatter;
        }

        #endregion

        #region Properties and Members

        private string m_FieldName;

        public string FieldName
        {
            get { return m_FieldName; }
            set { m_FieldName = value; }
        }

        /// <summary>
        /// Value is typed as object, so value types passed in are boxed, and null is accepted.
        /// </summary>
        private Object m_Value;
        public Object Value
        {
            get { return m_Value; }
            set { m_Value = value; }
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
