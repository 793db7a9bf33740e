Imports Microsoft.Win32

''' <summary>
''' Runs "WSIA Installer.exe" as a user does, from its own folder laid out as the README says, with
''' the prompts answered on standard input.
''' </summary>
<TestFixture, NonParallelizable> Public Class LauncherTests
    Private Const ProductKey As String = "Software\Tortetro\WSIA"
    Private Const UninstallKey As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\{B489E3A6-B50A-445A-9D13-66A8D262E7BA}"
    ''' <summary>
    ''' A String rather than a Char, so it can be joined with &amp; directly.
    ''' </summary>
    Private Shared ReadOnly Sep As String = Path.DirectorySeparatorChar
    ''' <summary>
    ''' Ends in a separator, so Clean takes GetDirectoryName twice to reach the vendor folder.
    ''' </summary>
    Private Shared ReadOnly DefaultInstall As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "Tortetro", "Windows Search index analyzer") & Sep
    Private Shared ReadOnly ProgramData As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Tortetro")
    ''' <summary>
    ''' Files in the launcher's folder that must be gone after a run that installs and starts the
    ''' program.
    ''' </summary>
    Private Shared ReadOnly Leftovers As String() = {"setup.exe", "WSIA Setup.msi", "cleaner.exe", "setup.exe.manifest", "WSIA Installer.exe.manifest", "new2.tmp", "new3.tmp"}
    Private m_Root As String
    Private m_Output As String
    ''' <summary>
    ''' Standard output and standard error of the last launcher run. Assertions read them after
    ''' RunLauncher returns.
    ''' </summary>
    Private m_Prompts As String

    ''' <summary>
    ''' Runs before and after each test with a new m_Root. A failed test therefore leaves neither
    ''' keys nor an install under Program Files for the next.
    ''' </summary>
    <SetUp, TearDown> Public Sub Clean()
        m_Root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & Sep
        Registry.CurrentUser.DeleteSubKeyTree(ProductKey, False)
        Registry.LocalMachine.DeleteSubKeyTree(UninstallKey, False)
        ' Setup installs under Program Files, which Mono puts at /opt: the vendor folder goes too.
        If Directory.Exists(DefaultInstall) Then Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(DefaultInstall)), True)
        ' So does the data folder that the started program makes.
        If Directory.Exists(ProgramData) Then Directory.Delete(ProgramData, True)
    End Sub

    ''' <summary>
    ''' The launcher's folder: the launcher, cleaner.exe, the stand-ins, and the new program as
    ''' new.tmp with its libraries as new2.tmp and new3.tmp.
    ''' </summary>
    Private Function MakeLayout() As String
        ' Built binaries are copied into a fresh launcher folder. The program and its two
        ' libraries go in under the .tmp names, and the .msi and manifests are empty files.
        Dim built As String = TestContext.CurrentContext.TestDirectory & Sep
        Dim layout As String = m_Root & "launcher" & Sep
        Directory.CreateDirectory(layout)
        For Each name As String In {"WSIA Installer.exe", "cleaner.exe", "setup.exe", "msiexec.exe", "InstallHost.exe", "Installer.exe", "IWshRuntimeLibrary.dll"}
            File.Copy(built & name, layout & name)
        Next
        File.Copy(built & "WSIA.exe", layout & "new.tmp")
        File.Copy(built & "IxsaLin.dll", layout & "new2.tmp")
        File.Copy(built & "SybeVik.dll", layout & "new3.tmp")
        For Each name As String In {"WSIA Setup.msi", "setup.exe.manifest", "WSIA Installer.exe.manifest"}
            File.WriteAllText(layout & name, "")
        Next
        Return layout
    End Function

    Private Sub RunLauncher(layout As String, answers As String)
        ' Only the launcher's path is passed, quoted because its name has a space. The working
        ' directory is its own folder.
        Dim info As New ProcessStartInfo("mono", """" & layout & "WSIA Installer.exe""")
        info.WorkingDirectory = layout
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using launcher As Process = Process.Start(info)
            launcher.StandardInput.Write(answers)
            launcher.StandardInput.Close()
            ' Standard error is read asynchronously while standard output is read to its end, so
            ' neither pipe can fill and stall the launcher.
            Dim errors = launcher.StandardError.ReadToEndAsync()
            m_Output = launcher.StandardOutput.ReadToEnd()
            Assert.That(launcher.WaitForExit(120000), "the launcher did not end")
            m_Prompts = errors.Result
        End Using
    End Sub

    ''' <summary>
    ''' An earlier install registered under the product code, with WSIA.exe copied from
    ''' programFile, its Installer.exe, and the HKCU values the program keeps.
    ''' </summary>
    Private Function MakeInstall(programFile As String, build As Integer) As String
        ' The earlier install lives under m_Root, not the default path. This lets InstallPath show
        ' which location the launcher left registered.
        Dim install As String = m_Root & "Program Files" & Sep & "Tortetro" & Sep & "Windows Search index analyzer" & Sep
        Dim built As String = TestContext.CurrentContext.TestDirectory & Sep
        Directory.CreateDirectory(install)
        File.Copy(built & programFile, install & "WSIA.exe")
        File.Copy(built & "Installer.exe", install & "Installer.exe")
        File.Copy(built & "IWshRuntimeLibrary.dll", install & "IWshRuntimeLibrary.dll")
        ' The libraries hold "old", so the upgrade test can tell that they were replaced by
        ' comparing bytes.
        File.WriteAllText(install & "IxsaLin.dll", "old")
        File.WriteAllText(install & "SybeVik.dll", "old")
        Dim data As String = m_Root & "AppData" & Sep & "Tortetro" & Sep & "WSIA" & Sep
        Directory.CreateDirectory(data)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(ProductKey)
            key.SetValue("InstallPath", install)
            key.SetValue("AppData", data)
            ' Build is stored as an Integer, and the test needs only the install's build number to
            ' differ.
            key.SetValue("Build", build)
        End Using
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(UninstallKey)
            key.SetValue("InstallLocation", install)
        End Using
        Return install
    End Function

    Private Function InstallPath() As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(ProductKey)
            Return If(key Is Nothing, Nothing, key.GetValue("InstallPath"))
        End Using
    End Function

    <Test> Public Sub NothingInstalledRunsSetupThenStartsTheProgramAndCleansUp()
        Dim layout As String = MakeLayout()
        ' A PreSet folder beside the launcher's folder, which the run must remove.
        Dim sibling As String = m_Root & "PreSet" & Sep
        Directory.CreateDirectory(sibling)
        File.WriteAllText(sibling & "PreSet.exe", "")
        RunLauncher(layout, "")
        Assert.That(InstallPath(), [Is].EqualTo(DefaultInstall))
        Assert.That(m_Output, Does.Contain("WSIA.exe started from " & DefaultInstall))
        Assert.That(File.Exists(layout & "launch.tmp"), [Is].False)
        Assert.That(Leftovers.Where(Function(name) File.Exists(layout & name)), [Is].Empty)
        Assert.That(Directory.Exists(sibling), [Is].False)
        ' Each of these paths, including the launcher's folder itself, must be reported on
        ' standard error as removed at restart.
        For Each name As String In {layout & "new.tmp", layout & "WSIA Installer.exe", layout}
            Assert.That(m_Prompts, Does.Contain("MoveFileEx: " & name & " is to be removed at restart"))
        Next
        Assert.That(m_Prompts, Does.Not.Contain("Exception"))
    End Sub

    <Test> Public Sub OlderVersionIsRemovedOnlyWhenTheUserSaysYes()
        ' cleaner.exe carries no version, so as WSIA.exe it is older than new.tmp's 2.1.
        Dim install As String = MakeInstall("cleaner.exe", 0)
        ' Answering no must leave the old install registered and untouched, with nothing under the
        ' default path.
        RunLauncher(MakeLayout(), "n" & vbLf)
        Assert.That(m_Prompts, Does.Contain("needs to be removed"))
        Assert.That(File.Exists(install & "WSIA.exe"), [Is].True)
        Assert.That(InstallPath(), [Is].EqualTo(install))
        Assert.That(Directory.Exists(DefaultInstall), [Is].False)

        ' The launcher's folder is deleted because MakeLayout copies into the same path and
        ' File.Copy does not overwrite.
        Directory.Delete(m_Root & "launcher", True)
        RunLauncher(MakeLayout(), "y" & vbLf)
        Assert.That(Directory.Exists(install), [Is].False)
        Assert.That(InstallPath(), [Is].EqualTo(DefaultInstall))
        Assert.That(File.Exists(DefaultInstall & "WSIA.exe"), [Is].True)
    End Sub

    <Test> Public Sub NewerBuildOfTheSameVersionIsCopiedOverWhenTheUserSaysYes()
        Dim install As String = MakeInstall("WSIA.exe", 4)
        Dim layout As String = MakeLayout()
        ' The first line feed after "y" answers the completion prompt.
        RunLauncher(layout, "y" & vbLf & vbLf)
        Assert.That(m_Prompts, Does.Contain("Do you wish to upgrade"))
        Assert.That(m_Prompts, Does.Contain("Upgrade Complete"))
        Dim built As String = TestContext.CurrentContext.TestDirectory & Sep
        Assert.That(File.ReadAllBytes(install & "IxsaLin.dll"), [Is].EqualTo(File.ReadAllBytes(built & "IxsaLin.dll")))
        Assert.That(File.ReadAllBytes(install & "SybeVik.dll"), [Is].EqualTo(File.ReadAllBytes(built & "SybeVik.dll")))
        ' The upgrade is copied into the existing folder, so no default install is made.
        Assert.That(Directory.Exists(DefaultInstall), [Is].False)
    End Sub

    <Test> Public Sub UpToDateInstallIsOnlyReported()
        RunLauncher(MakeLayout(), "")
        ' Records each file's last write time. An equal snapshot after the second run shows that
        ' nothing was rewritten.
        Dim snapshot = Function() Directory.GetFiles(DefaultInstall).ToDictionary(Function(name) name, Function(name) File.GetLastWriteTimeUtc(name))
        Dim installed = snapshot()
        Directory.Delete(m_Root & "launcher", True)
        ' A single line feed answers the "may already be installed" prompt.
        RunLauncher(MakeLayout(), vbLf)
        Assert.That(m_Prompts, Does.Contain("may already be installed"))
        Assert.That(snapshot(), [Is].EqualTo(installed))
        Assert.That(InstallPath(), [Is].EqualTo(DefaultInstall))
    End Sub

    <Test> Public Sub SetupThatCannotStartEndsWithoutAnError()
        Dim layout As String = MakeLayout()
        ' Without setup.exe the launcher must end with no exception text on either stream and no
        ' product key written.
        File.Delete(layout & "setup.exe")
        RunLauncher(layout, "")
        Assert.That(m_Output & m_Prompts, Does.Not.Contain("Exception"))
        Assert.That(InstallPath(), [Is].Null)
    End Sub
End Class
