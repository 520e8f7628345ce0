using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Interface to the host presented to the plug-in.
  /// </summary>
  public interface IPluginHostV1
  {
    /// <summary>
    /// The plug-in can repeatedly call this to send messages to the host.
    /// </summary>
    /// <param name="MessageToRespond">Message to send to host.</param>
    void Response( IDataLinkMessageV1 MessageToRespond );

    /// <summary>
    /// Returns the host's object factory which a plug-in uses to create objects that are owned
    /// by the host, so that they are released when the host's session is terminated.
    /// </summary>
    IObjectFactoryV1 GetObjectFactory();

  }//End Interface

}//End Namespace
