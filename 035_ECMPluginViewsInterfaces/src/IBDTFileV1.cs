using System;
using System.Collections.Generic;

namespace ECMPlugin.Views.Interfaces
{
  public interface IBDTFileV1 : VersionedDataInterfaceV1<IBDTFileV1>
  {
    /// <summary>
    /// BlockID and Index together identify a row, matching the parameters of SetBDTFile.
    /// </summary>
    int BlockID
    {
      get; set;
    }

    int Index
    {
      get; set;
    }
 
    /// <summary>
    /// The List class is defined in mscorlib.dll so using it here adds no form dependencies.
    /// </summary>
    List<byte> File
    {
      get; set;
    }

  }//End Interface

}//End NameSpace
