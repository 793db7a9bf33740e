Imports Microsoft.Win32
Public Class frmPre
#Region "Vista API Support"
    'Constants used for expected icon in task dialog
    Friend Const TD_WARNING_ICON = &HFFFFUI
    ''' <summary>
    ''' TaskDialog accepts these identifiers in pszIcon when hInstance is zero. ShowTaskDialog picks
    ''' one of them from the VISTA_ICONS value it receives.
    ''' </summary>
    Friend Const TD_ERROR_ICON = &HFFFEUI
    Friend Const TD_INFORMATION_ICON = &HFFFDUI
    Friend Const TD_SHIELD_ICON = &HFFFCUI

    'Button IDs (from WinUser.h)
    Private Const IDOK = 1
    ''' <summary>
    ''' TaskDialog writes one of these IDs to pnButton. ShowTaskDialog converts them to
    ''' VISTA_DIALOG_RESPONSE, whose numbers are different, so callers never compare against these
    ''' IDs directly.
    ''' </summary>
    Private Const IDCANCEL = 2
    Private Const IDRETRY = 4
    Private Const IDYES = 6
    Private Const IDNO = 7
    Private Const IDCLOSE = 8

    'Task Dialog object async notifications
    Private Const TDN_CREATED = 0
    ''' <summary>
    ''' These codes arrive in the uNotification argument of a TaskDialogCallback. The trailing
    ''' comments give what wParam carries for each code.
    ''' </summary>
    Private Const TDN_NAVIGATED = 1
    Private Const TDN_BUTTON_CLICKED = 2            ' wParam = Button ID
    Private Const TDN_HYPERLINK_CLICKED = 3
    Private Const TDN_TIMER = 4
    Private Const TDN_DESTROYED = 5
    Private Const TDN_RADIO_BUTTON_CLICKED = 6      ' wParam = Radio Button ID
    Private Const TDN_DIALOG_CONSTRUCTED = 7
    Private Const TDN_VERIFICATION_CLICKED = 8      ' wParam = 1 if checkbox checked, 0 if not, lParam is unused and always 0
    Private Const TDN_HELP = 9
    Private Const TDN_EXPANDO_BUTTON_CLICKED = 10   ' wParam = 0 (dialog is now collapsed), wParam != 0 (dialog is now expanded)

    ''' <summary>Hyperlink callback.</summary>
    ''' <returns>Returns S_OK in all cases.</returns>
    ''' <remarks>You can change the return value to S_FALSE to prevent TDN_NAVIGATE event from being processed.</remarks>
    Public Delegate Function TaskDialogCallback(ByVal hWnd As IntPtr, ByVal uNotification As UInt32, ByVal wParam As Int32, ByVal lparam As Int32, ByVal dwRefData As IntPtr) As IntPtr

    ''' <summary>
    ''' Sequential layout with Unicode charset mirrors the native button entry. pszButtonText is a
    ''' raw pointer, so the caller must supply unmanaged wide-string memory and keep it alive until
    ''' TaskDialogIndirect returns.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, _
  CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> _
    Structure TASKDIALOG_BUTTON
        Public nButtonID As Int32
        Public pszButtonText As IntPtr
    End Structure

    'Structure TaskDialog
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, _
  CharSet:=System.Runtime.InteropServices.CharSet.Unicode)> _
    Structure _TASKDIALOGCONFIG
        ''' <summary>
        ''' TaskDialogIndirect checks cbSize against the structure it expects, so this must hold the
        ''' marshalled size of this structure before the call.
        ''' </summary>
        Public cbSize As UInt32
        Public hwndParent As IntPtr
        Public hInstance As IntPtr
        Public dwFlags As Int32
        Public dwCommonButtons As Int32
        ''' <summary>
        ''' The String fields marshal as wide-character pointers because the structure is declared
        ''' with CharSet.Unicode.
        ''' </summary>
        Public pszWindowTitle As String
        Public hMainIcon As UInt32
        Public pszMainInstruction As String
        Public pszContent As String
        Public cButtons As UInt32
        Public pButtons As IntPtr
        Public nDefaultButton As Int32
        Public cRadioButtons As UInt32
        Public pRadioButtons As IntPtr
        Public nDefaultRadioButton As Int32
        Public pszVerificationText As String
        Public pszExpandedInformation As String
        Public pszExpandedControlText As String
        Public pszCollapsedControlText As String
        Public hFooterIcon As IntPtr
        Public pszFooter As String
        ''' <summary>
        ''' A delegate is marshalled as a native function pointer; it must stay referenced for as
        ''' long as the dialog can call it, or the garbage collector may reclaim it.
        ''' </summary>
        Public pfCallback As TaskDialogCallback
        Public lpCallbackData As Int64
        Public cxWidth As UInt32
    End Structure

    'Task Dialog options (bitmask)
    Private Const TDF_ENABLE_HYPERLINKS = &H1
    ''' <summary>
    ''' These flags are combined with Or into dwFlags of _TASKDIALOGCONFIG.
    ''' </summary>
    Private Const TDF_USE_HICON_MAIN = &H2
    Private Const TDF_USE_HICON_FOOTER = &H4
    Private Const TDF_ALLOW_DIALOG_CANCELLATION = &H8
    Private Const TDF_USE_COMMAND_LINKS = &H10
    Private Const TDF_USE_COMMAND_LINKS_NO_ICON = &H20
    Private Const TDF_EXPAND_FOOTER_AREA = &H40
    Private Const TDF_EXPANDED_BY_DEFAULT = &H80
    Private Const TDF_VERIFICATION_FLAG_CHECKED = &H100
    Private Const TDF_SHOW_PROGRESS_BAR = &H200
    Private Const TDF_SHOW_MARQUEE_PROGRESS_BAR = &H400
    Private Const TDF_CALLBACK_TIMER = &H800
    Private Const TDF_POSITION_RELATIVE_TO_WINDOW = &H1000
    Private Const TDF_RTL_LAYOUT = &H2000
    Private Const TDF_NO_DEFAULT_RADIO_BUTTON = &H4000
    Private Const TDF_CAN_BE_MINIMIZED = &H8000

    '
    ' Custom common buttons
    '
    Private Const TDCBF_OK_BUTTON = &H1                      ' The task dialog will have an OK button.
    ''' <summary>
    ''' These values equal the VISTA_BUTTONS members bit for bit. The conversion in ShowTaskDialog
    ''' therefore passes the same bits through, one flag at a time.
    ''' </summary>
    Private Const TDCBF_YES_BUTTON = &H2                     ' The task dialog will have a Yes button.
    Private Const TDCBF_NO_BUTTON = &H4                      ' The task dialog will have a No button.
    Private Const TDCBF_CANCEL_BUTTON = &H8 '                The task dialog will have a Cancel button. If this button is clicked, the task dialog will return IDCANCEL.
    Private Const TDCBF_RETRY_BUTTON = &H10 '                The task dialog will have a Retry button. If the Retry button is clicked, the task dialog will return IDRETRY.
    Private Const TDCBF_CLOSE_BUTTON = &H20 '                The task dialog will have a Close button. If this button is clicked, the task dialog will return IDCLOSE.

    ''' <summary>
    ''' With no new name, MoveFileEx records the path for deletion at the next restart. Load uses
    ''' this for files it cannot delete now, including files still in use, the folder this program
    ''' runs from, and leftover sibling folders.
    ''' </summary>
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT = &H4


    ''' <summary>
    ''' Field order and sizes follow the native structure so GetNativeSystemInfo can fill it by
    ''' reference. dwActiveProcessorMask is IntPtr because its native size follows the pointer size.
    ''' </summary>
    Structure SYSTEM_INFO
        Public wProcessorArchitecture As Short
        Public wReserved As Short
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As IntPtr
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public wProcessorLevel As Short
        Public wProcessorRevision As Short
    End Structure

    ''' <summary>
    ''' These are compared with wProcessorArchitecture. IsPlatformX64 treats only IA64 and AMD64 as
    ''' 64-bit, so Intel, unknown and any other value count as 32-bit.
    ''' </summary>
    Private Const PROCESSOR_ARCHITECTURE_INTEL = 0
    Private Const PROCESSOR_ARCHITECTURE_IA64 = 6
    Private Const PROCESSOR_ARCHITECTURE_AMD64 = 9
    Private Const PROCESSOR_ARCHITECTURE_UNKNOWN = &HFFFF

    ''' <summary>
    ''' Returns an HRESULT, zero for success, and writes the pressed button's ID into pnButton.
    ''' hInstance is passed as zero so pszIcon is read as one of the predefined icon identifiers.
    ''' </summary>
    Public Declare Unicode Function TaskDialog Lib "comctl32.dll" _
