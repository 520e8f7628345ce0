/*
 * Interface form of the plug-in contract, mirroring CPluginViewV1's virtual methods one for one.
 * The host screens each message with CanProcessMessage before calling ProcessMessage.
 */
using System.Windows.Forms;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Inteface to CPluginViewV1 Object.
  /// </summary>
  public interface IPluginV1
  {
    void Initialize( IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings );
    void Dispose();
    bool CanProcessMessage( IDataLinkMessageV1 MessageToProcess );
    MessageProcessingInstructions ProcessMessage( IDataLinkMessageV1 MessageToProcess );
    bool IsDialog();
    void ShowDialog( IWin32Window Parent );
    void HideDialog();
  }//End Interface

}//End NameSpace
