/*
 * Holds the numeric PID codes the ECM plugins use as compile-time constants, grouped by protocol
 * (CDL, ATA, J1939) and by purpose such as block transfer, fault and event data, security, clock,
 * parameter locking and flash programming. A second class keeps a PID taken from a public
 * specification. The constant type mostly follows the width of the number: byte for one-byte
 * codes, ushort for two-byte codes, and uint or ulong for 32-bit J1939 codes, though several are
 * declared wider than their value needs. Because they are const, other assemblies compile the
 * numbers in, so a changed value needs every user rebuilt.
 */
namespace Common
{
    /// <summary>
    /// Defines PIDs used by the ECM-based plugins.
    /// </summary>
    public static class PIDDefinitions
    {
        /// <summary>
        /// The CDL block transfer PIDs are all ushort, even though 0x0092 and 0x0093 fit in one
        /// byte.
        /// </summary>
        public const ushort CDL_PID_BLOCK_TRANSFER_COMMAND = 0x0092;
        public const ushort CDL_PID_BLOCK_TRANSFER_DATA = 0x0093;
        public const ushort CDL_PID_BLOCK_TRANSFER_CONNECTION_RESPONSE = 0xF85F;
        public const ushort CDL_PID_BLOCK_TRANSFER_CONNECTION_REQUEST = 0xF85E;
        public const ushort CDL_PID_BLOCK_TRANSFER_SUPPORTED_PROTOCOLS = 0xF86A;

        /// <summary>
        /// ATA values are written in decimal; 65091 and 65092 are 0xFE43 and 0xFE44, and 65048,
        /// 65047 and 65045 are 0xFE18, 0xFE17 and 0xFE15.
        /// </summary>
        public const ushort ATA_PID_BLOCK_TRANSFER_COMMAND = 65091;
        public const ushort ATA_PID_BLOCK_TRANSFER_DATA = 65092;
        public const ushort ATA_PID_BLOCK_TRANSFER_CONNECTION_RESPONSE = 65048;
        public const ushort ATA_PID_BLOCK_TRANSFER_CONNECTION_REQUEST = 65047;
        public const ushort ATA_PID_BLOCK_TRANSFER_SUPPORTED_PROTOCOLS = 65045;

        // Fault Code Information
        public const byte CDL_PID_SYSTEMFAULTCODE_STATUS_OCCURRENCECOUNT = 0x82;
        /// <summary>
        /// For both the diagnostic and event pairs the response PID is the request PID plus one:
        /// 0x83 to 0x84, and 0x8C to 0x8D.
        /// </summary>
        public const byte CDL_PID_DIAG_DATA_REQUEST = 0x83;
        public const byte CDL_PID_DIAG_DATA_RESPONSE = 0x84;
        
        // Event Code Information
        public const byte CDL_PID_EVENT_TABLE = 0x8B;
        public const byte CDL_PID_EVENT_REQUEST = 0x8C;
        public const byte CDL_PID_EVENT_RESPONSE = 0x8D;
        
        // Event Code Information - Table 19
        public const ushort CDL_PID_EVENT_DIAG_VERSION = 0xF5DF;
        public const ushort CDL_PID_EVENT_DIAG_UPDATERATE = 0xF62A;
        public const ushort CDL_PID_EVENT_DIAG_DIAG_REQUEST = 0xFA0D;
        public const ushort CDL_PID_EVENT_DIAG_EVENT_REQUEST = 0xFA0E;
        public const ushort CDL_PID_EVENT_DIAG_CLEAR = 0xFC78;
        public const ushort CDL_PID_EVENT_DIAG_CLEAR_RESPONSE = 0xFC79;

