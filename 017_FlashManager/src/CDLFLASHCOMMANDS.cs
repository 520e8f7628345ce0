/*
 * Byte-sized command codes for the CDL flash exchange; 0x3, 0x7 and 0x8 are not defined, and
 * ECMrequesttosuspend (0x0A) is listed last although its value falls between ErrorEndofBlock's
 * neighbours numerically.
 */
namespace FlashManager
{
    public enum CDLFLASHCOMMANDS : byte
    {
        ReadyOK = 0x0,
        FileEncryptionPassword = 0x1,
        HighOrderAddress = 0x2,
        ResendfromblockBLSequenceNumberSQ = 0x4,
        Error = 0x5,
        EndofBlock = 0x6,
        TransferFileIdentificationCode = 0x9,
        ProgramComplete = 0xC,
        RequesttoSendPertinentECMInformation = 0xE,
        ProgramProcessAbort = 0xF,
        FinishingProgrammingMessage = 0x10,
        ECMSelectedforFlashProgramming = 0x11,
        ECMLocationResponse = 0x12,
        ECMLocationRequest = 0x13,
        RequesttoTerminateFlashDownloadProcess = 0x14,
        ECMrequesttosuspend = 0x0A,
    }
}
