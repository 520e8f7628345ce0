using System;
using System.Collections.Generic;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace TrainerWrapperTests
{
    /// <summary>
    /// A plug-in as 014 loads them (a CPluginViewV1 named in the Plugins table): it answers a read request with the
    /// ECM's stored value when the message comes on the data link its settings name (kept up to date by their event).
    /// </summary>
    public class ReadAnswerPlugin : CPluginViewV1
    {
        private IPluginHostV1 m_Host;
        private IPluginDatabaseInterfaceV1 m_Database;
        private DATALINK m_DataLink;

        public override void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
        {
            m_Host = Host;
            m_Database = Database;
            m_DataLink = Settings.DataLink;
            Settings.DataLinkChanged += (Sender, E) => m_DataLink = E.Setting;
        }

        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 Message)
        {
            IPIDBaseV1 Value;

            if (Message.IsReadRequest && Message.DataLink == m_DataLink && m_Database.GetPIDValue(Message.DataLink, Message.PID, out Value))
            {
                // The answer's data is made by the host's object factory, as the plug-ins make their data objects.
                IByteDataV1 Data = m_Host.GetObjectFactory().CreateObject<IByteDataV1, List<byte>>(Value.GetAllData());
                Message.PIDData.UpdateData(Data.ToArray(), false);
                m_Host.Response(Message);
            }
            return MessageProcessingInstructions.ContinueProcessingMessage;
        }
    }

    /// <summary>Comes first (lower priority number) and stops every message for the CDL PID 0xF80F.</summary>
    public class StopPlugin : CPluginViewV1
    {
        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 Message)
        {
            return Message.DataLink == DATALINK.CDL && Message.PID == 0xF80F
                ? MessageProcessingInstructions.StopProcessingThisMessage : MessageProcessingInstructions.ContinueProcessingMessage;
        }
    }
}