        /// <summary>
        /// The six J1939 event diagnostic PIDs run 0xF010 to 0xF015 in the same order as their CDL
        /// counterparts above, so each is the first plus its position.
        /// </summary>
        public const ushort J1939_PID_EVENT_DIAG_VERSION =          0xF010;
        public const ushort J1939_PID_EVENT_DIAG_UPDATERATE =       0xF011;
        /// <summary>
        /// 0xF012 is also the value of CDL_PID_SECURITY_LEVEL; the constants are bare numbers, so
        /// the value alone does not tell which protocol or meaning is meant.
        /// </summary>
        public const ushort J1939_PID_EVENT_DIAG_DIAG_REQUEST =     0xF012;
        public const ushort J1939_PID_EVENT_DIAG_EVENT_REQUEST =    0xF013;
        public const ushort J1939_PID_EVENT_DIAG_CLEAR =            0xF014;
        public const ushort J1939_PID_EVENT_DIAG_CLEAR_RESPONSE =   0xF015;

        public const ushort CDL_PID_EVENT_ADDITIONAL_REQUEST = 0xFA0F;
        public const ushort CDL_PID_EVENT_ADDITIONAL_RESPONSE = 0xFA10;
        public const ushort CDL_PID_DIAG_ADDITIONAL_REQUEST = 0xFA11;
        public const ushort CDL_PID_DIAG_ADDITIONAL_RESPONSE = 0xFA12;
        /// <summary>
        /// Declared uint because 0x00D00107 does not fit in 16 bits, unlike the ushort PIDs around
        /// it.
        /// </summary>
        public const uint CDL_PID_EVENT_DIAG_ADDITIONAL_SELECT = 0x00D00107;
        public const ushort CDL_PID_EVENT_DIAG_ADDITIONAL_GROUPS = 0xFA0C;

        public const ushort J1939_PID_ADDITIONAL_REQUEST =                  0xF02E;// 61486
        public const ushort J1939_PID_ADDITIONAL_RESPONSE =                 0xF02F;// 61487
        /// <summary>
        /// Declared uint although 0xF030 fits in 16 bits, so assigning it to a ushort needs an
        /// explicit cast, unlike its ushort neighbours.
        /// </summary>
        public const uint J1939_PID_EVENT_DIAG_ADDITIONAL_SELECT =          0xF030;// 61488
        public const ushort J1939_PID_EVENT_DIAG_ADDITIONAL_GROUPS =        0xF031;// 61489

        // Device ID Information
        public const byte CDL_PID_DEVICEID = 0x80;
        /// <summary>
        /// Two-byte counterpart of the one-byte device ID PID 0x80 above.
        /// </summary>
        public const ushort CDL_PID_DEVICEID2 = 0xF8C9;

        // Security Access PIDs
        public const ushort CDL_PID_SECURITY_LEVEL = 0xF012;
        public const byte CDL_PID_SECURITY_PASSWORD1 = 0x87;
        public const byte CDL_PID_SECURITY_PASSWORD2 = 0x88;
        public const ushort CDL_PID_SECURITY_CUSTOMERPASSWORD1 = 0xF829;
        public const ushort CDL_PID_SECURITY_CUSTOMERPASSWORD2 = 0xF82A;

        /// <summary>
        /// The ATA security PIDs are the consecutive decimals 64322 to 64326, which is 0xFB42 to
        /// 0xFB46.
        /// </summary>
        public const ushort ATA_PID_SECURITY_LEVEL = 64322;
        public const ushort ATA_PID_SECURITY_PASSWORD1 = 64323;
        public const ushort ATA_PID_SECURITY_PASSWORD2 = 64324;
        public const ushort ATA_PID_SECURITY_CUSTOMERPASSWORD1 = 64325;
        public const ushort ATA_PID_SECURITY_CUSTOMERPASSWORD2 = 64326;

        /// <summary>
        /// 0xFB41 is 64321, one below ATA_PID_SECURITY_LEVEL.
        /// </summary>
        public const ushort ATA_PID_TOTAL_TATTLETALE = 0xFB41;
        public const byte CDL_PID_TOTAL_TATTLETALE = 0x59;
        public const uint J1939_PID_TOTAL_TATTLETALE = 0xFFFFFFA9;

        public const byte CDL_PID_TIMING_CALIBRATION = 0x11;

