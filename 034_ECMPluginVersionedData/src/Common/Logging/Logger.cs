using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Threading;

namespace Common.Logging
{
    /// <summary>
    /// This class represents the logger object.  This object is to be utilized anywhere
    /// the logger needs to be utilized.  This class does not have to be instantiated, rather
    /// it can be utilized from a static context.
    /// </summary>
    public class Logger : IDisposable
    {
        /// <summary>
        /// The context string for the current logger
        /// </summary>
        private string m_Context;

        /// <summary>
        /// Represents the collection of logger listenters for the current
        /// logger.  This should be static since it must be shared.
        /// </summary>
        static private Hashtable m_LoggerListeners;

        /// <summary>
        /// Mutually exclusive access to the logger listener collection
        /// </summary>
        static private Mutex m_ListenerMutex;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Context">The associated context for the current instance.</param>
        public Logger(string Context)
        {
            // The context must be set before the "Start" message is written, because every message
            // is stamped with it.
            m_Context = Context;

            // Creating a logger immediately notifies all current listeners. A using block
            // therefore brackets its work with Start and End messages.
            WriteLoggerMessage("Start", LogMessageType.GeneralMessage);
        }

        /// <summary>
        /// We need a static constructor because this class is static.
        /// </summary>
        static Logger()
        {
            // The listener table and the mutex are shared by all instances and initialised once
            // per AppDomain.
            m_LoggerListeners = new Hashtable();
            m_ListenerMutex = new Mutex();
        }

        #region IDisposable Members

        /// <summary>
        /// This method is the implemeted method for the IDisposable interface method.  This
        /// method specifies what to do when the using function terminates.  The following
        /// method marks when the using function block is complete.
        /// </summary>
        public void Dispose()
        {
            WriteLoggerMessage("End", LogMessageType.GeneralMessage);
        }
        #endregion

        /// <summary>
        /// Method to Log information and then throw the exception.
        /// </summary>
        /// <typeparam name="ExceptionType">The type of exception that can be thrown.</typeparam>
        /// <param name="ToThrow">An instantiated exception to be thrown.</param>
        /// <param name="MessageType">The exception type to log.</param>
        public void LogAndThrowException<ExceptionType>(ExceptionType ToThrow, LogMessageType MessageType) 
                                                        where ExceptionType : Exception
        {
            WriteLoggerMessage(ToThrow.Message, MessageType);
            throw (ToThrow);
        }
        
        /// <summary>
        /// This method logs an exception without throwing the exception
        /// </summary>
        /// <param name="WasThrown">An exception that has been thrown</param>
        /// <param name="MessageType">The message type of the exception</param>
        public void LogException(Exception WasThrown, LogMessageType MessageType)
        {
            WriteLoggerMessage(WasThrown.Message, MessageType);
        }

        /// <summary>
        /// This method is responsible for throwing an exception and
        /// logging an exception.  This method is static because it
        /// not necessarily able to be instantiated when the exception
        /// gets thrown.
        /// </summary>
        /// <param name="MessageType">The message type to log</param>
        static public void LogAndThrowException<ExceptionType>(string Context, 
                                                        string Message, LogMessageType MessageType) where ExceptionType : Exception
        {
            // First, create a temporary instance of the 
            // logger.  This will then be able to log the message with the appropiate
            // context
            Logger TempLogger = new Logger(Context);

            // Second, generate the exception and capture the exception message.

            Exception GenException = (Exception)typeof(ExceptionType).GetConstructor(new Type[] { typeof(string), typeof(Exception) }).Invoke(new object[] { Message, null });

            // Third, log the message in the logger message
            TempLogger.WriteLoggerMessage(Message, MessageType);

            // Throw the exception
            throw (GenException as ExceptionType);
        }

