namespace Common.Enums
{
    public enum BDTDataTypes
    {
        /// <summary>
        /// The members have implicit values 0 to 5, so reordering them changes any number that has
        /// been stored or sent.
        /// </summary>
        DLI,
        CDL,
        ATA,
        J1939,
        GID,
        HistogramClear
    };
}
