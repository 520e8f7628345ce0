Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test per job of the migration tool, run as "mono VistaMigrationTool.exe ..." on the old settings
' the setup step seeds (registry) and on old data files made here in the folders those settings name.
Public Class MigrationTests
    Implements IDisposable

    Private Const DebrandKey As String = "SOFTWARE\Bellatec Inc.\STW\Bellatec Electronic Technician"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty output folder.
    ''' All of -common, -client and -rp point here, so settings files, logs and the zip land in it.
    ''' </summary>
    Private ReadOnly Out As String = Path.Combine(Path.GetTempPath(), "migration_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly PublicFolder As String = Path.Combine(Out, "Public")
    ''' <summary>
    ''' The folder that holds the file named by the Path value under the key. Old data files are
    ''' made here, and OpenSubKey returns Nothing if the setup step has not seeded the key, so
    ''' construction then fails for every test.
    ''' </summary>
    Private ReadOnly AppFolder As String = Path.GetDirectoryName(CStr(Registry.LocalMachine.OpenSubKey(DebrandKey).GetValue("Path")))
    ''' <summary>
    ''' The DataDirectory value under the second seeded key names the folder from which the user
    ''' database is moved when no options are given.
    ''' </summary>
    Private ReadOnly CometFolder As String = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Offboard Information Products\Comet").GetValue("DataDirectory"))
    Private ReadOnly SharedData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

    ''' <summary>
    ''' Removes only the per-test output folder. Files made in the app folder, the value's folder
    ''' and the shared data folder stay where the tool left them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Out) Then Directory.Delete(Out, True)
    End Sub

    ''' <summary>
    ''' Writes a small text file under the app folder, creating any subfolders the relative path
    ''' names, and returns its full path so the test can check later whether it was moved away.
    ''' </summary>
    Private Function OldFile(ByVal relative As String) As String
        Dim file As String = Path.Combine(AppFolder, relative)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllText(file, "old data " & relative)
        Return file
    End Function

    ''' <summary>
    ''' Each argument is wrapped in double quotes so values with spaces, such as
    ''' "Bellatec/Electronic Technician", reach the tool as single arguments. The process is
    ''' returned unawaited so a caller can watch it while it runs.
    ''' </summary>
    Private Function Run(ByVal ParamArray args() As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VistaMigrationTool.exe") & """ " &
                                        String.Join(" ", args.Select(Function(a) """" & a & """"))) With {.UseShellExecute = False}
        ' The tool builds its public target from PUBLIC, so pointing it at a folder under Out
        ' keeps moved files inside the per-test folder.
        psi.EnvironmentVariables("PUBLIC") = PublicFolder
        psi.EnvironmentVariables("ALLUSERSPROFILE") = SharedData
        ' Makes Mono resolve paths without regard to case or slash direction, so Windows-style
        ' paths in the seeded settings find the files made here.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    Private Sub RunToEnd(ByVal ParamArray args() As String)
        Dim p = Run(args)
        ' WaitForExit returns False after 120000 ms, that is two minutes, and the test then fails.
        Assert.True(p.WaitForExit(120000))
    End Sub

    Private Function FullRun() As String()
        Return {"-reg", DebrandKey, "-p", "Bellatec/Electronic Technician", "-common", Out, "-client", Out, "-rp", Out}
    End Function

    <Fact>
    Public Sub Registry_values_go_to_the_two_settings_files()
        RunToEnd(FullRun())

        Dim client As New XmlDocument : client.Load(Path.Combine(Out, "ClientSettings.xml"))
        Assert.Equal("1", client.SelectSingleNode("/ClientSettings/ShowDecimalMismatchWarning").InnerText)
        Assert.Equal("5", client.SelectSingleNode("/ClientSettings/DriverRewardSettings/LongHaulSettings/MinBonus").InnerText)
        Assert.Equal("Flash", client.SelectSingleNode("/ClientSettings/Toolbar/Button1").InnerText)
        Assert.Equal("1200", client.SelectSingleNode("/ClientSettings/EngineTuning/*/Speed").InnerText)
        ' Expected value for a -p of "Bellatec/Electronic Technician": PUBLIC joined with that
        ' value, then Files/Flash.
        Assert.Equal(PublicFolder & "/Bellatec/Electronic Technician/Files/Flash", client.SelectSingleNode("/ClientSettings/CustomerFlash/FlashDirectory").InnerText)
        Dim common As New XmlDocument : common.Load(Path.Combine(Out, "CommonSettings.xml"))
        Assert.Equal("en-US", common.SelectSingleNode("/CommonSettings/Common/Language").InnerText)
        Assert.Contains("Written to file.", File.ReadAllText(Path.Combine(Out, "registrymigrationlog.html")))
    End Sub

    <Fact>
    Public Sub A_default_value_in_an_all_keys_section_does_not_stop_the_registry_copy()
        ' Opened writable so an unnamed (default) value can be added to the Toolbar section for
        ' this run only.
        Using toolbar = Registry.LocalMachine.OpenSubKey(DebrandKey & "\Toolbar", True)
            toolbar.SetValue("", "Toolbar")
            ' Writes the change out before the separate mono process reads the registry.
            toolbar.Flush()
            Try
                RunToEnd(FullRun())
            Finally
                ' Runs even if the tool times out. Passing False means no exception is raised if
                ' the value is already gone.
                toolbar.DeleteValue("", False)
            End Try
        End Using

        Dim client As New XmlDocument : client.Load(Path.Combine(Out, "ClientSettings.xml"))
        Assert.Equal("Flash", client.SelectSingleNode("/ClientSettings/Toolbar/Button1").InnerText)
    End Sub

    <Fact>
    Public Sub Old_data_files_are_zipped_and_moved_to_the_shared_folders()
        ' These three are expected to move. readme.txt is expected to be left in place.
        Dim mpd = OldFile("engine.mpd"), trial = OldFile("Sea Trial/2008/trial0.txt"), user = OldFile("Data/STPLUser1.ocd")
        Dim kept = OldFile("readme.txt")

        RunToEnd(FullRun())

        Dim moved As String = Path.Combine(PublicFolder, "Bellatec", "Electronic Technician")
        Assert.True(File.Exists(Path.Combine(moved, "engine.mpd")))
        Assert.True(File.Exists(Path.Combine(moved, "Sea Trial", "2008", "trial0.txt")))
        Assert.True(File.Exists(Path.Combine(SharedData, "Bellatec", "Electronic Technician", "STPLUser1.ocd")))
        ' Moving means the sources are gone, not just copied.
        Assert.False(File.Exists(mpd) OrElse File.Exists(trial) OrElse File.Exists(user))
        Assert.True(File.Exists(kept))
        Using zip = Ionic.Zip.ZipFile.Read(Path.Combine(Out, "olddatafiles.zip"))
            ' Zip entry names use forward slashes, so the match works regardless of platform
            ' separators.
            Assert.Contains(zip.EntryFileNames, Function(n) n.EndsWith("Sea Trial/2008/trial0.txt"))
            Assert.DoesNotContain(zip.EntryFileNames, Function(n) n.EndsWith("readme.txt"))
        End Using
        Assert.Contains("Moved", File.ReadAllText(Path.Combine(Out, "filemigrationlog.html")))
    End Sub

    <Fact>
    Public Sub A_file_that_cannot_be_moved_sets_the_error_flag_in_the_client_settings()
        OldFile("Datalog/run1.dlg")
        ' A file where the Datalog folder has to go.
        Directory.CreateDirectory(Path.Combine(PublicFolder, "Bellatec", "Electronic Technician"))
        ' An empty file with the folder's name blocks the creation of the Datalog target folder,
        ' forcing the copy error.
        File.WriteAllText(Path.Combine(PublicFolder, "Bellatec", "Electronic Technician", "Datalog"), "")

        RunToEnd(FullRun())

        Dim client As New XmlDocument : client.Load(Path.Combine(Out, "ClientSettings.xml"))
        Assert.Equal("1", client.SelectSingleNode("/ClientSettings/ErrorDuringMigration").InnerText)
        Assert.Contains("Error could not copy", File.ReadAllText(Path.Combine(Out, "filemigrationlog.html")))
    End Sub

    <Fact>
    Public Sub Without_options_only_the_user_database_moves_and_the_common_settings_are_written()
        Directory.CreateDirectory(CometFolder)
        Dim source As String = Path.Combine(CometFolder, "CometUserDB.ocd")
        File.WriteAllText(source, "comet user db")
        Dim target As String = Path.Combine(SharedData, "Offboard Information Products", "CometUserDB.ocd")
        ' The shared data folder, as the suite's install leaves it.
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        ' File.Delete does nothing if the file is absent, so the later content check proves the
        ' tool wrote the target.
        File.Delete(target)

        ' Without -reg, -p and -client, only the user-database move and CommonSettings.xml are
        ' expected.
        RunToEnd("-common", Out, "-rp", Out)

        Assert.False(File.Exists(source))
        Assert.Equal("comet user db", File.ReadAllText(target))
        Assert.True(File.Exists(Path.Combine(Out, "CommonSettings.xml")))
        Assert.False(File.Exists(Path.Combine(Out, "ClientSettings.xml")))
    End Sub

    <Fact>
    Public Sub A_wrong_option_shows_the_usage_and_migrates_nothing()
        ' Started without waiting because the usage is shown in a window rather than ending the
        ' process.
        Dim p = Run("-rp", Out, "-x")
        Dim shown As Boolean
        Try
            Dim stop_ As Date = Date.Now.AddSeconds(60)
            ' Polls every 200 ms for up to 60 seconds, stopping early once the window is seen or
            ' the tool exits.
            Do Until shown OrElse p.HasExited OrElse Date.Now > stop_
                Threading.Thread.Sleep(200)
                Dim windows = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                ' xwininfo prints window names in double quotes, so this matches a window titled
                ' exactly Migration Tool.
                shown = windows.StandardOutput.ReadToEnd().Contains("""Migration Tool""")
            Loop
        Finally
            ' Kills the process so the usage window left open does not outlive the test.
            If Not p.HasExited Then p.Kill()
        End Try

        Assert.True(shown)
        Assert.False(File.Exists(Path.Combine(Out, "registrymigrationlog.html")))
        Assert.False(File.Exists(Path.Combine(Out, "CommonSettings.xml")))
    End Sub
End Class
