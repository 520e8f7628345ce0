/*
 * Event-argument classes: one carries a changed PID, the other carries a changed setting value
 * together with its namespace and name. The database's PID-change subscriptions and the three
 * ISettingsV1 events use them.
 */
using System;

namespace ECMPlugin.Views.Interfaces
{
  [Serializable]
  public class CPIDChangeEventArgsV1 : EventArgs
  {
    private IPIDBaseV1 m_PID;

    /// <summary>
    /// With no argument, m_PID stays null and the PID property returns null.
    /// </summary>
    public CPIDChangeEventArgsV1()
    {
    }

    public CPIDChangeEventArgsV1(IPIDBaseV1 PID)
    {
      m_PID = PID;
    }

    public virtual IPIDBaseV1 PID
    {
      get { return m_PID; }
    }

  }//End Class

  [Serializable]
  public class CSettingsChangeEventArgsV1<T> : EventArgs
  {
    private T m_Setting;
    private string m_NameSpace;
    private string m_Name;

    /// <summary>
    /// Without arguments, Setting keeps default(T) and both strings stay null.
    /// </summary>
    public CSettingsChangeEventArgsV1()
    {
    }

    public CSettingsChangeEventArgsV1(T Setting, string NameSpace, string Name)
    {
      m_Setting = Setting;
      m_NameSpace = NameSpace;
      m_Name = Name;
    }

    /// <summary>
    /// Setting is fixed at construction, while NameSpace and Name can still be reassigned.
    /// </summary>
    public virtual T Setting
    {
      get { return m_Setting; }
    }

    public virtual string NameSpace
    {
      get { return m_NameSpace; }
      set { m_NameSpace = value; }
    }

    public virtual string Name
    {
      get { return m_Name; }
      set { m_Name = value; }
    }
  }

}//End NameSpace
