using System;
using System.Collections.Generic;
using System.Linq;

using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;

namespace Common.States
{
  /// <summary>
  /// Attribute that allows indication on a method that the method is a quick program.
  /// Quick programs are linked to streams of data.
  /// </summary>
  [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
  public class QuickProgram : System.Attribute
  {
    private String m_Message;

    /// <summary>
    /// Constructor for a QuickProgram Message.
    /// </summary>
    /// <param name="Message"></param>
    /// <param name="Variables"></param>
    public QuickProgram(String Message, params object[] Variables)
    {
      // The message text is built once here through String.Format, so braces in Message must match
      // the supplied Variables or construction throws.
      m_Message = String.Format(Message, Variables);
    }

    /// <summary>
    /// Determines if a message can be processed by the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public virtual Boolean TestMessage(IDataLinkMessageV1 Message)
    {
      return true;
    }

    /// <summary>
    /// Returns the data to be processed by the QuickProgram in the case
    /// that the CDLMessage's data is not the data destined for the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public virtual IByteDataV1 GetMessageData(IDataLinkMessageV1 Message)
    {
      return Message.RawData;
    }

    public virtual Boolean MatchAllBytesInMessage
    {
      get { return false; }
    }

    /// <summary>
    /// Gets the quick program message
    /// </summary>
    public String Message
    {
      get { return m_Message; }
    }
  }

  /// <summary>
  /// Attribute that allows indication on a method that the method is a quick program.
  /// Quick programs are linked to streams of data.
  /// Indicates that the PIDData of the CDL Message shall be compared to what is passed
  /// to this attribute.
  /// </summary>
  [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
  public class PIDDataQuickProgram : QuickProgram
  {
    /// <summary>List of PIDs to match</summary>
    private List<UInt64> m_PIDs;

    /// <summary>
    /// Constructor for a QuickProgram Message.
    /// </summary>
    /// <param name="PIDs"></param>
    /// <param name="Message"></param>
    /// <param name="Variables"></param>
    public PIDDataQuickProgram(UInt64[] PIDs, String Message, params object[] Variables)
      : base(Message, Variables)
    {
      // A null PID array leaves the list null, which TestMessage treats as matching any PID.
      if (PIDs != null)
      {
        m_PIDs = new List<UInt64>(PIDs);
      }
    }

    /// <summary>
    /// Determines if a message can be processed by the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public override Boolean TestMessage(IDataLinkMessageV1 Message)
    {
      Boolean IsMatch = true;
      if ((m_PIDs != null)
        &&!(m_PIDs.Contains(Message.PID)))
      {
        IsMatch = false;
      }
      if (IsMatch)
      {
        IsMatch = base.TestMessage(Message);
      }
      return IsMatch;
    }

    /// <summary>
    /// Returns the data to be processed by the QuickProgram in the case
    /// that the CDLMessage's data is not the data destined for the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public override IByteDataV1 GetMessageData(IDataLinkMessageV1 Message)
    {
      // Assumes every message reaching this program carries PIDData; a message whose PIDData is
      // null throws here.
      return Message.PIDData.PIDData;
    }

    public override Boolean MatchAllBytesInMessage
    {
      get { return true; }  
    }

    /// <summary>
    /// List of the PIDs to match in the QuickProgram
    /// </summary>
    public List<UInt64> PIDList
    {
      get { return m_PIDs; }
    }
  }

  /// <summary>
  /// Attribute that allows indication on a method that the method is a quick program.
  /// Quick programs are linked to streams of data.
  /// Indicates that the PIDData of the CDL Message shall be compared to what is passed
  /// to this attribute.
  /// </summary>
  [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
  public class CDLPIDDataQuickProgram : PIDDataQuickProgram
  {
    /// <summary>List of Command Codes that this state applies to.</summary>
    private List<CDLCommandCodes.CommandCodes> m_Commands;

    /// <summary>
    /// Indicates method is linked to the PIDData messages with specific commands.
    /// </summary>
    /// <param name="PIDs"></param>
    /// <param name="Commands"></param>
    /// <param name="Message"></param>
    /// <param name="Variables"></param>
    public CDLPIDDataQuickProgram(UInt64[] PIDs, CDLCommandCodes.CommandCodes[] Commands, String Message, params object[] Variables)
      : base(PIDs, Message, Variables)
    {
      if (Commands != null)
      {
        m_Commands = new List<CDLCommandCodes.CommandCodes>(Commands);
      }
    }

    /// <summary>
    /// Determines if a message can be processed by the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public override bool TestMessage(IDataLinkMessageV1 Message)
    {
      Boolean IsMatch = true;
      ICDLMessageV1 CDLMessage = Message as ICDLMessageV1;
      if (CDLMessage == null)
      {
        IsMatch = false;
      }
      //Test the commands, if no test fails continue to test the rest of the data
      if (IsMatch)
      {
        // CDLMessage is non-null here because IsMatch is false whenever the cast failed.
        if (m_Commands != null
            && !m_Commands.Contains(CDLMessage.CommandCode))
        {
          IsMatch = false;
        }
      }
      if (IsMatch)
      {
        // Runs after the command test, so the PID filter is only checked for CDL messages with an
        // accepted command.
        IsMatch = base.TestMessage(Message);
      }
      return IsMatch;
    }

    /// <summary>
    /// List of Command Codes that this state applies to.
    /// </summary>
    public List<CDLCommandCodes.CommandCodes> CommandList
    {
      get { return m_Commands; }
    }
  }

  /// <summary>
  /// Attribute that allows indication on a method that the method is a quick program.
  /// Quick programs are linked to streams of data.
  /// Indicates that the PIDData of the J1939 Message shall be compared to what is passed
  /// to this attribute.
  /// </summary>
  [AttributeUsage(AttributeTargets.Method, AllowMultiple = false)]
  public class J1939PIDDataQuickProgram : PIDDataQuickProgram
  {
    /// <summary>List of PGNs that this state applies to.</summary>
    private List<ECMPlugin.Views.J1939PGNs.PGN> m_PGNs;
    /// <summary>List of Command Codes that this state applies to.</summary>
    private List<ECMPlugin.Views.J1939CommandCodes.CommandCodes> m_Commands;

    /// <summary>
    /// Indicates method is linked to the PIDData messages with specific PGNs and commands.
    /// </summary>
    /// <param name="PIDs"></param>
    /// <param name="PGNs"></param>
    /// <param name="Commands"></param>
    /// <param name="Message"></param>
    /// <param name="Variables"></param>
    public J1939PIDDataQuickProgram(UInt64[] PIDs, ECMPlugin.Views.J1939PGNs.PGN[] PGNs, ECMPlugin.Views.J1939CommandCodes.CommandCodes[] Commands, String Message, params object[] Variables)
      : base(PIDs, Message, Variables)
    {
      if (PGNs != null)
      {
        m_PGNs = new List<ECMPlugin.Views.J1939PGNs.PGN>(PGNs);
      }
      if (Commands != null)
      {
        m_Commands = new List<ECMPlugin.Views.J1939CommandCodes.CommandCodes>(Commands);
      }
    }

    /// <summary>
    /// Determines if a message can be processed by the QuickProgram.
    /// </summary>
    /// <param name="Message"></param>
    /// <returns></returns>
    public override bool TestMessage(IDataLinkMessageV1 Message)
    {
      Boolean IsMatch = true;
      ECMPlugin.Views.Interfaces.IJ1939MessageV1 MessageRef = Message as ECMPlugin.Views.Interfaces.IJ1939MessageV1;
      if (MessageRef == null)
      {
        IsMatch = false;
      }
      //Test PGNs and commands, if no test fails continue to test the rest of the data
      else
      {
        if ((m_PGNs != null)
          && !m_PGNs.Contains(MessageRef.PGN))
        {
          IsMatch = false;
        }
        // The IsMatch guard skips the command test once the PGN has already failed.
        if (IsMatch
            && m_Commands != null
            && !m_Commands.Contains(MessageRef.CommandCode))
        {
          IsMatch = false;
        }
      }
      if (IsMatch)
      {
        IsMatch = base.TestMessage(Message);
      }
      return IsMatch;
    }

    /// <summary>
    /// List of PGNs that this state applies to.
    /// </summary>
    public List<ECMPlugin.Views.J1939PGNs.PGN> PGNList
    {
      get { return m_PGNs; }
    }

    /// <summary>
    /// List of Command Codes this state applies to.
    /// </summary>
    public List<ECMPlugin.Views.J1939CommandCodes.CommandCodes> CommandList
    {
      get { return m_Commands; }
    }
  }
}