        public const ushort CDL_PID_INJ_PRESSURE_TEST_CONTROL = 0xF15B;
        public const ushort CDL_PID_INJ_PRESSURE_TEST_STATUS = 0xF15C;
        public const ushort CDL_PID_INJECTOR_ACTUATION_PRESSURE = 0xF541;
        public const ushort CDL_PID_DESIRED_INJECTOR_ACTUATION_PRESSURE = 0xF540;
        public const ushort CDL_PID_INJECTOR_ACTUATION_CURRENT = 0xF542;

        // J1939 PIDs
        public const ulong J1939_PID_DEVICEID = 0xF016;
        public const ulong J1939_PID_ECM_SERIAL_NUMBER = 0xFFFFFFF2;
        public const ulong J1939_PID_ECM_PART_NUMBER = 0xFFFFFFF5;
        public const ulong J1939_PID_SOFTWARE_GROUP_RELEASE_DATE = 0xFFFFFFF3;
        public const ulong J1939_PID_SOFTWARE_GROUP_DESCRIPTION = 0xFFFFFFF4;
        public const ulong J1939_PID_SOFTWARE_GROUP_PART_NUMBER = 0xFFFFFFF6;

        // Clock Info.
        public const ushort CDL_PID_ECM_DATE_TIME = 0xF835;
        public const ushort CDL_REAL_TIME_CLOCK  = 0xF850;
        public const ushort ATA_REAL_TIME_CLOCK = 64541;
        public const uint J1939_PID_ECM_DATE_TIME = 0xFFFFF4E5;
        public const uint TRAINER_INTERNAL_DATETIME = 0xFFFFF031;

        // Security Access PIDs
        public const uint J1939_PID_SECURITY_LEVEL = 0xFFFFFFA3;
        /// <summary>
        /// The numbers descend while the names ascend: PASSWORD1 is 0xFFFFFFA6 and PASSWORD2 is
        /// 0xFFFFFFA5, and the customer pair is likewise 0xFFFFFFA8 then 0xFFFFFFA7, so the second
        /// of a pair is not the first plus one.
        /// </summary>
        public const uint J1939_PID_SECURITY_PASSWORD1 = 0xFFFFFFA6;
        public const uint J1939_PID_SECURITY_PASSWORD2 = 0xFFFFFFA5;
        public const uint J1939_PID_SECURITY_CUSTOMERPASSWORD1 = 0xFFFFFFA8;
        public const uint J1939_PID_SECURITY_CUSTOMERPASSWORD2 = 0xFFFFFFA7;

        // Parameter locking PIDs
        public const ushort ATA_PID_PARAMS_LOCKED_OUT = 0xFC05;
        public const ushort ATA_PID_PARAMS_ADD_LOCK = 0xFC06;
        public const ushort ATA_PID_PARAMS_REMOVE_LOCK = 0xFC07;
        public const ushort CDL_PID_PARAMS_LOCKED_OUT = 0xF859;
        public const ushort CDL_PID_PARAMS_ADD_LOCK = 0xFC7D;
        public const ushort CDL_PID_PARAMS_REMOVE_LOCK = 0xFC7E;

        // Flash Programming
        public const ushort CDL_PID_FLASH_COMMAND_RESPONSE = 0xF80D;

        public const ushort CDL_PID_FLASH_SLEEP_MODE = 0xF42F;
        public const byte CDL_PID_FLASH_DATADOWNLOAD = 0x85;
        public const ushort CDL_PID_ECM_SERIAL_NUMBER = 0xF811;
        public const ushort CDL_PID_ECM_SOFTWARE_PART = 0xF814;
        public const ushort CDL_PID_ECM_SOFTWARE_FILEID = 0xF80E;
        public const ushort CDL_PID_ECM_PROGRAMMER_SERIAL = 0xF80F;

        public const ushort ATA_PID_ECM_PROGRAMMER_SERIAL = 0xFAA3;
        public const ushort ATA_PID_FILE_PART_NUMBER = 0xFB11;
        public const ushort ATA_PID_INTERNAL_PART_NUMBER = 0xFAA2;
        public const ushort ATA_PID_ECM_SERIAL_NUMBER = 0xFB50;
        public const uint J1939_PID_FLASH_INFORMATION = 0xFFFFFFFD;

