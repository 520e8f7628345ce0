/*
 * Base state for a calibration or diagnostic test once it has been started for one CalDiagID.
 * Start acknowledges the creating request and loads the database test command. After that, each
 * handler first checks IsMessageForThisTest and answers only messages whose CalibrationIdentifier
 * matches. Replies go through the overriding BuildResponseMessage, which reports this test's
 * identifier, the accumulated error list and a status byte built from m_Status, m_Active,
 * m_Executing and m_Idle. Proceed, back and set-step commands and command callbacks move the step
 * counter, and each move to a new step runs the test command for it.
 */
using System;
using System.Collections.Generic;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common.States;

namespace CalibrationManager
{
    public abstract class CActiveCalibration : CTestBase
    {
        /// <summary>
        /// Identifier this state answers to; IsMessageForThisTest compares each message's
        /// CalibrationIdentifier word against it.
        /// </summary>
        protected UInt16 m_CalDiagID = 0;
        protected IDataLinkMessageV1 m_Message = null;
        /// <summary>
        /// m_Active, m_Executing and m_Idle set bits 0x80, 0x40 and 0x20 of the StatusBits reply
        /// byte; the 0x20 bit is set when not idle.
        /// </summary>
        protected Boolean m_Active = true;
        protected Boolean m_Executing = false;
        protected Boolean m_Idle = true;
        protected IFeatureAttrsV1 m_Feature;
        /// <summary>
        /// Changed only through SetStatus; its byte value forms the low bits of StatusBits.
        /// </summary>
        private CalibrationCompletionStatus m_Status = CalibrationCompletionStatus.NotCompleted;
        /// <summary>
        /// Null when the database has no test command for the feature, in which case
        /// RunCalibrationCommand does nothing.
        /// </summary>
        protected ITestCommandV1 m_CalibrationCommand;

        /// <summary>
        /// Errors collected over the test's life, without duplicates. Every later reply repeats all
        /// of them, and SetStatus uses whether the list is empty to pick between the two success
        /// results.
        /// </summary>
        protected List<TestErrors> m_ErrorList = new List<TestErrors>();
       


        public CActiveCalibration(IStateManager Manager, UInt16 CalDiagID, IFeatureAttrsV1 Test, IDataLinkMessageV1 Message)
            : base(Manager)
        {
            // Steps are counted from 1 here, while CTestBase starts at 0.
            m_StepNumber = 1;
            m_CalDiagID = CalDiagID;
            m_Feature = Test;
            Message.Copy(out m_Message);
        }

        public CActiveCalibration(IStateManager Manager, Int64 TimeoutTimer, UInt16 CalDiagID, IFeatureAttrsV1 Test, IDataLinkMessageV1 Message)
            : base(Manager, TimeoutTimer)
        {
            m_StepNumber = 1;
            m_CalDiagID = CalDiagID;
            m_Feature = Test;
            Message.Copy(out m_Message);
        }

        /// <summary>
        /// Acknowledges the message that created this state, with handshake 0x00 on the reply PID.
        /// It then looks up the test command for the feature tag on the configured data link.
        /// </summary>
        public override Boolean Start()
        {

            BuildResponseMessage(m_Message.PIDData.PIDData, m_CalDiagID, 0x00);
            m_Message.PID = GetResponsePID(m_Message.PID);
            Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(m_Message);

            if (Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetTestCommand(Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLink, m_Feature.FeatureTag, out m_CalibrationCommand) == false)
            {
                // A failed lookup leaves the command null, so later step changes skip running it.
                m_CalibrationCommand = null;
            }

            return base.Start();
            
        }

