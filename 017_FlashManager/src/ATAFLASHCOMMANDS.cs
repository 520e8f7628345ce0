/*
 * Byte-sized command codes for the ATA flash exchange; values 0x2 and 0x3 are not defined, so the
 * codes are not contiguous.
 */
namespace FlashManager
{
    public enum ATAFLASHCOMMANDS : byte
    {
        BurnDataFile = 0x0,
        CalculatedPassword = 0x1,
        Duplicates = 0x4,
        BankNumber = 0x5,
        EndOfBank = 0x6,
        Attention = 0x7,
        PCSerialAndFlasnFilePN = 0x8,
        InternalFileID = 0x9,
        RequestStatus = 0xA,
        EndOfSide = 0xB,
        TerminateProgramming = 0xC,
        SendChecksum = 0xD,
        SendDetectionIDInfo = 0xE,
        ExtensionID = 0xF,
    }
}
