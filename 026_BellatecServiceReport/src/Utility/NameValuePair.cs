/*
 * Pairs a name with a value of any type and orders pairs by name alone, ignoring their values.
 * Being a struct, it is copied on each assignment and boxed when stored in an object collection.
 */
using System;
using System.Collections;

namespace Bellatec.ServiceReport.Utility
{
    /// <summary>
    /// Summary description for NameValuePair.
    /// </summary>
    ///     
    public struct NameValuePair : IComparer
    {
        string m_strName ;
        object m_objValue ;

        public NameValuePair( string Name, object Value )
        {
            m_strName  = Name ;
            m_objValue = Value ;
        }

        public string Name
        {
            get
            {
                return m_strName ;
            }

            set
            {
                m_strName = value ;
            }
        }

        public object Value
        {
            get
            {
                return m_objValue ;
            }

            set
            {
                m_objValue = value ;
            }
        }

        public int Compare( NameValuePair x, NameValuePair y )
        {
            // String.Compare treats a null name as lower than any other name, so pairs with null
            // names sort first.
            return ( String.Compare( x.Name, y.Name ) ) ;
        }

        int IComparer.Compare( object x, object y )
        {
            // Unboxes both arguments, so anything other than a NameValuePair makes this throw.
            return ( this.Compare( ( NameValuePair ) x, ( NameValuePair ) y ) ) ;
        }
    }
}
