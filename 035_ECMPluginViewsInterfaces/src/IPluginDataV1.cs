/*
 * Describes a plug-in: fixed ID, path and name, plus a settable load flag and priority.
 */
using System;

namespace ECMPlugin.Views.Interfaces
{
  public interface IPluginDataV1
  {
    bool IsLoaded
    {
      get;
      set;
    }

    Guid PluginID
    {
      get;
    }

    string PluginPath
    {
      get;
    }

    string PluginName
    {
      get;
    }

    int Priority
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
