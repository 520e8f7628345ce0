using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using ECM;
using ECMPlugin.Views.Interfaces;

/// <summary>
/// The host's part for a plug-in's window. A plug-in makes its window in its own AppDomain, whose message loop is its
/// own: made there, this opens the window through the contract's ShowDialog and runs that loop on the calling thread
/// until the user closes the window.
/// </summary>
public class PluginWindow : MarshalByRefObject
{
    public override object InitializeLifetimeService() { return null; }

    /// <summary>Opens the window of a plug-in the ECM loaded, and returns once the user has closed it.</summary>
    public static void Open(CTormeNex ECM, Guid PluginID)
    {
        KeyValuePair<AppDomain, IPluginV1> Loaded = ((Dictionary<Guid, KeyValuePair<AppDomain, IPluginV1>>)typeof(MELVAVEL.Plugins.CPluginManager)
            .GetField("m_LoadedPlugins", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(ECM.PluginManager))[PluginID];
        ((PluginWindow)Loaded.Key.CreateInstanceFromAndUnwrap(typeof(PluginWindow).Assembly.Location, typeof(PluginWindow).FullName)).Show(Loaded.Value);
    }

    public void Show(IPluginV1 Plugin)
    {
        Plugin.ShowDialog(null);
        // The plug-ins hide their window when the user closes it, or let it close.
        foreach (Form Window in Application.OpenForms)
        {
            Window.VisibleChanged += (Sender, E) => { if (!((Form)Sender).Visible) Application.ExitThread(); };
            Window.FormClosed += (Sender, E) => Application.ExitThread();
        }
        Application.Run();
    }
}
