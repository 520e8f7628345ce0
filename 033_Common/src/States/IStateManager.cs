using System;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace Common.States
{
    /// <summary>
    /// Specifies an interface for classes responsible for
    /// managing the active states of a software system.
    /// </summary>
    public interface IStateManager
    {
        /// <summary>
        /// Specifies that a new state is starting, and
        /// is appended to the end of the stack.
        /// 
        /// This is equivalent to calling 
        /// StartNewState(New CState, StatePriority.Medium).
        /// </summary>
        /// <param name="NewState">The state to start.</param>
        /// <returns>The status of the new state.</returns>
        Boolean StartNewState(CState NewState);

        /// <summary>
        /// Specifies that a new state with a specific priority
        /// is starting, and is appended to the stack at the 
        /// specified priority.
        /// </summary>
        /// <param name="NewState">The newstate to start.</param>
        /// <param name="Priority">The priority of the state.</param>
        /// <returns>True if the newstate was successfully started. False otherwise.</returns>
        Boolean StartNewState(CState NewState, StatePriority Priority);

        /// <summary>
        /// Signals to the state manager that a state is ending. This
        /// state is removed from the stack.
        /// </summary>
        /// <param name="EndingState">The GUID of the ending state.</param>
        CState EndState(Guid EndingState);

        /// <summary>
        /// Clears all active states out immediately.
        /// </summary>
        void ClearStates();

        /// <summary>
        /// Sends A message to all states.
        /// </summary>
        /// <param name="Message">The message to sent.</param>
        /// <returns>The course of action to take with the message.</returns>
        MessageProcessingInstructions SendMessageToAllStates(IDataLinkMessageV1 Message);
    }

    /// <summary>
    /// Members are declared from most to least urgent, so Highest has the smallest underlying value
    /// (0) and Lowest the largest (8). Ascending sort order is therefore handling order, and
    /// ordering logic depends on it: inserting or reordering members changes which states run
    /// first. The XML comment on StartNewState(CState) names Medium as the default priority, and
    /// Medium sits in the middle at value 4. VeryHigh and High carry identical descriptions, so
    /// only their declared positions tell them apart. Any numeric priority that has been persisted
    /// or logged has to be mapped through these names, because the underlying values shift whenever
    /// a member is added ahead of them.
    /// </summary>
    public enum StatePriority
    {
        /// <summary>
        /// Specifies a state that needs to be handled before
        /// all other states.
        /// </summary>
        Highest,

        /// <summary>
        /// Specifies a state that needs to be handled before
        /// all other states, although not virtually immediately.
        /// </summary>
        VeryHigh,

        /// <summary>
        /// Specifies a state that needs to be handled before
        /// all other states, although not virtually immediately.
        /// </summary>
        High,

        /// <summary>
        /// Specifies a state that needs to be handled before most
        /// states, although not virtually immediately, and some
        /// high priority tasks may be do first.
        /// </summary>
        MediumHigh,

        /// <summary>
        /// Specifies a state that should be handled at a normal
        /// priority.
        /// </summary>
        Medium,

        /// <summary>
        /// Specifies a state that may be handled after normal
        /// priority tasks are handled first.
        /// </summary>
        MediumLow,

        /// <summary>
        /// Specifies a state that is handled at a low priority.
        /// </summary>
        Low,

        /// <summary>
        /// Specifies a state that is handled after all other states
        /// are handled.
        /// </summary>
        VeryLow,

        /// <summary>
        /// Specifies a state that is handled last.
        /// </summary>
        Lowest
    }
}
