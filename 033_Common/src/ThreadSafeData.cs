/*
 * Declares a one-method callback interface that passes a changed value as a string, and a
 * byte-backed enumeration of flash information identifiers with explicit, non-contiguous codes.
 */
namespace Common
{
    /// <summary>
    /// The generic control interface.
    /// </summary>
    public interface IControlVariable
    {
        void ValueChanged(string NewValue);
    }

    /// <summary>
    /// Enumeration of the Flash Information Identifiers.
    /// </summary>
    public enum FlashInformationIdentifiers : byte
    {
        /// <summary>
        /// Each code fits in one byte, as the enum's byte base type requires.
        /// </summary>
        FlashLevel = 0x01,
        ECMLocation = 0x40,
        ControlComponentID = 0x41,
        ApplicationID = 0x42,
        FileAreaNumber = 0x43,
        DefaultManufacturerCode = 0x44,
        AftermarketID = 0x45,
        ECMSerialNumber = 0x80,
        LastServiceToolToFlashECM = 0x81,
        ECMPartNumber = 0x82,
        CustomerECMPartNumber = 0x83,
        SoftwareTypeAndPartNumber = 0x84,
        SoftwarePartNumber = 0x85,
        EncryptionKey = 0x86,
        ECMCompatibility = 0x87,
        ServiceToolSerialNumber = 0x88,
        ConfidentialDataRecord = 0x89,
    };
}