        /// <summary>
        /// This method is responisible for parsing the return value of an expected
        /// return value from some function.  If the expected value is not the same as
        /// the return value, an exception may be thrown back to the calling function.
        /// The exception will then log the error as well.  This method also throws
        /// an exception back to the calling function.
        /// </summary>
        /// <param name="ExpectedReturn">The Expected return value</param>
        /// <param name="ReceivedReturn">The data returned from the function</param>
        /// <param name="ThrowOnFailure">True: Throws an exception if the return values are not the same.
        ///                              False. Does not throw an exception if the return values are not the same
        ///</param>
        /// <param name="SpecialMessage">A special message to log in the logger and the exeception
        /// that may be thrown</param>
        public bool ParseReturnValue(int ExpectedReturn, int ReceivedReturn,
                                     bool ThrowOnFailure, string SpecialMessage)
        {
            string Message;
            bool Success = true;

            // With ThrowOnFailure a failure throws to the caller; otherwise false is the only
            // failure signal.
            try
            {
                if (ExpectedReturn != ReceivedReturn)
                {
                    Success = false;
                    Message = string.Format("Return Value Failure.  Expected {0:d} " +
                                            "but Received {1:d}.  {2}",
                                            ExpectedReturn, ReceivedReturn, SpecialMessage);
                    WriteLoggerMessage(Message, LogMessageType.UnexpectedFunctionResult);

                    if (ThrowOnFailure == true)
                    {
                        throw new Exception(Message);
                    }
                }
            }
            catch when (ThrowOnFailure == false)
            {
            }

            return (Success);
        }

        /// <summary>
        /// This method adds a new listenter to the current
        /// instance of the class.
        /// </summary>
        /// <param name="LoggerListener">The listener to be added</param>
        static public void AddListener(ILoggerListener LoggerListener)
        {
            try
            {
                // WaitOne sits inside the try. If it throws, the finally still calls ReleaseMutex
                // on a mutex the thread does not own.
                m_ListenerMutex.WaitOne();

                // Just in case, double check that the listenter does
                // not already exists.  If it does, don't add it again.
                if (m_LoggerListeners.Contains(LoggerListener) == false)
                {
                    m_LoggerListeners.Add(LoggerListener, LoggerListener);
                }
            }
            catch
            {
            }
            finally
            {
                m_ListenerMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// This method removes a logger listener from the collection
        /// of logger listeners.
        /// </summary>
        static public void RemoveListener(ILoggerListener LoggerListener)
        {
            try
            {
                m_ListenerMutex.WaitOne();

                // Removing an absent listener does nothing.
                if (m_LoggerListeners.Contains(LoggerListener) == true)
                {
                    m_LoggerListeners.Remove(LoggerListener);
                }
            }
            catch
            {
            }
            finally
            {
                m_ListenerMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Write the information to the logger using the insatance of the
        /// logger object
        /// </summary>
        /// <param name="Message">The message to log</param>
        /// <param name="MessageType">The message type to log</param>
        public void WriteLoggerMessage(string Message, LogMessageType MessageType)
        {
            try
            {
                // The mutex is held while listeners run, so a listener that adds or removes a
                // listener re-enters it on the same thread. Mutex allows re-entry by the owning
                // thread.
                m_ListenerMutex.WaitOne();

                LoggerMessage NewMessage = new LoggerMessage(m_Context, Message, MessageType);

                // The same lock serialises message delivery with changes to the listener set.
                // Changing the table during the foreach would otherwise throw.
                SendListenerMessage(NewMessage);
            }
            catch
            {
            }

            finally
            {
                m_ListenerMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Notify all of the listenters that a new logger message is available
        /// for anyone that cares.
        /// </summary>
        /// <param name="Message">Update to notify the listenter about</param>
        static private void SendListenerMessage(LoggerMessage Message)
        {
            try
            {
                // A listener that throws ends delivery for this message, because the catch is
                // outside the loop, so later listeners miss it.
                foreach (DictionaryEntry LoggerListener in m_LoggerListeners)
                {
                    ((ILoggerListener)LoggerListener.Key).LoggerMessage(Message);
                }
            }
            catch
            {
            };
        }
    }
}
