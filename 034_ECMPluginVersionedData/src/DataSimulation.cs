/*
 * Simulates changing PID values from textual function definitions. CDataSimulation.SetFunctions
 * passes each CDataSimulationPIDFunctions entry to the GetDataSimulationFunction factory, which
 * picks a subclass by its enum value and lets that subclass's TryParse match the argument text,
 * resolve the PID in the database and build the instance. Built functions are kept per PID tag. A
 * one-shot 250 ms timer, re-armed on each tick, advances a virtual clock and calls TimerFired on
 * all of them, while PIDRead forwards a read of a tag. Timed subclasses write the PID when their
 * period is due, and on-read subclasses write it on each read.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Threading;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Pairs a simulation kind with its comma-separated argument text. GetDataSimulationFunction
    /// uses Function to choose the parser and hands Arguments to it unchanged.
    /// </summary>
    public class CDataSimulationPIDFunctions
    {
        private DATASIMULATIONFUNCTIONS m_Function;
        private string m_Arguments;

        public CDataSimulationPIDFunctions(
            DATASIMULATIONFUNCTIONS Function,
            string Arguments
            )
        {
            m_Function = Function;
            m_Arguments = Arguments;
        }
        
        public DATASIMULATIONFUNCTIONS Function
        {
            get { return m_Function; }
            set { m_Function = value; }
        }

        public string Arguments
        {
            get { return m_Arguments; }
            set { m_Arguments = value; }
        }
    }

    /// <summary>
    /// Owns the active simulations and drives them on a virtual clock that advances a fixed 250 per
    /// timer tick, not by measured wall time.
    /// </summary>
    public class CDataSimulation
    {
        /// <summary>
        /// Keyed by each function's PID tag, so only one simulation can be active per PID.
        /// </summary>
        private Dictionary<UInt64, CDataSimulationFunction> m_Simulations;
        /// <summary>
        /// Virtual milliseconds since the last SetFunctions; it is reset to 0 there and only grows
        /// in the timer callback.
        /// </summary>
        private UInt64 m_CurrentTime;
        private Timer m_Timer;
        private IPluginDatabaseInterfaceV1 m_Database;

        public CDataSimulation(IPluginDatabaseInterfaceV1 Database)
        {
            m_Simulations = new Dictionary<UInt64, CDataSimulationFunction>();
            m_CurrentTime = 0;
            m_Database = Database;
            // The single-callback Timer constructor creates the timer with infinite due time and
            // period, so nothing fires until SetFunctions arms it.
            m_Timer = new Timer(new TimerCallback(TimerTimeout_Elapsed));
        }
        /// <summary>
        /// Finalizer path: disposing the functions removes their PID change handlers from the
        /// database.
        /// </summary>
        ~CDataSimulation()
        {
            ClearFunctions();
        }

        /// <summary>
        /// Replaces the whole set of simulations; entries whose kind is unknown, whose text fails
        /// its pattern or whose PID the database lacks are dropped silently rather than reported.
        /// </summary>
        public void SetFunctions(
            List<CDataSimulationPIDFunctions> Functions,
            DATALINK CurrentDatalink)
        {
            CDataSimulationFunction Simulation;
            
            // A null list is rejected before anything is cleared, so the previous simulations stay
            // active.
            if (Functions == null)
            {
                throw new ArgumentNullException("CDataSimulation::SetFunctions::List<string> Functions");
            }

            // The same lock is taken by the timer callback, so a tick cannot iterate the
            // dictionary while it is being cleared and refilled.
            lock (m_Simulations)
            {
            // Old functions are disposed first so their database subscriptions are gone before new
            // functions for the same PIDs subscribe; the timer is then disarmed so no tick runs
            // against the half-built set.
            ClearFunctions();
            m_Timer.Change(-1, -1);

            // reset the time...
            m_CurrentTime = 0;

            // create the new functions
            foreach (CDataSimulationPIDFunctions Function in Functions)
            {
                // A null result means the entry could not be turned into a function; it is
                // skipped.
                if ((Simulation = CDataSimulationFunction.GetDataSimulationFunction(
                    Function,
                    CurrentDatalink,
                    m_Database)) != null)
                {
                    // Dictionary.Add throws ArgumentException if two entries name the same PID;
                    // the exception leaves this method before the timer is re-armed and before the
                    // remaining entries are added.
                    m_Simulations.Add(Simulation.PID, Simulation);
                }
            }
            
            // reset the timer
            m_Timer.Change(250, 0);
            }
        }

        /// <summary>
        /// Disposes each function, which unregisters its PID handlers, then empties the dictionary.
        /// SetFunctions calls it while holding the lock.
        /// </summary>
        public void ClearFunctions()
        {
            foreach(CDataSimulationFunction Simulation in m_Simulations.Values)
            {
                Simulation.Dispose();
            }
            m_Simulations.Clear();
        }

        /// <summary>
        /// Only the simulation registered for this tag is told; unknown tags are ignored. Timed
        /// functions ignore the call inside PIDRead, so only on-read kinds react.
        /// </summary>
        public void PIDRead(UInt64 PIDTag)
        {
            CDataSimulationFunction Simulation;
            if (m_Simulations.TryGetValue(PIDTag, out Simulation))
            {
                Simulation.PIDRead();
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread; because the timer is one-shot and re-armed at the end,
        /// ticks never overlap, and a slow tick delays the next one rather than queuing it.
        /// </summary>
        protected void TimerTimeout_Elapsed(
            Object source
            )
        {
            lock (m_Simulations)
            {
            // Example: after SetFunctions the ticks see 250, 500, 750, 1000, … no matter how late
            // a callback actually ran.
            m_CurrentTime += 250;
            foreach (CDataSimulationFunction Simulation in m_Simulations.Values)
            {
                // Each function compares the virtual time with its own due time; this loop does
                // not filter.
                Simulation.TimerFired(m_CurrentTime);
            }
            // reset the timer
            m_Timer.Change(250, 0);
            }
        }
    }

    /// <summary>
    /// Base of all simulation kinds. A subclass's TryParse constructs it, and the factory then sets
    /// the first due time; after that TimerFired or PIDRead call the subclass's Process.
    /// </summary>
    public abstract class CDataSimulationFunction : IDisposable
    {
        /// <summary>
        /// The live PID object being written; PIDReplaced swaps it when the database replaces the
        /// object for this tag.
        /// </summary>
        protected IPIDBaseV1 m_PID;
        protected IPIDAttributeV1 m_PIDAttribute;
        /// <summary>
        /// Position in the subclass's period list, advanced by Process before TimerFired reads
        /// CurrentPeriod.
        /// </summary>
        protected Int32 m_CurrentTimerIndex;
        /// <summary>
        /// Position in the subclass's value list; index 0 is written during parsing and Process
        /// advances before writing.
        /// </summary>
        protected Int32 m_CurrentReadIndex;
        /// <summary>
        /// Virtual time at which TimerFired next calls Process.
        /// </summary>
        protected UInt64 m_NextTime;
        /// <summary>
        /// True for timed kinds; on-read subclasses clear it in their constructors so only PIDRead
        /// drives them.
        /// </summary>
        protected Boolean m_IsTimed;
        protected IPluginDatabaseInterfaceV1 m_Database;
        protected DATALINK m_DL;

        /// <summary>
        /// Throws ArgumentNullException or ArgumentException; each subclass TryParse catches
        /// ArgumentException, which covers both, and reports failure instead.
        /// </summary>
        public CDataSimulationFunction(UInt64 PIDTag, IPluginDatabaseInterfaceV1 Database, DATALINK CurrentDatalink)
        {
            if (Database == null)
            {
                throw new ArgumentNullException("IPluginDatabaseInterfaceV1 Database");
            }
            // The PID must exist on this datalink both as a value and with attributes; the
            // attribute object is kept for later ExtractData and UpdateData conversions.
            if (!Database.GetPIDValue(CurrentDatalink, PIDTag, out m_PID))
            {
                throw new ArgumentException("PID not found", "UInt64 PIDTag");
            }
            if (!Database.GetPIDAttributes(CurrentDatalink, PIDTag, out m_PIDAttribute))
            {
                throw new ArgumentException("PID not found", "UInt64 PIDTag");
            }
            m_Database = Database;
            
            m_DL = CurrentDatalink;
            m_CurrentTimerIndex = 0;
            m_CurrentReadIndex = 0;
            m_NextTime = 0;
            m_IsTimed = true;
            // A write puts a new PID object into the store; following it keeps the simulation on what is read.
            Database.RegisterForPIDChange(PIDTag, PIDReplaced);
        }

        /// <summary>
        /// Removes this function's PIDReplaced registrations so the database stops calling a
        /// discarded simulation.
        /// </summary>
        public virtual void Dispose()
        {
            m_Database.UnRegisterAllPIDChangeEvents(PIDReplaced);
        }

        /// <summary>
        /// Keeps m_PID pointing at the object now in the store; e.PID is the replacement object.
        /// </summary>
        private void PIDReplaced(Object sender, CPIDChangeEventArgsV1 e)
        {
            m_PID = e.PID;
        }

        /// <summary>
        /// Returns a ready function or null. On success the first due time is set from the period
        /// at index 0; on any parse failure the result is discarded.
        /// </summary>
        public static CDataSimulationFunction GetDataSimulationFunction(
            CDataSimulationPIDFunctions Function,
            DATALINK CurrentDatalink,
            IPluginDatabaseInterfaceV1 Database)
        {
            CDataSimulationFunction Result = null;
            Boolean ManagedToParse = false;

            switch (Function.Function)
            {
                case DATASIMULATIONFUNCTIONS.PERIODIC_VALUE_SET:
                    ManagedToParse = CPeriodicValueSetFunction.TryParse(Function.Arguments, Database, CurrentDatalink, out Result);
                    break;
                case DATASIMULATIONFUNCTIONS.PERIODIC_ACCUM:
                    ManagedToParse = CPeriodicAccumulationFunction.TryParse(Function.Arguments, Database, CurrentDatalink, out Result);
                    break;
                case DATASIMULATIONFUNCTIONS.ACCUM_ON_READ:
                    ManagedToParse = CAccumulationOnReadFunction.TryParse(Function.Arguments, Database, CurrentDatalink, out Result);
                    break;
                case DATASIMULATIONFUNCTIONS.VALUE_SET_ON_READ:
                    ManagedToParse = CValueSetOnReadFunction.TryParse(Function.Arguments, Database, CurrentDatalink, out Result);
                    break;
                case DATASIMULATIONFUNCTIONS.PERIODIC_RANDOM:
                    ManagedToParse = CPeriodicRandomFunction.TryParse(Function.Arguments, Database, CurrentDatalink, out Result);
                    break;
                // An unknown kind leaves ManagedToParse false, so the factory returns null.
                default:
                    break;
            }

            // the function became/remains invalid...
            if (ManagedToParse)
            {
                // Example: periods 1000 and 500 give a first due time of 1000. On-read kinds
                // report period 0 and are never run by the timer.
                Result.m_NextTime = Result.CurrentPeriod;
            }
            else
            {
                Result = null;
            }

            return Result;
        }

        /// <summary>
        /// Each implementation advances its own indices before writing the PID, so the value
        /// written at index 0 during parsing is the one shown until the first call.
        /// </summary>
        protected abstract void Process();

        /// <summary>
        /// Worked trace with periods [1000, 500]: due 1000; at tick 1000 Process moves the index to
        /// 1 and the next due time becomes 1500; at 1500 the index returns to 0 and the due time
        /// becomes 2500. Gaps alternate 1000, 500, 1000, 500. Because ticks are 250 apart, a period
        /// of 300 starting at 0 fires at 500 and then 1000.
        /// </summary>
        public void TimerFired(UInt64 CurrentTime)
        {
            if (m_IsTimed && m_NextTime <= CurrentTime)
            {
                Process();
                // Computed from the tick time, not the old due time, so any lateness caused by the
                // 250 granularity is not made up later.
                m_NextTime = CurrentTime + CurrentPeriod;
            }
        }

        /// <summary>
        /// Timed functions ignore reads, so a PID is never driven by both the timer and reads.
        /// </summary>
        public void PIDRead()
        {
            if (!m_IsTimed)
            {
                Process();
            }
        }

        #region PROPERTIES

        /// <summary>
        /// The tag of the currently held PID object, used as the dictionary key.
        /// </summary>
        public UInt64 PID
        {
            get { return m_PID.PID; }
        }

        /// <summary>
        /// Milliseconds until the next Process for timed kinds, read at m_CurrentTimerIndex;
        /// on-read kinds return 0.
        /// </summary>
        public abstract UInt64 CurrentPeriod
        {
            get;
        }

        #endregion
    }

    /// <summary>
    /// CPeriodicValueSetFunction - class that simulates a periodic constant send value for a PID
    /// </summary>
    public class CPeriodicValueSetFunction : CDataSimulationFunction
    {
        /// <summary>
        /// Member names double as the DataType keywords; parsing compares the matched text with
        /// ToString of each member.
        /// </summary>
        protected enum DATATYPE { NUMERIC = 1, HEX };

        /// <summary>
        /// Built once for the type with RegexOptions.Compiled and shared by every instance.
        /// </summary>
        protected static Regex m_FunctionDefinition;
        protected DATATYPE m_DataType;
        /// <summary>
        /// Each entry pairs the value text with how long that value is held.
        /// </summary>
        protected List<KeyValuePair<String, UInt64>> m_Values;

        static CPeriodicValueSetFunction()
        {
            // Accepted form: a 0x hex tag, NUMERIC or HEX, then one or more value,period pairs,
            // for example "0x1A, NUMERIC, 5, 1000, 10, 500". Value digits A–F must be uppercase,
            // and a value may be empty.
            m_FunctionDefinition = new Regex(
                @"^\s*(?<PIDTag>0x[0-9A-Fa-f]+)\s*,\s*(?<DataType>NUMERIC|HEX)(?<Values>\s*,\s*(?<Value>[-+]?[0-9A-F]*\.?[0-9]*)\s*,\s*(?<Period>[0-9A-F]+))+\s*$",
                RegexOptions.Compiled);
        }

        /// <summary>
        /// Returns true and a function only when the text matches, the tag parses, the PID exists
        /// and every period parses. On success the PID is set to the first value straight away.
        /// </summary>
        public static Boolean TryParse(
            String Arguments,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink,
            out CDataSimulationFunction ThisFunction)
        {
            Boolean IsValid = false;
            CPeriodicValueSetFunction Function = null;
            Double NumericValue = 0.0;
            UInt64 iPeriod = 0;
            String sDataType = String.Empty;
            Match m;
            CaptureCollection Values;
            CaptureCollection Periods;
            String sValue = String.Empty;
            UInt64 PIDTag;

            ThisFunction = null;

            try
            {
                // A null database fails without throwing.
                if (Database == null) { goto Finished; }

                // A null Arguments makes Regex.Match throw ArgumentNullException, which the catch
                // below turns into a false result.
                if (!(m = m_FunctionDefinition.Match(Arguments)).Success)
                {
                    goto Finished;
                }

                // The pattern always includes "0x" plus at least one digit, so this strip always
                // applies.
                String TempValue = m.Groups["PIDTag"].Value;
                // strip the 0x if it's there
                if (TempValue.Length > 2 && TempValue.StartsWith("0x"))
                {
                    TempValue = TempValue.Substring(2);
                }
                // Fails when the tag has more hex digits than a 64-bit value holds.
                if (!UInt64.TryParse(TempValue, System.Globalization.NumberStyles.HexNumber, null, out PIDTag))
                {
                    goto Finished;
                }

                // Throws ArgumentException when the PID is missing on this datalink; the catch
                // below handles it.
                Function = new CPeriodicValueSetFunction(PIDTag, Database, CurrentDatalink);

                sDataType = m.Groups["DataType"].Value;
                if (sDataType == DATATYPE.NUMERIC.ToString())
                {
                    Function.m_DataType = DATATYPE.NUMERIC;
                }
                else if (sDataType == DATATYPE.HEX.ToString())
                {
                    Function.m_DataType = DATATYPE.HEX;
                }

                // Each repetition of the Values group adds one Value capture and one Period
                // capture, so both collections have the same length.
                Values = m.Groups["Value"].Captures;
                Periods = m.Groups["Period"].Captures;

                for (Int32 i = 0; i < Values.Count; ++i)
                {
                    sValue = Values[i].Value;
                    // Periods are parsed as decimal even though the pattern accepts A–F. A period
                    // such as "1F" fails here, leaving the pair out, and the count check below
                    // then rejects the whole function.
                    if (i < Periods.Count && UInt64.TryParse(Periods[i].Value, out iPeriod))
                    {
                        Function.m_Values.Add(
                            new KeyValuePair<String, UInt64>(sValue, iPeriod));
                    }
                }

                // if we actually parsed all the values out
                if (Values.Count == Function.m_Values.Count && Function.m_Values.Count > 0)
                {
                    IsValid = true;

                    // update PID
                    if (Function.m_DataType == DATATYPE.HEX)
                    {
                        // Writes entry 0 now so the PID shows the first value for the whole first
                        // period. HEX passes the text as is; NUMERIC is parsed as Double, and text
                        // that fails to parse leaves the PID unchanged.
                        Function.m_PID.UpdateData(Function.m_Values[Function.m_CurrentReadIndex].Key, false);
                    }
                    else if (Double.TryParse(Function.m_Values[Function.m_CurrentReadIndex].Key, out NumericValue))
                    {
                        // Numeric values are written in UNITS.DEFAULT, unlike the accumulation and
                        // random kinds, which use UNITS.UNFORMATTED_SIMULATION.
                        Function.m_PID.UpdateData(NumericValue, Function.m_PIDAttribute, UNITS.DEFAULT);
                    }
                }

            }
            catch (ArgumentException)
            {
                IsValid = false;
                Function = null;
            }

        // Reached on every path; the caller sees a function only when IsValid is true.
        Finished:

            if (IsValid)
            {
                ThisFunction = Function;
            }

            return IsValid;
        }

        public CPeriodicValueSetFunction(
            UInt64 PIDTag,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink
            ) : base(PIDTag, Database, CurrentDatalink)
        {
            m_Values = new List<KeyValuePair<string, ulong>>();
        }

        public override UInt64 CurrentPeriod
        {
            // Period of the pair at m_CurrentTimerIndex; that pair's value was written by the same
            // Process step, so each value is held for its own period.
            get { return m_Values[m_CurrentTimerIndex].Value; }
        }

        /// <summary>
        /// Advances both indices together and writes the new current value. Example with values 5
        /// and 10: parsing wrote 5; calls then write 10, 5, 10…
        /// </summary>
        protected override void Process()
        {
            Double NumericValue = 0.0;

            // increment the current output/periods location
            m_CurrentReadIndex = (m_CurrentReadIndex + 1) % m_Values.Count;
            m_CurrentTimerIndex = (m_CurrentTimerIndex + 1) % m_Values.Count;

            // set the PID's value
            if (m_DataType == DATATYPE.HEX)
            {
                m_PID.UpdateData(m_Values[m_CurrentReadIndex].Key, false);
            }
            else if (Double.TryParse(m_Values[m_CurrentReadIndex].Key, out NumericValue))
            {
                m_PID.UpdateData(NumericValue, m_PIDAttribute, UNITS.DEFAULT);
            }
        }
    }

    /// <summary>
    /// Adds a fixed step to the PID on each period and wraps to the other bound when it passes one.
    /// </summary>
    public class CPeriodicAccumulationFunction : CDataSimulationFunction
    {
        protected static Regex m_FunctionDefinition;
        protected List<UInt64> m_Periods;
        /// <summary>
        /// Step added each period; its sign decides which bound the PID's starting value becomes.
        /// </summary>
        protected Double m_ChangeAmount;
        protected Double m_MaxValue;
        protected Double m_MinValue;

        static CPeriodicAccumulationFunction()
        {
            // Accepted form: a 0x tag, a step, a bound, then one or more periods, for example
            // "0x1A, 2, 30, 1000".
            m_FunctionDefinition = new Regex(
                @"^\s*(?<PIDTag>0x[0-9A-Fa-f]+)\s*,\s*(?<ChangeAmount>[-+]?[0-9A-F]*\.?[0-9]*)\s*,\s*(?<MaxMinValue>[-+]?[0-9A-F]*\.?[0-9]*)(\s*,\s*(?<Period>[0-9A-F]+))+\s*$",
                RegexOptions.Compiled);
        }

        public static Boolean TryParse(
            String Arguments,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink,
            out CDataSimulationFunction ThisFunction)
        {
            Boolean IsValid = false;
            CPeriodicAccumulationFunction Function = null;
            UInt64 Period = 0;
            String sValue = String.Empty;
            Match m;
            CaptureCollection Periods;
            UInt64 PIDTag;
            Double CurrentValue = 0.0;

            ThisFunction = null;

            try
            {
                if (Database == null) { goto Finished; }

                if (!(m = m_FunctionDefinition.Match(Arguments)).Success)
                {
                    goto Finished;
                }

                String TempValue = m.Groups["PIDTag"].Value;
                // strip the 0x if it's there
                if (TempValue.Length > 2 && TempValue.StartsWith("0x"))
                {
                    TempValue = TempValue.Substring(2);
                }
                if (!UInt64.TryParse(TempValue, System.Globalization.NumberStyles.HexNumber, null, out PIDTag))
                {
                    goto Finished;
                }

                Function = new CPeriodicAccumulationFunction(PIDTag, Database, CurrentDatalink);

                // Both numbers must parse as Double; an empty step or bound, which the pattern
                // allows, fails here and leaves the function invalid.
                if (Double.TryParse(m.Groups["ChangeAmount"].Value, out Function.m_ChangeAmount)
                    && Double.TryParse(m.Groups["MaxMinValue"].Value, out Function.m_MaxValue))
                {
                    // The PID's value at parse time becomes one end of the range.
                    Function.m_PID.ExtractData(Function.m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out CurrentValue);
                    // positive changes go up to max, then reset back to min
                    if (Function.m_ChangeAmount >= 0.0)
                    {
                        // Example: current 10, step 5, bound 30 gives the range [10, 30].
                        Function.m_MinValue = CurrentValue;
                    }
                    // negative changes go down to min then reset back to max
                    else if (Function.m_ChangeAmount < 0.0)
                    {
                        // Example: current 10, step -3, bound 0 gives min 0 and max 10.
                        Function.m_MinValue = Function.m_MaxValue;
                        Function.m_MaxValue = CurrentValue;
                    }

                    Periods = m.Groups["Period"].Captures;
                    // Periods that fail decimal parsing are left out, and the count check below
                    // then rejects the function.
                    foreach (Capture i in Periods)
                    {
                        if (UInt64.TryParse(i.Value, out Period))
                        {
                            Function.m_Periods.Add(Period);
                        }
                    }

                    // if we actually parsed all the values out
                    if (Periods.Count == Function.m_Periods.Count && Function.m_Periods.Count > 0)
                    {
                        IsValid = true;
                    }
                }

            }
            catch (ArgumentException)
            {
                IsValid = false;
                Function = null;
            }

        Finished:

            if (IsValid)
            {
                ThisFunction = Function;
            }

            return IsValid;
        }

        public CPeriodicAccumulationFunction(
            UInt64 PIDTag,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink
            ) : base(PIDTag, Database, CurrentDatalink)
        {
            m_Periods = new List<UInt64>();
        }

        public override UInt64 CurrentPeriod
        {
            get { return m_Periods[m_CurrentTimerIndex]; }
        }

        /// <summary>
        /// Reads the PID in UNFORMATTED_SIMULATION units, adds the step, wraps if needed, and
        /// writes it back in the same units.
        /// </summary>
        protected override void Process()
        {
            // increment the current output/periods location
            m_CurrentTimerIndex = (m_CurrentTimerIndex + 1) % m_Periods.Count;

            Double WorkingValue;

            // grab current value
            m_PID.ExtractData(m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out WorkingValue);
            // perform the change
            WorkingValue += m_ChangeAmount;
            // it went to high go back to min
            if (WorkingValue > m_MaxValue)
            {
                // Example with range [10, 30] and step 5: 15, 20, 25, 30, then 35 exceeds 30 and
                // becomes 10.
                WorkingValue = m_MinValue;
            }
            // it went too low, goto max
            else if (WorkingValue < m_MinValue)
            {
                // Example with range [0, 10] and step -3: 7, 4, 1, then -2 is below 0 and becomes
                // 10.
                WorkingValue = m_MaxValue;
            }
            // save the new value to the PID
            m_PID.UpdateData(WorkingValue, m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION);
        }
    }

    /// <summary>
    /// Same stepping and wrapping as the periodic accumulation, but applied once per read of the
    /// PID instead of on a timer.
    /// </summary>
    public class CAccumulationOnReadFunction : CDataSimulationFunction
    {
        protected static Regex m_FunctionDefinition;
        protected Double m_ChangeAmount;
        protected Double m_MaxValue;
        protected Double m_MinValue;

        static CAccumulationOnReadFunction()
        {
            // Accepted form: a 0x tag, a step and a bound with no periods, for example "0x1A, 1,
            // 100".
            m_FunctionDefinition = new Regex(
                @"^\s*(?<PIDTag>0x[0-9A-Fa-f]+)\s*,\s*(?<ChangeAmount>[-+]?[0-9A-F]*\.?[0-9]*)\s*,\s*(?<MaxMinValue>[-+]?[0-9A-F]*\.?[0-9]*)\s*$",
                RegexOptions.Compiled);
        }

        public static Boolean TryParse(
            String Arguments,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink,
            out CDataSimulationFunction ThisFunction)
        {
            Boolean IsValid = false;
            CAccumulationOnReadFunction Function = null;
            String sValue = String.Empty;
            Match m;
            Double CurrentValue = 0.0;
            UInt64 PIDTag;

            ThisFunction = null;

            try
            {
                if (Database == null) { goto Finished; }

                if (!(m = m_FunctionDefinition.Match(Arguments)).Success)
                {
                    goto Finished;
                }

                String TempValue = m.Groups["PIDTag"].Value;
                // strip the 0x if it's there
                if (TempValue.Length > 2 && TempValue.StartsWith("0x"))
                {
                    TempValue = TempValue.Substring(2);
                }
                if (!UInt64.TryParse(TempValue, System.Globalization.NumberStyles.HexNumber, null, out PIDTag))
                {
                    goto Finished;
                }

                Function = new CAccumulationOnReadFunction(PIDTag, Database, CurrentDatalink);

                if (Double.TryParse(m.Groups["ChangeAmount"].Value, out Function.m_ChangeAmount)
                    && Double.TryParse(m.Groups["MaxMinValue"].Value, out Function.m_MaxValue))
                {
                    // As in the periodic kind, the PID's value now sets one end of the range
                    // according to the step's sign.
                    Function.m_PID.ExtractData(Function.m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out CurrentValue);
                    // positive changes go up to max, then reset back to min
                    if (Function.m_ChangeAmount >= 0.0)
                    {
                        Function.m_MinValue = CurrentValue;
                    }
                    // negative changes go down to min then reset back to max
                    else if (Function.m_ChangeAmount < 0.0)
                    {
                        Function.m_MinValue = Function.m_MaxValue;
                        Function.m_MaxValue = CurrentValue;
                    }

                    // if we actually parsed all the values out
                    IsValid = true;
                }
            }
            catch (ArgumentException)
            {
                IsValid = false;
                Function = null;
            }

        Finished:

            if (IsValid)
            {
                ThisFunction = Function;
            }

            return IsValid;
        }

        public CAccumulationOnReadFunction(
            UInt64 PIDTag,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink
            ) : base(PIDTag, Database, CurrentDatalink)
        {
            // Clearing m_IsTimed makes TimerFired ignore this function, so only PIDRead runs
            // Process.
            m_IsTimed = false;
        }

        public override UInt64 CurrentPeriod
        {
            get { return 0; }
        }

        /// <summary>
        /// Reads the PID's current value on each call, so writes from elsewhere are picked up
        /// before the step is added.
        /// </summary>
        protected override void Process()
        {
            Double WorkingValue;

            m_PID.ExtractData(m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out WorkingValue);
            // perform the change
            WorkingValue += m_ChangeAmount;
            // it went to high go back to min
            if (WorkingValue > m_MaxValue)
            {
                WorkingValue = m_MinValue;
            }
            // it went too low, goto max
            else if (WorkingValue < m_MinValue)
            {
                WorkingValue = m_MaxValue;
            }
            // write it back out
            m_PID.UpdateData(WorkingValue, m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION);
        }
    }

    /// <summary>
    /// Cycles the PID through a fixed list of values, moving one entry on each read.
    /// </summary>
    public class CValueSetOnReadFunction : CDataSimulationFunction
    {
        protected enum DATATYPE { NUMERIC = 1, HEX };

        protected static Regex m_FunctionDefinition;
        protected DATATYPE m_DataType;
        protected List<String> m_Values;

        static CValueSetOnReadFunction()
        {
            // Accepted form: a 0x tag, NUMERIC or HEX, then one or more values, for example "0x1A,
            // HEX, 0A, FF".
            m_FunctionDefinition = new Regex(
                @"^\s*(?<PIDTag>0x[0-9A-Fa-f]+)\s*,\s*(?<DataType>NUMERIC|HEX)(?<Values>\s*,\s*(?<Value>[-+]?[0-9A-F]*\.?[0-9]*))+\s*$",
                RegexOptions.Compiled);
        }

        public static Boolean TryParse(
            String Arguments,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink,
            out CDataSimulationFunction ThisFunction)
        {
            Boolean IsValid = false;
            CValueSetOnReadFunction Function = null;
            Double NumericValue = 0.0;
            String sDataType = String.Empty;
            Match m;
            CaptureCollection Values;
            String sValue = String.Empty;
            UInt64 PIDTag;

            ThisFunction = null;

            try
            {
                if (Database == null) { goto Finished; }

                if (!(m = m_FunctionDefinition.Match(Arguments)).Success)
                {
                    goto Finished;
                }

                String TempValue = m.Groups["PIDTag"].Value;
                // strip the 0x if it's there
                if (TempValue.Length > 2 && TempValue.StartsWith("0x"))
                {
                    TempValue = TempValue.Substring(2);
                }
                if (!UInt64.TryParse(TempValue, System.Globalization.NumberStyles.HexNumber, null, out PIDTag))
                {
                    goto Finished;
                }

                Function = new CValueSetOnReadFunction(PIDTag, Database, CurrentDatalink);

                sDataType = m.Groups["DataType"].Value;
                if (sDataType == DATATYPE.NUMERIC.ToString())
                {
                    Function.m_DataType = DATATYPE.NUMERIC;
                }
                else if (sDataType == DATATYPE.HEX.ToString())
                {
                    Function.m_DataType = DATATYPE.HEX;
                }

                Values = m.Groups["Value"].Captures;

                // Values are kept as text without parsing here; a NUMERIC entry that fails Double
                // parsing is skipped when it comes up, leaving the PID unchanged.
                foreach (Capture i in Values)
                {
                    sValue = i.Value;
                    Function.m_Values.Add(sValue);
                }

                // if we actually parsed all the values out
                if (Values.Count == Function.m_Values.Count && Function.m_Values.Count > 0)
                {
                    IsValid = true;

                    // update PID
                    if (Function.m_DataType == DATATYPE.HEX)
                    {
                        // Entry 0 is written now, so the first read shows it before Process moves
                        // on.
                        Function.m_PID.UpdateData(Function.m_Values[Function.m_CurrentReadIndex], false);
                    }
                    else if (Double.TryParse(Function.m_Values[Function.m_CurrentReadIndex], out NumericValue))
                    {
                        Function.m_PID.UpdateData(NumericValue, Function.m_PIDAttribute, UNITS.DEFAULT);
                    }
                }
            }
            catch (ArgumentException)
            {
                IsValid = false;
                Function = null;
            }

        Finished:

            if (IsValid)
            {
                ThisFunction = Function;
            }

            return IsValid;
        }

        public CValueSetOnReadFunction(
            UInt64 PIDTag,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink
            ) : base(PIDTag, Database, CurrentDatalink)
        {
            m_Values = new List<String>();
            m_IsTimed = false;
        }

        public override UInt64 CurrentPeriod
        {
            get { return 0; }
        }

        /// <summary>
        /// Example with values 1, 2, 3: parsing wrote 1, and successive reads write 2, 3, 1, 2…
        /// </summary>
        protected override void Process()
        {
            Double NumericValue = 0.0;

            // increment the current output location
            m_CurrentReadIndex = (m_CurrentReadIndex + 1) % m_Values.Count;

            // set the PID's value
            if (m_DataType == DATATYPE.HEX)
            {
                m_PID.UpdateData(m_Values[m_CurrentReadIndex], false);
            }
            else if (Double.TryParse(m_Values[m_CurrentReadIndex], out NumericValue))
            {
                m_PID.UpdateData(NumericValue, m_PIDAttribute, UNITS.DEFAULT);
            }
        }
    }

    /// <summary>
    /// On each period writes a random value within plus or minus a percentage of a base value,
    /// which follows changes to the PID.
    /// </summary>
    public class CPeriodicRandomFunction : CDataSimulationFunction
    {
        protected static Regex m_FunctionDefinition;
        protected List<UInt64> m_Periods;
        /// <summary>
        /// Stored as a fraction after parsing, so an input of 10 becomes 0.1.
        /// </summary>
        protected Double m_PercentVariation;
        /// <summary>
        /// Seeded from the current millisecond (0–999), so instances created in the same
        /// millisecond value produce the same sequence.
        /// </summary>
        private Random m_RandomGenerator;

        protected Double m_CurrentValue; //current actual value of the PID used for this simulation

        static CPeriodicRandomFunction()
        {
            // Accepted form: a 0x tag, a percentage, then one or more periods, for example "0x1A,
            // 10, 500, 1000".
            m_FunctionDefinition = new Regex(
                @"^\s*(?<PIDTag>0x[0-9A-Fa-f]+)\s*,\s*(?<PercentVariation>[-+]?[0-9A-F]*\.?[0-9]*)(\s*,\s*(?<Period>[0-9A-F]+))+\s*$",
                RegexOptions.Compiled);
        }

        public static Boolean TryParse(
            String Arguments,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink,
            out CDataSimulationFunction ThisFunction)
        {
            Boolean IsValid = false;
            CPeriodicRandomFunction Function = null;
            UInt64 Period = 0;
            Match m;
            CaptureCollection Periods;
            UInt64 PIDTag;
            String sValue;

            ThisFunction = null;

            try
            {
                if (Database == null) { goto Finished; }

                if (!(m = m_FunctionDefinition.Match(Arguments)).Success)
                {
                    goto Finished;
                }

                sValue = m.Groups["PIDTag"].Value;
                // strip the 0x if it's there
                if (sValue.Length > 2 && sValue.StartsWith("0x"))
                {
                    sValue = sValue.Substring(2);
                }
                if (!UInt64.TryParse(sValue, System.Globalization.NumberStyles.HexNumber, null, out PIDTag))
                {
                    goto Finished;
                }

                Function = new CPeriodicRandomFunction(PIDTag, Database, CurrentDatalink);

                // The base value is the PID's value at parse time; an empty or unparsable
                // percentage makes the function invalid.
                if (Double.TryParse(m.Groups["PercentVariation"].Value, out Function.m_PercentVariation))
                {
                    Function.m_PID.ExtractData(Function.m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out Function.m_CurrentValue);

                    // the percent variation is used in decimal notation (not 42, but .42)
                    Function.m_PercentVariation = Function.m_PercentVariation / 100.0;

                    Periods = m.Groups["Period"].Captures;
                    foreach (Capture i in Periods)
                    {
                        if (UInt64.TryParse(i.Value, out Period))
                        {
                            Function.m_Periods.Add(Period);
                        }
                    }

                    // if we actually parsed all the values out
                    if (Periods.Count == Function.m_Periods.Count && Function.m_Periods.Count > 0)
                    {
                        IsValid = true;
                    }
                }
            }
            catch (ArgumentException)
            {
                IsValid = false;
                Function = null;
            }

        Finished:

            if (IsValid)
            {
                ThisFunction = Function;
            }

            return IsValid;
        }

        public CPeriodicRandomFunction(
            UInt64 PIDTag,
            IPluginDatabaseInterfaceV1 Database,
            DATALINK CurrentDatalink) : base(PIDTag, Database, CurrentDatalink)
        {
            m_Periods = new List<UInt64>();
            m_RandomGenerator = new Random(DateTime.Now.Millisecond);
            // tells us if they changed the PID on us (even if we did it...)
            Database.RegisterForPIDChange(PIDTag, PIDChanged);
        }

        /// <summary>
        /// Removes this class's own handler, then lets the base remove PIDReplaced.
        /// </summary>
        public override void Dispose()
        {
            m_Database.UnRegisterAllPIDChangeEvents(PIDChanged);
            base.Dispose();
        }

        public override UInt64 CurrentPeriod
        {
            get { return m_Periods[m_CurrentTimerIndex]; }
        }

        /// <summary>
        /// Process leaves m_CurrentValue unchanged; only PIDChanged refreshes it, so each output is
        /// drawn around the last value that handler saw rather than drifting from the previous
        /// output.
        /// </summary>
        protected override void Process()
        {
            m_CurrentTimerIndex = (m_CurrentTimerIndex + 1) % m_Periods.Count;

            // NextDouble is in [0, 1), so this lies in [-1, 1).
            Double RandomValue = (m_RandomGenerator.NextDouble() - 0.5) / 0.5; // gets a random value between -1 and 1
            // Example: base 100, fraction 0.1, random 0.5 gives an increment of 5 and a new value
            // of 105; a base of 0 always yields 0.
            Double IncrementValue = m_CurrentValue * m_PercentVariation * RandomValue;
            Double NewValue = m_CurrentValue + IncrementValue;

            // write it back out
            m_PID.UpdateData(NewValue, m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION);
        }

        /// <summary>
        /// Reads the value from the event's PID object rather than m_PID, so it is correct even
        /// when the object was just replaced.
        /// </summary>
        private void PIDChanged(Object sender, CPIDChangeEventArgsV1 e)
        {
            // this way if someone changes the PID, the simulation follows the new value
            e.PID.ExtractData(m_PIDAttribute, UNITS.UNFORMATTED_SIMULATION, out m_CurrentValue);
        }
    }
}
