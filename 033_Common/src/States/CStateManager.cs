using System;
using System.Collections.Generic;
using System.Linq;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace Common.States
{
  /// <summary>
  /// Holds running states by ID and hands each incoming message to them in ascending priority
  /// order.
  /// </summary>
  public class CStateManager : IStateManager, IEnumerable<CState>
  {
    private Dictionary<Guid, CState> m_DataStates = new Dictionary<Guid, CState>();

    #region IEnumerable<CState> Members

    /// <summary>
    /// Groups states by numeric priority in a sorted map, so lower values come first; states of
    /// equal priority follow dictionary order. The list is a snapshot, so states may be added or
    /// removed while it is enumerated.
    /// </summary>
    public IEnumerator<CState> GetEnumerator()
    {
      List<CState> Current;
      SortedDictionary<Int32, List<CState>> SortedStates = new SortedDictionary<Int32, List<CState>>();
      foreach (CState State in this.m_DataStates.Values)
      {
        if (!SortedStates.TryGetValue((Int32)State.Priority, out Current))
        {
          Current = new List<CState>(this.m_DataStates.Count);
          SortedStates.Add((Int32)State.Priority, Current);
        }
        Current.Add(State);
      }
      Current = new List<CState>(SortedStates.Count);
      foreach (List<CState> StateList in SortedStates.Values)
      {
        Current.AddRange(StateList);
      }
      return Current.GetEnumerator();
    }

    #endregion

    #region IEnumerable Members

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
      return this.GetEnumerator();
    }

    #endregion

    /// <summary>
    /// Access to the states managed by this Manager
    /// </summary>
    /// <param name="StateID"></param>
    /// <returns></returns>
    public CState this[Guid StateID]
    {
      get
      {
        CState State = null;
        m_DataStates.TryGetValue(StateID, out State);
        return State;
      }
      set
      {
        // The setter only replaces an existing ID; an unknown ID is silently ignored rather than
        // added.
        if (m_DataStates.ContainsKey(StateID))
        {
          m_DataStates[StateID] = value;
        }
      }
    }

    /// <summary>
    /// Starts a new data state
    /// </summary>
    /// <param name="NewState"></param>
    /// <returns></returns>
    public Boolean StartNewState(CState NewState)
    {
      Boolean Result = false;
      if (NewState != null)
      {
        Result = StartNewState(NewState, NewState.Priority);
      }
      return Result;
    }

    /// <summary>
    /// Starts a new data state with the priority as supplied.
    /// </summary>
    /// <param name="NewState"></param>
    /// <param name="Priority"></param>
    /// <returns></returns>
    public Boolean StartNewState(CState NewState, StatePriority Priority)
    {
      Boolean Result = false;
      if (NewState != null)
      {
        NewState.Priority = Priority;
        // Any running state of the exact same class is ended first, so at most one instance per
        // class runs; subclasses are not matched.
        ClearByType(NewState.GetType());
        Result = NewState.Start();
        if (Result)
        {
          // A state whose Start returns false is never stored; Add throws if its ID is already
          // present.
          m_DataStates.Add(NewState.StateID, NewState);
        }
      }
      return Result;
    }

    /// <summary>
    /// Clears the state information
    /// </summary>
    public void ClearStates()
    {
      foreach (CState Data in m_DataStates.Values)
      {
        if (Data != null)
        {
          Data.End();
        }
      }
      m_DataStates.Clear();
    }

    /// <summary>
    /// Clears a state by ID
    /// </summary>
    /// <param name="StateID"></param>
    public CState EndState(Guid StateID)
    {
      if (m_DataStates.ContainsKey(StateID))
      {
        m_DataStates[StateID].End();
        m_DataStates.Remove(StateID);
      }
      // Always returns null whether or not a state was ended.
      return null;
    }

    /// <summary>
    /// Clears all instances of a particular type
    /// </summary>
    /// <param name="StateType"></param>
    public void ClearByType(Type StateType)
    {
      // Copies the values first because EndState removes from the dictionary during the loop.
      List<CState> States = new List<CState>(m_DataStates.Values);
      foreach (CState State in States)
      {
        if (State.GetType() == StateType)
        {
          EndState(State.StateID);
        }
      }
    }

    /// <summary>
    /// Cycles through the different transmit states
    /// </summary>
    /// <param name="MessageToProcess"></param>
    /// <returns></returns>
    public MessageProcessingInstructions SendMessageToAllStates(IDataLinkMessageV1 MessageToProcess)
    {
      CState                    CurrentState = null;
      MessageProcessingInstructions Result     = MessageProcessingInstructions.ContinueProcessingMessage;
      Boolean                   ProcessedMSg = false;

      foreach (CState State in this)
      {
        if (State != null && State.CanProcessMessage(MessageToProcess))
        {
          IDataLinkMessageV1 MessageCopy;
          // Each state receives its own copy, so one state's changes to the message do not reach
          // the next.
          MessageToProcess.Copy(out MessageCopy);
          CStateMessageData MessageData = new CStateMessageData(MessageCopy);
          CurrentState = State.ProcessMessage(MessageData);
          //Start a new state, and stop processing this message.
          if ((CurrentState != null)
            && (CurrentState.StateID != State.StateID))
          {
            EndState(State.StateID);
            StartNewState(CurrentState);
          }
          //Keep track that a state processed the message - so calling apps know whether the stream was being watched.
          ProcessedMSg = true;
          if (MessageData.Instructions == MessageProcessingInstructions.StopProcessingThisMessage)
          {
            break;
          }
        }
      }
      // Any state handling the message makes the overall result Stop, even when none asked to
      // stop.
      if (ProcessedMSg)
      {
        Result = MessageProcessingInstructions.StopProcessingThisMessage;
      }
      return Result;
    }
  }
}
