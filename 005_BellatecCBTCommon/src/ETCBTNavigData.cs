namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines the indexes of navigation aspects from network
    /// navigation file content like Path & Parameters.
    /// </summary>
    public enum ETCBTNavigData
    {
        /// <summary>
        /// Index of URL Path in navigation file.
        /// </summary>
        NavigPath = 0,
        /// <summary>
        /// Index of CodePage in navigation file.
        /// </summary>
        CodePage = 1
    }
}
