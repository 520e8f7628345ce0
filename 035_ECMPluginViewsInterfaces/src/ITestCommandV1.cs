/*
 * Test-command contract: a step runs either asynchronously with a CommandExecutorV1 callback or
 * synchronously with a timeout, returning bytes.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  public interface ITestCommandV1
  {
    bool PerformCommandAsync( int StepNumber, CommandExecutorV1 Func );
    bool PerformCommandSync( int StepNumber, int Timeout, out IByteDataV1 Data );
  }//End Interface

  public interface ITestStepCommandV1
  {
    int StepNumber
    {
      get;
      set;
    }

    int State
    {
      get;
      set;
    }

    /// <summary>
    /// Dictionary keys are unique, so a step holds at most one payload per TESTCOMMAND value.
    /// </summary>
    Dictionary<TESTCOMMAND, IByteDataV1> Commands
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
