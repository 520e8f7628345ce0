/*
 * Simulates an injector actuation pressure test in the plugin database: PID 0xF15B turns the test
 * on or off, and PID 0xF15C steps the pressure up or down by 4000 within 6000 to 23000. Every
 * change goes through UpdateValues. It writes the pressure to PIDs 0xF541 and 0xF540, and a
 * current derived from the pressure by a cubic polynomial to 0xF542. Start must succeed before the
 * handlers run, because UpdateValues uses the data link and the six PID objects that Start
 * fetches. The pressure and the test flag are the state the two handlers share.
 */
namespace CalibrationManager
{
    using System;
    using Common.Static.Managers;
    using Common.States;
    using ECMPlugin.Views.Enums;
    using ECMPlugin.Views.Interfaces;

    public class CInjectionActuation : CState
    {
        private const int m_MINPRESSURE = 6000;
        private const int m_MAXPRESSURE = 23000;
        private const int m_INCREMENTAMOUNT = 4000;

        /// <summary>
        /// These are the coefficients of the cubic A*p^3 + B*p^2 + C*p + const that maps pressure p
        /// to current; for p = 10000 the terms are 2.2129, -14.968, 50.206 and -12.353, giving
        /// about 25.10, and for p = 6000 the result is about 12.86.
        /// </summary>
        private const double PRESSURE_TO_CURRENT_COEF_A = 0.0000000000022129;
        private const double PRESSURE_TO_CURRENT_COEF_B = -0.00000014968;
        private const double PRESSURE_TO_CURRENT_COEF_C = 0.0050206;
        private const double PRESSURE_TO_CURRENT_CONST = -12.353;

        private bool m_TestActive;
        private DATALINK m_DL;
        /// <summary>
        /// Current pressure, kept between m_MINPRESSURE and m_MAXPRESSURE by the step handler;
        /// 10000 is the value set on construction, on Start and whenever the test is stopped.
        /// </summary>
        private double m_PressureValue;
        private IPIDBaseV1 m_InjectorActuationPressure;
        private IPIDBaseV1 m_DesiredInjectorActuationPressure;
        private IPIDBaseV1 m_InjectorActuationCurrent; 
        private IPIDAttributeV1 m_InjectorActuationPressureAttribute;
        private IPIDAttributeV1 m_DesiredInjectorActuationPressureAttribute;
        private IPIDAttributeV1 m_InjectorActuationCurrentAttribute;

        public CInjectionActuation(IStateManager Manager) : base(Manager, -1)
        {
            m_TestActive = false;
            m_PressureValue = 10000; //MIDPOINT
            LoadQuickProgramStates();
        }

        public override bool Start()
        {
            bool retVal = false;
            
            // Each Start resets the pressure to 10000, whatever an earlier run left, and reads the
            // link currently chosen in settings.
            m_PressureValue = 10000;
            m_DL = Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLink;
            
            // Each lookup runs only if all earlier ones succeeded, so retVal ends true only when
            // the values and attributes for all three PIDs were found; on any failure neither
            // UpdateValues nor base.Start runs.
            retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDValue(m_DL, 0xF541, out m_InjectorActuationPressure);
            if (retVal)
            {
                retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDAttributes(m_DL, 0xF541, out m_InjectorActuationPressureAttribute);
            }
            if (retVal)
            {
                retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDValue(m_DL, 0xF540, out m_DesiredInjectorActuationPressure);
            }
            if (retVal)
            {
                retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDAttributes(m_DL, 0xF540, out m_DesiredInjectorActuationPressureAttribute);
            }
            if (retVal)
            {
                retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDValue(m_DL, 0xF542, out m_InjectorActuationCurrent);
            }
            if (retVal)
            {
                retVal = Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDAttributes(m_DL, 0xF542, out m_InjectorActuationCurrentAttribute);
            }
            if (retVal)
            {
                // UpdateValues is reached only after all six PID objects above are set, and it
                // needs every one of them.
                UpdateValues();
                retVal = base.Start();
            }
            return retVal;
        }

