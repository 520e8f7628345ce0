using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Views
{
  /// <summary>
  /// Abstract view of the host presented to the plug-in.  Only the functions declared in
  /// CHostViewV1 are visible to the plug-in.
  /// </summary>
  public abstract class CHostViewV1
  {
    /// <summary>
    /// The plug-in can repeatedly call this to send messages to the host.
    /// </summary>
    /// <param name="MessageToRespond">Message to send to host.</param>
    public virtual void Response( IDataLinkMessageV1 MessageToRespond )
    {
    }//End Member Function

    /// <summary>
    /// Returns the host's object factory which a plug-in uses to create objects that are owned
    /// by the host, so that they are released when the host's session is terminated.
    /// </summary>
    public abstract IObjectFactoryV1 GetObjectFactory();

  }//End Class

}//End NameSpace