(ByVal hWndParent As IntPtr, ByVal hInstance As Int32, ByVal pszWindowTitle As String, ByVal pszMainInstruction As String, _
                ByVal pszContent As String, ByVal dwCommonButtons As Int32, ByVal pszIcon As UInt32, ByRef pnButton As Int32) As Int32
    'used in combination with _TaskDialogConfig structure above.
    Public Declare Unicode Function TaskDialogIndirect Lib "comctl32.dll" _
        (ByRef pTaskConfig As _TASKDIALOGCONFIG, ByRef pnButton As Int32, _
        ByRef pnRadioButton As Int32, ByRef fVerifyChecked As Boolean) As Int32

    ''' <summary>
    ''' OWN_ICON has no mapping in ShowTaskDialog, so passing it shows no icon, the same as NO_ICON.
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
    ''' Members are single bits and can be combined with Or. For example, YES_BUTTON Or NO_BUTTON
    ''' gives 6 for a Yes/No dialog.
    ''' </summary>
    Friend Enum VISTA_BUTTONS
        OK_BUTTON = 1
        YES_BUTTON = 2
        NO_BUTTON = 4
        CANCEL_BUTTON = 8
        RETRY_BUTTON = 16
        CLOSE_BUTTON = 32
    End Enum

    ''' <summary>
    ''' These are plain ordinals, not the native button IDs. BUTTON_ERROR covers a failed call, an
    ''' unmapped ID, and an OS version string not starting with "6".
    ''' </summary>
    Friend Enum VISTA_DIALOG_RESPONSE
        OK_BUTTON = 0
        CANCEL_BUTTON = 1
        RETRY_BUTTON = 2
        YES_BUTTON = 3
        NO_BUTTON = 4
        CLOSE_BUTTON = 5
        BUTTON_ERROR = 6
    End Enum

    ''' <summary>
    ''' Bound to the ANSI entry point, with both paths marshalled as narrow strings. Passing Nothing
    ''' as the new name together with MOVEFILE_DELAY_UNTIL_REBOOT queues the existing path for
    ''' deletion.
    ''' </summary>
    Private Declare Function MoveFileEx Lib "kernel32" Alias "MoveFileExA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpExistingFileName As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpNewFileName As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Unlike GetSystemInfo, this reports the real processor architecture even when a 32-bit
    ''' process runs under WOW64, which is what IsPlatformX64 relies on.
    ''' </summary>
    Declare Auto Sub GetNativeSystemInfo _
    Lib "kernel32.dll" (ByRef lpSystemInfo As SYSTEM_INFO)
