using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using COMMUNICATIONADAPTERSERVERLib;
using System.Reflection;
using ECM;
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

    public static List<CTormeNex> ECMs(CComTrainer Trainer)
    {
        return (List<CTormeNex>)typeof(CComTrainer).GetField("m_ECMs", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Trainer);
    }
}

/// <summary>
/// For the plug-in tests: request and answer frames as hex text ("80 24 60 F8 11") through the outside end of the
/// stand-in adapter.
/// </summary>
public static class Frames
{
    public const int TimeOut = 20000;

    public static void Send(T_DATALINK DataLink, string Frame)
    {
        Xunit.Assert.True(CommunicationAdapterLoopback.Write(DataLink, Frame.Split(' ').Select(B => Convert.ToByte(B, 16)).ToArray(), TimeOut));
    }

    /// <summary>The next frame sent on the link, or null when none comes within Wait ms.</summary>
    public static string Next(T_DATALINK DataLink, int Wait = TimeOut)
    {
        byte[] Frame = CommunicationAdapterLoopback.Read(DataLink, Wait);
        return Frame == null ? null : BitConverter.ToString(Frame).Replace('-', ' ');
    }

    public static string Ask(T_DATALINK DataLink, string Frame)
    {
        Send(DataLink, Frame);
        return Next(DataLink);
    }
}
