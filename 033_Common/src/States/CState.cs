using System;
using System.Collections.Generic;
using System.Threading;
using System.Text;
using System.Reflection;
using System.Linq;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace Common.States
{
    /// <summary>
    /// Base for states that match data-link messages against quick programs attached to their
    /// methods and end themselves through a kill timer. Derived states call LoadQuickProgramStates
    /// in their constructor, or no quick program handler is ever registered.
    /// </summary>
    public abstract class CState
    {
        // Class to allow verification of a message even if the state cannot execute a quick program
        private class CQuickProgramProcessor
        {
            /// <summary>
            /// One parsed token of a quick program. IsMatch only tests and advances Index past the
            /// bytes it accepts; ProcessMessage does the same and may also record a named variable
            /// on the message data.
            /// </summary>
            private abstract class CQuickProgramItem
            {
                private string m_Tag = null;
                #region ABSTRACT METHODS
                public abstract bool IsMatch(IByteDataV1 MessageData, ref int Index);
                public abstract bool ProcessMessage(IByteDataV1 MessageData, ref int Index);
                #endregion
                
                #region PUBLIC METHODS
                /// <summary>
                /// Consumes one item from the front of QuickProgramData and shortens the string in
                /// place. Returns false only when nothing but whitespace is left, and throws when
                /// the text left over is not a valid item.
                /// </summary>
                public static bool ParseNextProgramItem(ref string QuickProgramData, out CQuickProgramItem Program)
                {
                    // Used to store the program items
                    CCopyDataItem CopyItem;
                    CStaticByteItem ByteItem;
                    CListDataItem ListItem;
                    // An optional "(name)" tag may come before any item. It is read first so the
                    // item parsers see only the item text.
                    bool FoundTag = false;
                    string Tag = string.Empty;

                    // Clear the return value
                    Program = null;

                    // Attempt to remove any whitespace at the front of the string
                    QuickProgramData = QuickProgramData.Trim();

                    // If the string is empty, there are no more program items
                    if (QuickProgramData.Length == 0)
                        return false;

                    // Check for optional tag
                    FoundTag = GetTag(ref QuickProgramData, out Tag);

                    // Attempt to process a copy program item
                    if (CCopyDataItem.TryParse(ref QuickProgramData, out CopyItem))
                        Program = CopyItem;
                    // Attempt to process a list program item
                    else if (CListDataItem.TryParse(ref QuickProgramData, out ListItem))
                        Program = ListItem;
                    // Attempt to process hex bytes
                    else if(CStaticByteItem.TryParse(ref QuickProgramData, out ByteItem))
                        Program = ByteItem;

                    // If no valid program was found throw an exception
                    else
                        throw new ArgumentException("Invalid quickprogram - " + QuickProgramData);

                    // Save the tag
                    if (FoundTag)
                        Program.m_Tag = Tag;

                    return true;
                }
                #endregion

                #region PROPERTIES
                public string Tag
                {
                    get { return m_Tag; }
                }
                #endregion

                #region PROTECTED METHODS

                /// <summary>
                /// Strips a leading "(name)" and returns the name. An empty "()" or a missing ")"
                /// leaves QuickProgramData untouched and returns false, so those characters reach
                /// the item parsers instead.
                /// </summary>
                protected static bool GetTag(ref string QuickProgramData, out string Tag)
                {
                    bool FoundTag = false;
                    Tag = string.Empty;
                    StringBuilder TagData = new StringBuilder();

                    string Data = QuickProgramData;
                    int Index = 0;

                    // Check for begin tag
                    if (Index < Data.Length && Data[Index] == '(')
                    {
                        Index++;
                        // Stops at the first ')', so a tag can't contain ')'. Any '(' inside it is
                        // kept as part of the name.
                        for (; Index < Data.Length && Data[Index] != ')'; Index++)
                        {
                            TagData.Append(Data[Index]);
                        }
                    }

                    // Check for end tag
                    if (Index < Data.Length && Data[Index] == ')' && TagData.Length > 0)
                    {
                        // Pass the tag back to the caller
                        Tag = TagData.ToString();

                        // Remove the tag from the message
                        Index++;
                        QuickProgramData = QuickProgramData.Substring(Index, QuickProgramData.Length - Index);

                        FoundTag = true;
                    }

                    return FoundTag;
                }
                #endregion                
            }

            /// <summary>
            /// Matches exactly one fixed byte at the current position.
            /// </summary>
            private class CStaticByteItem : CQuickProgramItem
            {
                private byte m_Data;

                #region PUBLIC METHODS
                /// <summary>
                /// Reads two hex characters, or one when only one is left. If the second of two
                /// characters is not hex the whole pair fails, so "A " and "AG" are rejected rather
                /// than read as 0x0A.
                /// </summary>
                public static bool TryParse(ref string QuickProgramData, out CStaticByteItem ByteItem)
                {
                    string ByteID = string.Empty;
                    bool Success = false;
                    ByteItem = null;

                    // Attempt to get ByteID from QuickProgramData string
                    if (QuickProgramData.Length > 1)
                        ByteID = QuickProgramData.Substring(0, 2);
                    else if (QuickProgramData.Length > 0)
                        ByteID = QuickProgramData.Substring(0, 1);

                    // Attempt to decode the ByteID
                    byte BData;
                    if (byte.TryParse(ByteID, System.Globalization.NumberStyles.HexNumber, null, out BData))
                    {
                        ByteItem = new CStaticByteItem(BData);

                        // remove the bytes that have been processed
                        QuickProgramData = QuickProgramData.Substring(ByteID.Length, QuickProgramData.Length - ByteID.Length);

                        Success = true;
                    }

                    return Success;
                }
                /// <summary>
                /// Past the end of the message this is a mismatch and Index is left unchanged.
                /// </summary>
                public override bool IsMatch(IByteDataV1 MessageData, ref int Index)
                {
                    // Check if the current message data position is a match
                    bool IsAMatch = (MessageData.Count > Index && MessageData[Index] == m_Data);

                    // Advance to the next byte to compare
                    if (IsAMatch)
                        Index++;

                    return IsAMatch;
                }
                public override bool ProcessMessage(IByteDataV1 MessageData, ref int Index)
                {
                    bool Success = false;

                    // If the data matches
                    if (IsMatch(MessageData, ref Index))
                        Success = true;

                    return Success;
                }
                #endregion

                #region PROTECTED METHODS
                protected CStaticByteItem(byte Data)
                {
                    m_Data = Data;
                }
                #endregion
            }
            /// <summary>
            /// Names a span of message bytes as a variable. "copy(Name,N)" takes N bytes and
            /// "copy(Name)" takes everything from the current position to the end.
            /// </summary>
            private class CCopyDataItem : CQuickProgramItem
            {
                private string m_VariableName;
                private int m_ByteCount;
                private bool m_AllData;

                #region PUBLIC METHODS

                /// <summary>
                /// Index starts at 5, just past "copy(", which is matched without regard to case.
                /// For "copy(RPM,2)" the name is "RPM" and the count is "2", and 11 characters are
                /// consumed.
                /// </summary>
                public static bool TryParse(ref string QuickProgramData, out CCopyDataItem CopyItem)
                {
                    bool Success = false;
                    int Index = 5;
                    StringBuilder VariableName = new StringBuilder();
                    StringBuilder ByteCountString = new StringBuilder();
                    CopyItem = null;
                                        
                    if (QuickProgramData.ToLower().IndexOf("copy(") == 0)
                    {
                        while (Index < QuickProgramData.Length && QuickProgramData[Index] != ',' && QuickProgramData[Index] != ')')
                        {
                            VariableName.Append(QuickProgramData[Index]);
                            Index++;
                        }

                        if (Index < QuickProgramData.Length && QuickProgramData[Index] == ',')
                            Index++;

                        while (Index < QuickProgramData.Length && QuickProgramData[Index] != ')')
                        {
                            ByteCountString.Append(QuickProgramData[Index]);
                            Index++;
                        }

                        // A missing ')' or an empty name makes the parse fail. A count that is not
                        // an integer does too, even with the ')' present.
                        if (Index < QuickProgramData.Length && QuickProgramData[Index] == ')' && VariableName.Length > 0)
                        {
                            if(ByteCountString.Length == 0)
                            {
                                CopyItem = new CCopyDataItem(VariableName.ToString());
                                Success = true;
                            }
                            else
                            {
                                int ByteCount;
                                if (int.TryParse(ByteCountString.ToString(), out ByteCount))
                                {
                                    CopyItem = new CCopyDataItem(VariableName.ToString(), ByteCount);
                                    Success = true;
                                }
                            }
                        }
                    }

                    // If the data was handled remove it from the quick program data
                    if (Success)
                        QuickProgramData = QuickProgramData.Substring(Index+1, QuickProgramData.Length - (Index+1));

                    return Success;
                }
                /// <summary>
                /// With a count, the match needs Count &gt;= Index + N. A negative N always passes
                /// here and leaves Index unchanged. A copy-all item always matches and moves Index
                /// to the end of the message.
                /// </summary>
                public override bool IsMatch(IByteDataV1 MessageData, ref int Index)
                {
                    // If the entire message should be copied
                    int ByteCount = m_ByteCount;
                    if (m_AllData)
                        ByteCount = MessageData.Count - Index;

                    // If there are enough bytes for the data to copy
                    bool IsAMatch = (MessageData.Count >= ByteCount + Index);

                    // Update the current index
                    if (IsAMatch && ByteCount > 0)
                        Index += ByteCount;

                    return IsAMatch;
                }
                /// <summary>
                /// ByteCount is computed again here because IsMatch moves Index. The variable span
                /// starts at the Index value from before the match.
                /// </summary>
                public override bool ProcessMessage(IByteDataV1 MessageData, ref int Index)
                {
                    bool Success = false;
                    int ByteCount = m_ByteCount;
                    int StartIndex = Index;

                    // If the entire message data should be copied
                    if (m_AllData)
                        ByteCount = MessageData.Count - Index;

                    if (IsMatch(MessageData, ref Index))
                    {
                        // Backup index if the complete message was copied and decreasing index
                        if (ByteCount < 0)
                            StartIndex += ByteCount;

                        MessageData.AddVariable(m_VariableName, StartIndex, Math.Abs(ByteCount));
                        Success = true;
                    }

                    return Success;
                }
                #endregion

                #region PROTECTED METHODS
                protected CCopyDataItem(string VariableName, int ByteCount)
                {
                    m_ByteCount = ByteCount;
                    m_VariableName = VariableName;
                    m_AllData = false;
                }
                protected CCopyDataItem(string VariableName)
                {
                    m_VariableName = VariableName;
                    m_AllData = true;
                }
                #endregion
            }
            private class CListDataItem : CQuickProgramItem
            {
                private string m_VariableName;
                private List<List<byte>> m_Items;

                #region PUBLIC METHODS

                public static bool TryParse(ref string QuickProgramData, out CListDataItem ListItem)
                {
                    bool Success = false;
                    int Index = 5;
                    StringBuilder Item = new StringBuilder();
                    List<List<byte>> Items = new List<List<byte>>();
                    List<byte> ByteData;
                    byte Data;
                    string ByteID, StringData;
                    string VariableName = string.Empty;
                    bool Failed = false;
                    ListItem = null;
                                        
                    if (QuickProgramData.ToLower().IndexOf("list(") == 0)
                    {
                        // The loop ends at ')'. Input that runs out first sets Failed, so an
                        // unclosed list is rejected.
                        while (!Failed && Index < QuickProgramData.Length && QuickProgramData[Index] != ')')
                        {
                            Item = new StringBuilder();
                            while (Index < QuickProgramData.Length && QuickProgramData[Index] != ',' && QuickProgramData[Index] != ')')
                            {
                                Item.Append(QuickProgramData[Index]);
                                Index++;
                            }

                            // Valid list items are listed in pairs - [copybyte],[match byte1],[match byte2],[match byteN],)
                            if (Index < QuickProgramData.Length)
                            {
                                // A ',' is skipped so the next item starts after it. A ')' is left
                                // in place so the outer loop ends on it.
                                if (QuickProgramData[Index] != ')')
                                    Index++;

                                StringData = Item.ToString().Trim();
                                if (StringData.Length > 0 && StringData[0] == '@' && QuickProgramData[Index] == ')')
                                {
                                    VariableName = StringData;
                                    VariableName = VariableName.Substring(1, VariableName.Length - 1);
                                }
                                else
                                {
                                    // Create a list of bytes to compare
                                    ByteData = new List<byte>();
                                    for (int i = 0; i < StringData.Length; i++)
                                    {
                                        ByteID = string.Empty;

                                        // Attempt to get ByteID from QuickProgramData string
                                        if (StringData.Length > i + 1)
                                        {
                                            ByteID = StringData.Substring(i, 2);
                                            i++;
                                        }
                                        else
                                            ByteID = StringData.Substring(i, 1);

                                        // Attempt to decode the ByteID
                                        if (byte.TryParse(ByteID, System.Globalization.NumberStyles.HexNumber, null, out Data))
                                            ByteData.Add(Data);
                                        else
                                        {
                                            Failed = true;
                                            break;
                                        }
                                    }

                                    // If there are bytes to compare, then save it to the list
                                    if (ByteData.Count > 0)
                                        Items.Add(ByteData);
                                }
                            }
                            else
                            {
                                // Since all list items are listed in pairs, there is no ending parenthesis so this matching failed
                                Failed = true;
                            }
                        }

                        // A list with no byte alternatives is rejected, even if it has a variable
                        // name.
                        if (!Failed && Items.Count > 0)
                        {
                            // If there is a variable name save it
                            if (!string.IsNullOrEmpty(VariableName))
                                ListItem = new CListDataItem(Items, VariableName);
                            else
                                ListItem = new CListDataItem(Items);

                            // Remove the list that was processed from the message
                            QuickProgramData = QuickProgramData.Substring(Index + 1, QuickProgramData.Length - (Index + 1));
                            Success = true;
                        }
                    }
                
                    return Success;
                }
                public override bool IsMatch(IByteDataV1 MessageData, ref int Index)
                {
                    int ByteCount;
                    return IsMatch(MessageData, ref Index, out ByteCount);
                }
                public override bool ProcessMessage(IByteDataV1 MessageData, ref int Index)
                {
                    bool Success = false;
                    int ByteCount;

                    if (IsMatch(MessageData, ref Index, out ByteCount))
                    {
                        if (!string.IsNullOrEmpty(m_VariableName))
                            MessageData.AddVariable(m_VariableName, Index - ByteCount, ByteCount);
                        Success = true;
                    }

                    return Success;
                }
                /// <summary>
                /// Alternatives are tried in the order written and the first full match wins. Put
                /// longer alternatives before their own prefixes if the longer one should be
                /// chosen.
                /// </summary>
                private bool IsMatch(IByteDataV1 MessageData, ref int Index, out int ByteCount)
                {
                    bool Success = false;
                    List<byte> CurrentItem;
                    int Byte, MessageByte;
                    ByteCount = 0;

                    // Look for a matching data item
                    for (int i = 0; !Success && i < m_Items.Count; i++)
                    {
                        CurrentItem = m_Items[i];

                        // Only compare valid sized data items
                        if (CurrentItem.Count <= MessageData.Count - Index)
                        {
                            MessageByte = Index;
                            Byte = 0;

                            // Compare all bytes for the current item
                            while (MessageByte < MessageData.Count && Byte < CurrentItem.Count)
                            {
                                // If a byte does not match fail this message data
                                if (CurrentItem[Byte] != MessageData[MessageByte])
                                    break;

                                MessageByte++;
                                Byte++;
                            }

                            // Each byte match so copy all bytes
                            if (Byte == CurrentItem.Count)
                            {
                                // Save the number of bytes processed and update the message index
                                ByteCount = CurrentItem.Count;
                                Index += ByteCount;
                                Success = true;
                            }
                        }
                    }
                
                    return Success;
                }
                #endregion

                #region PROTECTED METHODS
                protected CListDataItem(List<List<byte>> Items)
                {
                    m_Items = Items;
                }
                protected CListDataItem(List<List<byte>> Items, string VariableName)
                {
                    m_Items = Items;
                    m_VariableName = VariableName;
                }
                #endregion
            }

            #region MEMBERS
            private QuickProgram m_QuickProgram;
            private List<CQuickProgramItem> m_ProgramItems = new List<CQuickProgramItem>();
            #endregion

            #region PUBLIC METHODS
            /// <summary>
            /// The quick program text is parsed once, here. A bad program throws at load time, not
            /// when messages arrive.
            /// </summary>
            public CQuickProgramProcessor(QuickProgram Program)
            {
                m_QuickProgram = Program;
                ProcessQuickProgram(m_QuickProgram.Message);
            }
            #endregion
            
            #region PRIVATE METHODS
            private void ProcessQuickProgram(string QuickProgram)
            {
                CQuickProgramItem Item;

                while (CQuickProgramItem.ParseNextProgramItem(ref QuickProgram, out Item))
                {
                    m_ProgramItems.Add(Item);

                    // Make sure the header tag is not in the middle of the quick program
                    if (Item.Tag == "HEADER" && m_ProgramItems.Count != 1)
                        throw new ArgumentException("HEADER tag can only appear at the beginning of a quick program.");
                }
            }
            /// <summary>
            /// With SaveData false, the items run against a copy so that nothing is written into
            /// the original message. With SaveData true, ProcessMessage on the items records
            /// variables on the real PID data.
            /// </summary>
            private bool HandleMessageProcessing(IDataLinkMessageV1 MessageToProcess, bool SaveData)
            {
                bool Handled = false;
                IByteDataV1 PIDData, ClonedData;
                int QuickProgramIndex = 0;
                int Index = 0;
                int Item = 0;
                int MessageIndex = 0;
                bool Match = true;

                // Test the message data type, service ID and the first PID if one exists
                if (m_QuickProgram.TestMessage(MessageToProcess))
                {
                    // If there is PID data then
                    PIDData = m_QuickProgram.GetMessageData(MessageToProcess);

                    // If the data is not being saved, clone the pid data so changes to this message data
                    // are not saved to the original message
                    if (SaveData)
                        ClonedData = PIDData;
                    else
                        PIDData.Copy(out ClonedData);

                    // Sliding search: on a mismatch the program restarts from its first item one
                    // byte further on, unless MatchAllBytesInMessage demands a match from the
                    // start. The loop stops once the matched items have covered the message or
                    // every item has matched.
                    while (MessageIndex < ClonedData.Count && Item < m_ProgramItems.Count && Match)
                    {
                        QuickProgramIndex = Index;

                        // If the message data is being saved then process the message
                        if (SaveData)
                            Match = m_ProgramItems[Item++].ProcessMessage(ClonedData, ref Index);
                        // The message data is not being saved so only test if the quick program items match the message data
                        else
                            Match = m_ProgramItems[Item++].IsMatch(ClonedData, ref Index);

                        // If this item was not a match then start raster match using quick program message at an offset of 1
                        if (!Match)
                        {
                            // Reset the current item to start at the beginning
                            Item = 0;

                            // Move the offset
                            Index++;

                            // Only retry to match items when the entire message is being checked
                            Match = !m_QuickProgram.MatchAllBytesInMessage;
                        }

                        // Track the total number of message bytes
                        MessageIndex += Index - QuickProgramIndex;
                    }

                    // Process the remaining items until all are processed or an item fails
                    while (Item < m_ProgramItems.Count && Match)
                    {
                        // If the message data is being saved then process the message
                        if (SaveData)
                            Match = m_ProgramItems[Item].ProcessMessage(ClonedData, ref Index);
                        // The message data is not being saved, so only test if the quick program items match the message data
                        else
                            Match = m_ProgramItems[Item].IsMatch(ClonedData, ref Index);

                        if (Match)
                            Item++;
                    }

                    // If all message bytes processed successfully
                    if (Item == m_ProgramItems.Count)
                        Handled = true;                    
                }

                return Handled;
            }
            #endregion

            #region PUBLIC METHODS
            public bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
            {
                return HandleMessageProcessing(MessageToProcess, false);
            }
            /// <summary>
            /// A dry run is done first so that no variable is written unless the whole program
            /// matches. The PID data is then fetched again so the caller gets the object that now
            /// holds the variables.
            /// </summary>
            public bool ProcessMessage(IDataLinkMessageV1 MessageToProcess, out IByteDataV1 PIDData)
            {
                bool Success = false;
                PIDData = null;

                // Verify the message data matches the quick program
                if (HandleMessageProcessing(MessageToProcess, false))
                {
                    // Run the quick program on the message
                    Success = HandleMessageProcessing(MessageToProcess, true);

                    if (Success)
                        PIDData = m_QuickProgram.GetMessageData(MessageToProcess);
                }

                return Success;
            }
            #endregion
        }

        // Used to store an array of attributes to save with each delegate
        private List<KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>> m_QuickProgramFunctions = new List<KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>>();

        #region CONSTANTS
        /// <summary>
        /// Timer ID kept for the idle kill timer. Derived states must not use it for their own
        /// timers.
        /// </summary>
        private const int m_KILLTIMERID = -65535;
        #endregion

        #region Members
        /// <summary>
        /// Type of state used when local version of function is not defined.
        /// </summary>
        private Type m_StateType = typeof(CState);

        // The Manager starting the data
        private IStateManager m_Manager;

        private Dictionary<int, System.Threading.Timer> m_Timers;

        private long m_KillTimerTimeOut;

        // State Control
        private Guid m_StateID = Guid.NewGuid();
        private StatePriority m_Priority;

        // Threading
        object m_TimerLocker = new object();
        #endregion

        /// <summary>
        /// State object constructor.
        /// </summary>
        public CState(IStateManager Manager)
        {
            m_Timers = new Dictionary<int, System.Threading.Timer>();

            m_KillTimerTimeOut = 1000;

            m_Manager = Manager;
            m_Priority = StatePriority.Lowest;

            m_QuickProgramFunctions = new List<KeyValuePair<CQuickProgramProcessor,CQuickProgramMessageData>>();
        }
        /// <summary>
        /// State object constructor.
        /// </summary>
        public CState(IStateManager Manager, long TimeoutTimer)
        {
            m_Timers = new Dictionary<int, System.Threading.Timer>();

            m_KillTimerTimeOut = TimeoutTimer;

            m_Manager = Manager;
            m_Priority = StatePriority.Lowest;

            m_QuickProgramFunctions = new List<KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>>();
        }
        /// <summary>
        /// State object constructor.
        /// </summary>
        public CState(IStateManager Manager, StatePriority Priority)
        {
            m_Timers = new Dictionary<int, System.Threading.Timer>();

            m_KillTimerTimeOut = 1000;

            m_Manager = Manager;
            m_Priority = Priority;

            m_QuickProgramFunctions = new List<KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>>();
        }
        /// <summary>
        /// State object constructor.
        /// </summary>
        public CState(IStateManager Manager, long TimeoutTimer, StatePriority Priority)
        {
            m_Timers = new Dictionary<int, System.Threading.Timer>();

            m_KillTimerTimeOut = TimeoutTimer;

            m_Manager = Manager;
            m_Priority = Priority;

            m_QuickProgramFunctions = new List<KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>>();
        }

        #region Properties
        public StatePriority Priority
        {
            get { return m_Priority; }
            set { m_Priority = value; }
        }
        /// <summary>
        /// Returns the current Guid for this state.
        /// </summary>
        public Guid StateID
        {
            get { return m_StateID; }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Called when a state becomes active and is used to start the state engine.
        /// </summary>
        virtual public bool Start()
        {
            // The kill timer repeats at its own period. If CanKillState refuses, it fires again
            // until the state is allowed to end.
            SetupTimer(m_KILLTIMERID, m_KillTimerTimeOut);
            return true;
        }
        /// <summary>
        /// Called when a state has exited and is used to clean up the state engine.
        /// </summary>
        virtual public void End()
        {
            // Verify no messages are processed after canceling timers
            lock (m_TimerLocker)
            {
                // Cancel all active timers
                foreach (System.Threading.Timer State in m_Timers.Values)
                {
                    State.Dispose();
                }
                m_Timers.Clear();
            }
        }

        /// <summary>
        /// Checks to see if this message can be handled by this CState instance.
        /// </summary>
        virtual public bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // If the quickprogram function was not processed, try to short circuit
            // message parsing by testing for a valid match this state can process
            // Test all the quick program handlers from the methods
            bool MatchFound = false;

            if (m_QuickProgramFunctions.Count > 0)
            {
                foreach (KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData> QuickProgram in m_QuickProgramFunctions)
                {
                    // Quick program function wasn't processed - test if these states quickprogram can process
                    MatchFound = QuickProgram.Key.CanProcessMessage(MessageToProcess);

                    if (MatchFound)
                        break;
                }
            }

            return MatchFound;
        }

        /// <summary>
        /// Called when a message is received from the ECM instead of the Processor.
        /// </summary>
        public CState ProcessMessage(IDataLinkMessageV1 MessageToProcess, out bool QuickProgramProcessed)
        {
            MessageProcessingInstructions ProcessingInstructions;
            return ProcessMessage(MessageToProcess, out QuickProgramProcessed, out ProcessingInstructions);
        }
        /// <summary>
        /// Called when a message is received from the ECM instead of the Processor.
        /// </summary>
        virtual public CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool QuickProgramProcessed;
            return ProcessMessage(MessageToProcess, out QuickProgramProcessed);
        }
        /// <summary>
        /// Quick program handlers get the first chance. The virtual single-argument ProcessMessage
        /// runs only when none of them took the message.
        /// </summary>
        public CState ProcessMessage(CStateMessageData MessageData)
        {
            CState ReturnState = this;
            MessageProcessingInstructions ProcessingInstructions;
            bool QPHandled;

            // Process quickprogram functions
            ReturnState = ProcessMessage(MessageData.Message, out QPHandled, out ProcessingInstructions);

            if (QPHandled)
            {
                MessageData.Instructions = ProcessingInstructions;
                MessageData.QuickProgramProcessed = true;
            }
            else
                ReturnState = ProcessMessage(MessageData.Message);
            
            return ReturnState;
        }
        /// <summary>
        /// The handlers are tried in order, each on its own copy of the message, because a handler
        /// may change the copy. A handler that asks for ReprocessMessage lets the next one try.
        /// Without a match, the state returned is this one and the instruction is ContinueProcessingMessage.
        /// </summary>
        public CState ProcessMessage(IDataLinkMessageV1 MessageToProcess, out bool QuickProgramProcessed, out MessageProcessingInstructions Instructions)
        {
            CState ReturnState = this;
            bool MatchFound = false;
            QuickProgramProcessed = false;
            Instructions = MessageProcessingInstructions.ContinueProcessingMessage;

            if (m_QuickProgramFunctions.Count > 0)
            {
                IByteDataV1 PIDData;
                IDataLinkMessageV1 CloneData;

                foreach (KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData> QuickProgram in m_QuickProgramFunctions)
                {
                    // Clone the message as the quick program might convert it -
                    // each quick program needs an original instead of a converted value
                    MessageToProcess.Copy(out CloneData);
                    MatchFound = QuickProgram.Key.ProcessMessage(CloneData, out PIDData);

                    // Update the next state to the state the quick program wants to change to
                    if (MatchFound)
                    {
                        // ReturnState is overwritten even when the handler asks for reprocessing.
                        // If no later handler matches, that handler's return state is the one
                        // returned.
                        QuickProgram.Value.ProcessMessage(CloneData, PIDData, out ReturnState, out Instructions);

                        // Check if the quick program indicates message processing should be redone
                        if (Instructions == MessageProcessingInstructions.ReprocessMessage)
                        {
                            QuickProgramProcessed = false;
                            Instructions = MessageProcessingInstructions.ContinueProcessingMessage;
                        }
                        else
                        {
                            QuickProgramProcessed = true;
                            break;
                        }
                    }
                }
            }

            return ReturnState;
        }
        

        #region QUICKPROGRAM SUPPORT
        // ALL STATES SHOULD CALL THIS METHOD IN THEIR CONSTRUCTOR WHEN NEEDED
        protected void LoadQuickProgramStates()
        {
            // Discover all such methods in this class instance
            QuickProgram Program;
            Delegate MessageDelegate;

            foreach (MethodInfo method in this.GetType().GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance))
            {                
                try
                {
                    // If there is more than one quickprogram attribute on this method
                    foreach (Attribute AttributeObj in method.GetCustomAttributes(typeof(QuickProgram), true))
                    {
                        Program = AttributeObj as QuickProgram;
                        MessageDelegate = null;

                        if (Program != null)
                        {
                            // Attempt to create the appropriate delegate type for this method
                            MessageDelegate = Delegate.CreateDelegate(CQuickProgramMessageData.m_ProcessQuickProgramMessageType, this, method, false);

                            if (MessageDelegate != null)
                                m_QuickProgramFunctions.Add(new KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>(new CQuickProgramProcessor(Program), new CQuickProgramMessageData((CQuickProgramMessageData.ProcessQuickProgramMessage)MessageDelegate)));
                            else
                            {
                                MessageDelegate = Delegate.CreateDelegate(CQuickProgramMessageData.m_ProcessQuickProgramMessageDataType, this, method, false);
                                if (MessageDelegate != null)
                                    m_QuickProgramFunctions.Add(new KeyValuePair<CQuickProgramProcessor, CQuickProgramMessageData>(new CQuickProgramProcessor(Program), new CQuickProgramMessageData((CQuickProgramMessageData.ProcessQuickProgramMessageData)MessageDelegate)));
                                else
                                    throw new ArgumentException("Quickprogram function " + method.Name + " does not match the required method type.");
                            }
                        }
                    }
                }
                catch(Exception ex)
                {
                    // Wraps any failure with the method name, so a bad attribute or signature
                    // points to its method.
                    throw new Exception("An exception occurred in CState::LoadQuickProgramStates while loading method: " + method.Name, ex);
                }
            }
        }
        #endregion

        #region TIMER_METHOD
        /// <summary>
        /// Sets up a timer.
        /// </summary>
        /// <param name="TimeOut">Number of milliseconds until timeout.</param>
        public void SetupTimer(int TimerID, long TimeOut)
        {
            System.Threading.Timer newTimer;

            lock (m_TimerLocker)
            {
                newTimer = null;

                // If this timerid already exists in the list of active timers
                if (m_Timers.ContainsKey(TimerID))
                {
                    // Update the timeout value and restart the timer
                    newTimer = m_Timers[TimerID];
                    newTimer.Change(TimeOut, TimeOut);
                }
                else
                {
                    // Create a new timer and add it to the active list
                    newTimer = new System.Threading.Timer(StateTimeout_Elapsed, new TimerIDEventArgs(TimerID), TimeOut, TimeOut);
                    m_Timers.Add(TimerID, newTimer);
                }
            }
        }
        /// <summary>
        /// Tests if the Timer with the passed ID is currently active.
        /// </summary>
        public bool IsTimerActive(int TimerID)
        {
            bool Active;

            lock (m_TimerLocker)
            {
                Active = m_Timers.ContainsKey(TimerID);
            }            

            return Active;
        }
        /// <summary>
        /// Stops and removes the Timer with the passed ID if it is active.
        /// </summary>
        public void KillTimer(int TimerID)
        {
            System.Threading.Timer CurrentTimer;

            lock (m_TimerLocker)
            {
                if (m_Timers.ContainsKey(TimerID))
                {
                    CurrentTimer = m_Timers[TimerID];
                    CurrentTimer.Dispose();
                    m_Timers.Remove(TimerID);
                }
            }            
        }
        /// <summary>
        /// Timer Event Handler that is the default handler for the state timeout.
        /// </summary>
        protected void StateTimeout_Elapsed(object source)
        {
            TimerIDEventArgs TimerArgs;

            // The whole handler runs under the timer lock. KillTimer, SetupTimer and IsTimerActive
            // take the same lock, and the lock can be taken again by the same thread, so those
            // calls from here and from TimeoutElapsed don't block.
            lock (m_TimerLocker)
            {
                TimerArgs = (TimerIDEventArgs)source;

                // Verify the timer is still active - another thread may have killed it before it
                // could be processed
                if (IsTimerActive(TimerArgs.TimerID))
                {
                    TimeoutElapsed(TimerArgs.TimerID);

                    // If this is the kill timer then end the state when allowed
                    if (TimerArgs.TimerID == m_KILLTIMERID)
                    {
                        // If the state can be killed then kill it
                        if (CanKillState())
                        {
                            // The kill timer is removed before the manager ends the state, so it
                            // can't fire a second time in between.
                            KillTimer(TimerArgs.TimerID);
                            Manager.EndState(this.StateID);
                        }
                    }
                }
            }            
        }
        /// <summary>
        /// Timeout Event Method that can be overriden.
        /// </summary>
        virtual protected void TimeoutElapsed(int TimerID)
        {
            // This method could be overridden but does not need to since the base method handles most states.
        }

        /// <summary>
        /// Resets the Kill Timer
        /// </summary>
        protected void ResetKillTimer()
        {
            // Kill-then-create gives a fresh timer with a full period. Calling SetupTimer alone
            // would also restart it.
            KillTimer(m_KILLTIMERID);
            SetupTimer(m_KILLTIMERID, m_KillTimerTimeOut);
        }
        /// <summary>
        /// Resets the Kill Timer
        /// </summary>
        protected void ResetKillTimer(long KillTimerTimeOut)
        {
            KillTimer(m_KILLTIMERID);
            SetupTimer(m_KILLTIMERID, KillTimerTimeOut);
        }
        /// <summary>
        /// Checks to see if the current state can be killed when the state watcher timeout occurs.
        /// </summary>
        virtual protected bool CanKillState()
        {
            return true;
        }
        #endregion

        #endregion

        #region PROTECTED METHODS
        protected IStateManager Manager
        {
            get { return m_Manager; }
        }
        #endregion
    }

    // class used to send state processing information to plug-in
    public class CStateMessageData
    {
        #region MEMBERS
        private IDataLinkMessageV1 m_Message;
        private MessageProcessingInstructions m_Instructions;
        private bool m_QuickProgramProcessed;
        #endregion

        #region CONSTRUCTORS
        public CStateMessageData(IDataLinkMessageV1 Message)
        {
            if (Message == null)
                throw new ArgumentNullException("IDataLinkMessageV1 Message");

            m_Message = Message;
        }
        #endregion

        #region PROPERTIES
        public IDataLinkMessageV1 Message
        {
            get { return m_Message; }
            set { m_Message = value; }
        }

        /// <summary>
        /// Instructions for framework on how to process this message.
        /// WARNING - Do not modify unless Instructions is set to MessageProcessingInstructions.ReprocessMessage
        /// </summary>
        public MessageProcessingInstructions Instructions
        {
            get { return m_Instructions; }
            set { m_Instructions = value; }
        }

        /// <summary>
        /// Flag to indicate if a quick program was processed - used to bypass state processing.
        /// </summary>
        public bool QuickProgramProcessed
        {
            get { return m_QuickProgramProcessed; }
            set { m_QuickProgramProcessed = value; }
        }
        #endregion        
    }

    /// <summary>
    /// Wraps a handler of one of the two delegate shapes. Handlers of the second shape can set
    /// Instructions, Message and PIDData on this object, and the caller reads Instructions after
    /// the call.
    /// </summary>
    public class CQuickProgramMessageData
    {
        #region ACCESSORY CLASSES
        public delegate CState ProcessQuickProgramMessage(IDataLinkMessageV1 Message, IByteDataV1 PIDData);
        public delegate CState ProcessQuickProgramMessageData(CQuickProgramMessageData MessageData);
        #endregion

        #region MEMBERS
        private ProcessQuickProgramMessage m_MessageDelegate;
        private ProcessQuickProgramMessageData m_MessageDataDelegate;

        private MessageProcessingInstructions m_Instructions;
        private IDataLinkMessageV1 m_Message;
        private IByteDataV1 m_PIDData;
        #endregion

        #region STATICS
        public static Type m_ProcessQuickProgramMessageType = typeof(ProcessQuickProgramMessage);
        public static Type m_ProcessQuickProgramMessageDataType = typeof(ProcessQuickProgramMessageData);
        #endregion

        #region CONTRUSTOR
        public CQuickProgramMessageData(ProcessQuickProgramMessage MessageDelegate)
        {
            m_MessageDelegate = MessageDelegate;            
        }
        public CQuickProgramMessageData(ProcessQuickProgramMessageData MessageDataDelegate)
        {
            m_MessageDataDelegate = MessageDataDelegate;
        }
        #endregion

        #region METHODS
        /// <summary>
        /// Instructions is whatever was last stored on this object. It is not reset between calls,
        /// so a value set by an earlier call carries over unless the handler changes it.
        /// </summary>
        public void ProcessMessage(IDataLinkMessageV1 Message, IByteDataV1 PIDData, out CState NextState, out MessageProcessingInstructions Instructions)
        {
            NextState = null;
            m_Message = Message;
            m_PIDData = PIDData;

            if (m_MessageDelegate != null)
                NextState = m_MessageDelegate(Message, PIDData);
            else if (m_MessageDataDelegate != null)
                NextState = m_MessageDataDelegate(this);
            else
                throw new ArgumentException("CQuickProgramMessageData::ProcessMessage - both delegate types were null.");

            Instructions = m_Instructions;
        }
        #endregion

        #region PROPERTIES
        public MessageProcessingInstructions Instructions
        {
            get { return m_Instructions; }
            set { m_Instructions = value; }
        }
        public IDataLinkMessageV1 Message
        {
            get { return m_Message; }
            set { m_Message = value; }
        }
        public IByteDataV1 PIDData
        {
            get { return m_PIDData; }
            set { m_PIDData = value; }
        }
        #endregion
    }

    public class TimerIDEventArgs
    {
        private int m_TimerID;
        public TimerIDEventArgs(int TimerID)
        {
            m_TimerID = TimerID;
        }
        public int TimerID
        {
            get { return m_TimerID; }
        }
    }
}
