/*
 * Shared base for calibration states. It loads quick-program handlers at construction, finds the
 * database feature for a calibration or diagnostic request, and lays out the common reply.
 * Subclasses supply the reply PID and the state object created for a found feature.
 */
using System;
using System.Collections.Generic;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common.States;

namespace CalibrationManager
{
    public abstract class CTestBase : CState 
    {
        /// <summary>
        /// Four-character feature tag prefixes that TryGetTest compares with the start of each
        /// feature's tag.
        /// </summary>
        private const string m_CALSTRING = "CAL:";
        private const string m_TESTSTRING = "TST:";

        public enum TestType
        {
            Calibration = 1,
            Diagnostic = 2
        }

        protected Int32 m_StepNumber = 0;



        /// <summary>
        /// Amounts by which a slider change moves a PID value, in English units.
        /// </summary>
        protected Int32 m_SmallStepAmount = 1;
        protected Int32 m_LargeStepAmount = 5;

        public CTestBase(IStateManager Manager)
            : base(Manager)
        {
            // Both constructors load the quick programs, so subclasses get them without calling it
            // themselves.
            this.LoadQuickProgramStates();
        }
        public CTestBase(IStateManager Manager, Int64 TimeoutTimer)
            : base(Manager, TimeoutTimer)
        {
            this.LoadQuickProgramStates();
        }

        protected abstract UInt64 GetResponsePID(UInt64 SentPID);

        /// <summary>
        /// Returns the first feature on the data link whose tag begins with the type's prefix and
        /// whose CalDiagID matches. For example, a calibration for ID 5 needs a tag starting with
        /// CAL: and CalDiagID 5. Tags shorter than four characters are skipped, and Test stays null
        /// when nothing matches.
        /// </summary>
        protected virtual Boolean TryGetTest(TestType TypeOfTest, Int32 CalDiagID, DATALINK DataLink, IDataLinkMessageV1 Message, out CActiveCalibration Test)
        {
            Boolean ReturnValue = false;
            String FeatureTag = GetFeatureTagFromTest(TypeOfTest);
            Test = null;
            List<IFeatureAttrsV1> Features = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetFeatureAttrs(DataLink);
            foreach (IFeatureAttrsV1 FeatureAttribute in Features)
            {
                if (FeatureAttribute.FeatureTag.Length >= 4  &&
                    FeatureAttribute.FeatureTag.Substring(0, 4) == FeatureTag &&
                    FeatureAttribute.CalDiagID == CalDiagID)
                {
                    Test = GetStateFromFeatureAttribute(CalDiagID, Message, FeatureAttribute);
                    ReturnValue = true;
                    break;
                }
            }
            return ReturnValue;
        }

        protected abstract CActiveCalibration GetStateFromFeatureAttribute(Int32 CalDiagID, IDataLinkMessageV1 Message, IFeatureAttrsV1 Attribute);

        /// <summary>
        /// Replaces all variables and bytes of PIDData with the reply layout: identifier at offset
        /// 0, handshake at 2, status at 3 (left 0 here), step at 4, error count at 6, and two bytes
        /// per error from 7. Two errors give a count of 2 and an 11-byte reply.
        /// </summary>
        protected virtual void BuildResponseMessage(IByteDataV1 PIDData, UInt16 CalibrationIdentifier, Byte HandshakeID, params TestErrors[] Errors)
        {
            PIDData.ClearVariables();
            PIDData.Clear();
            PIDData.AddVariable("CalibrationIdentifier", 0, 0).AddRange(Common.CConversions.UInt16ToList(CalibrationIdentifier, true));
            PIDData.AddVariable("HandshakeNumber", 2, 0).Add(HandshakeID);
            PIDData.AddVariable("StatusBits", 3, 0).Add(0);
            PIDData.AddVariable("CalStepNumber", 4, 0).AddRange(Common.CConversions.UInt16ToList((UInt16)m_StepNumber, true));
            PIDData.AddVariable("ErrorCount", 6, 0).Add((Byte)Errors.Length);
            IByteDataV1 Error = PIDData.AddVariable("Errors", 7, 0);
            foreach (TestErrors _Error in Errors)
            {
                Error.AddRange(Common.CConversions.UInt16ToList((UInt16)_Error, true));
            }
        }

        protected virtual String GetFeatureTagFromTest(TestType Test)
        {
            String ReturnValue = String.Empty;
            switch (Test)
            {
                case TestType.Calibration:
                    ReturnValue = m_CALSTRING;
                    break;
                case TestType.Diagnostic:
                    ReturnValue = m_TESTSTRING;
                    break;
                default:
                    break;
            }

            return ReturnValue;
        }

    }
}
