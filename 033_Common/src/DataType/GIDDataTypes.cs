/*
 * Declares two enums for GID data: a byte order choice and the kinds of encoding a GID value can
 * have. The encodings carry fixed numbers 0 to 15, so each keeps its number if members are
 * reordered.
 */
namespace Common.DataType
{
    public enum GIDDataOrder
    {
        LSB,
        MSB,
        None,
        /// <summary>
        /// Given 8 explicitly, while LSB, MSB and None take the implicit values 0, 1 and 2, so 3 to
        /// 7 match no member.
        /// </summary>
        GID_DATA_LMSB = 0x08
    }

    public enum GIDDataTypes
    {
        GID_ENCODING_NONE = 0,
        GID_ENCODING_ASCII = 1,
        GID_ENCODING_UNICODE = 2,

        GID_ENCODING_UNSIGNED = 3,
        GID_ENCODING_UNSIGNED_OFFSET = 4,
        GID_ENCODING_SIGNED = 5,

        GID_ENCODING_UNSIGNED_OVERRIDE = 6,
        GID_ENCODING_SIGNED_OVERRIDE = 7,
        GID_ENCODING_STATE_LISTED_OVERRIDE = 8,
        GID_ENCODING_STATE_MAPPED_OVERRIDE = 9,
        GID_ENCODING_STATE_LISTED = 10,
        GID_ENCODING_STATE_MAPPED = 11,

        GID_ENCODING_BINARY = 12,
        GID_ENCODING_ASCII_BINARY = 13,

        GID_ENCODING_UNSIGNED_RADIX = 14,
        GID_ENCODING_SIGNED_RADIX = 15
    };
}
