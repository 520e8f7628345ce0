using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
  /// <summary>
  /// One scripted step: its step number, the state it belongs to, and the parsed COMMAND, PAUSE and
  /// GOTOSTATE values.
  /// </summary>
  [Serializable()]
  public class CCalStepCommandV1 : ITestStepCommandV1
  {
    // Format of Commands = COMMAND 7DF; PAUSE 1000; GOTOSTATE 300
    // Commands are delimited with a semi-colon (;)  Commands must be pre-pended with either COMMAND, PAUSE, or GOTOSTATE, in that case insensitive.
    // COMMAND must be followed by the command data.  GOTOSTATE must be followed by a decimal qualifier for the next state (valid decimal numbers only).
    // PAUSE must be followed by a decimal qualifier for the length of time to pause before executing the next steps
    // NOTE: Duplicate cal commands are not allowed in this list, and at least one COMMAND is required.
    private int m_StepNumber;
    private Dictionary<TESTCOMMAND, IByteDataV1> m_Commands;
    private int m_State;

    public CCalStepCommandV1(int StepNumber, int State, string Commands)
    {
      m_StepNumber = StepNumber;
      m_Commands = GetCommands(Commands);
      m_State = State;
    }

    public int StepNumber
    {
      get
      {
        return m_StepNumber;
      }
      set
      {
        m_StepNumber = value;
      }
    }

    public Dictionary<TESTCOMMAND, IByteDataV1> Commands
    {
      get
      {
        return m_Commands;
      }
      set
      {
        m_Commands = value;
      }
    }

    public int State
    {
      get
      {
        return m_State;
      }
      set
      {
        m_State = value;
      }
    }

    protected Dictionary<TESTCOMMAND, IByteDataV1> GetCommands(string Commands)
    {
      Dictionary<TESTCOMMAND, IByteDataV1> fTestCommands = new Dictionary<TESTCOMMAND, IByteDataV1>();
      TESTCOMMAND fCurCommand;
      IByteDataV1 fData;
      ulong fVal;
      string fSingleCommand;
      // An empty segment, such as one after a trailing semicolon, matches no keyword and throws.
      foreach (string stAuxCommand in Commands.Split(new Char[] { ';' }))
      {
        fSingleCommand = stAuxCommand.ToUpper().Trim();
        // The length check rejects a bare keyword with no value; the text after the keyword is
        // parsed by CConversions.TryStringToUInt64.
        if (fSingleCommand.StartsWith("PAUSE") && fSingleCommand.Length > 5)
        {
            fCurCommand = TESTCOMMAND.TESTCOMMAND_PAUSE;
            if (!Common.CConversions.TryStringToUInt64(fSingleCommand.Substring(5, fSingleCommand.Length - 5), out fVal))
            {
              throw new ArgumentException("GetCommands - PAUSE must be followed by a number: " + stAuxCommand);
            }
        }
        else if (fSingleCommand.StartsWith("GOTOSTATE") && fSingleCommand.Length > 9)
        {
          fCurCommand = TESTCOMMAND.TESTCOMMAND_GOTOSTATE;
          if (!Common.CConversions.TryStringToUInt64(fSingleCommand.Substring(9, fSingleCommand.Length - 9), out fVal))
          {
            throw new ArgumentException("GetCommands - GOTOSTATE must be followed by a valid number: " + stAuxCommand);
          }
        }
        else if (fSingleCommand.StartsWith("COMMAND") && fSingleCommand.Length > 7)
        {
          fCurCommand = TESTCOMMAND.TESTCOMMAND_COMMAND;
          if (!Common.CConversions.TryStringToUInt64(fSingleCommand.Substring(7, fSingleCommand.Length - 7), out fVal))
          {
            throw new ArgumentException("GetCommands - COMMAND must be followed by a valid number: " + stAuxCommand);
          }
        }
        else
        {
          throw new ArgumentException("GetCommands - Unrecognized Cal Command: " + stAuxCommand);
        }

        // Each keyword may appear once per step; the exception lists the whole command string.
        if (fTestCommands.ContainsKey(fCurCommand))
        {
          throw new ArgumentException("GetCommands - Duplicate cal commands are not allowed: "+Commands);
        }
        // The byte count is ceil((floor(log16 v)+1)/2), the number of hex digits rounded up to
        // whole bytes: 1000 = 0x3E8 has 3 digits, so 2 bytes. For a value of 0, log is -infinity,
        // so a single byte is used instead.
        fData = new CByteDataV1(Common.CConversions.UInt64ToList(fVal, false, fVal == 0 ? 1 : (int)Math.Ceiling((Math.Floor(Math.Log((double)fVal, 16)) + 1) / 2)));
        fTestCommands.Add(fCurCommand, fData);
      }

      if (!fTestCommands.ContainsKey(TESTCOMMAND.TESTCOMMAND_COMMAND))
      {
        throw new ArgumentException("GetCommands - Cal step commands must at least contain a command: "+Commands);
      }

      return fTestCommands;
    }
  }
}
