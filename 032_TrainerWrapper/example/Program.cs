using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using COMMUNICATIONADAPTERSERVERLib;
using ECM;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;

// Does what the training program does with the simulator: creates CComTrainer, initializes it on the simulator
// database of the program folder, lists the trainer applications, starts the first, puts one read request on each
// data link of the stand-in adapter and prints the simulated ECM's answer, opens one plug-in's window through the
// plug-in contract as a host does, then stops the application and closes the trainer. With /plugin: it opens the
// window of that plug-in (its name, or its assembly's name) of the first ECM and keeps it until the user closes it,
// while the service tool's part sends each frame typed on the console.
// Usage: TrainerExample [ProgramDirectory [UserDatabaseDirectory]] [/plugin:Name]
public static class Program
{
    private const int TimeOut = 5000;
    private const string PluginOption = "/plugin:";

    private static string Hex(byte[] Frame)
    {
        return BitConverter.ToString(Frame).Replace("-", " ");
    }

    /// <summary>The service tool's part: sends a frame on a data link of the stand-in adapter and prints the answers.</summary>
    private static void Ask(T_DATALINK DataLink, byte[] Request)
    {
        Console.WriteLine(DataLink + " request: " + Hex(Request));
        if (!CommunicationAdapterLoopback.Write(DataLink, Request, TimeOut))
        {
            Console.WriteLine("  no ECM takes it");
            return;
        }
        byte[] Answer = CommunicationAdapterLoopback.Read(DataLink, TimeOut);
        Console.WriteLine(Answer == null ? "  no answer (no loaded plug-in answered)" : "  answer:  " + Hex(Answer));
        while ((Answer = CommunicationAdapterLoopback.Read(DataLink, 500)) != null)
        {
            Console.WriteLine("  answer:  " + Hex(Answer));
        }
    }

    /// <summary>Sends each line typed on the console, a data link (CDL, TA or J1939) and a frame in hex bytes.</summary>
    private static void Tool()
    {
        string Line;
        while ((Line = Console.ReadLine()) != null)
        {
            string[] Words = Line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            T_DATALINK DataLink;
            byte[] Frame;
            try
            {
                DataLink = (T_DATALINK)Enum.Parse(typeof(T_DATALINK), "T_DATALINK_" + Words[0], true);
                Frame = Words.Skip(1).Select(B => Convert.ToByte(B, 16)).ToArray();
            }
            catch (Exception)
            {
                Console.WriteLine("  type a data link (CDL, TA or J1939) and a frame in hex bytes, e.g. CDL 80 24 60 F8 11");
                continue;
            }
            Ask(DataLink, Frame);
        }
    }

    [STAThread]
    public static int Main(string[] Arguments)
    {
        string Window = Arguments.Where(A => A.StartsWith(PluginOption)).Select(A => A.Substring(PluginOption.Length)).FirstOrDefault();
        Arguments = Arguments.Where(A => !A.StartsWith(PluginOption)).ToArray();
        string ProgramDirectory = Arguments.Length > 0 ? Arguments[0] : AppDomain.CurrentDomain.BaseDirectory;
        string UserDirectory = Arguments.Length > 1 ? Arguments[1]
            : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Bellatec", "ECM Simulator");
        CComTrainer Trainer = new CComTrainer();

        Trainer.Initialize(1, (int)LANGUAGE.English, ProgramDirectory, UserDirectory);
        ICollTrainerApplications Applications = Trainer.GetApplications();
        Console.WriteLine("Trainer applications: " + Applications.Count);
        for (int i = 0; i < Applications.Count; i++)
        {
            Console.WriteLine("  " + Applications.At(i).ApplicationID + " " + Applications.At(i).Name + ": " + Applications.At(i).Description);
        }
        if (Applications.Count == 0)
        {
            Trainer.CloseTrainer();
            return 1;
        }

        Trainer.StartApplication(Applications.At(0).ApplicationID);
        List<CTormeNex> ECMs = (List<CTormeNex>)typeof(CComTrainer).GetField("m_ECMs", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Trainer);
        foreach (CTormeNex ECM in ECMs)
        {
            Console.Write("ECM " + ECM.ECM + " on " + ECM.DataLink + ", plug-ins loaded:");
            foreach (IPluginDataV1 Plugin in ECM.DataManager.GetAllAvailablePlugins())
            {
                Console.Write(ECM.PluginManager[Plugin.PluginID] != null ? " " + Plugin.PluginName : "");
            }
            Console.WriteLine();
        }

        // CDL: tool 0x80 reads PID 0xF811 (ECM serial number) from ECM 0x24. ATA: MID 172 reads proprietary PID 0x50
        // (0xFB50, ECM serial number) from MID 128. J1939: proprietary A (PGN 0xEF00), priority 6, tool 0xF9 reads PID
        // 0xF016 (device ID) from the J1939 ECM at the address it claimed on the adapter.
        byte[] J1939Address = CommunicationAdapterLoopback.J1939Addresses;
        Dictionary<T_DATALINK, byte[]> Requests = new Dictionary<T_DATALINK, byte[]>
        {
            { T_DATALINK.T_DATALINK_CDL, new byte[] { 0x80, 0x24, 0x60, 0xF8, 0x11 } },
            { T_DATALINK.T_DATALINK_TA, new byte[] { 0xAC, 0xFE, 0x80, 0x70, 0x50 } },
            { T_DATALINK.T_DATALINK_J1939, new byte[] { 0x00, 0xEF, 0x00, 0x06, 0xF9, J1939Address.Length > 0 ? J1939Address[0] : (byte)0xFF, 0x80, 0xF0, 0x16 } },
        };
        foreach (KeyValuePair<T_DATALINK, byte[]> Request in Requests)
        {
            Ask(Request.Key, Request.Value);
        }

        // A host opens a plug-in's window through the contract: ShowDialog on a plug-in that says it is a dialog.
        string Shown = null;
        foreach (IPluginDataV1 Plugin in ECMs.Count > 0 ? ECMs[0].DataManager.GetAllAvailablePlugins() : new List<IPluginDataV1>())
        {
            IPluginV1 Loaded = ECMs[0].PluginManager[Plugin.PluginID];
            if (Shown == null && Loaded != null && Loaded.IsDialog()
                && (Window == null || Window == Plugin.PluginName || Window == Path.GetFileNameWithoutExtension(Plugin.PluginPath)))
            {
                Shown = Plugin.PluginName;
                if (Window == null)
                {
                    Loaded.ShowDialog(null);
                    Console.WriteLine("Window of " + Shown + " (ECM " + ECMs[0].ECM + ") opened through ShowDialog");
                    Loaded.HideDialog();
                }
                else
                {
                    Console.WriteLine("Window of " + Shown + " (ECM " + ECMs[0].ECM + ") open until you close it. Meanwhile each line typed,");
                    Console.WriteLine("a data link (CDL, TA or J1939) and a frame in hex bytes, is sent on that link, e.g. CDL 80 24 60 F8 11");
                    new Thread(Tool) { IsBackground = true }.Start();
                    PluginWindow.Open(ECMs[0], Plugin.PluginID);
                    Console.WriteLine("Window of " + Shown + " closed");
                }
            }
        }
        if (Shown == null)
        {
            Console.WriteLine(Window == null ? "No loaded plug-in has a window yet (none says IsDialog)" : "No loaded plug-in " + Window + " has a window");
        }

        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
        Console.WriteLine("Application stopped, trainer closed");
        return 0;
    }
}
