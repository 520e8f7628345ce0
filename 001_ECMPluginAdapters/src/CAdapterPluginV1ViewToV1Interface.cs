using System;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// Presents a plugin view to the host as an IPluginV1. Host interfaces passed inward are
    /// wrapped before they reach the view.
    /// </summary>
    [Adapter]
    public class CAdapterPluginV1ViewToV1Interface : MarshalByRefObject, IPluginV1
    {
        private ECMPlugin.Views.CPluginViewV1 m_PluginView;

        // Keep the object alive
        public override object InitializeLifetimeService()  
        {
            // Unlimited lease, so the host keeps its proxy to this plugin.
            return null;
        }

        public CAdapterPluginV1ViewToV1Interface(ECMPlugin.Views.CPluginViewV1 Plugin)
        {
            m_PluginView = Plugin;
        }

        #region Interface Methods

        /// <summary>
        /// Initializes the view passing the Database and the host to use.
        /// </summary>
        /// <param name="Host">The Host Interface to use for the plugin</param>
        /// <param name="Database">The Database Interface to use for the plugin</param>
        /// <param name="Settings">The Settings interface to use for the plugin</param>
        public void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
        {
            // A new database adapter is created on every Initialize, each with its own PID change
            // list.
            m_PluginView.Initialize(new CAdapterHostV1InterfaceToV1Interface(Host),
                                    new CAdapterDatabaseV1InterfaceToV1Interface(Database),
                                    new CAdapterSettingsV1InterfaceToV1Interface(Settings));
        }

        /// <summary>
        /// Disposes the view.
        /// </summary>
        public void Dispose()
        {
            m_PluginView.Dispose();
        }

        /// <summary>
        /// Checks to see if the view can process the message.
        /// </summary>
        /// <param name="MessageToProcess">The message to check.</param>
        /// <returns>True is handled, false is not handled.</returns>
        public bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Create an adapter object to send to the plugin
            CAdapterDataLinkMessageV1InterfaceToV1Interface AdapterObject;

            // The message is wrapped in the adapter for its DataLink. The cast must match the tag,
            // or InvalidCastException is thrown.
            switch (MessageToProcess.DataLink)
            {
                case DATALINK.ATA:
                    AdapterObject = new CAdapterATADataLinkMessageV1InterfaceToV1Interface((IATAMessageV1)MessageToProcess);
                    break;

                case DATALINK.CDL:
                    AdapterObject = new CAdapterCDLDataLinkMessageV1InterfaceToV1Interface((ICDLMessageV1)MessageToProcess);
                    break;

                case DATALINK.J1939:
                    AdapterObject = new CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface((IJ1939MessageV1)MessageToProcess);
                    break;

                // An unknown DataLink still reaches the plugin, as a generic message adapter.
                default:    // Should never hit this as DATALINK should always be one of those
                    AdapterObject = new CAdapterDataLinkMessageV1InterfaceToV1Interface(MessageToProcess);
                    break;
            }

            return m_PluginView.CanProcessMessage(AdapterObject);
        }

        /// <summary>
        /// Processes a given message (that it can process)
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <returns>The message processing instructions for a given message</returns>
        public MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Create an adapter object to send to the plugin
            CAdapterDataLinkMessageV1InterfaceToV1Interface AdapterObject;

            // Same mapping as in CanProcessMessage. Both switches must be kept in step when a
            // datalink is added.
            switch (MessageToProcess.DataLink)
            {
                case DATALINK.ATA:
                    AdapterObject = new CAdapterATADataLinkMessageV1InterfaceToV1Interface((IATAMessageV1)MessageToProcess);
                    break;

                case DATALINK.CDL:
                    AdapterObject = new CAdapterCDLDataLinkMessageV1InterfaceToV1Interface((ICDLMessageV1)MessageToProcess);
                    break;

                case DATALINK.J1939:
                    AdapterObject = new CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface((IJ1939MessageV1)MessageToProcess);
                    break;

                default:    // Should never hit this as DATALINK should always be one of those
                    AdapterObject = new CAdapterDataLinkMessageV1InterfaceToV1Interface(MessageToProcess);
                    break;
            }

            return m_PluginView.ProcessMessage(AdapterObject);
        }

        #region Dialog Interface Methods

        /// <summary>
        /// Checks whether the given view is a dialog
        /// </summary>
        /// <returns>True for it is a dialog, False for no dialog</returns>
        public bool IsDialog()
        {
            return m_PluginView.IsDialog();
        }

        /// <summary>
        /// Displays the view as a dialog.
        /// </summary>
        /// <param name="Parent">The parent that originally called the method</param>
        public void ShowDialog(System.Windows.Forms.IWin32Window Parent)
        {
            m_PluginView.ShowDialog(Parent);
        }

        /// <summary>
        /// Hides the dialog if it is showing.
        /// </summary>
        public void HideDialog()
        {
            m_PluginView.HideDialog();
        }

        #endregion

        #endregion
    }
}