        /// <summary>
        /// Bit 0x80 of ControlBits keeps the test alive; when it is clear, the state ends itself
        /// after the reply. Example: ControlBits 0x00 on a test not yet saved gives status
        /// Unsuccessful. The reply lists AbortedByUser and has the active bit clear, then EndState
        /// runs.
        /// </summary>
        protected virtual CState ProcessControlAbort(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                ResetKillTimer();
                IByteDataV1 CalibrationIdentifier = MessageData.PIDData["CalibrationIdentifier"];
                IByteDataV1 HandshakeNumber = MessageData.PIDData["HandshakeNumber"] as IByteDataV1;
                IByteDataV1 ControlBits = MessageData.PIDData["ControlBits"] as IByteDataV1;
                // Status is set to Unsuccessful only while it is still NotCompleted; after a
                // save or revert it keeps the earlier result.
                SetStatus(CalibrationCompletionStatus.Unsuccessful);
                if ((ControlBits[0] & 0x80) != 0x80)
                {
                    m_Active = false;
                }
                // The status is Unsuccessful when this or an earlier abort set it; a test already
                // saved or reverted answers without the abort error. An added AbortedByUser stays
                // in the error list for all later replies.
                if (m_Status == CalibrationCompletionStatus.Unsuccessful)
                {
                    BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0), TestErrors.AbortedByUser);
                }
                else
                {
                    BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0));
                }

                MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);

                if (m_Active == false)
                {
                    this.Manager.EndState(this.StateID);
                }
            }
            else
            {
                // Messages for another CalDiagID get no reply here, and default processing is
                // suppressed for them.
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// Only acknowledges the message, with no change of state.
        /// </summary>
        protected virtual CState ProcessInterlock(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                StandardResponse(MessageData);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// The first start begins execution and resets to step 1. Repeated starts change no state
        /// but report the test as not idle.
        /// </summary>
        protected virtual CState ProcessTestStart(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            Boolean PreviousIdleState = m_Idle;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                ResetKillTimer();
                IByteDataV1 CalibrationIdentifier = MessageData.PIDData["CalibrationIdentifier"];
                IByteDataV1 HandshakeNumber = MessageData.PIDData["HandshakeNumber"] as IByteDataV1;

                if (m_Executing == false)
                {
                    m_Executing = true;
                    m_Idle = true;
                    m_StepNumber = 1;
                    // With this setting on, the start moves straight to step 2 and runs its
                    // command. If the feature has one step or fewer, IncrementTestStep instead
                    // completes the test as a success.
                    if (Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.AutoIncrementStepAfterStartCommand == true)
                    {
                        IncrementTestStep();
                    }

                    BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0));
                }
                else
                {
                    // m_Idle is cleared only around this reply so that the answer carries the 0x20
                    // bit. It is then restored to its earlier value, so later replies are
                    // unaffected.
                    m_Idle = false;
                    BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0));
                    m_Idle = PreviousIdleState;
                }


                MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// The reply is sent before the step moves, so it reports the old step. For example, at
        /// step 2 the answer says 2, then the test moves to 3 and runs its command.
        /// </summary>
        protected virtual CState ProcessProceedCommand(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                StandardResponse(MessageData);
                IncrementTestStep();
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// SliderNumber chooses the database item to adjust, and SlideChange chooses the direction
        /// and size. The reply is sent even when no PID is found for the slider.
        /// </summary>
        protected virtual CState ProcessSliderCommand(CQuickProgramMessageData MessageData, SLIDERCHANGES SlideChange, Int32 SliderNumber)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                IByteDataV1 Command = MessageData.PIDData["Command"] as IByteDataV1;
                UInt64 PID;
                if (GetPIDFromSlider(SliderNumber, out PID) == true)
                {
                    UpdateSliderFromPID(PID, SlideChange);
                }
                StandardResponse(MessageData);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }
        
        /// <summary>
        /// Requests SuccessfulWithOutErrors, but SetStatus records SuccessfulWithErrors if errors
        /// were collected earlier. Nothing changes if a status is already set.
        /// </summary>
        protected virtual CState ProcessSaveCommand(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                SetStatus(CalibrationCompletionStatus.SuccessfulWithOutErrors);
                StandardResponse(MessageData);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        protected virtual CState ProcessRevertCommand(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                // The error is added before the status, so SetStatus finds a non-empty list and
                // records SuccessfulWithErrors.
                SetErrors(TestErrors.CalibrationValueNotSaved);
                SetStatus(CalibrationCompletionStatus.SuccessfulWithErrors);
                StandardResponse(MessageData);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        protected virtual CState ProcessSetStepNumberCommand(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                IByteDataV1 StepToGoTo = MessageData.PIDData["StepToGoTo"] as IByteDataV1;
                // The step is taken as given, with no range check and without running the command.
                // The reply that follows reports the new step.
                this.m_StepNumber = StepToGoTo.GetWORD(0);

                StandardResponse(MessageData);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// Common acknowledgement: rebuilds the message's PID data into the reply layout with any
        /// extra errors, switches to the reply PID and sends it.
        /// </summary>
        protected virtual CState StandardResponse(CQuickProgramMessageData MessageData, params TestErrors[] Errors)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                ResetKillTimer();
                IByteDataV1 CalibrationIdentifier = MessageData.PIDData["CalibrationIdentifier"];
                IByteDataV1 HandshakeNumber = MessageData.PIDData["HandshakeNumber"] as IByteDataV1;
                BuildResponseMessage(MessageData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0), Errors);

                MessageData.Message.PID = GetResponsePID(MessageData.Message.PID);
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// Same reply for a bare data-link message. A message for another test is ignored without
        /// setting any processing instructions.
        /// </summary>
        protected virtual CState StandardResponse(IDataLinkMessageV1 MessageData, params TestErrors[] Errors)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData) == true)
            {
                ResetKillTimer();
                IByteDataV1 CalibrationIdentifier = MessageData.PIDData.PIDData["CalibrationIdentifier"];
                IByteDataV1 HandshakeNumber = MessageData.PIDData.PIDData["HandshakeNumber"] as IByteDataV1;
                BuildResponseMessage(MessageData.PIDData.PIDData, CalibrationIdentifier.GetWORD(0), HandshakeNumber.GetByte(0), Errors);

                MessageData.PID = GetResponsePID(MessageData.PID);
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData);
            }
            return ReturnValue;
        }

        /// <summary>
        /// Steps back one after replying, so the reply reports the step before the move. At step 1
        /// the step does not move.
        /// </summary>
        protected virtual CState ProcessCommandButtonPressed(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            if (IsMessageForThisTest(MessageData.Message) == true)
            {
                StandardResponse(MessageData);
                DecrementTestStep();
            }
            else
            {
                MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;
            }
            return ReturnValue;
        }

        /// <summary>
        /// Throws ArgumentException when the message has no CalibrationIdentifier variable. Every
        /// handler that calls this therefore needs a quick program defining that variable.
        /// </summary>
        protected virtual Boolean IsMessageForThisTest(IDataLinkMessageV1 Message)
        {
            Boolean ReturnValue = false;
            if (Message.PIDData.PIDData.ContainsVariable("CalibrationIdentifier") == false)
            {
                throw new ArgumentException("CActiveCalibration::IsMessageForThisTest - CalibrationIdentifier variable required in the message to use this function.");
            }
            IByteDataV1 CalibrationIdentifier = Message.PIDData.PIDData["CalibrationIdentifier"];

            if (CalibrationIdentifier.GetWORD(0) == m_CalDiagID)
            {
                ReturnValue = true;
            }
            return ReturnValue;
        }


        /// <summary>
        /// Merges the new errors into m_ErrorList, then builds the base layout with the whole list
        /// and this test's own identifier; the identifier passed in is not used. StatusBits is
        /// filled afterwards: for example, active, executing and not idle gives 0x80 | 0x40 | 0x20
        /// = 0xE0, ORed with the status value.
        /// </summary>
        protected override void BuildResponseMessage(IByteDataV1 PIDData, UInt16 CalibrationIdentifier, Byte HandshakeID, params TestErrors[] Errors)
        {
            SetErrors(Errors);
            base.BuildResponseMessage(PIDData, m_CalDiagID, HandshakeID, m_ErrorList.ToArray());
            Byte StatusBits = 0;
            IByteDataV1 lStatus = (IByteDataV1)PIDData["StatusBits"];
            StatusBits |= (Byte)m_Status;
            if (m_Active == true)
            {
                StatusBits |= 0x80;
            }
            if (m_Executing == true)
            {
                StatusBits |= 0x40;
            }
            if (m_Idle == false)
            {
                StatusBits |= 0x20;
            }
            lStatus[0] = StatusBits;
        }

        /// <summary>
        /// The status can be set once, from NotCompleted; later calls do nothing. Setting it also
        /// ends execution.
        /// </summary>
        protected virtual void SetStatus(CalibrationCompletionStatus Status)
        {
            if (m_Status == CalibrationCompletionStatus.NotCompleted &&
                Status != CalibrationCompletionStatus.NotCompleted)
            {
                // Both success values are chosen from the error list. So success with errors
                // cannot be recorded without errors, nor success without errors once an error
                // exists.
                switch (Status)
                {
                    case CalibrationCompletionStatus.SuccessfulWithOutErrors:
                    case CalibrationCompletionStatus.SuccessfulWithErrors:
                        if (m_ErrorList.Count == 0)
                        {
                            m_Status = CalibrationCompletionStatus.SuccessfulWithOutErrors;
                        }
                        else
                        {
                            m_Status = CalibrationCompletionStatus.SuccessfulWithErrors;
                        }
                        break;
                    default:
                        m_Status = Status;
                        break;
                }
                // Any recorded result stops execution, so a later start command restarts execution
                // from step 1.
                m_Executing = false;
            }
        }

        /// <summary>
        /// Appends each error not already in the list, keeping first-seen order, so a repeated
        /// error appears once in replies.
        /// </summary>
        protected void SetErrors(params TestErrors[] Errors)
        {
            foreach (TestErrors Error in Errors)
            {
                if (m_ErrorList.Contains(Error) == false)
                {
                    m_ErrorList.Add(Error);
                }
            }


        }

        protected override CActiveCalibration GetStateFromFeatureAttribute(Int32 CalDiagID, IDataLinkMessageV1 Message, IFeatureAttrsV1 Attribute)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Starts the test command asynchronously for the given step; its result comes back through
        /// CommandCallback.
        /// </summary>
        protected virtual void RunCalibrationCommand(Int32 StepNumber)
        {
         
            if (m_CalibrationCommand != null)
            {
                m_CalibrationCommand.PerformCommandAsync(StepNumber, CommandCallback);
            }
        }

        protected void CommandCallback(IByteDataV1 Data)
        {
            // Empty data is ignored. The first DWORD is read as a CalibrationCommand, and only
            // ContinueProceed acts. It advances the step, which runs the command for the next
            // step, so commands can chain from step to step.
            if (Data.Count > 0)
            {
                CalibrationCommand Command = (CalibrationCommand)Data.GetDWORD(0);
                switch (Command)
                {
                    case CalibrationCommand.ContinueProceed:
                        IncrementTestStep();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// At or past the last step while executing, the test completes instead of moving. For
        /// example, with NumCalSteps 3, step 3 records a success result and the step stays 3. When
        /// not executing, the step has no upper limit.
        /// </summary>
        protected virtual void IncrementTestStep()
        {
            if (m_Executing == true &&
                m_StepNumber >= m_Feature.NumCalSteps)
            {
                SetStatus(CalibrationCompletionStatus.SuccessfulWithOutErrors);
                return;
            }

            m_StepNumber++;
            RunCalibrationCommand(m_StepNumber);
        }

        /// <summary>
        /// Never goes below step 1.
        /// </summary>
        protected virtual void DecrementTestStep()
        {
            if (m_StepNumber > 1)
            {
                m_StepNumber--;
                RunCalibrationCommand(m_StepNumber);
            }
        }

        /// <summary>
        /// Fetches the feature's group items and takes the first whose StepNumber is -1. For slider
        /// numbers above 1, its OrderTag must also equal the slider number minus one: slider 3
        /// needs OrderTag 2, while slider 0 or 1 accepts any order. The chosen item's tag is then
        /// resolved to its PID.
        /// </summary>
        protected virtual Boolean GetPIDFromSlider(Int32 SliderNumber, out UInt64 PID)
        {
            Boolean ReturnValue = false;
            IFeatureGroupItemsV1 GroupItem = null;
            List<IFeatureGroupItemsV1> GroupItems;
            IItemAttributeV1 ItemAttribute;
            Int32 StepNumber = -1;
            Int32 Order = -1;

            if (SliderNumber > 1)
            {
                Order = SliderNumber - 1;
            }

            PID = 0;

            if (Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetFeatureGroupItems(Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLink, m_Feature.FeatureTag, out GroupItems) == true)
            {
                for (Int32 i = 0; i < GroupItems.Count; i++)
                {
                    if (GroupItems[i].StepNumber == StepNumber)
                    {
                        if (Order == -1 ||
                            Order == GroupItems[i].OrderTag)
                        {
                            GroupItem = GroupItems[i];
                            break;
                        }
                    }
                }
                if (GroupItem != null &&
                    Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetItemAttributesFromItemTag(Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLink, GroupItem.ItemTag, out ItemAttribute) == true)
                {
                    PID = ItemAttribute.PIDTag;
                    ReturnValue = true;
                }

            }
            return ReturnValue;
        }

        /// <summary>
        /// Reads the PID's current value in English units, moves it by m_SmallStepAmount (1) or
        /// m_LargeStepAmount (5), and writes it back. For example, 10 with IncrementLargeStep
        /// becomes 15. Any other change writes the value back unchanged, and nothing happens when
        /// the PID has no attributes.
        /// </summary>
        protected virtual void UpdateSliderFromPID(UInt64 PID, SLIDERCHANGES SlideChange)
        {
            IPIDBaseV1 PIDValue;
            DATALINK DataLink = Manager<ISettingsV1, CalibrationPluginManager>.ManagedObject.DataLink;
            IPIDAttributeV1 PIDAttributes;


            if (Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDAttributes(DataLink, PID, out PIDAttributes) == true)
            {
                Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.GetPIDValue(DataLink, PID, out PIDValue);

                Double Value;
                PIDValue.ExtractData(PIDAttributes, UNITS.ENGLISH, out Value);

                switch (SlideChange)
                {
                    case SLIDERCHANGES.IncrementSmallStep:
                        Value += m_SmallStepAmount;
                        break;
                    case SLIDERCHANGES.DecrementSmallStep:
                        Value -= m_SmallStepAmount;
                        break;
                    case SLIDERCHANGES.IncrementLargeStep:
                        Value += m_LargeStepAmount;
                        break;
                    case SLIDERCHANGES.DecrementLargeStep:
                        Value -= m_LargeStepAmount;
                        break;
                    default:
                        break;
                }

                PIDValue.UpdateData(Value, PIDAttributes, UNITS.ENGLISH);

                Manager<IPluginDatabaseInterfaceV1, CalibrationPluginManager>.ManagedObject.SetPIDValue(DataLink, PID, PIDValue, true);
                
            }
        }

        


    }
}
