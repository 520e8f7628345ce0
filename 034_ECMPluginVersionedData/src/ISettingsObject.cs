namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// This class is used to identify the different periodic settings structures.  Currently implemented
    /// static structures for setting data or periodically adding data.  Using the XSD structures to indicate
    /// to the user interface what type of data should be expected
    /// </summary>
    public interface ISettingsObject<T>
    {
        string ToString();
        /// <summary>
        /// Returns the wrapped settings object, typed by T.
        /// </summary>
        T GetInternalObject();
    }
}
