' Shows Windows task dialogs for the installer through comctl32's TaskDialog function. Callers
' pass VISTA_BUTTONS flags and a VISTA_ICONS value to ShowTaskDialog. It checks the OS version,
' turns those values into native button flags and icon identifiers, calls TaskDialog, and maps the
' returned button ID back to a VISTA_DIALOG_RESPONSE. The module also declares the structures,
' delegate and TaskDialogIndirect entry point for the configuration-based call, plus a registry
' path and a shared app-data field.
Imports System.Runtime.InteropServices

Module modgen

    ''' <summary>
    ''' Friend field, so any code in the assembly can set or read it; nothing in this module touches
    ''' it.
    ''' </summary>
    Friend g_szAppData As String
    'Global Data
    Friend Const USER_REG = "Software\Tortetro\WSIA"

    ''' <summary>
    ''' Each value is a single bit, so buttons combine with Or. The values match the TDCBF
    ''' constants, which lets ShowTaskDialog test them directly.
    ''' </summary>
    Friend Enum VISTA_BUTTONS
        'VISTA TaskDialogs
        OK_BUTTON = 1
        YES_BUTTON = 2
        NO_BUTTON = 4
        CANCEL_BUTTON = 8
        RETRY_BUTTON = 16
        CLOSE_BUTTON = 32
    End Enum

    ''' <summary>
    ''' These are plain ordinals from 0 to 6 and are not the native button IDs. ShowTaskDialog maps
    ''' each ID explicitly, and BUTTON_ERROR covers a wrong OS, a failed call or an unknown ID.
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
    ''' This is an ordinal selector, not a native value; ShowTaskDialog turns it into a TD_*
    ''' identifier.
    ''' </summary>
    Friend Enum VISTA_ICONS
        NO_ICON
        OWN_ICON
        WARNING_ICON
        ERROR_ICON
        INFORMATION_ICON
        SHIELD_ICON
    End Enum

    ''' <summary>
    ''' Sequential Unicode layout marshals the fields in declaration order, with strings as
    ''' wide-character pointers, to match the native TASKDIALOGCONFIG. Reordering the fields would
    ''' misplace every later member, and cbSize must hold the marshalled size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure _TASKDIALOGCONFIG
        Dim cbSize As UInteger
        Dim hwndParent As IntPtr
        Dim hInstance As IntPtr
        Dim dwFlags As Integer
        Dim dwCommonButtons As Integer
        Dim pszWindowTitle As String
        Dim hMainIcon As UInteger
        Dim pszMainInstruction As String
        Dim pszContent As String
        Dim cButtons As UInteger
        Dim pButtons As IntPtr
        Dim nDefaultButton As Integer
        Dim cRadioButtons As UInteger
        Dim pRadioButtons As IntPtr 'pointer to an array of TASKDIALOG_BUTTONS
        Dim nDefaultRadioButton As Integer
        Dim pszVerificationText As String
        Dim pszExpandedInformation As String
        Dim pszExpandedControlText As String
        Dim pszCollapsedControlText As String
        Dim hFooterIcon As IntPtr
        Dim pszFooter As String
        'Function pointer prototype:
        ' HRESULT (CALLBACK *PFTASKDIALOGCALLBACK) (HWND hwnd,
        ' UINT uNotification, WPARAM wParam, LPARAM lParam,
        ' LONG_PTR dwRefData);
        Dim pfCallback As TaskDialogCallback
        Dim lpCallbackData As Long
        Dim cxWidth As UInteger
    End Structure

    ''' <summary>
    ''' pszButtonText is an IntPtr, so the caller must allocate the unmanaged string and keep it
    ''' alive until the dialog returns. nButtonID is the value reported back in pnButton.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure TASKDIALOG_BUTTON
        Dim nButtonID As Integer
        Dim pszButtonText As IntPtr
    End Structure

    Private Const TDCBF_OK_BUTTON As Integer = &H1&
    Private Const TDCBF_YES_BUTTON As Integer = &H2&
    Private Const TDCBF_NO_BUTTON As Integer = &H4&
    Private Const TDCBF_CANCEL_BUTTON As Integer = &H8&
    Private Const TDCBF_RETRY_BUTTON As Integer = &H10&
    Private Const TDCBF_CLOSE_BUTTON As Integer = &H20&

    ''' <summary>
    ''' These are the IDs TaskDialog writes to pnButton, and they differ from the TDCBF flags. For
    ''' example, Yes is requested with flag 2 but reported as 6.
    ''' </summary>
    Private Const IDOK As Integer = 1
    Private Const IDCANCEL As Integer = 2
    Private Const IDRETRY As Integer = 4
    Private Const IDYES As Integer = 6
    Private Const IDNO As Integer = 7
    Private Const IDCLOSE As Integer = 8

    ''' <summary>
    ''' These flags go in the config structure's dwFlags; the simple TaskDialog call takes none of
    ''' them.
    ''' </summary>
    Private Const TDF_ENABLE_HYPERLINKS As Integer = &H1&
    Private Const TDF_USE_HICON_MAIN As Integer = &H2&
    Private Const TDF_USE_HICON_FOOTER As Integer = &H4&
    Private Const TDF_ALLOW_DIALOG_CANCELLATION As Integer = &H8&
    Private Const TDF_USE_COMMAND_LINKS As Integer = &H10&
    Private Const TDF_USE_COMMAND_LINKS_NO_ICON As Integer = &H20&
    Private Const TDF_EXPAND_FOOTER_AREA As Integer = &H40&
    Private Const TDF_EXPANDED_BY_DEFAULT As Integer = &H80&
    Private Const TDF_VERIFICATION_FLAG_CHECKED As Integer = &H100&
    Private Const TDF_SHOW_PROGRESS_BAR As Integer = &H200&
    Private Const TDF_SHOW_MARQUEE_PROGRESS_BAR As Integer = &H400&
    Private Const TDF_CALLBACK_TIMER As Integer = &H800&
    Private Const TDF_POSITION_RELATIVE_TO_WINDOW As Integer = &H1000&
    Private Const TDF_RTL_LAYOUT As Integer = &H2000&
    Private Const TDF_NO_DEFAULT_RADIO_BUTTON As Integer = &H4000&
    Private Const TDF_CAN_BE_MINIMIZED As Integer = &H8000&

    ''' <summary>
    ''' These are integer resource identifiers passed in place of an icon pointer. With hInstance 0,
    ''' the native side draws the matching system icon.
    ''' </summary>
    Friend Const TD_WARNING_ICON As UInteger = &HFFFF
    Friend Const TD_ERROR_ICON As UInteger = &HFFFE
    Friend Const TD_INFORMATION_ICON As UInteger = &HFFFD
    Friend Const TD_SHIELD_ICON As UInteger = &HFFFC

    ''' <summary>
    ''' These are uNotification codes that a TaskDialogCallback receives.
    ''' </summary>
    Private Const TDN_CREATED As Integer = 0
    Private Const TDN_NAVIGATED As Integer = 1
    Private Const TDN_BUTTON_CLICKED As Integer = 2
    Private Const TDN_HYPERLINK_CLICKED As Integer = 3
    Private Const TDN_TIMER As Integer = 4
    Private Const TDN_DESTROYED As Integer = 5
    Private Const TDN_RADIO_BUTTON_CLICKED As Integer = 6
    Private Const TDN_DIALOG_CONSTRUCTED As Integer = 7
    Private Const TDN_VERIFICATION_CLICKED As Integer = 8
    Private Const TDN_HELP As Integer = 9
    Private Const TDN_EXPANDO_BUTTON_CLICKED As Integer = 10

    ''' <summary>
    ''' Passing hInstance 0 means the strings are used as literal text, and pszIcon must be 0 or a
    ''' TD_* identifier. The return value is an HRESULT.
    ''' </summary>
    Private Declare Unicode Function TaskDialog Lib "comctl32.dll" ( _
            ByVal hWndParent As IntPtr, _
            ByVal hInstance As Integer, _
            ByVal pszWindowTitle As String, _
                ByVal pszMainInstruction As String, _
                ByVal pszContent As String, _
                ByVal dwCommonButtons As Integer, _
                ByVal pszIcon As UInteger, _
                ByRef pnButton As Integer) As Integer
    ''' <summary>
    ''' The structure is passed ByRef, so it is marshalled as a pointer. A delegate stored in
    ''' pfCallback must stay referenced until the call returns.
    ''' </summary>
    Private Declare Unicode Function TaskDialogIndirect Lib "comctl32.dll" ( _
                ByRef pTaskConfig As _TASKDIALOGCONFIG, _
                ByRef pnButton As Integer, _
                ByRef pnRadioButton As Integer, _
                ByRef fVerifyChecked As Boolean) As Integer
    'Delegate to handle events notified by the dialog
    Public Delegate Function TaskDialogCallback( _
        ByVal hWnd As IntPtr, _
        ByVal uNotification As UInteger, _
        ByVal wParam As Integer, _
        ByVal lparam As Integer, _
        ByVal dwRefData As IntPtr) As IntPtr

    ''' <summary>
    ''' Worked case: iButtons = YES_BUTTON Or NO_BUTTON with WARNING_ICON gives iCommonButtons = 6
    ''' and pszIcon = &amp;HFFFF. If the user clicks No, TaskDialog reports ID 7 and the function
    ''' returns NO_BUTTON.
    ''' </summary>
    Friend Function ShowTaskDialog(ByVal hWndParent As IntPtr, _
        ByVal szTitle As String, _
        ByVal szHeading As String, _
        ByVal szText As String, _
        ByVal iButtons As VISTA_BUTTONS, _
        ByVal iIcon As VISTA_ICONS) As VISTA_DIALOG_RESPONSE
        ' Only an OSVersion string starting with "6" continues; any other string shows a message
        ' box and returns BUTTON_ERROR without calling TaskDialog.
        If My.Computer.Info.OSVersion.Substring(0, 1) <> "6" Then
            MsgBox("NOT VISTA")
            Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR 'No Vista OS
        End If
        ' iButtonPressed receives the pressed button's ID through the ByRef argument.
        Dim Result As Integer, iCommonButtons As Integer, iButtonPressed As Integer
        ' Starts at 0, which asks for no icon; each matched VISTA_ICONS branch below replaces it
        ' with a TD_* identifier.
        Dim pszIcon As UInteger
        If iIcon = VISTA_ICONS.NO_ICON Then
            pszIcon = 0UI
        ElseIf iIcon = VISTA_ICONS.ERROR_ICON Then
            pszIcon = TD_ERROR_ICON
        ElseIf iIcon = VISTA_ICONS.INFORMATION_ICON Then
            pszIcon = TD_INFORMATION_ICON
        ElseIf iIcon = VISTA_ICONS.SHIELD_ICON Then
            pszIcon = TD_SHIELD_ICON
        ElseIf iIcon = VISTA_ICONS.WARNING_ICON Then
            pszIcon = TD_WARNING_ICON
        ElseIf iIcon = VISTA_ICONS.OWN_ICON Then
            'pointer to icon to be used
        End If

        ' The VISTA_BUTTONS values equal the TDCBF flags, so each test copies one bit and drops
        ' any other bits. For example, YES_BUTTON Or NO_BUTTON = 6 gives iCommonButtons = 6.
        iCommonButtons = 0
        If ((iButtons And TDCBF_CANCEL_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_CANCEL_BUTTON
        End If
        If ((iButtons And TDCBF_CLOSE_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_CLOSE_BUTTON
        End If

        If ((iButtons And TDCBF_NO_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_NO_BUTTON
        End If

        If ((iButtons And TDCBF_OK_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_OK_BUTTON
        End If

        If ((iButtons And TDCBF_RETRY_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_RETRY_BUTTON
        End If

        If ((iButtons And TDCBF_YES_BUTTON) > 0) Then
            iCommonButtons = iCommonButtons Or TDCBF_YES_BUTTON
        End If

        'parameters to be suited to your convenience
        Result = TaskDialog(hWndParent, 0, szTitle, szHeading, szText, iCommonButtons, pszIcon, iButtonPressed)
        ' A Result of 0 is S_OK, and only then is iButtonPressed meaningful. Any other HRESULT, or a
        ' button ID not listed below, returns BUTTON_ERROR.
        If Result = 0 Then 'Result of S_OK and iButtonPressed = 1 The user pressed enter, ALT+F4, Esc, or the close button on the window.
            ' Each native ID maps to its own response value, so IDRETRY (4) becomes RETRY_BUTTON
            ' even though 4 is also the NO flag value.
            If iButtonPressed = IDOK Then
                Return VISTA_DIALOG_RESPONSE.OK_BUTTON
            ElseIf iButtonPressed = IDCANCEL Then
                Return VISTA_DIALOG_RESPONSE.CANCEL_BUTTON
            ElseIf iButtonPressed = IDCLOSE Then
                Return VISTA_DIALOG_RESPONSE.CLOSE_BUTTON
            ElseIf iButtonPressed = IDYES Then
                Return VISTA_DIALOG_RESPONSE.YES_BUTTON
            ElseIf iButtonPressed = IDNO Then
                Return VISTA_DIALOG_RESPONSE.NO_BUTTON
            ElseIf iButtonPressed = IDRETRY Then
                Return VISTA_DIALOG_RESPONSE.RETRY_BUTTON
            Else
                Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
            End If
        Else
            ' A nonzero HRESULT, such as one for an invalid argument, lands here regardless of
            ' iButtonPressed.
            Return VISTA_DIALOG_RESPONSE.BUTTON_ERROR
        End If
    End Function

End Module
