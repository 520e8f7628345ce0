/*
 * Runs calibration step commands grouped by state and step number. Only steps registered under the
 * current state, which starts at 0, can run; running one returns its COMMAND data, and a GOTOSTATE
 * entry switches the current state for later calls. PerformCommandSync returns the data at once,
 * while PerformCommandAsync arms a one-shot timer delayed by the step's PAUSE value whose expiry
 * passes the data to the callback on a timer thread. m_TimerLock guards the timer table both
 * threads use.
 */
using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using System.Threading;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
  [Serializable()]
  public class CTestCommandV1 : ITestCommandV1
  {
    private Dictionary<int, Dictionary<int, ITestStepCommandV1>> m_CalStepCommands = new Dictionary<int, Dictionary<int, ITestStepCommandV1>>();
    /// <summary>
    /// Keyed like m_CalStepCommands; an entry exists only from arming until expiry.
    /// </summary>
    private Dictionary<int, Dictionary<int, KeyValuePair<Timer, CalStepEventArg>>> m_Timers = new Dictionary<int, Dictionary<int, KeyValuePair<Timer, CalStepEventArg>>>();
    private int m_CurState;
    private object m_TimerLock = new object();

    private class CalStepEventArg
    {
      private ITestStepCommandV1 m_CalStep;
      private CommandExecutorV1 m_Callback;
      private AutoResetEvent m_WaitEvent;

      public CalStepEventArg(ITestStepCommandV1 CalStep, CommandExecutorV1 Callback)
      {
        m_CalStep = CalStep;
        m_Callback = Callback;
        m_WaitEvent = new AutoResetEvent(false);
      }

      public ITestStepCommandV1 CalStep
      {
        get
        {
          return m_CalStep;
        }
      }

      public CommandExecutorV1 Callback
      {
        get
        {
          return m_Callback;
        }
      }

      public AutoResetEvent WaitEvent
      {
        get
        {
          return m_WaitEvent;
        }
      }
    }

    /// <summary>
    /// False when the current state has no such step or that step already has a pending timer.
    /// </summary>
    public bool PerformCommandAsync(int StepNumber, CommandExecutorV1 Callback)
    {
      bool fRetVal = false;
      Dictionary<int, ITestStepCommandV1> fDict;
      ITestStepCommandV1 fCommand;

      if (m_CalStepCommands.TryGetValue(m_CurState, out fDict) &&
        fDict.TryGetValue(StepNumber, out fCommand))
      {
        fRetVal = StartTimer(fCommand, Callback);
      }
      
      return fRetVal;
    }

    public bool PerformCommandSync(int StepNumber, int Timeout, out IByteDataV1 Data)
    {
      bool fRetVal = false;
      Data = null;
      Dictionary<int, ITestStepCommandV1> fDict;
      ITestStepCommandV1 fCommand;

      if (m_CalStepCommands.TryGetValue(m_CurState, out fDict) &&
        fDict.TryGetValue(StepNumber, out fCommand))
      {
        fRetVal = true;

        Data = PerformCommand(fCommand);
      }

      return fRetVal;
    }

    public void AddStepCommand(ITestStepCommandV1 StepCommand)
    {
      Dictionary<int, ITestStepCommandV1> fStepCommand;

      if (!m_CalStepCommands.TryGetValue(StepCommand.State, out fStepCommand))
      {
        fStepCommand = new Dictionary<int, ITestStepCommandV1>();
        m_CalStepCommands.Add(StepCommand.State, fStepCommand);
      }

      // A later step with the same state and number is ignored; the first one registered stays.
      if (!fStepCommand.ContainsKey(StepCommand.StepNumber))
      {
        fStepCommand.Add(StepCommand.StepNumber, StepCommand);
      }
    }

    protected bool StartTimer(ITestStepCommandV1 CalStep, CommandExecutorV1 Callback)
    {
      Dictionary<int, KeyValuePair<Timer, CalStepEventArg>> fDict;
      KeyValuePair<Timer, CalStepEventArg> fCalStep;
      CalStepEventArg fEvt = new CalStepEventArg(CalStep, Callback);
      Timer fTmr;
      int fTimeout = 0;
      bool fRetVal = false;

      lock (m_TimerLock)
      {
        if (!m_Timers.TryGetValue(CalStep.State, out fDict))
        {
          fDict = new Dictionary<int, KeyValuePair<Timer, CalStepEventArg>>();
          m_Timers.Add(CalStep.State, fDict);
        }


        if (CalStep.Commands.ContainsKey(TESTCOMMAND.TESTCOMMAND_PAUSE))
        {
          fTimeout = (int)CalStep.Commands[TESTCOMMAND.TESTCOMMAND_PAUSE].GetDWORD(0);
        }

        if (!fDict.TryGetValue(CalStep.StepNumber, out fCalStep))
        {
          // Created under the lock, so even with zero delay the callback waits on m_TimerLock
          // until the entry is in the table. Timeout.Infinite as period makes it fire once, and a
          // step without PAUSE fires at once.
          fTmr = new Timer(new TimerCallback(Timeout_Elapsed), fEvt, fTimeout, Timeout.Infinite);
          fDict.Add(CalStep.StepNumber, new KeyValuePair<Timer, CalStepEventArg>(fTmr, fEvt));
          fRetVal = true;
        }
      }

      return fRetVal;
    }

    protected void Timeout_Elapsed(Object source)
    {
      CalStepEventArg fArg = (CalStepEventArg)source;
      ITestStepCommandV1 fCalStep = fArg.CalStep;

      lock (m_TimerLock)
      {
        // Removing the entry first lets the same step be armed again; the callback runs outside
        // the lock.
        m_Timers[fCalStep.State][fCalStep.StepNumber].Key.Dispose();
        m_Timers[fCalStep.State].Remove(fCalStep.StepNumber);
      }

      fArg.Callback(PerformCommand(fCalStep));
    }

    protected IByteDataV1 PerformCommand(ITestStepCommandV1 CurStep)
    {
      IByteDataV1 fRetData = CurStep.Commands[TESTCOMMAND.TESTCOMMAND_COMMAND];

      // Async steps run here regardless of the current state, so a timer armed before a state
      // switch still fires.
      if (CurStep.Commands.ContainsKey(TESTCOMMAND.TESTCOMMAND_GOTOSTATE))
      {
        m_CurState = (int)CurStep.Commands[TESTCOMMAND.TESTCOMMAND_GOTOSTATE].GetDWORD(0);
      }

      return fRetData;
    }
  }
}
