/*
 * Names histogram kinds by byte-sized codes, with Total set to 0xFF.
 */
namespace Common.Enums
{
    public enum HistogramType
    {
        Event   = 0x00,
        Job     = 0x01,
        Trip    = 0x02,
        Generic = 0x03,
        Total   = 0xFF
    };
}