        [PIDDataQuickProgram(new ulong[] { 0xF15B }, "COPY(EndOfData)")]
        protected CState ProcessInjectorPressureTestControl(CQuickProgramMessageData MessageData)
        {
            CState ReturnState = this;
            IByteDataV1 EndOfData = MessageData.PIDData["EndOfData"];

            // A read reports the test flag as one byte, 0 or 1, because Convert.ToByte maps false
            // to 0 and true to 1.
            if (MessageData.Message.IsReadRequest)
            {
                EndOfData.Clear();
                EndOfData.Add(Convert.ToByte(m_TestActive));
                MessageData.Instructions = ECMPlugin.Views.Enums.MessageProcessingInstructions.SendResponse;
            }
            else if (EndOfData.Count > 0)
            {
                // A write with no data byte changes nothing; a 0 stops the test and returns to
                // 10000, a 1 starts it at the 6000 minimum, and any other byte keeps the state but
                // still republishes the values.
                MessageData.Instructions = ECMPlugin.Views.Enums.MessageProcessingInstructions.SendResponse;
                if (EndOfData[0] == 0)
                {
                    m_TestActive = false;
                    m_PressureValue = 10000; //MIDPOINT
                }
                else if (EndOfData[0] == 1)
                {
                    m_TestActive = true;
                    m_PressureValue = m_MINPRESSURE;
                }
                UpdateValues();
            }
            // The response call is made for every request that reaches this handler, including an
            // empty write that set no instructions.
            Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            return ReturnState;
        }

        [PIDDataQuickProgram(new ulong[] { 0xF15C }, "COPY(Step, 1)")]
        protected CState ProcessInjectorPressureTestStatus(CQuickProgramMessageData MessageData)
        {
            CState ReturnState = this;
            IByteDataV1 Step = MessageData.PIDData["Step"];
            bool pressureChanged = false;
            bool respond = false;

            // Only writes are acted on; step 1 raises and step 2 lowers the pressure, and any
            // other step value gets SendResponse instructions but no response call.
            if (MessageData.Message.IsWriteRequest)
            {
                if (Step[0] == 1)
                {
                    respond = true;
                    m_PressureValue += m_INCREMENTAMOUNT;
                    // The >= test means that landing exactly on 23000 also reports 3; for example,
                    // from 6000 four increments give 22000, and a fifth would give 26000, which is
                    // clamped to 23000.
                    if (m_PressureValue >= m_MAXPRESSURE)
                    {
                        m_PressureValue = m_MAXPRESSURE;
                        Step[0] = 3;    //AT MAX PRESSURE
                    }
                    pressureChanged = true;
                }
                else if (Step[0] == 2)
                {
                    respond = true;
                    m_PressureValue -= m_INCREMENTAMOUNT;
                    // Likewise, from 10000 one decrement reaches 6000, which already counts as the
                    // minimum and reports 4.
                    if (m_PressureValue <= m_MINPRESSURE)
                    {
                        m_PressureValue = m_MINPRESSURE;
                        Step[0] = 4;    //AT MIN PRESSURE
                    }
                    pressureChanged = true;
                }
                MessageData.Instructions = ECMPlugin.Views.Enums.MessageProcessingInstructions.SendResponse;
            }
            if (pressureChanged)
                UpdateValues();
            if(respond)
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);

            return ReturnState;
        }

        private void UpdateValues()
        {
            // Actual and desired pressure receive the same value, so the two never differ after an
            // update.
            m_InjectorActuationPressure.UpdateData(m_PressureValue, m_InjectorActuationPressureAttribute, UNITS.METRIC);
            m_DesiredInjectorActuationPressure.UpdateData(m_PressureValue, m_DesiredInjectorActuationPressureAttribute, UNITS.METRIC);
            m_InjectorActuationCurrent.UpdateData(((PRESSURE_TO_CURRENT_COEF_A * Math.Pow(m_PressureValue, 3)) + (PRESSURE_TO_CURRENT_COEF_B * Math.Pow(m_PressureValue, 2)) + (PRESSURE_TO_CURRENT_COEF_C * m_PressureValue) + PRESSURE_TO_CURRENT_CONST), m_InjectorActuationCurrentAttribute, UNITS.METRIC);

            // The objects updated above are written back to the database under the PID each one
            // carries.
            Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.SetPIDValue(m_DL, m_InjectorActuationPressure.PID, m_InjectorActuationPressure, false);
            Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.SetPIDValue(m_DL, m_DesiredInjectorActuationPressure.PID, m_DesiredInjectorActuationPressure, false);
            Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.SetPIDValue(m_DL, m_InjectorActuationCurrent.PID, m_InjectorActuationCurrent, false);
        }
    }
}
