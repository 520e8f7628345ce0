using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to PGNInfo table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IPGNInfoV1
  {
    /// <summary>
    /// PGNTag links this table to IParameterInfoV1.PGNTag.
    /// </summary>
    UInt32 PGNTag
    {
      get;
      set;
    }

    short DataSize
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
