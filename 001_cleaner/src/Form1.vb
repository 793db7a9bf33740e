Imports Microsoft.Win32
Public Class Form1
#Region " Windows Vista+ Task Dialog code "


    ''' <summary>
    ''' TaskDialog returns an HRESULT, and the clicked button's ID comes back through pnButton. The
    ''' function only exists in comctl32 version 6, so the call can fail where that version is not
    ''' loaded.
    ''' </summary>
    Public Declare Unicode Function TaskDialog Lib "comctl32.dll" Alias "TaskDialog" (ByVal hWndParent As IntPtr, ByVal hInstance As Integer, ByVal pszWindowTitle As String, ByVal pszMainInstruction As String, ByVal pszContent As String, ByVal dwCommonButtons As Integer, ByVal pszIcon As UInt32, ByRef pnButton As Integer) As Integer

    Friend Const TD_WARNING_ICON As UInt32 = &HFFFF
    Friend Const TD_ERROR_ICON As UInt32 = &HFFFE
    Friend Const TD_INFORMATION_ICON As UInt32 = &HFFFD
    Friend Const TD_SHIELD_ICON As UInt32 = &HFFFC

    ' Button Flag Values
    Private Const TDCBF_OK_BUTTON = &H1
    Private Const TDCBF_YES_BUTTON = &H2
    Private Const TDCBF_NO_BUTTON = &H4
    Private Const TDCBF_CANCEL_BUTTON = &H8
    Private Const TDCBF_RETRY_BUTTON = &H10
    Private Const TDCBF_CLOSE_BUTTON = &H20

    ' Button Return Values
    Private Const IDOK = 1
    Private Const IDCANCEL = 2
    Private Const IDRETRY = 4
    Private Const IDYES = 6
    Private Const IDNO = 7
    Private Const IDCLOSE = 8

    ''' <summary>
    ''' Values to be used to specify system task dialog buttons
    ''' </summary>
    Friend Enum VISTA_BUTTONS
        OK_BUTTON = TDCBF_OK_BUTTON
        YES_BUTTON = TDCBF_YES_BUTTON
        NO_BUTTON = TDCBF_NO_BUTTON
        CANCEL_BUTTON = TDCBF_CANCEL_BUTTON
        RETRY_BUTTON = TDCBF_RETRY_BUTTON
        CLOSE_BUTTON = TDCBF_CLOSE_BUTTON
    End Enum

    ''' <summary>
    ''' Return value fro Vista Task Dlg
    ''' </summary>
    Friend Enum VISTA_DIALOG_RESPONSE
        OK_BUTTON
        CANCEL_BUTTON
        RETRY_BUTTON
        YES_BUTTON
        NO_BUTTON
        CLOSE_BUTTON
        BUTTON_ERROR
    End Enum

    ''' <summary>
    ''' Values to be used for dialog icon
    ''' </summary>
    Friend Enum VISTA_ICONS
        NO_ICON = 0
        OWN_ICON = 1
        WARNING_ICON = 2
        ERROR_ICON = 3
        INFORMATION_ICON = 4
        SHIELD_ICON = 5
    End Enum


    ''' <summary>
    ''' Displays a Vista style task dialog
    ''' </summary>
    ''' <param name="hWndParent">Handle of parent window. May be null.</param>
    ''' <param name="szTitle">Title of task dialog</param>
    ''' <param name="szHeading">Heading text for task dialog. May be null</param>
    ''' <param name="szText">Main task dialog text.</param>
    ''' <param name="iButtons">Make up value fro the buttons you want to display. Multiple buttons may be combined.</param>
    ''' <param name="iIcon">Indicates which icon to display.</param>
    ''' <returns>A return value indicating the button clicked.</returns>
    ''' <remarks>
    ''' This function will return VISTA_DIALOG_RESPONSE.BUTTON_ERROR if there is an
    ''' error calling TaskDialog. To get call if OS is some Window other than Vista
    ''' on will always get VISTA_DIALOG_RESPONSE.BUTTON_ERROR returned.
    ''' </remarks>
    Friend Function ShowTaskDialog(ByVal hWndParent As IntPtr, ByVal szTitle As String, ByVal szHeading As String, ByVal szText As String, ByVal iButtons As VISTA_BUTTONS, ByVal iIcon As VISTA_ICONS) As VISTA_DIALOG_RESPONSE


        Dim iHr As Integer               ' Return value
        Dim iButtonPressed As Integer    ' Which button was clicked
        Dim szLocalText As String        ' Text command message with non-breaking spaces
        Dim intButtons As Integer        ' Mask value for set of task buttons
        Dim iVistaIcon As UInt32         ' Mask value for dialog icon

        Dim Ret As VISTA_DIALOG_RESPONSE

        ' Ensure that we are running Vista before we come in here
        If My.Computer.Info.OSVersion.Substring(0, 1) <> "6" Then
            Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        End If

        ' Get the dialogs icon value
        Select Case iIcon
            Case VISTA_ICONS.NO_ICON
                iVistaIcon = 0
            Case VISTA_ICONS.ERROR_ICON
                iVistaIcon = TD_ERROR_ICON
            Case VISTA_ICONS.INFORMATION_ICON
                iVistaIcon = TD_INFORMATION_ICON
            Case VISTA_ICONS.SHIELD_ICON
                iVistaIcon = TD_SHIELD_ICON
            Case VISTA_ICONS.WARNING_ICON
                iVistaIcon = TD_WARNING_ICON
        End Select

        ' Build up the value for which buttons to display for task dialog
        intButtons = 0
        If (iButtons And VISTA_BUTTONS.CANCEL_BUTTON) > 0 Then
            intButtons = intButtons Or TDCBF_CANCEL_BUTTON
        End If
        If (iButtons And VISTA_BUTTONS.CLOSE_BUTTON) > 0 Then
            intButtons = intButtons Or TDCBF_CLOSE_BUTTON
        End If
        If (iButtons And VISTA_BUTTONS.NO_BUTTON) > 0 Then
            intButtons = intButtons Or TDCBF_NO_BUTTON
        End If
        If CBool((iButtons And VISTA_BUTTONS.OK_BUTTON)) Then
            intButtons = intButtons Or TDCBF_OK_BUTTON
        End If
        If CBool((iButtons And VISTA_BUTTONS.RETRY_BUTTON)) Then
            intButtons = intButtons Or TDCBF_RETRY_BUTTON
        End If
        If CBool((iButtons And VISTA_BUTTONS.YES_BUTTON)) Then
            intButtons = intButtons Or TDCBF_YES_BUTTON
        End If

        ' Show the taskdialog
        iHr = TaskDialog(hWndParent, 0, szTitle, szHeading, szText, intButtons, iVistaIcon, iButtonPressed)
        ' Any non-zero HRESULT, or a button ID that is not listed below, is reported as
        ' BUTTON_ERROR.
        If (iHr = 0) Then
            If iButtonPressed = IDOK Then
                Ret = VISTA_DIALOG_RESPONSE.OK_BUTTON
            ElseIf iButtonPressed = IDCANCEL Then
                Ret = VISTA_DIALOG_RESPONSE.CANCEL_BUTTON
            ElseIf iButtonPressed = IDCLOSE Then
                Ret = VISTA_DIALOG_RESPONSE.CLOSE_BUTTON
            ElseIf iButtonPressed = IDYES Then
                Ret = VISTA_DIALOG_RESPONSE.YES_BUTTON
            ElseIf iButtonPressed = IDNO Then
                Ret = VISTA_DIALOG_RESPONSE.NO_BUTTON
            ElseIf iButtonPressed = IDRETRY Then
                Ret = VISTA_DIALOG_RESPONSE.RETRY_BUTTON
            Else
                Ret = VISTA_DIALOG_RESPONSE.BUTTON_ERROR
            End If
        Else
            Ret = VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        End If

        Return Ret
    End Function

#End Region


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Normal entry point. Takes parameters straight from the command line, as this is the most
        ' poweruser-friendly way I can think of (can't set 'em up if there's a big pretty interface in the way, can you?)
        Try
            ' A missing argument throws here, and the empty Catch swallows it, so nothing is
            ' deleted. Any exception that ManualUninstall does not handle also stops the remaining
            ' steps without a message. Finally closes the form whatever happens, which ends the
            ' process.
            ManualUninstall(My.Application.CommandLineArgs(0), My.Application.CommandLineArgs(1), My.Computer.Registry.LocalMachine)
        Catch
        Finally
            Close()
        End Try

    End Sub


    ''' <summary>
    ''' Each step is attempted on its own, and a failed step is skipped. szAppDataPath is not read
    ''' in this method.
    ''' </summary>
    Private Sub ManualUninstall(ByVal szInstallFolder As String, ByVal szAppDataPath As String, ByVal HKLMRegKey As RegistryKey)
        'Parameters are apologetic at this stage semantic errors, but I'm way too lazy and tired to bother changing them to a more correct form...
        'Instead, don't try imagining you are calling these methods intentially - it's way too confusing.

        ' Remove install folder.

        If My.Computer.FileSystem.DirectoryExists(szInstallFolder) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(szInstallFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch : End Try

            ' Delete the install folder's parent, the Tortetro folder, if it exists and is empty
            Dim szGSFolder As String = szInstallFolder.Substring(0, szInstallFolder.Length - 1)
            szGSFolder = szGSFolder.Substring(0, szGSFolder.LastIndexOf(IO.Path.DirectorySeparatorChar))
            If My.Computer.FileSystem.DirectoryExists(szGSFolder) Then
                Dim diGSFolder As IO.DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(szGSFolder)
                ' Only subfolders are counted here. Loose files are caught by
                ' ThrowIfDirectoryNonEmpty, and that exception is swallowed, so a folder that
                ' still holds files is kept.
                Dim rgDirectories() As IO.DirectoryInfo = diGSFolder.GetDirectories
                If rgDirectories Is Nothing Then
                    ' Folder is empty - delete
                    Try
                        My.Computer.FileSystem.DeleteDirectory(szGSFolder, FileIO.DeleteDirectoryOption.ThrowIfDirectoryNonEmpty)
                    Catch ex As Exception : End Try
                Else
                    If rgDirectories.Length = 0 Then
                        ' Delete directory if it is empty
                        Try
                            My.Computer.FileSystem.DeleteDirectory(szGSFolder, FileIO.DeleteDirectoryOption.ThrowIfDirectoryNonEmpty)
                        Catch ex As Exception : End Try
                    End If
                End If
            End If
        End If

        ' Delete Uninstall information. Begin with uninstall reg key, which may or may not exist.
        ' Note that this will only happen if the entire registry key is deleted. The other
        ' registry keys are intended to fill gaps left by some widely used uninstaller programs
        ' during their operation.

        Dim regSubKey As RegistryKey

        ' OpenSubKey returns Nothing when the key is missing or when it is opened for writing
        ' without the right access. Each block skips in that case.
        regSubKey = HKLMRegKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", True)
        If Not regSubKey Is Nothing Then
            Try
                DeleteRegistrySubkey(regSubKey, "{B489E3A6-B50A-445A-9D13-66A8D262E7BA}")
            Catch : End Try
            regSubKey.Close()
        End If

        ' Delete Installer Products entries
        regSubKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Products", True)
        If Not regSubKey Is Nothing Then
            Try
                DeleteRegistrySubkey(regSubKey, "6A3E984BA05BA544D931668A2D267EAB")
            Catch : End Try
            regSubKey.Close()
        End If

        ' Delete Installer UpgradeCodes entries
        regSubKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\UpgradeCodes", True)
        If Not regSubKey Is Nothing Then
            Try
                DeleteRegistrySubkey(regSubKey, "33C018A16D5B60748BB7AA05C7453051")
            Catch : End Try
            regSubKey.Close()
        End If


        ' Delete Assemblies
        regSubKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Assemblies", True)

        ' DeleteSubKey with False does not throw when a key is missing. It does throw if a key has
        ' children, and that skips the rest of this list. Each key name is the fixed C:\Program
        ' Files path with "|" in place of "\".
        If Not regSubKey Is Nothing Then
            Try
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|IxsaLin.dll", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|SybeVik.dll", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Installer.exe", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.ADODB.dll", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.ADOX.dll", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.IWshRuntimeLibrary.dll", False)
                regSubKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|wsia.exe", False)
            Catch : End Try

            regSubKey.Close()
        End If

        ' Delete Installer Features entries
        regSubKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Features", True)
        If Not regSubKey Is Nothing Then
            Try
                DeleteRegistrySubkey(regSubKey, "6A3E984BA05BA544D931668A2D267EAB")
            Catch : End Try
            regSubKey.Close()
        End If

        ' Delete shortcut on desktop
        Dim szDirectory As String
        szDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
        ' The trailing backslash is added only when it is absent, so the path never gets a doubled
        ' separator.
        If Not szDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then szDirectory = szDirectory & IO.Path.DirectorySeparatorChar
        szDirectory = szDirectory & "WSia.lnk"
        If My.Computer.FileSystem.FileExists(szDirectory) Then
            Try
                My.Computer.FileSystem.DeleteFile(szDirectory)
            Catch ex As Exception
            End Try
        End If

        ' Delete Start menu folder.
        szDirectory = My.Computer.FileSystem.SpecialDirectories.Programs
        If Not szDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then szDirectory = szDirectory & IO.Path.DirectorySeparatorChar
        szDirectory = szDirectory & "WSia"
        If My.Computer.FileSystem.DirectoryExists(szDirectory) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(szDirectory, FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Children are removed depth-first because DeleteSubKey refuses a key that still has subkeys.
    ''' tempRegKey is closed before its parent deletes it. A missing key returns quietly.
    ''' </summary>
    Private Sub DeleteRegistrySubkey(ByRef openKey As RegistryKey, ByVal subKeyName As String)
        ' This function recursively wipes away the subkeys

        Dim tempRegKey As RegistryKey = openKey.OpenSubKey(subKeyName, True)
        If tempRegKey Is Nothing Then Return
        If tempRegKey.SubKeyCount > 0 Then
            Dim s() As String = tempRegKey.GetSubKeyNames
            Dim iLoop As Integer
            For iLoop = 0 To s.Length - 1
                DeleteRegistrySubkey(tempRegKey, s(iLoop))
            Next iLoop
        End If
        tempRegKey.Close()
        openKey.DeleteSubKey(subKeyName, False)
    End Sub

End Class
