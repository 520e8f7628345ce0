/*
 * Loads a small test plug-in that answers CDL read requests into its own AppDomain through
 * CUnLoadedPlugin.LoadPlugin, giving it a recording host wrapped in the host adapter. The test
 * then calls the plug-in through the returned interface and checks that its one response crosses
 * the domain boundary back to the host, wrapped by the message adapter. A second test checks that
 * each FPSMODE value's ToString gives its own name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ECMPlugin.Adapters;
using ECMPlugin.Adapters.Loader;
using ECMPlugin.VersionedData.Messages;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Xunit;

namespace ECMPluginAdapters.Tests
{
    // The tiny plug-in: answers CDL read requests.
    public class EchoPlugin : CPluginViewV1
    {
        /// <summary>
        /// Set only in Initialize, so ProcessMessage needs Initialize to have run first or this is
        /// null.
        /// </summary>
        IPluginHostV1 m_Host;

        public override void Initialize(IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings)
        {
            m_Host = Host;
        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Only CDL read requests pass; the test's 0xB2 write frame is turned away here.
            return MessageToProcess is ICDLMessageV1 && MessageToProcess.IsReadRequest;
        }

        public override MessageProcessingInstructions ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // The test expects the reply to swap the addresses (24 80), keep PID F8 11 and end
            // with a count byte of 0.
            m_Host.Response(MessageToProcess.CreateResponseMessage());
            return MessageProcessingInstructions.StopProcessingThisMessage;
        }
    }

    public class Host : CHostViewV1
    {
        /// <summary>
        /// Keeps responses in arrival order so the test can check exactly one came back.
        /// </summary>
        public readonly List<IDataLinkMessageV1> Responses = new List<IDataLinkMessageV1>();
        public override void Response(IDataLinkMessageV1 MessageToRespond) { Responses.Add(MessageToRespond); }
        public override IObjectFactoryV1 GetObjectFactory() { return null; }
    }

    public class PluginLoaderTests
    {
        [Fact]
        public void LoadsAPluginIntoItsOwnDomainAndCallsItThroughTheAdapters()
        {
            Host Host = new Host();
            IPluginV1 Plugin;
            AppDomain Domain = CUnLoadedPlugin.LoadPlugin(typeof(EchoPlugin).Assembly.Location, typeof(EchoPlugin).FullName,
                                                          new CAdapterHostV1ViewToV1Interface(Host), null, null, out Plugin);
            try
            {
                // A different FriendlyName shows the plug-in runs outside the test's own domain.
                Assert.NotEqual(AppDomain.CurrentDomain.FriendlyName, Domain.FriendlyName);
                byte[] Request = { 0x80, 0x24, 0x60, 0xF8, 0x11 };
                CCDLMessageV1 Message = new CCDLMessageV1(Request, Request.Length);

                Assert.True(Plugin.CanProcessMessage(Message));
                Assert.Equal(MessageProcessingInstructions.StopProcessingThisMessage, Plugin.ProcessMessage(Message));

                // The answer came back across the boundary, wrapped by the host adapter, from the plug-in's domain.
                IDataLinkMessageV1 Answer = Assert.Single(Host.Responses);
                // The host gets the adapter's wrapper, not the plug-in's own message object.
                Assert.IsType<CAdapterDataLinkMessageV1InterfaceToV1Interface>(Answer);
                Assert.Equal(new byte[] { 0x24, 0x80, 0xF8, 0x11, 0 }, Answer.ToArray());   // reply to the tool, count byte 0

                byte[] Other = { 0x80, 0x24, 0xB2, 0xF8, 0x11, 1, 2 };
                Assert.False(Plugin.CanProcessMessage(new CCDLMessageV1(Other, Other.Length)));
            }
            finally
            {
                // Unloading in finally frees the plug-in's domain even when an assertion fails.
                AppDomain.Unload(Domain);
            }
        }

        /// <summary>
        /// GetNames and GetValues list modes in the same order, so two modes sharing one value
        /// would fail here, as ToString gives one name for both.
        /// </summary>
        [Fact]
        public void EachFPSModeIsShownByItsOwnName()
        {
            // As a list of the modes (the read/write window's FPS mode box) shows them.
            Assert.Equal(Enum.GetNames(typeof(FPSMODE)), Enum.GetValues(typeof(FPSMODE)).Cast<FPSMODE>().Select(Mode => Mode.ToString()));
        }
    }
}
