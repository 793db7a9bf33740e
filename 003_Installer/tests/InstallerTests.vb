Imports Microsoft.Win32

''' <summary>
''' Installer1's custom actions as its host runs them: InstallHost.exe on Installer.exe, with the
''' parameters the package passes, and prompts answered on standard input.
''' </summary>
<TestFixture, NonParallelizable> Public Class InstallerTests
    ''' <summary>
    ''' The HKCU key that an install writes and an uninstall removes. SetUp deletes it so that each
    ''' test starts without it.
    ''' </summary>
    Private Const ProductKey As String = "Software\Tortetro\WSIA"
    Private m_Root As String

    <SetUp> Public Sub MakeFolders()
        ' Each test gets a fresh random root. It ends in a separator, so names can be appended by
        ' concatenation.
        m_Root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(m_Root & "targ")
        Directory.CreateDirectory(m_Root & "sourc")
        ' The False argument makes a missing key no error.
        Registry.CurrentUser.DeleteSubKeyTree(ProductKey, False)
        File.Delete(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk"))
    End Sub

    ''' <summary>
    ''' Runs the host on Installer.exe and returns what it wrote to standard error.
    ''' </summary>
    Private Function RunHost(answers As String, ParamArray args() As String) As String
        Dim dir As String = TestContext.CurrentContext.TestDirectory
        ' The host command line is the switches followed by Installer.exe. RunHost does not quote
        ' the switches, so callers must quote any that hold paths.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir, "InstallHost.exe") & """ " & String.Join(" ", args) & " """ & Path.Combine(dir, "Installer.exe") & """")
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardError = True
        Using host As Process = Process.Start(info)
            host.StandardInput.Write(answers)
            ' Closing standard input after the answers means a prompt with no answer reads end of
            ' input instead of waiting.
            host.StandardInput.Close()
            ' Standard error is read to its end before WaitForExit, so a full pipe cannot stall
            ' the host.
            Dim errors As String = host.StandardError.ReadToEnd()
            Assert.That(host.WaitForExit(60000), "the host did not end")
            Return errors
        End Using
    End Function

    Private Function Install(ParamArray extra() As String) As String
        ' Each switch is quoted whole because paths may contain spaces. targ and sourc end in a
        ' separator, while appd does not.
        Return RunHost("", {"""/targ=" & m_Root & "targ" & Path.DirectorySeparatorChar & """", """/sourc=" & m_Root & "sourc" & Path.DirectorySeparatorChar & """", """/appd=" & m_Root & "appd"""}.Concat(extra).ToArray())
    End Function

    Private Function ProductValue(name As String) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(ProductKey)
            ' Gives Nothing both when the key is missing and when only the value is missing.
            Return If(key Is Nothing, Nothing, key.GetValue(name))
        End Using
    End Function

    <Test> Public Sub InstallWritesShortcutsPathAndLaunchFlag()
        Dim startMenu As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Programs, "Windows Search Index Analyzer")
        Directory.CreateDirectory(startMenu)
        ' An existing Start menu shortcut holding "old" must be overwritten with the new target.
        File.WriteAllText(Path.Combine(startMenu, "Windows Search Index Analyzer.lnk"), "old")
        ' /dts=1 asks for the desktop shortcut and /blob=1 for launch.tmp, and the test checks
        ' both.
        Install("/dts=1", "/blob=1")
        Dim target As String = m_Root & "targ" & Path.DirectorySeparatorChar
        ' The shortcut is read as text and must name WSIA.exe in the target folder.
        Assert.That(File.ReadAllText(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk")), Does.Contain("TargetPath=" & target & "WSIA.exe"))
        Assert.That(File.ReadAllText(Path.Combine(startMenu, "Windows Search Index Analyzer.lnk")), Does.Contain("TargetPath=" & target & "WSIA.exe"))
        Assert.That(ProductValue("InstallPath"), [Is].EqualTo(target))
        Assert.That(ProductValue("NewInstall"), [Is].EqualTo("True"))
        ' launch.tmp in the source folder holds the target path. Trim drops a trailing line end.
        Assert.That(File.ReadAllText(m_Root & "sourc" & Path.DirectorySeparatorChar & "launch.tmp").Trim(), [Is].EqualTo(target))
    End Sub

    <Test> Public Sub InstallWithoutDtsOrBlobMakesNoShortcutAndRemovesOldLaunchFlag()
        ' The pre-existing launch.tmp must be deleted when /blob=0 is given, and omitting /dts
        ' leaves no desktop shortcut.
        File.WriteAllText(m_Root & "sourc" & Path.DirectorySeparatorChar & "launch.tmp", "old")
        Install("/blob=0")
        Assert.That(File.Exists(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk")), [Is].False)
        Assert.That(File.Exists(m_Root & "sourc" & Path.DirectorySeparatorChar & "launch.tmp"), [Is].False)
        Assert.That(ProductValue("NewInstall"), [Is].EqualTo("True"))
    End Sub

    <Test> Public Sub FailedInstallIsRolledBackAndTheKeyRemoved()
        ' Removing the source folder makes the install fail. The host must then report the
        ' rollback on standard error and leave no product key.
        Directory.Delete(m_Root & "sourc")
        Dim errors As String = Install("/blob=1")
        Assert.That(errors, Does.Contain("rolling back"))
        Assert.That(Registry.CurrentUser.OpenSubKey(ProductKey), [Is].Null)
    End Sub

    ''' <summary>
    ''' A data folder under Tortetro holding licence.dat and two report databases.
    ''' </summary>
    Private Function MakeDataFolder() As String
        ' The data folder has no trailing separator, so the AppData value gets one appended.
        Dim data As String = m_Root & "Tortetro" & Path.DirectorySeparatorChar & "WSIA" & Path.DirectorySeparatorChar & "Data"
        Directory.CreateDirectory(data)
        For Each name As String In {"licence.dat", "a.gdb", "b.gdb"}
            File.WriteAllText(Path.Combine(data, name), name)
        Next
        ' Closed at once, so that Mono's registry writes it where the host reads it.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(ProductKey)
            key.SetValue("AppData", data & Path.DirectorySeparatorChar)
        End Using
        File.WriteAllText(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk"), "shortcut")
        Return data
    End Function

    <Test> Public Sub UninstallAnsweredYesRemovesDatabasesAndEmptyFoldersUpToTortetro()
        Dim data As String = MakeDataFolder()
        ' "y" and a line feed answer the single prompt. Its text on standard error must count the
        ' two .gdb files.
        Dim prompts As String = RunHost("y" & vbLf, "/u")
        Assert.That(prompts, Does.Contain("There are 2 report databases"))
        ' Removal climbs from Data through WSIA to the vendor folder, removing each folder as it
        ' becomes empty.
        Assert.That(Directory.Exists(m_Root & "Tortetro"), [Is].False)
        Assert.That(File.Exists(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk")), [Is].False)
        Assert.That(Registry.CurrentUser.OpenSubKey(ProductKey), [Is].Null)
    End Sub

    <Test> Public Sub UninstallAnsweredNoKeepsDatabasesAndRemovesLicence()
        Dim data As String = MakeDataFolder()
        RunHost("n" & vbLf, "/u")
        ' Answering no keeps the two databases and deletes only licence.dat.
        Assert.That(Directory.GetFiles(data).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f), [Is].EqualTo({"a.gdb", "b.gdb"}))
        Assert.That(Registry.CurrentUser.OpenSubKey(ProductKey), [Is].Null)
    End Sub

    <Test> Public Sub UninstallKeepsAFolderBesideTheDataFolder()
        Dim data As String = MakeDataFolder()
        ' A sibling of Data holding a file keeps WSIA, and so the vendor folder, from being
        ' removed.
        Dim other As String = m_Root & "Tortetro" & Path.DirectorySeparatorChar & "WSIA" & Path.DirectorySeparatorChar & "Other"
        Directory.CreateDirectory(other)
        File.WriteAllText(Path.Combine(other, "keep.txt"), "keep")
        RunHost("y" & vbLf, "/u")
        Assert.That(Directory.Exists(data), [Is].False)
        Assert.That(File.Exists(Path.Combine(other, "keep.txt")), [Is].True)
    End Sub

    <Test> Public Sub UninstallWithoutADataFolderStillSucceeds()
        Registry.CurrentUser.CreateSubKey(ProductKey).Close()
        File.WriteAllText(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk"), "shortcut")
        ' With no AppData value there is nothing to ask, so standard error must stay empty even
        ' with no answers given.
        Assert.That(RunHost("", "/u"), [Is].Empty)
        Assert.That(File.Exists(Path.Combine(My.Computer.FileSystem.SpecialDirectories.Desktop, "WSia.lnk")), [Is].False)
        Assert.That(Registry.CurrentUser.OpenSubKey(ProductKey), [Is].Null)
    End Sub
End Class
