/*
 * Marks whether a histogram may be shown, as the codes 0 and 1.
 */
namespace Common.Enums
{
    public enum HistogramViewability
    {
        NotViewable = 0x00,
        Viewable    = 0x01
    };
}
