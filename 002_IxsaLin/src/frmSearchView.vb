' Searches a byte array or an open file stream for any of a user-built list of byte patterns.
' Patterns are entered as spaced hex bytes, as text (one byte per character, or two-byte Unicode,
' optionally case-insensitive) or as hex values stored little-endian, and hex bytes and values can
' also be searched byte-reversed. Each of the three Start buttons resets shared state (m_Cancel,
' m_Searching, m_iPos, m_MaxResults, searchtabtype) and runs DoHashSearch on a new
' BackgroundWorker. DoHashSearch files every pattern under the running XOR of its bytes, then
' walks the data once, extending partial matches byte by byte. Hits reach lvwResults through
' Invoke and the ReturnValue event, progress goes to the bar and position label, and
' RunWorkerCompleted restores the controls. Go To stores the chosen hit for SearchResultOffset and
' closes the form.
Option Explicit On
Public Class frmSearchView
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Picks the source DoHashSearch wraps: SEARCH_BYTES reads SearchData through
    ''' StreamCacheByteArray, and SEARCH_FILESTREAM reads SearchDataFileStream through
    ''' StreamCacheFileStream.
    ''' </summary>
    Public Enum SEARCH_TYPES
        SEARCH_BYTES = 0
        SEARCH_FILESTREAM = 1
    End Enum
    ''' <summary>
    ''' Raised on the worker thread for each hit, just after m_OffsetLive is set to the hit's start
    ''' offset, so handlers run off the UI thread.
    ''' </summary>
    Public Event ReturnValue()
    ''' <summary>
    ''' Raised on the worker thread at the start of every DoHashSearch call, before the selected
    ''' list is checked for being empty.
    ''' </summary>
    Public Event ClearResults()

#Region "Unique Declarations"
    Private Delegate Sub StdSubNoParams()
    ''' <summary>
    ''' Matches ReportResult; DoHashSearch calls it through Invoke so that each result row is added
    ''' on the UI thread.
    ''' </summary>
    Private Delegate Sub resultreporter(ByVal szbytes As String, ByVal offset As String)
    ''' <summary>
    ''' Assigned by every Start click before the worker starts, because DoHashSearch invokes it for
    ''' each hit.
    ''' </summary>
    Private resultreport As resultreporter
    ''' <summary>
    ''' Parameterless delegate used to marshal the progress-bar, label and Invalidate calls from the
    ''' worker to the UI thread.
    ''' </summary>
    Private Delegate Sub ZArgDel()
    ''' <summary>
    ''' Replaced and started by each Start click with a non-zero limit, and stopped in
    ''' worker_RunWorkerCompleted.
    ''' </summary>
    Private t As New System.Diagnostics.Stopwatch

#End Region

    Private m_szGoTo As String = "Go To Result"
    Private m_szStartSearch As String = "Start Search"
    ''' <summary>
    ''' The search buttons' captions double as state: each click handler compares its button's Text
    ''' with m_szStartSearch to choose between starting and stopping.
    ''' </summary>
    Private m_szStopSearch As String = "Stop Search"
    Private m_szAdd As String = "Add"
    Private m_szRemove As String = "Remove"
    ''' <summary>
    ''' Source bytes for SEARCH_BYTES searches, supplied by the caller through SearchData.
    ''' </summary>
    Private m_Data() As Byte
    Private m_Filestream As System.IO.FileStream
    ''' <summary>
    ''' Set by a Stop click; the worker polls it only every 50000 bytes, so a stop can take up to
    ''' that many more bytes to land.
    ''' </summary>
    Private m_Cancel As Boolean = False
    ''' <summary>
    ''' True while a search runs; most handlers return at once when it is set, and the ToggleButtons
    ''' methods use it to lock every group.
    ''' </summary>
    Private m_Searching As Boolean = False
    ''' <summary>
    ''' Offset of the byte being scanned; written by the worker, read by UpdateLabel on the UI
    ''' thread, and the base from which hit offsets are derived.
    ''' </summary>
    Private m_iPos As Integer
    ''' <summary>
    ''' Patterns for the current search, rebuilt by DoHashSearch from whichever list searchtabtype
    ''' selects.
    ''' </summary>
    Private m_SearchItems() As SEARCH_ARRAY
    ''' <summary>
    ''' Hit limit read from the results box of the group that started; DoHashSearch stops as soon as
    ''' resultcount reaches it.
    ''' </summary>
    Private m_MaxResults As Integer
    ''' <summary>
    ''' Prefix on every hex offset shown; btnGoTo_Click drops these two characters before converting
    ''' back.
    ''' </summary>
    Dim m_0x As String = "0x"
    ''' <summary>
    ''' Stays -1 unless Go To picks a result before the form closes.
    ''' </summary>
    Dim m_Offset As Integer = -1
    ''' <summary>
    ''' Start offset of the most recent hit, set just before each ReturnValue.
    ''' </summary>
    Dim m_OffsetLive As Integer = -1
    Private searchlist As ArrayList
    ''' <summary>
    ''' 0 selects the hex list, 1 strings and 2 values; set by the Start click just before the
    ''' worker starts, and read by DoHashSearch to choose the list and its options.
    ''' </summary>
    Private searchtabtype As Integer = -1
    ''' <summary>
    ''' A new worker is created for each search; WithEvents lets the Handles clauses attach to each
    ''' new instance.
    ''' </summary>
    Private WithEvents worker As System.ComponentModel.BackgroundWorker


    ''' <summary>
    ''' Read in Load to add the result columns and in DoHashSearch to choose the source, so it must
    ''' be set before the form is shown.
    ''' </summary>
    Public Property SearchType() As SEARCH_TYPES
        Get
            Return m_SearchType
        End Get
        Set(ByVal value As SEARCH_TYPES)
            m_SearchType = value
        End Set
    End Property
    ''' <summary>
    ''' Must hold the data before a SEARCH_BYTES search starts; DoHashSearch wraps this array
    ''' directly.
    ''' </summary>
    Public Property SearchData() As Byte()
        Get
            Return m_Data
        End Get
        Set(ByVal value() As Byte)
            m_Data = value
        End Set
    End Property
    ''' <summary>
    ''' Must hold an open stream before a SEARCH_FILESTREAM search starts.
    ''' </summary>
    Public Property SearchDataFileStream() As System.IO.FileStream
        Get
            Return m_Filestream
        End Get
        Set(ByVal value As System.IO.FileStream)
            m_Filestream = value
        End Set
    End Property
    ''' <summary>
    ''' -1 unless the user closed the form through Go To or a double-click on a result.
    ''' </summary>
    Public ReadOnly Property SearchResultOffset() As Integer
        Get
            Return m_Offset
        End Get
    End Property
    ''' <summary>
    ''' Updated on the worker thread for each hit, so a ReturnValue handler sees the offset of the
    ''' hit that raised it.
    ''' </summary>
    Public ReadOnly Property SearchResultOffsetLive() As Integer
        Get
            Return m_OffsetLive
        End Get
    End Property
    Private m_Loading As Boolean = False
    Private m_SearchType As SEARCH_TYPES = SEARCH_TYPES.SEARCH_BYTES


    ''' <summary>
    ''' Load sets m_Loading, so focus moves to the hex box only on the first activation; any
    ''' exception from Select is ignored.
    ''' </summary>
    Private Sub frmSearchView_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If m_Loading = True Then
            Try
                txtHexBytes.Select()
            Catch ex As Exception
            End Try
            m_Loading = False
        End If

    End Sub

    Private Sub frmSearchView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_Loading = True

        Me.Text = "Data Search"
        btnClose.Text = "Close"
        btnGoTo.Text = m_szGoTo
        btnSearchHex.Text = m_szStartSearch
        btnAddHex.Text = m_szAdd
        btnRemoveHex.Text = m_szRemove
        Label1.Text = "Hex Search Bytes"
        Label2.Text = "Search Items"
        btnAddHex.Enabled = False
        btnRemoveHex.Enabled = False
        btnSearchHex.Enabled = False


        ' The string and value groups take their enabled state from their toggle methods; the hex
        ' group's Add, Remove and Search were disabled just above.
        ToggleButtonsString()
        ToggleButtonsValue()

        ' Both source types use the same two columns; btnGoTo_Click reads the offset back from the
        ' second one, SubItems(1).
        If m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES Or m_SearchType = SEARCH_TYPES.SEARCH_FILESTREAM Then
            lvwResults.Columns.Add("Found", 200, HorizontalAlignment.Left)
            lvwResults.Columns.Add("Offset", 200, HorizontalAlignment.Left)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the hex box to hex digits. Backspace (8), 0-9 (48-57) and A-F (65-70) pass. a-f
    ''' (97-102) are upper-cased by subtracting 32, so 'b' (98) becomes 'B' (66). Every other key
    ''' has its KeyChar overwritten.
    ''' </summary>
    Private Sub txtHexBytes_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtHexBytes.KeyPress

        If m_Searching = True Then Exit Sub


        If Not Asc(e.KeyChar) = 8 Then
            If Asc(e.KeyChar) < 48 Then
                e.KeyChar = ""
            ElseIf Asc(e.KeyChar) > 57 Then
                If Asc(e.KeyChar) < 65 Then
                    e.KeyChar = ""
                ElseIf Asc(e.KeyChar) > 70 Then
                    If Asc(e.KeyChar) > 96 And Asc(e.KeyChar) < 103 Then
                        e.KeyChar = Chr(Asc(e.KeyChar) - 32)
                    Else
                        e.KeyChar = ""
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends a space when the length is one short of a multiple of three, that is after 2, 5 or 8
    ''' characters ("AB" becomes "AB "), and moves the caret to the end; ToggleButtonsHex then
    ''' re-evaluates Add from the new text.
    ''' </summary>
    Private Sub txtHexBytes_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtHexBytes.KeyUp
        Dim Length As Integer


        Length = txtHexBytes.Text.Length
        If (Length + 1) Mod 3 = 0 Then
            ' add a space to make nice pretty pairs of characters - makes a string of hex bytes easier to read on screen
            txtHexBytes.Text = txtHexBytes.Text & " "
            txtHexBytes.SelectionStart = txtHexBytes.Text.Length
        End If
        ToggleButtonsHex()
    End Sub

    ''' <summary>
    ''' Every change to Text, including those made by KeyUp and by ValidateHex itself, goes back
    ''' through ValidateHex.
    ''' </summary>
    Private Sub txtHexBytes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHexBytes.TextChanged
        ValidateHex()
    End Sub

    Private Sub txtHexBytes_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtHexBytes.Validating
        If m_Searching = True Then Exit Sub

        ValidateHex()
    End Sub

    ''' <summary>
    ''' Rebuilds the box from its digits. If IsHex rejects the space-stripped text, the box is
    ''' emptied; otherwise the digits are regrouped in pairs separated by single spaces, and the
    ''' caret is put back at the end so typing continues there.
    ''' </summary>
    Private Sub ValidateHex()
        If txtHexBytes.Text.Length = 0 Then Exit Sub
        Dim t As String
        Dim Result As String = ""
        Dim ReturnVal As Boolean
        t = StripSpaces(txtHexBytes.Text)

        ReturnVal = IsHex(t)

        If ReturnVal = False Then
            txtHexBytes.Text = ""
            Exit Sub
        End If

        ' Odd positions start a new pair, preceded by a space except at the first digit; even
        ' positions complete it. Digits "ABCDE" give "A", "AB", "AB C", "AB CD", "AB CD E".
        For x As Integer = 1 To t.Length
            If x Mod 2 <> 0 Then
                If x > 1 Then
                    Result = Result & " " & t.Substring(x - 1, 1)
                Else
                    Result = t.Substring(x - 1, 1)
                End If

            Else
                Result = Result & t.Substring(x - 1, 1)
            End If
        Next
        txtHexBytes.Text = Result
        txtHexBytes.SelectionStart = txtHexBytes.Text.Length
    End Sub
    ''' <summary>
    ''' While a search runs, locks all three groups, the results boxes and Go To/Close, hides the
    ''' max-results labels and returns. Otherwise sets only the hex group and Go To from the current
    ''' text, list and selection.
    ''' </summary>
    Private Sub ToggleButtonsHex()
        Dim l As Integer, szTmp As String

        If m_Searching = True Then
            btnAddHex.Enabled = False
            btnRemoveHex.Enabled = False
            btnGoTo.Enabled = False
            btnClose.Enabled = False
            txtHexBytes.ReadOnly = True
            chkReverseHex.Enabled = False
            chkCaseInsensitiveString.Enabled = False
            txtResultsHex.ReadOnly = True
            btnSearchString.Enabled = False
            btnAddString.Enabled = False
            btnRemoveString.Enabled = False
            btnSearchValue.Enabled = False
            btnAddValue.Enabled = False
            btnRemoveValue.Enabled = False
            txtResultsHex.Enabled = False
            txtResultsString.Enabled = False
            txtResultsValue.Enabled = False
            chkReverseHex.Enabled = False
            chkUnicode.Enabled = False
            chkCaseInsensitiveString.Enabled = False
            chkReverseValue.Enabled = False
            txtString.ReadOnly = True
            txtValue.ReadOnly = True
            lblMaxResultsHex.Visible = False
            lblMaxResultsString.Visible = False
            lblMaxResultsValue.Visible = False
            Return
        End If


        ' Go To needs a selected result; an empty results list always disables it.
        If lvwResults.Items.Count > 0 Then
            If lvwResults.SelectedItems.Count > 0 Then
                btnGoTo.Enabled = True
            Else
                btnGoTo.Enabled = False
            End If

        Else
            btnGoTo.Enabled = False
        End If
        btnClose.Enabled = True
        ' enable/disable buttons
        txtHexBytes.ReadOnly = False
        chkReverseHex.Enabled = True
        chkCaseInsensitiveString.Enabled = True
        txtResultsHex.ReadOnly = False
        szTmp = StripSpaces(txtHexBytes.Text)
        ' disable add if hexbytes contains no legal hex characters
        l = szTmp.Length
        ' Add requires a whole number of bytes: "AB C" strips to 3 digits and disables Add, while
        ' "AB CD" gives 4 and enables it.
        If (l > 0 And l Mod 2 = 0) Then
            btnAddHex.Enabled = True
        Else
            btnAddHex.Enabled = False
        End If
        ' disable search and remove if add searches list empty
        If lstSearchesHex.Items.Count > 0 Then
            btnSearchHex.Enabled = True
            ' disable remove button if nothing selected
            If lstSearchesHex.SelectedIndex <> -1 Then
                btnRemoveHex.Enabled = True
            Else
                btnRemoveHex.Enabled = False
            End If
        Else
            btnSearchHex.Enabled = False
            btnRemoveHex.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Locks everything during a search, as ToggleButtonsHex does. Otherwise enables string Add
    ''' when the text has any non-space character, and Search only when the list is non-empty.
    ''' </summary>
    Private Sub ToggleButtonsString()

        If m_Searching = True Then
            btnAddString.Enabled = False
            btnRemoveString.Enabled = False
            btnGoTo.Enabled = False
            btnClose.Enabled = False
            txtString.ReadOnly = True
            chkCaseInsensitiveString.Enabled = False
            txtString.ReadOnly = True
            btnSearchHex.Enabled = False
            btnAddHex.Enabled = False
            btnRemoveHex.Enabled = False
            btnSearchValue.Enabled = False
            btnAddValue.Enabled = False
            btnRemoveValue.Enabled = False
            txtResultsHex.Enabled = False
            txtResultsString.Enabled = False
            txtResultsValue.Enabled = False
            chkReverseHex.Enabled = False
            chkUnicode.Enabled = False
            chkCaseInsensitiveString.Enabled = False
            chkReverseValue.Enabled = False
            txtValue.ReadOnly = True
            txtHexBytes.ReadOnly = True
            lblMaxResultsHex.Visible = False
            lblMaxResultsString.Visible = False
            lblMaxResultsValue.Visible = False
            Return
        End If


        If lvwResults.Items.Count > 0 Then
            If lvwResults.SelectedItems.Count > 0 Then
                btnGoTo.Enabled = True
            Else
                btnGoTo.Enabled = False
            End If
        Else
            btnGoTo.Enabled = False
        End If
        ' enable/disable buttons
        btnClose.Enabled = True
        txtString.ReadOnly = False
        chkCaseInsensitiveString.Enabled = True
        chkUnicode.Enabled = True
        txtString.ReadOnly = False
        Dim Value As String = modGen.StripSpaces(txtString.Text)
        ' disable add if the search text is empty
        If Value.Length > 0 Then
            btnAddString.Enabled = True
        Else
            btnAddString.Enabled = False
        End If
        ' disable search and remove if add searches list empty
        If lstSearchesString.Items.Count > 0 Then
            btnSearchString.Enabled = True
            ' disable remove button if nothing selected
            If lstSearchesString.SelectedIndex <> -1 Then
                btnRemoveString.Enabled = True
            Else
                btnRemoveString.Enabled = False
            End If
        Else
            btnSearchString.Enabled = False
            btnRemoveString.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Same pattern for the value group: Add needs a non-blank value, Search a non-empty list and
    ''' Remove a selected item.
    ''' </summary>
    Private Sub ToggleButtonsValue()

        If m_Searching = True Then
            btnAddValue.Enabled = False
            btnRemoveValue.Enabled = False
            btnGoTo.Enabled = False
            btnClose.Enabled = False
            txtValue.ReadOnly = True
            chkReverseValue.Enabled = False
            txtValue.ReadOnly = True
            btnSearchString.Enabled = False
            btnAddString.Enabled = False
            btnRemoveString.Enabled = False
            btnSearchHex.Enabled = False
            btnAddHex.Enabled = False
            btnRemoveHex.Enabled = False
            txtResultsHex.Enabled = False
            txtResultsString.Enabled = False
            txtResultsValue.Enabled = False
            chkReverseHex.Enabled = False
            chkUnicode.Enabled = False
            chkCaseInsensitiveString.Enabled = False
            chkReverseValue.Enabled = False
            txtString.ReadOnly = True
            txtHexBytes.ReadOnly = True
            lblMaxResultsHex.Visible = False
            lblMaxResultsString.Visible = False
            lblMaxResultsValue.Visible = False

            Return
        End If


        If lvwResults.Items.Count > 0 Then
            If lvwResults.SelectedItems.Count > 0 Then
                btnGoTo.Enabled = True
            Else
                btnGoTo.Enabled = False
            End If
        Else
            btnGoTo.Enabled = False
        End If
        ' enable/disable buttons
        btnClose.Enabled = True

        txtValue.ReadOnly = False
        chkReverseValue.Enabled = True
        Dim Value As String = modGen.StripSpaces(txtValue.Text)
        ' disable add if the search value is empty
        If Value.Length > 0 Then
            btnAddValue.Enabled = True
        Else
            btnAddValue.Enabled = False
        End If
        ' disable search and remove if add searches list empty
        If lstSearchesValue.Items.Count > 0 Then
            btnSearchValue.Enabled = True
            ' disable remove button if nothing selected
            If lstSearchesValue.SelectedIndex <> -1 Then
                btnRemoveValue.Enabled = True
            Else
                btnRemoveValue.Enabled = False
            End If

        Else
            btnSearchValue.Enabled = False
            btnRemoveValue.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' The limit box accepts only digits and backspace, so Val in the Start handler reads a plain
    ''' decimal count.
    ''' </summary>
    Private Sub txtResultsHex_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtResultsHex.KeyPress


        If m_Searching = True Then Exit Sub

        If Not Asc(e.KeyChar) = 8 Then

            If Asc(e.KeyChar) < 48 Then
                e.KeyChar = ""
            ElseIf Asc(e.KeyChar) > 57 Then
                e.KeyChar = ""
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click


        ' The Close button is ignored while a search runs.
        If m_Searching = True Then Exit Sub

        Me.Close()

    End Sub

    ''' <summary>
    ''' Converts the first selected row's offset back to a number: "0x1A" loses its prefix to become
    ''' "1A", which HexToInteger turns into m_Offset before the form closes. Reached only with a row
    ''' selected, because the button is enabled only then and the double-click handler checks.
    ''' </summary>
    Private Sub btnGoTo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGoTo.Click

        If m_Searching = True Then Exit Sub

        m_Offset = HexToInteger(lvwResults.SelectedItems.Item(0).SubItems(1).Text.Substring(2))

        Me.Close()

    End Sub

    ''' <summary>
    ''' The caption decides the action. Starting clears old results, locks the controls, sets the
    ''' bar to 0..1000 (tenths of a percent) and rewinds m_iPos.
    ''' </summary>
    Private Sub btnSearchHex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchHex.Click

        If btnSearchHex.Text = m_szStartSearch Then
            btnSearchHex.Text = m_szStopSearch
            lvwResults.Items.Clear()
            m_Cancel = False
            m_Searching = True
            ToggleButtonsHex()
            prog.Minimum = 0
            prog.Maximum = 1000
            prog.Value = 0
            m_iPos = 0
            ' Val reads the leading digits of the limit box; an empty box gives 0, which takes the
            ' no-worker branch below.
            m_MaxResults = CInt(Val(txtResultsHex.Text))
            If m_MaxResults > 0 Then


                ' searchtabtype must be set before RunWorkerAsync because DoHashSearch reads it on
                ' the worker thread.
                searchtabtype = 0
                t = New System.Diagnostics.Stopwatch()
                t.Start()

                resultreport = AddressOf ReportResult
                worker = New System.ComponentModel.BackgroundWorker
                worker.RunWorkerAsync()

            Else
                ' With no worker to finish, the search ends here as a finished one does.
                worker_RunWorkerCompleted(Me, New System.ComponentModel.RunWorkerCompletedEventArgs(Nothing, Nothing, False))
            End If
        Else
            ' Stopping only raises m_Cancel; the worker sees it at its next 50000-byte check, and
            ' the caption and controls are restored in worker_RunWorkerCompleted.
            m_Cancel = True
            m_Searching = False
            Application.DoEvents()
        End If


    End Sub




    ''' <summary>
    ''' Adds the trimmed hex text unless an identical trimmed entry is already listed, so "AB CD"
    ''' can be added only once; text shorter than one pair disables Add instead.
    ''' </summary>
    Private Sub btnAddHex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddHex.Click

        If m_Searching = True Then Exit Sub

        If txtHexBytes.Text.Length < 2 Then
            btnAddHex.Enabled = False
            Exit Sub
        End If

        Dim s As String
        For Each s In lstSearchesHex.Items
            If Trim(txtHexBytes.Text) = Trim(s) Then Exit Sub
        Next
        lstSearchesHex.Items.Add(Trim(txtHexBytes.Text))
        ToggleButtonsHex()
    End Sub

    Private Sub lstSearchesHex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSearchesHex.SelectedIndexChanged

        If m_Searching = True Then Exit Sub

        ToggleButtonsHex()
    End Sub

    Private Sub btnRemoveHex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveHex.Click


        If m_Searching = True Then Exit Sub

        ' Remove is enabled only while an item is selected, so SelectedIndex is not -1 here.
        lstSearchesHex.Items.RemoveAt(lstSearchesHex.SelectedIndex)
        ToggleButtonsHex()

    End Sub

    ''' <summary>
    ''' Index 0 is never compared here; the caller checks byt(0) first. With bD = {1,2,3} and data
    ''' {1,2,3}, the call compares index 1, then index 2, then reaches the end at iSearchPos 2 and
    ''' returns True. A mismatch returns False through AndAlso with no deeper call, and the
    ''' recursion depth equals the pattern length.
    ''' </summary>
    Private Function CheckBytes(ByVal bD() As Byte, ByVal bLocalData() As Byte, ByVal iLocalDataPos As Integer, ByVal iSearchPos As Integer) As Boolean

        ' Recursively checks to see if bytes in bD are equal to bytes in bLocalData from iSearchPos thru
        ' the end of array bD
        ' iLocalDataPos is the position in bLocalData array that equals iSearchPos in array bD
        ' we only return true if we get thru the whole of the shortest array for this particular tree as
        ' dictated by first value matching
        If bD Is Nothing Then Return False
        If bD.Length = 0 Then Return False
        If bLocalData Is Nothing Then Return False
        If bLocalData.Length = 0 Then Return False
        ' reached end of tree
        If iSearchPos + 1 >= bD.Length Then Return True
        ' don't think this should ever happen, but do it to keep our code like a tank??
        If iLocalDataPos + 1 >= bLocalData.Length Then Return False
        ' if equal continue to check thru next byte in sequence
        Return (bD(iSearchPos + 1) = bLocalData(iLocalDataPos + 1)) AndAlso CheckBytes(bD, bLocalData, iLocalDataPos + 1, iSearchPos + 1)

    End Function
    ''' <summary>
    ''' One pattern: the bytes to match and the text shown in the Found column.
    ''' </summary>
    Private Structure SEARCH_ARRAY
        Dim TheBytes() As Byte
        Dim szBytes As String
    End Structure
    ''' <summary>
    ''' A partial match in progress: the bytes consumed since it started and the XOR of those bytes,
    ''' which indexes the hash table.
    ''' </summary>
    Private Structure MATCHNODE
        Dim byt() As Byte
        Dim hash As Byte
    End Structure

    ''' <summary>
    ''' A complete pattern, stored in the slot for the XOR of all its bytes.
    ''' </summary>
    Private Structure FINALHASH
        Dim byt() As Byte
        Dim szBytes As String
    End Structure

    ''' <summary>
    ''' One slot per XOR value 0-255. kStart is set when some pattern begins with that byte, and
    ''' kContinue when a multi-byte pattern has a prefix with that XOR. kEntries lists the patterns
    ''' whose full XOR is this value, and max is the longest prefix length reaching it.
    ''' </summary>
    Private Structure HASHNODE
        Dim kStart As Boolean
        Dim kContinue As Boolean
        Dim kEntries() As FINALHASH
        Dim max As Integer
    End Structure


    ''' <summary>
    ''' Runs on the worker thread. Builds m_SearchItems from the list selected by searchtabtype and
    ''' files each pattern in a 256-slot table keyed by prefix XOR. It then reads the source once,
    ''' keeping in matchtree every partial match still possible and reporting each complete one with
    ''' its start offset. It returns early on an empty list, on reaching m_MaxResults, or on
    ''' m_Cancel.
    ''' </summary>
    Private Sub DoHashSearch()
        Dim hash(255) As HASHNODE
        Dim resultcount As Integer, lastpercent As Integer, iCalcPercent As Integer,
            len As ULong
        Dim matchtree() As MATCHNODE = {}
        Dim arrin() As Integer = {}
        Dim thedatastream As IStreamCacheStream = Nothing
        ' create our temporary work stream
        If m_SearchType = SEARCH_TYPES.SEARCH_BYTES Then
            thedatastream = New StreamCacheByteArray(m_Data)
        ElseIf m_SearchType = SEARCH_TYPES.SEARCH_FILESTREAM Then
            thedatastream = New StreamCacheFileStream(m_Filestream)
        End If
        ' StreamCache supplies the ReadByte and length the scan below relies on.
        Dim thecache As New StreamCache(thedatastream)

        Dim ii As Integer, sTmp As String, szTmp As String, b As Byte, li As Integer,
              j As Integer, hashbyte As Byte, i As Integer,
              f As Integer, X As Integer
        Dim MATCHTEMP() As MATCHNODE
        Dim arrinnew() As MATCHNODE

        RaiseEvent ClearResults()
        If lstSearchesHex.Items.Count = 0 And searchtabtype = 0 Then ' search thru items specified by the user
            Exit Sub
        End If
        If lstSearchesString.Items.Count = 0 And searchtabtype = 1 Then ' search thru items specified by the user
            Exit Sub
        End If
        If lstSearchesValue.Items.Count = 0 And searchtabtype = 2 Then ' search thru items specified by the user
            Exit Sub
        End If
        Dim ii2 As Integer
        Dim TheByte As Byte
        Dim m_szHex As String

        Dim ii1 As Integer
        ' With Reverse checked, the array holds two slots per list item: item k goes to slot 2k
        ' and its byte-reversed copy to 2k+1, so two items fill four slots.
        If searchtabtype = 0 Then ' hex number
            If chkReverseHex.Checked = False Then
                ReDim m_SearchItems(lstSearchesHex.Items.Count - 1)
            Else
                ReDim m_SearchItems((lstSearchesHex.Items.Count * 2) - 1)
            End If
            For ii1 = 0 To lstSearchesHex.Items.Count - 1
                m_szHex = CStr(lstSearchesHex.Items(ii1))
                sTmp = modGen.StripSpaces(CStr(lstSearchesHex.Items(ii1)))


                If sTmp.Length Mod 2 = 0 Then ' valid number of Hex digits
                    If chkReverseHex.Checked = True Then
                        ' ii1 is doubled to address slot 2k and halved again at the end of the
                        ' block, so the For loop still advances one list item at a time.
                        ii1 = ii1 * 2
                    End If
                    m_SearchItems(ii1).szBytes = m_szHex
                    ' One byte per digit pair: "AB CD" strips to "ABCD", giving the two bytes
                    ' {&HAB, &HCD}.
                    ReDim m_SearchItems(ii1).TheBytes(CInt((sTmp.Length / 2) - 1))
                    For j = 0 To sTmp.Length - 1 Step 2
                        szTmp = sTmp.Substring(j, 2)
                        TheByte = modGen.HexToByte(szTmp)
                        m_SearchItems(ii1).TheBytes(CInt(j / 2)) = TheByte
                    Next

                    If chkReverseHex.Checked = True Then
                        m_szHex = ""
                        ' Reads the display text's (length+1)\3 pairs from last to first, three
                        ' characters apart: "AB CD EF" (length 8) has 3 pairs and becomes "EF CD
                        ' AB ".
                        For j = 0 To (m_SearchItems(ii1).szBytes.Length + 1) \ 3 - 1
                            m_szHex = m_szHex & m_SearchItems(ii1).szBytes.Substring(((m_SearchItems(ii1).szBytes.Length + 1) \ 3 - 1 - j) * 3, 2) & " "
                        Next
                        ' to avoid a trailing space we do this, it also makes it a valid hex string
                        m_szHex = m_szHex.Substring(0, m_szHex.Length - 1)
                        m_SearchItems(ii1 + 1).szBytes = m_szHex

                        ' A clone is reversed, so the forward pattern keeps its own byte order.
                        m_SearchItems(ii1 + 1).TheBytes = CType(m_SearchItems(ii1).TheBytes.Clone, Byte())
                        Array.Reverse(m_SearchItems(ii1 + 1).TheBytes)
                        ii1 = ii1 \ 2
                    End If

                End If

            Next
        ElseIf searchtabtype = 1 Then ' string
            ' One slot per string; strings have no reverse option.
            ReDim m_SearchItems(lstSearchesString.Items.Count - 1)


            Dim arraycount As Integer
            For arraycount = 0 To lstSearchesString.Items.Count - 1

                m_SearchItems(arraycount).szBytes = CStr(lstSearchesString.Items(arraycount))
                ' Each character takes one byte, or two in Unicode mode.
                If chkUnicode.Checked = False Then
                    ReDim m_SearchItems(arraycount).TheBytes(CInt(lstSearchesString.Items(arraycount).length - 1))
                Else
                    ReDim m_SearchItems(arraycount).TheBytes(CInt(lstSearchesString.Items(arraycount).length * 2 - 1))
                End If
                Dim StringCount As Integer
                For StringCount = 0 To CInt(lstSearchesString.Items(arraycount).length - 1)
                    If chkUnicode.Checked = True Then
                        ' In Unicode mode each character's Asc code fills the low byte and 0 the
                        ' high byte. With case-insensitivity, upper-case A-Z (65-90) is raised by
                        ' 32, so "Ab" becomes {97, 0, 98, 0}, matching the lowering applied to
                        ' each data byte during the scan.
                        m_SearchItems(arraycount).TheBytes(StringCount * 2) = CByte(Asc(Mid(CStr(lstSearchesString.Items(arraycount)), StringCount + 1, 1)))
                        m_SearchItems(arraycount).TheBytes((StringCount * 2) + 1) = 0
                        If chkCaseInsensitiveString.Checked = True Then
                            If m_SearchItems(arraycount).TheBytes(StringCount * 2) >= 65 And _
                               m_SearchItems(arraycount).TheBytes(StringCount * 2) <= 90 Then
                                m_SearchItems(arraycount).TheBytes(StringCount * 2) = _
                            CByte(m_SearchItems(arraycount).TheBytes(StringCount * 2) + 32)
                            End If
                        End If
                    Else
                        m_SearchItems(arraycount).TheBytes(StringCount) = CByte(Asc(Mid(CStr(lstSearchesString.Items(arraycount)), StringCount + 1, 1)))
                        If chkCaseInsensitiveString.Checked = True Then
                            If m_SearchItems(arraycount).TheBytes(StringCount) >= 65 And _
                             m_SearchItems(arraycount).TheBytes(StringCount) <= 90 Then
                                m_SearchItems(arraycount).TheBytes(StringCount) = _
                            CByte(m_SearchItems(arraycount).TheBytes(StringCount) + 32)
                            End If
                        End If
                    End If
                Next
            Next

        ElseIf searchtabtype = 2 Then ' number
            ' Value lists double their slots when Reverse is checked, as the hex list does.
            If chkReverseValue.Checked = False Then
                ReDim m_SearchItems(lstSearchesValue.Items.Count - 1)
            Else
                ReDim m_SearchItems((lstSearchesValue.Items.Count * 2) - 1)
            End If

            Dim lcounter As Integer
            For lcounter = 0 To lstSearchesValue.Items.Count - 1
                szTmp = CStr(lstSearchesValue.Items.Item(lcounter))
                If chkReverseValue.Checked = True Then
                    ' Same doubling and halving of the loop counter as in the hex branch.
                    lcounter = lcounter * 2
                End If
                ' BitConverter yields the four little-endian bytes of the Int32 that Val reads from
                ' the text as hex digits, the digits and A-F that the value box accepts.
                m_SearchItems(lcounter).TheBytes = BitConverter.GetBytes(CInt(Val("&H" & modGen.StripSpaces(szTmp))))
                ' trim excess trailing zero bytes we receive from this conversion
                For i = m_SearchItems(lcounter).TheBytes.Length - 1 To 0 Step -1
                    ' Trailing zero bytes are cut while more than one byte remains: "1234" gives
                    ' {&H34, &H12, 0, 0} and then {&H34, &H12}, and a value of 0 shrinks to the
                    ' single byte {0}.
                    If m_SearchItems(lcounter).TheBytes.Length > 1 Then
                        If m_SearchItems(lcounter).TheBytes(i) <> 0 Then
                            Exit For
                        Else
                            ReDim Preserve m_SearchItems(lcounter).TheBytes(i - 1)
                        End If
                    End If
                Next
                ' The list text, unchanged, is the display text of the forward pattern.
                m_SearchItems(lcounter).szBytes = szTmp
                If chkReverseValue.Checked Then

                    szTmp = ""
                    ' The reversed copy's display text is built from the pair groups in reverse
                    ' order, as in the hex branch.
                    For li = 0 To (m_SearchItems(lcounter).szBytes.Length + 1) \ 3 - 1
                        szTmp = szTmp & m_SearchItems(lcounter).szBytes.Substring(((m_SearchItems(lcounter).szBytes.Length + 1) \ 3 - 1 - li) * 3, 2) & " "
                    Next
                    ' A one-digit value gives no pair and so no trailing space to cut.
                    szTmp = szTmp.TrimEnd(" "c)
                    m_SearchItems(lcounter + 1).szBytes = szTmp
                    ' Reversing the trimmed bytes turns {&H34, &H12} into {&H12, &H34}, the
                    ' big-endian order of the same value.
                    m_SearchItems(lcounter + 1).TheBytes = CType(m_SearchItems(lcounter).TheBytes.Clone, Byte())
                    System.Array.Reverse(m_SearchItems(lcounter + 1).TheBytes)
                    lcounter = lcounter \ 2

                End If
            Next
        End If


        ' re-initialise array
        Dim ix As Integer
        ' hash is local to this call, so its flags start False; this loop only gives every slot an
        ' empty kEntries and a zero max before the patterns are filed.
        For ix = 0 To 255
            ReDim hash(ix).kEntries(-1)
            hash(ix).max = 0
        Next
        ' assign children to hash bytes. At this point I don't even know how to make this method of searching any clearer.
        ' no doubt I will find a simpler way later on - have just spent WAY toooo long on this
        Dim SearchItem As SEARCH_ARRAY
        For Each SearchItem In m_SearchItems

            hashbyte = 0

            ' Example for {&H41, &H42}: i=0 gives XOR &H41, marking kStart and kContinue there
            ' with max 1; i=1 gives &H41 Xor &H42 = &H03, marking kContinue there with max 2. A
            ' one-byte pattern {&H41} marks only kStart at &H41.
            For i = 0 To UBound(SearchItem.TheBytes)
                ' generate hash byte to start and continue search nodes
                hashbyte = hashbyte Xor SearchItem.TheBytes(i)
                If SearchItem.TheBytes.Length > 1 Then
                    hash(hashbyte).kContinue = True ' continue
                End If
                If i = 0 Then
                    hash(hashbyte).kStart = True ' start
                End If
                If hash(hashbyte).max < i + 1 Then
                    hash(hashbyte).max = i + 1
                End If
            Next
            ' this seems to work - bugger knows why. All I can say is that I get the expected (and correct)
            ' results from it.
            If i = 0 Then
                For ii = 0 To UBound(SearchItem.TheBytes)
                    If SearchItem.TheBytes(ii) = SearchItem.TheBytes(i) Then
                        For ii2 = ii To i
                            SearchItem.TheBytes(ii2) = SearchItem.TheBytes(ii)
                            Exit For
                        Next
                    End If
                Next
            End If

            ' The pattern is filed under the XOR of all its bytes (&H03 in the example) as a copy,
            ' so the table owns its own array.
            ReDim Preserve hash(hashbyte).kEntries(hash(hashbyte).kEntries.Length)
            hash(hashbyte).kEntries(UBound(hash(hashbyte).kEntries)).byt = CType(SearchItem.TheBytes.Clone(), Byte())
            hash(hashbyte).kEntries(UBound(hash(hashbyte).kEntries)).szBytes = SearchItem.szBytes
        Next


        ' start file search, check every byte that is passed thru as data stream and forget about area of file that already
        ' matched search, just add the file pos of the byte (see below) to it

        resultcount = 0
        ' len is the total source length; the loop visits every offset once unless the limit or a
        ' cancel ends it.
        len = CULng(thecache.length)
        lastpercent = prog.Value
        Do While m_iPos < len
            ' Progress in tenths of a percent: with len 2000 and m_iPos 999 the value is 500. The
            ' bar is updated only when the value rises, so it receives at most about 1000 Invoke
            ' calls.
            iCalcPercent = CInt(Int((m_iPos + 1) / len * 1000))
            If iCalcPercent > lastpercent Then
                ' The bar belongs to the UI thread, so the update is marshalled through Invoke.
                prog.Invoke(New ZArgDel(Sub() prog.Value = iCalcPercent))
                lastpercent = iCalcPercent
            End If

            ' read next byte '

            b = thecache.ReadByte

            ' Case-insensitive string searches lower A-Z in each data byte the same way the
            ' patterns were lowered.
            If chkCaseInsensitiveString.Checked And searchtabtype = 1 Then
                If b >= 65 And b <= 90 Then b += 32
            End If

            ' arrin collects, in ascending order, the indices of the nodes to drop after this
            ' byte.
            ReDim arrin(-1)
            ' we only need to search thru those nodes that should continue and the one's that have only the first
            ' one byte for a search item - then we can add the node for it to the end of the match tree, and these
            ' will be tested for overall matches above. All others that start but don't continue can be dumped, 
            ' all other non-starts are children of those that continue and are added to the list for checking to
            ' see if they should be dumped if the search no longer continues
            For X = 0 To UBound(matchtree)
                ' Folding b into the node's XOR gives the XOR of the node's bytes plus b, which is
                ' the slot for the one-byte-longer prefix.
                matchtree(X).hash = matchtree(X).hash Xor b
                ' does byte continue or end
                If hash(matchtree(X).hash).max < matchtree(X).byt.Length Then
                    ReDim Preserve arrin(UBound(arrin) + 1)
                    arrin(UBound(arrin)) = X
                ElseIf hash(matchtree(X).hash).kContinue = True Then
                    ' change end nodes to extended matches since we now get them for matches less than the
                    ' largest match for the start byte. Once the node goes beyond the size of the largest
                    ' match for that start byte then it can't be a match since no such 2nd level match exists
                    ReDim Preserve matchtree(X).byt(matchtree(X).byt.Length)
                    ' The node now holds the candidate sequence. Only entries in this slot with
                    ' the same first byte and the same length can match, and CheckBytes compares
                    ' the rest.
                    matchtree(X).byt(UBound(matchtree(X).byt)) = b
                    For f = 0 To UBound(hash(matchtree(X).hash).kEntries)
                        If hash(matchtree(X).hash).kEntries(f).byt(0) = matchtree(X).byt(0) Then
                            If hash(matchtree(X).hash).kEntries(f).byt.Length = matchtree(X).byt.Length Then
                                If CheckBytes(hash(matchtree(X).hash).kEntries(f).byt, matchtree(X).byt, 0, 0) Then

                                    ' The start offset is the current position minus the node
                                    ' length plus one: a pattern {&H41, &H42} read at offsets 10
                                    ' and 11 reports 11 - 1 = 10, shown as "0xA". The matched node
                                    ' stays in matchtree, so longer patterns sharing its bytes can
                                    ' still match.
                                    m_OffsetLive = m_iPos - UBound(matchtree(X).byt)
                                    RaiseEvent ReturnValue()

                                    Invoke(Me.resultreport, New Object() {hash(matchtree(X).hash).kEntries(f).szBytes, m_0x & Hex(m_iPos - UBound(matchtree(X).byt))})
                                    ' load results and exit if maximum reached
                                    resultcount = resultcount + 1
                                    ' Reaching the limit shows the max-results labels and ends the
                                    ' search at once; the worker then completes normally.
                                    If resultcount >= m_MaxResults Then
                                        Me.ShowMaxResults()
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Else
                    ' Nodes whose slot has no continuing prefix are dropped.
                    ReDim Preserve arrin(UBound(arrin) + 1)
                    arrin(UBound(arrin)) = X
                End If
            Next
            ' remove all nodes we no longer match yet all other data remains in sequence in data array
            If arrin.Length > 0 Then
                ' Each removal shifts later nodes left by one, so the i-th index in arrin is
                ' reduced by i. Removing indices 1 and 3 from [a,b,c,d,e] first gives [a,c,d,e],
                ' then removes index 3-1=2, leaving [a,c,e].
                For ii1 = 0 To UBound(arrin)
                    ReDim arrinnew(UBound(matchtree) - 1)
                    Array.Copy(matchtree, 0, arrinnew, 0, arrin(ii1) - ii1)
                    Array.Copy(matchtree, arrin(ii1) - ii1 + 1, arrinnew, arrin(ii1) - ii1, arrinnew.Length - (arrin(ii1) - ii1))

                    matchtree = arrinnew
                Next
            End If
            ' if hashbyte <> 0 then we have a match that goes beyond one byte - see if it also needs to continue
            ' add node - starting with byte we hashed and are searching on
            ' when left a continuation node it means a match has been found, so place it in the results array
            If hash(b).kStart = True Then
                ReDim Preserve matchtree(matchtree.Length)
                matchtree(UBound(matchtree)).hash = b ' for hash value
                ReDim matchtree(UBound(matchtree)).byt(0)
                matchtree(UBound(matchtree)).byt(0) = b
                'loop thru the possible matches for this 1 hash byte
                For f = 0 To UBound(hash(b).kEntries)
                    ' is this a continue or stop situation (continue means there are more possible matches that
                    ' may continue the sequence of bytes, stop means that all possible matches have been found
                    ' for the current sequence of bytes
                    If hash(b).kEntries(f).byt.Length = 1 Then

                        m_OffsetLive = m_iPos - UBound(matchtree(UBound(matchtree)).byt)
                        RaiseEvent ReturnValue()

                        Invoke(Me.resultreport, New Object() {hash(matchtree(UBound(matchtree)).hash).kEntries(f).szBytes, m_0x & Hex(m_iPos - UBound(matchtree(UBound(matchtree)).byt))})
                        ' load results and exit if maximum reached
                        resultcount = resultcount + 1
                        If resultcount >= m_MaxResults Then
                            Me.ShowMaxResults()
                            Exit Sub
                        End If
                        ' break from loop
                        Exit For
                    End If
                Next
                ' When nothing longer can continue from b, the node just added is removed again by
                ' copying all but the last element.
                If hash(b).kContinue = False Then
                    ReDim MATCHTEMP(matchtree.Length - 2)
                    Array.Copy(matchtree, 0, MATCHTEMP, 0, UBound(matchtree))
                    matchtree = MATCHTEMP
                End If

            End If

            m_iPos = m_iPos + 1
            ' Every 50000 bytes the position label is refreshed through Invoke and m_Cancel is
            ' checked, so a Stop takes effect only at these points.
            If m_iPos Mod 50000 = 0 Then
                lblPosition.Invoke(New ZArgDel(AddressOf UpdateLabel))
                If m_Cancel = True Then Exit Sub
            End If
        Loop

        ' The parameterless Invalidate overload matches ZArgDel and is marshalled to the UI thread
        ' like the other bar updates.
        prog.Invoke(New ZArgDel(AddressOf prog.Invalidate))


    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread; an exception thrown by DoHashSearch reaches
    ''' worker_RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub worker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork
        DoHashSearch()
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke; the offset goes into SubItems(1), where btnGoTo_Click
    ''' reads it back.
    ''' </summary>
    Private Sub ReportResult(ByVal szbytes As String, ByVal offset As String)

        Dim newitem As New System.Windows.Forms.ListViewItem
        newitem.Text = szbytes
        newitem.SubItems.Add(offset)
        lvwResults.Items.Add(newitem)


    End Sub

    ''' <summary>
    ''' Called when the worker finishes, or directly by a Start click with a zero limit. Resets all
    ''' three captions and runs all three toggles, because any group may have started the search and
    ''' every group was locked.
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        t.Stop()
        ' A search that failed says so, rather than ending as if it had finished.
        If e.Error IsNot Nothing Then MsgBox(e.Error.Message, MsgBoxStyle.Exclamation, Me.Text)
        m_Searching = False
        btnSearchHex.Text = m_szStartSearch
        btnSearchString.Text = m_szStartSearch
        btnSearchValue.Text = m_szStartSearch
        ToggleButtonsHex()
        ToggleButtonsString()
        ToggleButtonsValue()

    End Sub
    ''' <summary>
    ''' Shows the scan position in hex, for example m_iPos 100000 as "0x186A0".
    ''' </summary>
    Private Sub UpdateLabel()
        lblPosition.Text = m_0x & Hex(m_iPos)
    End Sub

    ''' <summary>
    ''' Acts as Go To only for a single selected row while Go To is enabled, which also keeps it
    ''' inert during a search.
    ''' </summary>
    Private Sub lvwResults_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwResults.DoubleClick
        If lvwResults.SelectedIndices.Count = 1 Then
            If btnGoTo.Enabled = True Then
                btnGoTo_Click(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stricter than the toggle methods: Go To is enabled only while exactly one row is selected.
    ''' </summary>
    Private Sub lvwResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwResults.SelectedIndexChanged


        If m_Searching = True Then Exit Sub


        If lvwResults.SelectedIndices.Count = 1 Then
            btnGoTo.Enabled = True
        Else
            btnGoTo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Adds the trimmed value unless an identical trimmed entry is already listed;
    ''' ToggleButtonsValue enables Add only for non-blank text.
    ''' </summary>
    Private Sub btnAddValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddValue.Click


        If m_Searching = True Then
            Exit Sub
        End If

        Dim s As String
        For Each s In lstSearchesValue.Items
            If Trim(txtValue.Text) = Trim(s) Then
                Exit Sub
            End If
        Next
        lstSearchesValue.Items.Add(Trim(txtValue.Text))
        ToggleButtonsValue()
    End Sub

    ''' <summary>
    ''' Same duplicate check for strings; the trimmed text is stored, so leading and trailing spaces
    ''' are not searched for.
    ''' </summary>
    Private Sub btnAddString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddString.Click

        If m_Searching = True Then Exit Sub

        Dim s As String
        For Each s In lstSearchesString.Items
            If Trim(txtString.Text) = Trim(s) Then
                Exit Sub
            End If
        Next
        lstSearchesString.Items.Add(Trim(txtString.Text))
        ToggleButtonsString()
    End Sub

    Private Sub btnRemoveString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveString.Click
        If m_Searching = True Then Exit Sub


        lstSearchesString.Items.RemoveAt(lstSearchesString.SelectedIndex)
        ToggleButtonsString()
    End Sub

    ''' <summary>
    ''' Same start and stop flow as btnSearchHex_Click, with searchtabtype 1 and the string limit
    ''' box.
    ''' </summary>
    Private Sub btnSearchString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchString.Click

        If btnSearchString.Text = m_szStartSearch Then
            btnSearchString.Text = m_szStopSearch
            lvwResults.Items.Clear()
            m_Cancel = False
            m_Searching = True
            ToggleButtonsString()
            prog.Minimum = 0
            prog.Maximum = 1000
            prog.Value = 0
            m_iPos = 0
            m_MaxResults = CInt(Val(txtResultsString.Text))
            If m_MaxResults > 0 Then


                searchtabtype = 1
                t = New System.Diagnostics.Stopwatch()
                t.Start()

                resultreport = AddressOf ReportResult
                worker = New System.ComponentModel.BackgroundWorker
                worker.RunWorkerAsync()

            Else
                ' With no worker to finish, the search ends here as a finished one does.
                worker_RunWorkerCompleted(Me, New System.ComponentModel.RunWorkerCompletedEventArgs(Nothing, Nothing, False))
            End If

        Else
            m_Cancel = True
            m_Searching = False
            Application.DoEvents()

        End If
    End Sub

    Private Sub btnRemoveValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveValue.Click

        If m_Searching = True Then Exit Sub
        lstSearchesValue.Items.RemoveAt(lstSearchesValue.SelectedIndex)
        ToggleButtonsValue()

    End Sub

    ''' <summary>
    ''' Same start and stop flow, with searchtabtype 2 and the value limit box.
    ''' </summary>
    Private Sub btnSearchValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchValue.Click

        If btnSearchValue.Text = m_szStartSearch Then
            btnSearchValue.Text = m_szStopSearch
            lvwResults.Items.Clear()
            m_Cancel = False
            m_Searching = True
            ToggleButtonsValue()
            prog.Minimum = 0
            prog.Maximum = 1000
            prog.Value = 0
            m_iPos = 0
            m_MaxResults = CInt(Val(txtResultsValue.Text))

            If m_MaxResults > 0 Then

                searchtabtype = 2
                t = New System.Diagnostics.Stopwatch()
                t.Start()

                resultreport = AddressOf ReportResult
                worker = New System.ComponentModel.BackgroundWorker
                worker.RunWorkerAsync()

            Else
                ' With no worker to finish, the search ends here as a finished one does.
                worker_RunWorkerCompleted(Me, New System.ComponentModel.RunWorkerCompletedEventArgs(Nothing, Nothing, False))
            End If
        Else
            ' This stop branch also runs ToggleButtonsValue with m_Searching already False, so the
            ' value controls are re-enabled at once rather than in worker_RunWorkerCompleted.
            m_Cancel = True
            m_Searching = False
            ToggleButtonsValue()

            Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' Lower-case a-f fall above 70 and are dropped here, rather than upper-cased as in the hex
    ''' box.
    ''' </summary>
    Private Sub txtValue_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtValue.KeyPress


        If m_Searching = True Then Exit Sub

        If Not Asc(e.KeyChar) = 8 Then

            ' Digits and upper-case A-F pass here; the value is read as hex.
            If Asc(e.KeyChar) < 48 Then
                e.KeyChar = ""
            ElseIf Asc(e.KeyChar) > 57 Then
                If Asc(e.KeyChar) < 65 Then
                    e.KeyChar = ""
                ElseIf Asc(e.KeyChar) > 70 Then
                    e.KeyChar = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates Add after each key, so it tracks whether the box holds a value.
    ''' </summary>
    Private Sub txtValue_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtValue.KeyUp
        ToggleButtonsValue()
    End Sub

    Private Sub lstSearchesValue_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSearchesValue.SelectedIndexChanged

        If m_Searching = True Then Exit Sub

        ToggleButtonsValue()
    End Sub

    Private Sub lstSearchesString_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSearchesString.SelectedIndexChanged


        If m_Searching = True Then Exit Sub

        ToggleButtonsString()
    End Sub

    Private Sub txtString_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtString.KeyUp
        ToggleButtonsString()
    End Sub

    ''' <summary>
    ''' Called from the worker thread. Off the UI thread it re-invokes itself through
    ''' lblMaxResultsHex; on the UI thread it shows all three labels, which the toggle methods hide
    ''' again when the next search starts.
    ''' </summary>
    Private Sub ShowMaxResults()
        If Me.lblMaxResultsHex.InvokeRequired Then
            Dim d As New StdSubNoParams(AddressOf ShowMaxResults)
            Me.lblMaxResultsHex.Invoke(d)
        Else
            lblMaxResultsHex.Visible = True
            lblMaxResultsString.Visible = True
            lblMaxResultsValue.Visible = True
        End If
    End Sub

    Private Sub frmSearchView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
    End Sub
End Class
