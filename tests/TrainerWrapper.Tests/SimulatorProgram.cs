using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using COMMUNICATIONADAPTERSERVERLib;
using System.Reflection;
using ECM;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;

/// <summary>
/// For tests that drive the simulator through CComTrainer (also linked into the plug-in tests): a program folder as the
/// training program has it, with every assembly of the test's output beside the program and the shipped simulator
/// database script (plus any extra SQL) under Trainer/Data, and the running ECMs of a trainer.
/// </summary>
public static class SimulatorProgram
{
    public static string Create(string ExtraSQL)
    {
        string Directory = Path.Combine(Path.GetTempPath(), "SimulatorProgram-" + Guid.NewGuid().ToString("N"));
        string Data = Path.Combine(Directory, "Trainer", "Data");

        System.IO.Directory.CreateDirectory(Data);
        foreach (string Assembly in System.IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
        {
            File.Copy(Assembly, Path.Combine(Directory, Path.GetFileName(Assembly)));
        }
        File.WriteAllText(Path.Combine(Data, "ECMSimulatorDB.sql"),
            File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trainer", "Data", "ECMSimulatorDB.sql")) + "\n" + ExtraSQL);
        return Directory;
    }

    /// <summary>A trainer running application 1 of the program, with the frames of its start read off every link.</summary>
    public static CComTrainer Start(string ProgramDirectory)
    {
        CComTrainer Trainer = new CComTrainer();
        Trainer.Initialize(1, (int)LANGUAGE.English, ProgramDirectory, Path.Combine(ProgramDirectory, "User-" + Guid.NewGuid().ToString("N")));
        Trainer.StartApplication(1);
        Frames.Drain();
        return Trainer;
    }

    public static List<CTormeNex> ECMs(CComTrainer Trainer)
    {
        return (List<CTormeNex>)typeof(CComTrainer).GetField("m_ECMs", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Trainer);
    }

    /// <summary>A PID's value in the data store of the ECM at Instance, as hex.</summary>
    public static string Value(CComTrainer Trainer, int Instance, ulong PID)
    {
        CTormeNex ECM = ECMs(Trainer)[Instance];
        IPIDBaseV1 Value;
        ECM.DataManager.GetPIDValue(ECM.DataLink, PID, out Value);
        return BitConverter.ToString(Value.GetAllData().ToArray()).Replace('-', ' ');
    }

    /// <summary>The AppDomain the ECM's plug-in manager loaded a plug-in into.</summary>
    public static AppDomain PluginDomain(CTormeNex ECM, Guid PluginID)
    {
        return ((Dictionary<Guid, KeyValuePair<AppDomain, IPluginV1>>)typeof(MELVAVEL.Plugins.CPluginManager)
            .GetField("m_LoadedPlugins", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(ECM.PluginManager))[PluginID].Key;
    }
}

/// <summary>
/// For the plug-in tests: request and answer frames as hex text ("80 24 60 F8 11") through the outside end of the
/// stand-in adapter.
/// </summary>
public static class Frames
{
    public const int TimeOut = 20000;

    public static byte[] Bytes(string Frame)
    {
        return Frame.Split(' ').Select(B => Convert.ToByte(B, 16)).ToArray();
    }

    public static void Send(T_DATALINK DataLink, string Frame)
    {
        Xunit.Assert.True(CommunicationAdapterLoopback.Write(DataLink, Bytes(Frame), TimeOut));
    }

    /// <summary>The next frame sent on the link, or null when none comes within Wait ms.</summary>
    public static string Next(T_DATALINK DataLink, int Wait = TimeOut)
    {
        byte[] Frame = CommunicationAdapterLoopback.Read(DataLink, Wait);
        return Frame == null ? null : BitConverter.ToString(Frame).Replace('-', ' ');
    }

    /// <summary>Reads off every link the frames waiting on it.</summary>
    public static void Drain()
    {
        foreach (T_DATALINK DataLink in new[] { T_DATALINK.T_DATALINK_CDL, T_DATALINK.T_DATALINK_TA, T_DATALINK.T_DATALINK_J1939 })
        {
            while (CommunicationAdapterLoopback.Read(DataLink, 0) != null) { }
        }
    }

    public static string Ask(T_DATALINK DataLink, string Frame)
    {
        Send(DataLink, Frame);
        return Next(DataLink);
    }
}
