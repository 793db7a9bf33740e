Imports System.ComponentModel
Imports System.Configuration.Install
Imports Microsoft.Win32
Imports System.IO
Imports IWshRuntimeLibrary

''' <summary>
''' Setup custom actions: shortcuts, the install path in the registry and the launch flag after
''' install, then cleanup after uninstall.
''' </summary>
<RunInstaller(True)> Public Class Installer1
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent

    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' The parameters come from the installer context, and an absent key reads as Nothing. Paths
    ''' are joined by plain concatenation, so "targ" and "sourc" must end with a backslash. For
    ''' example "C:\App\" gives "C:\App\WSia.exe" and a working folder of "C:\App".
    ''' </summary>
    Private Sub Installer1_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall

        Dim szLaunchAfterInstall As String
        Dim bLaunchAfterInstall As Boolean = False
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim szAppData As String
        Dim szDTS As String
        Dim szDT As String
        Dim szStartMenuPrograms As String
        Dim szLaunchTmpFile As String

        szDTS = Context.Parameters("dts")
        szLaunchAfterInstall = Context.Parameters("blob")
        Dim sLoc As String = Context.Parameters("targ")
        Dim sLocSource As String = Context.Parameters("sourc")
        szAppData = Context.Parameters("appd")
        szLaunchTmpFile = sLocSource & "launch.tmp"

        szDT = Context.Parameters("dt")

        ' Only the exact value "1" creates the desktop shortcut; a missing parameter leaves the
        ' desktop alone.
        If Not szDTS Is Nothing Then
            If szDTS = "1" Then
                'User chose to create a desktop shortcut
                Try
                    CreateShortCut("WSia", My.Computer.FileSystem.SpecialDirectories.Desktop _
                    , sLoc & "WSIA.exe", Path.GetDirectoryName(sLoc))
                Catch
                End Try
            End If
        End If

        ' Check to see if there is old short cut and update it
        szStartMenuPrograms = My.Computer.FileSystem.SpecialDirectories.Programs

        If Not (szStartMenuPrograms.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            szStartMenuPrograms &= IO.Path.DirectorySeparatorChar
        End If

        ' The Start menu folder path gets no trailing backslash, because the shortcut path below
        ' adds its own.
        szStartMenuPrograms &= "Windows Search Index Analyzer"

        'Delete possible existing link with name "Windows Search Index Analyzer"
        If (My.Computer.FileSystem.FileExists(szStartMenuPrograms & IO.Path.DirectorySeparatorChar & "Windows Search Index Analyzer.lnk")) Then
            ' The Start menu shortcut is only refreshed. It is recreated only when an old one
            ' existed, and CreateShortCut returns False if the folder is gone.
            My.Computer.FileSystem.DeleteFile(szStartMenuPrograms & IO.Path.DirectorySeparatorChar & "Windows Search Index Analyzer.lnk")
            Try
                CreateShortCut("Windows Search Index Analyzer", szStartMenuPrograms _
                , sLoc & "WSIA.exe", Path.GetDirectoryName(sLoc))
            Catch
            End Try
        End If

        'Store the install path in the register
        ' HKEY_CURRENT_USER\Software\Tortetro\WSIA\InstallPath

        Dim CurUsr As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser
        ' Open the key writable, and create it when it is absent, so the values can be set on a
        ' first install.
        regKey = CurUsr.OpenSubKey("Software\Tortetro\WSIA", True)

        If regKey Is Nothing Then
            regKey = CurUsr.CreateSubKey("Software\Tortetro\WSIA")
        End If
        Try
            regKey.SetValue("InstallPath", sLoc, RegistryValueKind.String)
            ' Written on every run, including repair, not only on the first install.
            regKey.SetValue("NewInstall", "True", RegistryValueKind.String)
            regKey.Close()
        Catch
        End Try

        ' Only "1" sets the flag. Any other value, or none, deletes a launch.tmp left from an
        ' earlier run.
        If Not (szLaunchAfterInstall Is Nothing) Then
            If szLaunchAfterInstall = "1" Then
                bLaunchAfterInstall = True
            End If
        End If

        If bLaunchAfterInstall Then
            Dim fs As FileStream = New FileStream(szLaunchTmpFile, FileMode.Create, FileAccess.ReadWrite)
            Dim fsout As New StreamWriter(fs)
            fsout.WriteLine(sLoc)
            fsout.Close()
            fs.Close()
        Else
            'We have to remove this flag file if we ran "Remove" and "modify" (repair)
            If (My.Computer.FileSystem.FileExists(szLaunchTmpFile)) Then
                Try
                    My.Computer.FileSystem.DeleteFile(szLaunchTmpFile)
                Catch
                End Try
            End If
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Rollback removes the whole product key. An exception is swallowed so rollback can go on.
    ''' </summary>
    Private Sub Installer1_AfterRollback(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterRollback
        'Delete registry key
        Try
            Dim hkcu As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser
            hkcu.DeleteSubKey("Software\Tortetro\WSIA", True)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs after the installed files are gone. It removes shortcuts and registry keys, offers to
    ''' delete report databases and prunes empty data folders.
    ''' </summary>
    Private Sub Installer1_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterUninstall
        Dim szDeskTop As String

        ' Get the application data folder name from the context parameters
        Dim szAppData As String = Context.Parameters("szap")

        ' Get the application data folder from the registry
        Dim CurUsr As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser
        Dim regKey As Microsoft.Win32.RegistryKey = CurUsr.OpenSubKey("Software\Tortetro\WSIA", True)
        Try
            If Not (regKey Is Nothing) Then
                ' A missing value reads as an empty string.
                g_szAppData = CStr(regKey.GetValue("AppData", ""))
                regKey.Close()
            End If
            ' Strip the trailing backslash so later appends give one separator, for example
            ' "C:\Data\" becomes "C:\Data".
            If g_szAppData.EndsWith(IO.Path.DirectorySeparatorChar) Then
                g_szAppData = g_szAppData.Substring(0, g_szAppData.Length - 1)
            End If
        Catch
        End Try


        szDeskTop = My.Computer.FileSystem.SpecialDirectories.Desktop
        If Not (szDeskTop.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            szDeskTop &= IO.Path.DirectorySeparatorChar
        End If
        'Delete desktop shortcut if still exist
        If (My.Computer.FileSystem.FileExists(szDeskTop & IO.Path.DirectorySeparatorChar & "WSia.lnk")) Then
            My.Computer.FileSystem.DeleteFile(szDeskTop & IO.Path.DirectorySeparatorChar & "WSia.lnk")
        End If

        Try
            CurUsr.DeleteSubKey("Software\Tortetro\WSIA", True)
            ' The parent key is removed only when no other subkeys remain. A missing parent ends
            ' this block through the Catch.
            regKey = CurUsr.OpenSubKey("Software\Tortetro", True)
            If (regKey.SubKeyCount = 0) Then
                regKey.Close()
                CurUsr.DeleteSubKey("Software\Tortetro")
            Else
                regKey.Close()
            End If
        Catch
        End Try

        'Now check to see if there is any reports db files and if not delete the directory
        'This event (Installer1_AfterUninstall) is triggered when the uninstaller has complete removing the installed files in the application folder

        'Remove the licence.dat file from the application data folder if it exists

        Dim bIsWindowsUpgLicence As Boolean

        ' Without a data folder (no AppData value, or the program never made it) there is nothing
        ' left to clean up.
        If Not My.Computer.FileSystem.DirectoryExists(g_szAppData) Then Exit Sub
        Dim AppDir As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(g_szAppData)
        Dim files() As FileInfo = AppDir.GetFiles()
        Dim adirs() As DirectoryInfo = AppDir.GetDirectories()

        Dim nRepCount As Integer = 0
        Dim nFileCount As Integer = 0
        Dim nDirCount As Integer = 0
        bIsWindowsUpgLicence = My.Computer.FileSystem.FileExists(g_szAppData & IO.Path.DirectorySeparatorChar & "licence.dat")


        If Not (files Is Nothing) Then
            nFileCount = files.Length()
        End If

        If Not (adirs Is Nothing) Then
            nDirCount = adirs.Length()
        End If

        If Not (files Is Nothing) Then
            'Check content of the application data folder. Do we have reports databases in it?
            Dim nIndex As Integer
            For nIndex = 0 To nFileCount - 1
                ' The match is case-insensitive on the name's ending, so "a.GDB" and "xgdb" both
                ' count.
                If (files(nIndex).Name.EndsWith("gdb", StringComparison.OrdinalIgnoreCase)) Then
                    nRepCount += 1
                End If
            Next

        End If

        ' licence.dat was counted in nFileCount. Deduct it so the emptiness test sees only the
        ' files that remain.
        If (bIsWindowsUpgLicence) Then
            nFileCount -= 1
            'Delete the licence.dat file
            My.Computer.FileSystem.DeleteFile(g_szAppData & IO.Path.DirectorySeparatorChar & "licence.dat")
        End If

        If (nRepCount > 0) Then
            'Check how many reports databases do we have
            Dim szMsg As String = "Do you wish to delete the reports database?"
            Dim szTitle As String = "Delete Reports Database"
            Dim szInstr As String = "Delete Reports Database?"
            Dim szContent As String
            If (nRepCount = 1) Then
                szMsg = "There is a reports database in the application data folder. Do you wish to delete it?"
                szContent = "There is a reports database in the application data folder. You can delete this database or save it for future use. Click Yes to delete the database or click No to leave it."
            Else
                szMsg = "There are " & CStr(nRepCount) & " report databases in the application data folder. Do you wish to delete them?"
                szContent = "There are " & CStr(nRepCount) & " report databases in the application data folder. You can delete them or save them for future use. Click Yes to delete them or click No to leave them."
            End If


            Dim bDel As Boolean = False
            ' Only an OS version string starting with "6" gets the task dialog; any other version
            ' falls back to MsgBox.
            If (My.Computer.Info.OSVersion.Substring(0, 1) = "6") Then
                Dim response As modgen.VISTA_DIALOG_RESPONSE = modgen.ShowTaskDialog(IntPtr.Zero, szInstr, szInstr, szContent, modgen.VISTA_BUTTONS.YES_BUTTON Or modgen.VISTA_BUTTONS.NO_BUTTON, modgen.VISTA_ICONS.INFORMATION_ICON)
                If response = modgen.VISTA_DIALOG_RESPONSE.YES_BUTTON Then
                    bDel = True
                End If
            Else
                Dim YesOrNo As MsgBoxResult
                YesOrNo = MsgBox(szMsg, MsgBoxStyle.YesNo, szTitle)
                If YesOrNo = MsgBoxResult.Yes Then
                    bDel = True
                End If
            End If

            If (bDel) Then
                Dim n As Integer

                ' Each deleted database lowers nFileCount, so declining the prompt keeps the
                ' folder.
                For n = 0 To files.Length - 1
                    If (files(n).Name.EndsWith("gdb", StringComparison.OrdinalIgnoreCase)) Then
                        My.Computer.FileSystem.DeleteFile(g_szAppData & IO.Path.DirectorySeparatorChar & files(n).Name)
                        'Adjust the file count
                        nFileCount -= 1
                    End If
                Next

            End If
        End If

        'Remove the application data folder if it is empty
        If ((nFileCount = 0) And (nDirCount = 0)) Then
            ' Reached only when every file was licence.dat or a deleted database and there were no
            ' subfolders.
            Dim szAppPath As String
            Dim nChar As Integer

            szAppPath = g_szAppData
            'Loop to ensure that the directories that don't have any files in them will be removed
            Do
                ' Walk upward, deleting each folder, until the vendor folder or a parent that
                ' holds files or other folders is reached.
                If szAppPath.EndsWith("Tortetro") Then
                    Exit Do
                End If
                My.Computer.FileSystem.DeleteDirectory(szAppPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                ' Drop the last segment, for example "C:\A\B" becomes "C:\A".
                nChar = szAppPath.LastIndexOf(IO.Path.DirectorySeparatorChar)
                szAppPath = szAppPath.Substring(0, nChar)
                'Check if this directory exist and/or have files in it
                If My.Computer.FileSystem.DirectoryExists(szAppPath) Then
                    Dim Dir As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(szAppPath)
                    Dim files1() As FileInfo = Dir.GetFiles()
                    If Not (files1 Is Nothing) Then
                        If (files1.Length > 0 Or Dir.GetDirectories().Length > 0) Then
                            Exit Do
                        End If
                    End If
                Else
                    ' A missing parent ends the whole cleanup, so the vendor folder step is
                    ' skipped.
                    Exit Sub
                End If
            Loop

            ' The vendor folder is deleted only when it has no subfolders left.
            If (szAppPath.EndsWith("Tortetro") And My.Computer.FileSystem.DirectoryExists(szAppPath)) Then
                'Do not remove the folder if another vendor folder is in it

                Dim dir As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(szAppPath)
                Dim adirs1() As DirectoryInfo = dir.GetDirectories()
                If Not (adirs1 Is Nothing) Then
                    If (adirs1.Length = 0) Then
                        My.Computer.FileSystem.DeleteDirectory(szAppPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                Else
                    'szAppPath exist but don't have any sub directories, delete it
                    My.Computer.FileSystem.DeleteDirectory(szAppPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If

            End If

        End If
    End Sub

    Private Function GetUninstallerWindowHandle() As IntPtr
        Dim CurProc As Process = Process.GetCurrentProcess()
        Return CurProc.Handle
    End Function

    ''' <summary>
    ''' Returns the characters in reverse order, for example "abc" gives "cba". An empty input
    ''' returns "".
    ''' </summary>
    Private Function RevString(ByVal inString As String) As String
        Dim i As Integer
        Dim outString As String = ""
        If inString.Length > 0 Then
            For i = 0 To inString.Length - 1
                outString = inString.Substring(i, 1) & outString
            Next
        End If
        Return outString
    End Function

    ''' <summary>
    ''' Returns False instead of throwing, whether the folder is missing or WSH fails.
    ''' </summary>
    Private Function CreateShortCut(ByVal shortcutName As String, ByVal creationDir As String, _
    ByVal targetFullpath As String, ByVal workingDir As String) As Boolean
        'Will create a shortcut in the given folder
        Try
            'If the directory path does not exist, no shortcut
            If Not Directory.Exists(creationDir) Then
                Return False

            End If
            Dim wshShell As New WshShell
            Dim wshShortcut As IWshShortcut

            'Set and save the shortcut 
            wshShortcut = wshShell.CreateShortcut(creationDir & IO.Path.DirectorySeparatorChar & shortcutName & ".lnk")
            wshShortcut.TargetPath = targetFullpath
            ' In WSH, 1 means the target opens in a normal window.
            wshShortcut.WindowStyle = 1
            wshShortcut.Description = shortcutName
            wshShortcut.WorkingDirectory = workingDir
            wshShortcut.Save()

            'Return success 
            Return True
        Catch ex As Exception
            'Return failure
            Return False
        End Try
    End Function

End Class
