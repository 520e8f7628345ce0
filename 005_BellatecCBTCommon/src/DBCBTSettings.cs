namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines column name for the SIS CBT settings nodes as specified in
    /// DatasetXMLs/Settings/Connection setting table.
    /// </summary>
    public enum DBCBTSettings
    {
        /// <summary>
        /// Column Index
        /// </summary>
        DatasetIndex = 0,
        /// <summary>
        /// Column DatasetRoot.
        /// </summary>
        DatasetRoot,
        /// <summary>
        /// Column DVDDatasetRoot.
        /// </summary>
        DVDDatasetRoot,
        /// <summary>
        /// Column PicklistIndex.
        /// </summary>
        PicklistIndex,
        /// <summary>
        /// Column PicklistRoot.
        /// </summary>
        PicklistRoot
    }
}