        /// <summary>
        /// 0xF003 sits between J1939_CATEXT_FLASH_CONTROL 0xF001 and J1939_CATEXT_FLASH_DATA 0xF002
        /// below.
        /// </summary>
        public const ushort J1939_CATEXTPID_FLASH_INFORMATION = 0xF003;

        // MISC J1939
        public const uint J1939_PID_ECM_LOCATION_CODE = 0xFFFFFA1D;
        public const uint J1939_PID_LAST_SERVICE_TOOL = 0xFFFFF42F;
        public const uint J1939_PID_MANUFACTURER_CODE = 0x00000B16;
        public const uint J1939_PID_FAKE_TRAINER_AFTERMARKET = 0xFFFFF030;

        // Flash Programming
        public const byte J1939_PID_FLASH_STATUS = 0x88;
        public const ushort J1939_CATEXT_FLASH_CONTROL = 0xF001;
        public const ushort J1939_CATEXT_FLASH_DATA = 0xF002;

        // Flash - BDT PIDS
        public const ushort J1939_BDT_PROTOCOL_AND_DATA_SERVICES = 0xF00A;//As well as ATA
        public const ushort J1939_BDT_DATA_TRANSPORT = 0xF00B;// As well as ATA
        /// <summary>
        /// These four are ushort though each value fits in one byte; 0x8C and 0x8D equal
        /// CDL_PID_EVENT_REQUEST and CDL_PID_EVENT_RESPONSE.
        /// </summary>
        public const ushort J1939_BDT_TRANSACTION_CLIENT = 0x8C;// Primarily ATA, but also supported in J1939
        public const ushort J1939_BDT_TRANSACTION_SERVER = 0x8D;// Primarily ATA, but also supported in J1939
        public const ushort J1939_BDT_TRANSFER_FLOW_SOURCE = 0x8E;// Primarily ATA, but also supported in J1939
        public const ushort J1939_BDT_TRANSFER_FLOW_RECIPIENT = 0x8F;// Primarily ATA, but also supported in J1939

        /// <summary>
        /// 0xF011 is also the value of J1939_PID_EVENT_DIAG_UPDATERATE.
        /// </summary>
        public const ushort CDL_PID_OVERRIDE_INIT = 0xF011;
        public const ushort CDL_PID_CALIBRATION_COMMAND = 0xF840;
        public const ushort CDL_PID_DIAGNOSTIC_COMMAND  = 0xF847;
        /// <summary>
        /// In each protocol group here the response PID is its command PID plus one, for example
        /// 0xF840 to 0xF841 and 0xFEA8 to 0xFEA9; the J1939 ones are byte, the others ushort.
        /// </summary>
        public const ushort CDL_PID_CALIBRATION_COMMAND_RESPONSE = 0xF841;
        public const ushort CDL_PID_DIAGNOSTIC_COMMAND_RESPONSE  = 0xF848;
        public const byte J1939_CATEXT_CALIBRATION_COMMAND = 0x8A;
        public const byte J1939_CATEXT_DIAGNOSTIC_COMMAND = 0x93;
        public const byte J1939_CATEXT_CALIBRATION_COMMAND_RESPONSE = 0x8B;
        public const byte J1939_CATEXT_DIAGNOSTIC_COMMAND_RESPONSE = 0x94;
        public const ushort ATA_PID_CALIBRATION_COMMAND = 0xFE96;
        public const ushort ATA_PID_DIAGNOSTIC_COMMAND = 0xFEA8;
        public const ushort ATA_PID_CALIBRATION_COMMAND_RESPONSE = 0xFE97;
        public const ushort ATA_PID_DIAGNOSTIC_COMMAND_RESPONSE = 0xFEA9;
    }

    /// <summary>
    /// Defines PIDs that are not specified in a given specification,
    /// but are specified <b>publicly</b>.
    /// </summary>
    public static class PublicPIDDefinitions
    {
        /// <summary>
        /// 0xC2 is 194 in decimal, the number in the constant's name.
        /// </summary>
        public const byte ATA_194_ACTIVE_CODES = 0xC2;
    }
}
