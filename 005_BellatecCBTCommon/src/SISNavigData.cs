namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines the index where the URL Path to
    /// be navigated is specified.
    /// </summary>
    public enum SISNavigData
    {
        /// <summary>
        /// Index of SIS URL Path in navigation file.
        /// </summary>
        Path = 0,
        /// <summary>
        /// Index of the parameters in navigation file.
        /// </summary>
        Parameters = 1
    }
}