#End Region

    ''' <summary>
    ''' The form has no interactive role. Load does all the work while the form is hidden, and any
    ''' activation closes it; a failing Close is ignored.
    ''' </summary>
    Private Sub frmPre_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            Me.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the OS reports a native IA64 or AMD64 processor. On versions below
    ''' 5.1 it returns False without calling GetNativeSystemInfo.
    ''' </summary>
    Shared Function IsPlatformX64() As Boolean

        Dim sysInfo As New SYSTEM_INFO
        Dim bResult As Boolean = False

        Dim os As OperatingSystem = Environment.OSVersion

        ' GetNativeSystemInfo exists only from version 5.1 onward. For example, 5.0 fails both
        ' tests, while 5.1 and 6.0 pass.
        If (os.Version.Major > 5) Or _
           ((os.Version.Major = 5) And (os.Version.Minor >= 1)) Then

            ' If OS is XP, Vista, 7, Win2K3, use GetNativeSystemInfo

            GetNativeSystemInfo(sysInfo)

            ' Check if the CPU is 64-bit
            Select Case sysInfo.wProcessorArchitecture
                Case PROCESSOR_ARCHITECTURE_IA64, PROCESSOR_ARCHITECTURE_AMD64
                    bResult = True
            End Select
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Decides from registry entries and file versions whether to stop, patch files in place, or
    ''' remove the old install and run setup.exe. It may relaunch the installed program afterwards,
    ''' then deletes its own working files or queues them for deletion at restart. All of this runs
    ''' before the form is ever shown.
    ''' </summary>
    Private Sub frmPre_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Stays True only when the flow should go on to remove the previous install and run
        ' setup.exe. The "already installed" branch, a No answer and a completed in-place upgrade
        ' each set it to False.
        Dim fSafe As Boolean = True

        Dim bUninstall As Boolean = False
        Dim bUpgrade As Boolean = False
        Dim bIsInstalled, bPreviousInstall As Boolean

        Dim HKCURegKey As RegistryKey
        Dim HKLMRegKey As RegistryKey

        Dim SZKey As RegistryKey
        Dim UninstallKey As RegistryKey

        Dim iBuild, iBuildNew As Integer
        Dim fvi As System.Diagnostics.FileVersionInfo

        Dim strPreviousInstaller As String = ""

        Dim strPreviousPath As String = ""

        Dim strPreviousExe As String = ""

        Dim strAppData As String = ""

        Dim szFiles() As String

        Dim Setup As System.Diagnostics.Process

        bIsInstalled = False
        bPreviousInstall = False
        iBuild = 0
        iBuildNew = 0

        Dim szNew As String
        Dim szPath As String

        ' Folder this executable runs from, always ending with a separator so file names can be
        ' appended directly.
        szPath = My.Application.Info.DirectoryPath
        If (Not szPath.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            szPath = szPath & IO.Path.DirectorySeparatorChar
        End If

        ' Index 5 is the incoming build used for version checks and upgrade copies. Index 1 marks
        ' sibling folders to remove. Indexes 2–4 and 6–9 are deleted at the end, and indexes 0 and
        ' 5 are queued for deletion at restart.
        ReDim szFiles(9)
        szFiles(0) = "WSIA Installer.exe"
        szFiles(1) = "PreSet.exe"
        szFiles(2) = "setup.exe.manifest"
        szFiles(3) = "setup.exe"
        szFiles(4) = "WSIA Setup.msi"
        szFiles(5) = "new.tmp"
        szFiles(6) = "cleaner.exe"
        szFiles(7) = "WSIA Installer.exe.manifest"
        szFiles(8) = "new2.tmp"
        szFiles(9) = "new3.tmp"



        ' fvi stays Nothing if the file is missing or unreadable; the version comparison below
        ' then falls back to a reinstall.
        fvi = Nothing
        Try
            fvi = FileVersionInfo.GetVersionInfo(szPath & szFiles(5))
        Catch ex As Exception
        End Try

        Dim asm As System.Reflection.Assembly
        ' The build number is taken from the assembly version, not from the file version used for
        ' the major/minor checks. It stays 0 if the file is not a loadable assembly.
        If My.Computer.FileSystem.FileExists(szPath & szFiles(5)) Then
            asm = Nothing
            Dim verNew As Version = Me.GetFileVersion(szPath & szFiles(5), asm)
            If verNew IsNot Nothing Then
                iBuildNew = verNew.Build
            End If
        End If

        Try
            ' Hidden right away so the form does not appear while dialogs and child processes run.
            Me.Hide()
        Catch ex As Exception
        End Try

        HKCURegKey = My.Computer.Registry.CurrentUser

        ' Opened writable. OpenSubKey returns Nothing when the per-user key does not exist, which
        ' sends the flow to the default Program Files path.
        SZKey = HKCURegKey.OpenSubKey("Software\Tortetro\WSIA", True)

        Dim bUseHKCU As Boolean = False
        If Not (SZKey Is Nothing) Then

            ' A stored path gets a trailing separator so the file names below can be appended to
            ' it.
            strPreviousPath = SZKey.GetValue("InstallPath", "")
            If strPreviousPath <> "" Then
                If Not (strPreviousPath.EndsWith(IO.Path.DirectorySeparatorChar)) Then
                    strPreviousPath = strPreviousPath & IO.Path.DirectorySeparatorChar
                End If

                strPreviousInstaller = strPreviousPath & "Installer.exe"

                ' A recorded folder that no longer exists is discarded and replaced by the default
                ' location below.
                If Not (My.Computer.FileSystem.DirectoryExists(strPreviousPath)) Then
                    'user has pointed us to a non-existent path in the registry
                    'we need to clean it up and start from scratch.
                    strPreviousPath = ""
                    bUseHKCU = True
                End If
            Else
                bUseHKCU = True
            End If

            ' The AppData value is only passed on to ManualUninstall or to cleaner.exe; it stays
            ' empty if the value is missing.
            strAppData = SZKey.GetValue("AppData", "")

            If strAppData <> "" Then
                If Not (strAppData.EndsWith(IO.Path.DirectorySeparatorChar)) Then
                    strAppData = strAppData & IO.Path.DirectorySeparatorChar
                End If
            End If


        Else
            bUseHKCU = True
        End If


        ' Default location under Program Files, used when the per-user key, its InstallPath value,
        ' or the folder it names is missing. Like the stored path, it ends with a separator.
        If bUseHKCU Then
            strPreviousPath = My.Computer.FileSystem.SpecialDirectories.ProgramFiles

            If Not (strPreviousPath.EndsWith(IO.Path.DirectorySeparatorChar)) Then
                strPreviousPath = strPreviousPath & IO.Path.DirectorySeparatorChar
            End If

            strPreviousPath = strPreviousPath & "Tortetro" & IO.Path.DirectorySeparatorChar & "Windows Search index analyzer" & IO.Path.DirectorySeparatorChar


            strPreviousInstaller = strPreviousPath & "Installer.exe"

        End If

        ' Read from the 64-bit or 32-bit registry view depending on the process. The second
        ' uninstall entry below is therefore also checked under Wow6432Node.
        HKLMRegKey = My.Computer.Registry.LocalMachine

        'try to remove any/all references to the old install using MSI...
        UninstallKey = HKLMRegKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall\{EA582368-62CE-499D-B641-A3A52CB6D537}", True)

        ' If the first uninstall entry exists, the whole previous folder is deleted straight away.
        ' Later DirectoryExists checks on that path then fail, and ManualUninstall skips its
        ' folder step.
        If UninstallKey IsNot Nothing Then
            If My.Computer.FileSystem.DirectoryExists(strPreviousPath) Then
                Try
                    My.Computer.FileSystem.DeleteDirectory(strPreviousPath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
                Catch ex As Exception
                End Try
            End If
            UninstallKey.Close()
        End If

        UninstallKey = HKLMRegKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall\{B489E3A6-B50A-445A-9D13-66A8D262E7BA}", True)

        ' 32-bit registrations on 64-bit Windows live under Wow6432Node, so the entry is looked
        ' for there when the native view lacks it.
        If UninstallKey Is Nothing Then
            'x64
            UninstallKey = HKLMRegKey.OpenSubKey("Software\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\{B489E3A6-B50A-445A-9D13-66A8D262E7BA}", True)
        End If

        If UninstallKey IsNot Nothing Then

            ' bPreviousInstall later picks msiexec or the fallback cleaners; it is set only when
            ' the second uninstall entry is found.
            bPreviousInstall = True

            If strPreviousPath <> "" Then

                strPreviousExe = strPreviousPath & "WSIA.exe"

                ' Both the installed executable and the incoming file's version info must be
                ' present for a version comparison; otherwise the else branch forces a reinstall.
                If My.Computer.FileSystem.FileExists(strPreviousExe) And Not fvi Is Nothing Then
                    Dim fvi2 As System.Diagnostics.FileVersionInfo
                    fvi2 = FileVersionInfo.GetVersionInfo(strPreviousExe)

                    If Not (SZKey Is Nothing) Then
                        ' Missing Build value reads as 0, so any nonzero incoming build counts as
                        ' newer.
                        iBuild = SZKey.GetValue("Build", 0)

                        SZKey.Close()
                    End If


                    ' Major/minor come from product file versions. Installed 1.2 against incoming
                    ' 1.3 gives a full remove and reinstall. Installed 2.0 against 1.3 means
                    ' already installed. With equal major/minor, registry Build 40 against
                    ' incoming build 45 gives an in-place upgrade (bUninstall True); 45 against 45
                    ' counts as already installed.
                    If (fvi2.ProductMajorPart < fvi.ProductMajorPart) Then
                        bUpgrade = True
                    ElseIf (fvi2.ProductMajorPart = fvi.ProductMajorPart) And _
                    (fvi2.ProductMinorPart < fvi.ProductMinorPart) Then
                        bUpgrade = True
                    Else
                        If (fvi2.ProductMajorPart > fvi.ProductMajorPart) Then
                            bIsInstalled = True
                            bUpgrade = False
                        ElseIf (fvi2.ProductMajorPart = fvi.ProductMajorPart) And _
                           (fvi2.ProductMinorPart > fvi.ProductMinorPart) Then
                            bIsInstalled = True
                            bUpgrade = False
                        ElseIf (iBuildNew > iBuild) Then
                            bUpgrade = True
                            bUninstall = True
                        Else
                            bUpgrade = False
                            bIsInstalled = True
                        End If

                    End If
                Else
                    'the installed program or its version is missing, so just uninstall and re-install
                    bIsInstalled = False
                    bUpgrade = True
                End If

            Else
                bIsInstalled = False
                bUpgrade = True
            End If

            UninstallKey.Close()

        End If
        ' Both the in-place upgrade and the full remove path end with bUpgrade True.
        If Not (SZKey Is Nothing) Then SZKey.Close()

        Dim strMsg As String


        ' bIsInstalled and bUpgrade are never both True after the comparison. This branch only
        ' informs the user, and fSafe False skips everything except the final cleanup.
        If bIsInstalled Then

            strMsg = "An up to date version of Windows Search index analyzer may already be installed on this computer." & vbNewLine & vbNewLine _
            & "Please uninstall via the control panel if you wish to re-install."


            Dim strHeading As String = "Installation Detected"


            ' A task dialog is used only when the OS version string starts with "6"; every other
            ' version gets a MsgBox with the same text.
            If My.Computer.Info.OSVersion.Substring(0, 1) = "6" Then

                Me.ShowTaskDialog(IntPtr.Zero, "WSia", strHeading, strMsg, VISTA_BUTTONS.OK_BUTTON, VISTA_ICONS.INFORMATION_ICON)
                fSafe = False
            Else
                MsgBox(strMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, strHeading)
                fSafe = False
            End If
        End If

        If bUpgrade Then

            ' bUninstall False covers an older major/minor and a missing executable or version. A
            ' Yes answer keeps fSafe True, leading to uninstall and setup.exe.
            If bUninstall = False Then
                strMsg = "The existing installation needs to be removed before WSia can be installed." & vbNewLine & vbNewLine _
& "Do you wish to remove the previous version now?"

                Dim strHeading As String = "Installation Detected"

                If My.Computer.Info.OSVersion.Substring(0, 1) = "6" Then
                    Dim resButton As VISTA_DIALOG_RESPONSE = Me.ShowTaskDialog(IntPtr.Zero, "WSia", strHeading, strMsg, VISTA_BUTTONS.YES_BUTTON Or VISTA_BUTTONS.NO_BUTTON, VISTA_ICONS.INFORMATION_ICON)
                    If resButton = VISTA_DIALOG_RESPONSE.YES_BUTTON Then
                        fSafe = True
                    Else
                        fSafe = False
                    End If
                Else
                    Dim btn As MsgBoxResult = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, strHeading)
                    If btn = MsgBoxResult.Yes Then
                        fSafe = True
                    Else
                        fSafe = False
                    End If
                End If
            Else

                ' Reached only when major/minor match and the incoming build is higher. Yes
                ' patches the files in place without running setup.exe.
                Dim strHeading As String = "Installation Detected"


                strMsg = "There is an existing version of WSia installed on this computer." & vbNewLine & vbNewLine _
                & "Do you wish to upgrade to this new version?"



                If My.Computer.Info.OSVersion.Substring(0, 1) = "6" Then

                    Dim resButton As VISTA_DIALOG_RESPONSE = Me.ShowTaskDialog(IntPtr.Zero, "WSia", strHeading, strMsg, VISTA_BUTTONS.YES_BUTTON Or VISTA_BUTTONS.NO_BUTTON, VISTA_ICONS.INFORMATION_ICON)
                    If resButton = VISTA_DIALOG_RESPONSE.YES_BUTTON Then
                        fSafe = True
                    Else
                        fSafe = False
                    End If
                Else
                    Dim btn As MsgBoxResult = MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information, strHeading)
                    If btn = MsgBoxResult.Yes Then
                        fSafe = True
                    Else
                        fSafe = False
                    End If
                End If


                If fSafe = True Then

                    Dim szPath2 As String
                    szPath2 = My.Application.Info.DirectoryPath
                    If (Not szPath2.EndsWith(IO.Path.DirectorySeparatorChar)) Then
                        szPath2 = szPath2 & IO.Path.DirectorySeparatorChar
                    End If

                    ' The three temporary files next to this program overwrite the installed
                    ' executable and two libraries in the previous folder. Copies replace existing
                    ' files because overwrite is True.
                    szNew = szPath2 & "new.tmp"
                    Dim szNew2 As String = szPath2 & "new2.tmp"
                    Dim szNew3 As String = szPath2 & "new3.tmp"
                    Dim szOld As String = strPreviousPath & "IxsaLin.dll"
                    Dim szOld2 As String = strPreviousPath & "SybeVik.dll"


                    ' If any copy throws, the success message and the fSafe reset are skipped.
                    ' fSafe stays True from the Yes answer, so the flow falls through to the full
                    ' uninstall and setup path.
                    Try
                        My.Computer.FileSystem.CopyFile(szNew, strPreviousExe, True)
                        My.Application.DoEvents()
                        My.Computer.FileSystem.CopyFile(szNew2, szOld, True)
                        My.Application.DoEvents()
                        My.Computer.FileSystem.CopyFile(szNew3, szOld2, True)
                        My.Application.DoEvents()

                        Dim strMsg1 As String = "Windows Search index analyzer has been successfully upgraded."
                        Dim strHeading1 As String = "Upgrade Complete"


                        If My.Computer.Info.OSVersion.Substring(0, 1) = "6" Then
                            Me.ShowTaskDialog(IntPtr.Zero, "WSia", strHeading1, strMsg1, VISTA_BUTTONS.OK_BUTTON, VISTA_ICONS.INFORMATION_ICON)
                        Else
                            MsgBox(strMsg1, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, strHeading1)
                        End If
                        ' A completed in-place upgrade needs no setup run, so fSafe is cleared
                        ' here.
                        fSafe = False
                    Catch ex As Exception
                    End Try

                End If
            End If


        End If

        ' When nothing else runs, only the file cleanup after this block takes place.
        If fSafe = False Then

        Else

            ' Three ways to remove the old install: msiexec when an uninstall entry exists and the
            ' installer executable is present, otherwise ManualUninstall on 32-bit systems or
            ' cleaner.exe on 64-bit ones.
            If (bPreviousInstall) Then

                'we've selected to upgrade, so remove the existing MSI if present..

                If My.Computer.FileSystem.FileExists(strPreviousInstaller) Then
                    Try

                        Dim Uninstall As Process = New Process
                        Uninstall.StartInfo.FileName = "msiexec.exe"
                        Uninstall.StartInfo.Arguments = "/uninstall {B489E3A6-B50A-445A-9D13-66A8D262E7BA} /quiet"
                        Uninstall.Start()
                        ' 180000 ms is three minutes; the flow continues after that even if
                        ' msiexec is still running.
                        Uninstall.WaitForExit(180000)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                Else


                    'If there is no msi file, run the fail safe cleaner

                    If IsPlatformX64() = False Then
                        Me.ManualUninstall(strPreviousPath, strAppData, HKLMRegKey)
                    Else

                        Dim cleanerx64 As String = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "cleaner.exe"

                        If IO.File.Exists(cleanerx64) Then
                            ' Each path is wrapped in quotes so folders with spaces arrive as
                            ' single arguments. The wait has no timeout.
                            Dim cleaner64 As Process = Process.Start(cleanerx64, """" & strPreviousPath & """ """ & strAppData & """")
                            cleaner64.WaitForExit()
                        End If

                    End If
                End If


            Else
                ' This block prevents a silly UAC prompt on upgrade with the OS registering it as a Microsoft Setup product and assuming files meant to be in Add/Remove programs imply an installer is running..

                If IsPlatformX64() = False Then
                    ' No uninstall entry was found, but leftover files and registry entries are
                    ' still removed before setup.exe runs.
                    Me.ManualUninstall(strPreviousPath, strAppData, HKLMRegKey)
                Else

                    Dim fileCleanerX64 As String = szPath & "cleaner.exe"
                    If IO.File.Exists(fileCleanerX64) Then
                        Dim procCleaner As Process = Process.Start(fileCleanerX64, """" & strPreviousPath & """ """ & strAppData & """")
                        procCleaner.WaitForExit()
                    End If
                End If
            End If

            ' Setup is reset to Nothing on a start failure, so the HasExited test below is skipped
            ' rather than thrown.
            Setup = New Process

            Try
                Setup.StartInfo.FileName = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "setup.exe"
                Setup.Start()
                ' 600000 ms is ten minutes. If setup.exe is still running then, HasExited is False
                ' and no relaunch happens.
                Setup.WaitForExit(600000)
            Catch ex As Exception
                ' Setup did not start, so there is no process to ask about below.
                Setup = Nothing
            End Try
            My.Application.DoEvents()

            If Setup IsNot Nothing AndAlso Setup.HasExited Then

                Dim strLaunch As String = My.Application.Info.DirectoryPath & IO.Path.DirectorySeparatorChar & "launch.tmp"

                If My.Computer.FileSystem.FileExists(strLaunch) Then

                    ' The first line of launch.tmp is a folder path; the executable name is
                    ' appended directly, so that line must end with a separator.
                    Dim strFile64 As String = ""
                    Dim fs As IO.FileStream
                    Dim rd As IO.StreamReader
                    fs = New IO.FileStream(strLaunch, IO.FileMode.Open)
                    rd = New IO.StreamReader(fs)
                    'Read the first line.
                    strFile64 = rd.ReadLine + "WSIA.exe"
                    rd.Close()
                    fs.Close()
                    My.Application.DoEvents()

                    Setup = New Process
                    Setup.StartInfo.FileName = strFile64
                    ' Shell execute starts the program as a separate process that outlives this
                    ' one.
                    Setup.StartInfo.UseShellExecute = True
                    Setup.Start()

                    Try
                        ' The launch file is removed so a later run does not relaunch from a stale
                        ' path.
                        My.Computer.FileSystem.DeleteFile(strLaunch)
                    Catch ex As Exception
                    End Try
                Else

                End If
            End If
        End If

        Dim info As System.IO.DirectoryInfo
        Dim di As System.IO.DirectoryInfo()
        Dim strTempPath As String

        ' Scans every folder beside this program's own folder, including its own, for the marker
        ' file at index 1.
        strTempPath = My.Computer.FileSystem.GetParentPath(szPath)

        info = My.Computer.FileSystem.GetDirectoryInfo(strTempPath)
        di = info.GetDirectories()

        If (Not di Is Nothing) Then
            If (di.Length > 0) Then
                'run through the folders

                Dim i As Integer
                Dim fileName As String
                Dim szPathToDelete As String

                For i = 0 To di.Length - 1

                    fileName = di(i).FullName
                    If Not (fileName.EndsWith(IO.Path.DirectorySeparatorChar)) Then
                        fileName = fileName & IO.Path.DirectorySeparatorChar
                    End If

                    ' Each folder holding the marker is deleted with its contents. If any step
                    ' throws, the marker and the folder are queued for deletion at restart
                    ' instead.
                    If My.Computer.FileSystem.FileExists(fileName & szFiles(1)) Then
                        Try
                            My.Computer.FileSystem.DeleteFile(fileName & szFiles(1))
                            My.Application.DoEvents()
                            My.Computer.FileSystem.DeleteDirectory(fileName, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
                        Catch ex As Exception

                            szPathToDelete = fileName & szFiles(1)

                            MoveFileEx(szPathToDelete, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)

                            MoveFileEx(fileName, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)

                        End Try
                    End If

                Next

            End If
        End If

        Try
            ' One Try covers all seven deletions. DeleteFile throws on a missing file, so the
            ' first failure skips the files after it.
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(2))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(3))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(4))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(6))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(7))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(8))
            My.Computer.FileSystem.DeleteFile(szPath & szFiles(9))
        Catch ex As Exception
        End Try

        ' The incoming build file and the file at index 0 are queued rather than deleted, so files
        ' still open are handled too.
        szNew = szPath & szFiles(5)
        MoveFileEx(szNew, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)

        szNew = szPath & szFiles(0)
        MoveFileEx(szNew, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)

        szNew = Nothing
        ' The folder is queued last, after its files. Deletion of a folder at restart only
        ' succeeds once it is empty.
        MoveFileEx(szPath, szNew, MOVEFILE_DELAY_UNTIL_REBOOT)

        'end logging when we're done..

        If g_fInstallerDebug = True Then
            ' g_fInstallerDebug and g_DebugStream are shared with the rest of the program; the
            ' stream is closed only when the flag is set.
            g_DebugStream.Close()
        End If

        Try
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes the previous install without msiexec: its folder, the parent folder when it has no
    ''' subfolders, leftover installer registry entries, and this user's desktop shortcut and start
    ''' menu folder. szInstallFolder must end with a separator; every failure is ignored.
    ''' </summary>
    Private Sub ManualUninstall(ByVal szInstallFolder As String, ByVal szAppDataPath As String, ByVal HKLMRegKey As RegistryKey)
        Dim SZKey As RegistryKey
        If My.Computer.FileSystem.DirectoryExists(szInstallFolder) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(szInstallFolder, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch ex As Exception
            End Try

            'now remove the install folder's parent, the Tortetro folder, if empty..
            Dim strGSPath As String = szInstallFolder.Substring(0, szInstallFolder.Length - 1)

            ' Dropping the trailing separator and cutting at the last one gives the parent. For
            ' example, X:\Programs\Vendor\Product\ becomes X:\Programs\Vendor.
            strGSPath = strGSPath.Substring(0, strGSPath.LastIndexOf(IO.Path.DirectorySeparatorChar))
            If My.Computer.FileSystem.DirectoryExists(strGSPath) Then
                Dim dirInfo As System.IO.DirectoryInfo
                dirInfo = My.Computer.FileSystem.GetDirectoryInfo(strGSPath)

                Dim dirs() As System.IO.DirectoryInfo
                dirs = dirInfo.GetDirectories

                ' The parent is tried only when it has no subfolders. ThrowIfDirectoryNonEmpty
                ' keeps it if loose files remain, and that exception is swallowed.
                If (dirs Is Nothing) OrElse (dirs.Length = 0) Then
                    Try
                        My.Computer.FileSystem.DeleteDirectory(strGSPath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.ThrowIfDirectoryNonEmpty)
                    Catch ex As Exception
                    End Try
                End If

            End If


        End If

        ' Opened writable from the key passed in by Load. OpenSubKey returns Nothing for missing
        ' keys, and each block checks for that before deleting.
        SZKey = HKLMRegKey.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", True)

        'attempt to clean up non-removable registry entries. We don't use a guid proper so the MSI cleanup doesn't remove all the entries.

        If SZKey IsNot Nothing Then
            Try
                DeleteRegistrySubkey(SZKey, "{B489E3A6-B50A-445A-9D13-66A8D262E7BA}")
            Catch ex As Exception
            End Try
            SZKey.Close()
        End If

        ' Each named entry is removed with its whole subtree through DeleteRegistrySubkey, since a
        ' plain DeleteSubKey cannot remove a key that has children.
        SZKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Products", True)
        If SZKey IsNot Nothing Then
            Try
                DeleteRegistrySubkey(SZKey, "6A3E984BA05BA544D931668A2D267EAB")
            Catch ex As Exception
            End Try
            SZKey.Close()
        End If

        SZKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\UpgradeCodes", True)
        If SZKey IsNot Nothing Then
            Try
                DeleteRegistrySubkey(SZKey, "33C018A16D5B60748BB7AA05C7453051")
            Catch ex As Exception
            End Try
            SZKey.Close()
        End If

        SZKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Assemblies", True)
        If SZKey IsNot Nothing Then
            Try
                ' False stops DeleteSubKey from throwing when a key is missing. All seven calls
                ' share one Try, so an exception on one skips the rest.
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|IxsaLin.dll", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|SybeVik.dll", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Installer.exe", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.ADODB.dll", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.ADOX.dll", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|Interop.IWshRuntimeLibrary.dll", False)
                SZKey.DeleteSubKey("C:|Program Files|Tortetro|Windows Search index analyzer|wsia.exe", False)
            Catch ex As Exception
            End Try
            SZKey.Close()
        End If


        SZKey = HKLMRegKey.OpenSubKey("Software\Classes\Installer\Features", True)
        If SZKey IsNot Nothing Then
            Try
                DeleteRegistrySubkey(SZKey, "6A3E984BA05BA544D931668A2D267EAB")
            Catch ex As Exception
            End Try
            SZKey.Close()
        End If


        'remove desktop shortcut and start menu items

        Dim strDesktopPath As String
        ' Desktop and Programs are the current user's folders; entries made for all users are not
        ' touched here.
        strDesktopPath = My.Computer.FileSystem.SpecialDirectories.Desktop
        If Not (strDesktopPath.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            strDesktopPath = strDesktopPath & IO.Path.DirectorySeparatorChar
        End If
        strDesktopPath = strDesktopPath & "WSia.lnk"
        If My.Computer.FileSystem.FileExists(strDesktopPath) Then
            Try
                My.Computer.FileSystem.DeleteFile(strDesktopPath)
            Catch ex As Exception
            End Try
        End If

        strDesktopPath = My.Computer.FileSystem.SpecialDirectories.Programs
        If Not (strDesktopPath.EndsWith(IO.Path.DirectorySeparatorChar)) Then
            strDesktopPath = strDesktopPath & IO.Path.DirectorySeparatorChar
        End If
        strDesktopPath = strDesktopPath & "WSia"

        If My.Computer.FileSystem.DirectoryExists(strDesktopPath) Then
            Try
                My.Computer.FileSystem.DeleteDirectory(strDesktopPath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch ex As Exception
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Depth-first removal: children are removed before the key itself, because
    ''' RegistryKey.DeleteSubKey fails on a key that still has subkeys. A missing key returns
    ''' without doing anything.
    ''' </summary>
    Private Sub DeleteRegistrySubkey(ByRef openKey As Microsoft.Win32.RegistryKey, ByVal subKeyName As String)

        Dim removingKey As Microsoft.Win32.RegistryKey = openKey.OpenSubKey(subKeyName, True)
        If removingKey Is Nothing Then
            Return
        End If
        If removingKey.SubKeyCount > 0 Then
            ' Recursively remove subkeys.
            Dim subKeyNames() As String = removingKey.GetSubKeyNames()
            For subKeyIndex As Integer = 0 To subKeyNames.Length - 1
                DeleteRegistrySubkey(removingKey, subKeyNames(subKeyIndex))

            Next ' Close and delete the current key.

        End If
        ' The handle opened on this key is closed before the parent deletes it. False means no
        ' exception if the key has already gone.
        removingKey.Close()
        openKey.DeleteSubKey(subKeyName, False)

    End Sub
    ''' <summary>
    ''' ReflectionOnlyLoadFrom reads assembly metadata without running any code. Any failure, such
    ''' as a native or missing file, returns Nothing, and asm is left as it was.
    ''' </summary>
    Private Function GetFileVersion(ByVal strFile As String, ByRef asm As System.Reflection.Assembly) As Version
        Try
            asm = System.Reflection.Assembly.ReflectionOnlyLoadFrom(strFile)
            Return asm.GetName.Version
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Shows a Windows task dialog and converts the result to VISTA_DIALOG_RESPONSE. BUTTON_ERROR
    ''' is returned when the OS version string does not start with "6", the call fails, or the ID is
    ''' unknown.
    ''' </summary>
    Friend Function ShowTaskDialog(ByVal hWndParent As IntPtr, ByVal szTitle As String, ByVal szHeading As String, ByVal szText As String, ByVal iButtons As VISTA_BUTTONS, ByVal iIcon As VISTA_ICONS) As VISTA_DIALOG_RESPONSE
        If My.Computer.Info.OSVersion.Substring(0, 1) <> "6" Then Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        Dim iButton As Int32
        Dim iResult As Int32
        Dim dwIcon As UInt32

        ' dwIcon starts at 0, so OWN_ICON and any other unlisted value leave the dialog without an
        ' icon.
        If iIcon = VISTA_ICONS.NO_ICON Then dwIcon = 0
        If iIcon = VISTA_ICONS.ERROR_ICON Then dwIcon = TD_ERROR_ICON
        If iIcon = VISTA_ICONS.INFORMATION_ICON Then dwIcon = TD_INFORMATION_ICON
        If iIcon = VISTA_ICONS.SHIELD_ICON Then dwIcon = TD_SHIELD_ICON
        If iIcon = VISTA_ICONS.WARNING_ICON Then dwIcon = TD_WARNING_ICON

        ' Each VISTA_BUTTONS bit is tested and the matching TDCBF flag is set. For example,
        ' YES_BUTTON Or NO_BUTTON (6) gives TDCBF_NO_BUTTON Or TDCBF_YES_BUTTON, which is also 6.
        Dim iCommonButtons As Int32 = 0

        ' Convert from simple enumeration type to the actual button flags
        '
        If (iButtons And VISTA_BUTTONS.CANCEL_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_CANCEL_BUTTON
        If (iButtons And VISTA_BUTTONS.CLOSE_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_CLOSE_BUTTON
        If (iButtons And VISTA_BUTTONS.NO_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_NO_BUTTON
        If (iButtons And VISTA_BUTTONS.OK_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_OK_BUTTON
        If (iButtons And VISTA_BUTTONS.RETRY_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_RETRY_BUTTON
        If (iButtons And VISTA_BUTTONS.YES_BUTTON) > 0 Then iCommonButtons = iCommonButtons Or TDCBF_YES_BUTTON

        ' hInstance is zero here, which lets dwIcon name a predefined icon. iButton receives the
        ' native ID of the button that closed the dialog.
        iResult = TaskDialog(hWndParent, 0, szTitle, szHeading, szText, iCommonButtons, dwIcon, iButton)

        ' Zero is S_OK; any other HRESULT means the dialog failed, and iButton is not examined.
        If iResult = 0 Then
            If iButton = IDOK Then Return VISTA_DIALOG_RESPONSE.OK_BUTTON
            If iButton = IDCANCEL Then Return VISTA_DIALOG_RESPONSE.CANCEL_BUTTON
            If iButton = IDCLOSE Then Return VISTA_DIALOG_RESPONSE.CLOSE_BUTTON
            If iButton = IDYES Then Return VISTA_DIALOG_RESPONSE.YES_BUTTON
            If iButton = IDNO Then Return VISTA_DIALOG_RESPONSE.NO_BUTTON
            If iButton = IDRETRY Then Return VISTA_DIALOG_RESPONSE.RETRY_BUTTON

            ' Reached when the dialog succeeds but reports an ID with no entry in the table above.
            Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        Else
            Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        End If

    End Function
End Class
