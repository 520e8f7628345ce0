// Names the other files of this plug-in use that no file declares, written from their callers.
// PID values are taken from 033 PIDDefinitions where it has them.
using Common;
using Common.Static.Managers;

namespace Common.Constants
{
    /// <summary>SAE J1587 transport PIDs: connection management and data transfer.</summary>
    static class PGN
    {
        public const byte ATA_TP_CM = 197;
        public const byte ATA_TP_DT = 198;
    }
}

namespace Common.Static.ConversionTools { }

namespace Common.Static.DataProvider { }

namespace UnversionedData.PropriaryCalBlockData.Torlalor
{
    static class CDL
    {
        /// <summary>CDL clock PIDs. The two calibration dates have no value in the repo; they take free PIDs beside the clock.</summary>
        public static class PID
        {
            public const ulong REAL_TIME_CLOCK = PIDDefinitions.CDL_REAL_TIME_CLOCK;
            public const ulong REAL_TIME_CLOCK_NODEINFO = PIDDefinitions.CDL_PID_ECM_DATE_TIME;
            public const ulong CALIBRATION_DATE = 0xF851;
            public const ulong ECMFLASH_CALIBRATIONDATE = 0xF852;
        }
    }
}

namespace ReadWriteManager
{
    /// <summary>CDL (J1587-numbered) PIDs. UnqualifiedValue has no known PID; 0 names no parameter.</summary>
    enum PIDs : uint
    {
        UnqualifiedValue = 0,
        J1587_MID128_89 = PIDDefinitions.CDL_PID_TOTAL_TATTLETALE,
        J1587_Unique_Test_ID = PIDDefinitions.CDL_PID_DEVICEID,
        SecurityCodeRequestUnlock = PIDDefinitions.CDL_PID_SECURITY_PASSWORD1,
        SecurityCodeResponseUnlockKey = PIDDefinitions.CDL_PID_SECURITY_PASSWORD2,
        SecurityCodeRequestLevel = PIDDefinitions.CDL_PID_SECURITY_LEVEL
    }

    /// <summary>CDL factory PIDs; the interlocks are the customer passwords.</summary>
    enum FactoryPIDs : uint
    {
        OverrideInitialization = PIDDefinitions.CDL_PID_OVERRIDE_INIT,
        LockedParameterList = PIDDefinitions.CDL_PID_PARAMS_LOCKED_OUT,
        LockParameters = PIDDefinitions.CDL_PID_PARAMS_ADD_LOCK,
        UnlockParameters = PIDDefinitions.CDL_PID_PARAMS_REMOVE_LOCK,
        InterlockA = PIDDefinitions.CDL_PID_SECURITY_CUSTOMERPASSWORD1,
        InterlockB = PIDDefinitions.CDL_PID_SECURITY_CUSTOMERPASSWORD2
    }

    static class PluginDatabaseConstants
    {
        public static class Name
        {
            /// <summary>The PID under which the ECM clock is kept.</summary>
            public const ulong CURRENTREALTIMECLOCK = PIDDefinitions.TRAINER_INTERNAL_DATETIME;
        }
    }

    /// <summary>This plug-in's slot of Manager&lt;T, ReadWritePluginManager&gt;.</summary>
    static class CManager<T>
    {
        public static T ManagedObject
        {
            get { return Manager<T, ReadWritePluginManager>.ManagedObject; }
            set { Manager<T, ReadWritePluginManager>.ManagedObject = value; }
        }
    }
}
