/*
 * Holds one static value of type T, which any caller can read or replace through ManagedObject.
 */
namespace Common.Static.Managers
{
    public static class Manager<T, U>
    {
        #region Members
        /// <summary>
        /// Each distinct pair of type arguments gets its own field, which stays default(T) until it
        /// is set.
        /// </summary>
        static private T m_ManagedClass;

        #endregion

        #region Properties
        static public T ManagedObject
        {
            get { return m_ManagedClass; }
            set { m_ManagedClass = value; }
        }
        #endregion
    }
}
