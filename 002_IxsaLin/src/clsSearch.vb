' Wraps a frmSearchView search window and supplies byte-pattern search routines. Callers load data
' with SetBinaryData or SetFileData, which give the view either a byte array or, for files of 16
' MiB or more, an open FileStream. They then call Show or ShowDialog, and both refuse to open the
' view without data. Results come back through view events: each ReturnValue appends an offset to
' Results and ClearResults empties it, while ShowDialog copies the final offset into Result. The
' Find overloads turn numbers or strings into byte patterns and pass them to one array scan and
' one stream scan, each walked in 64 KiB segments with an optional cancellable progress window.
Option Strict On
Option Explicit On
Public Class clsSearch
    ''' <summary>
    ''' Records which source the last Set call chose, so Show and ShowDialog know whether to
    ''' validate SearchData or SearchDataFileStream.
    ''' </summary>
    Private m_SearchType As frmSearchView.SEARCH_TYPES
    Private m_Result As Integer
    ''' <summary>
    ''' Offsets reported live by the view, one appended per ReturnValue event; stays Nothing until
    ''' the first one arrives.
    ''' </summary>
    Private m_Results() As Integer
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the view's ReturnValue and
    ''' ClearResults events.
    ''' </summary>
    Private WithEvents m_SearchView As frmSearchView
    Public ReadOnly Property Results As Integer()
        Get
            Return m_Results
        End Get
    End Property
    Public ReadOnly Property Result As Integer
        Get
            Return m_Result
        End Get
    End Property
    Public Enum Search_Errors As Integer
        SEARCH_OK = 0
        SEARCH_DATATYPE_NOTSET = 1
        SEARCH_DATA_NOTSET = 2
    End Enum
    ''' <summary>
    ''' A Nothing or empty array is ignored, which leaves any earlier data and search type in place.
    ''' </summary>
    Public Sub SetBinaryData(bData() As Byte)
        If bData Is Nothing Then Exit Sub
        If bData.Length = 0 Then Exit Sub
        m_SearchView.SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
        m_SearchView.SearchData = bData
        m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
    End Sub
    Public Sub SetFileData(szFile As IO.FileStream)
        Dim bD() As Byte
        ' Files under 16 MiB (16777216 bytes) are copied into memory and scanned as an array;
        ' larger ones stay on disk and are read through the stream.
        If szFile.Length < 16777216 Then
            ReDim bD(0 To CInt(szFile.Length - 1))
            ' Rewinds first because the caller's stream may already be positioned elsewhere. For
            ' an empty file the ReDim upper bound is -1, so bD is empty and Show later reports
            ' SEARCH_DATA_NOTSET.
            szFile.Seek(0, IO.SeekOrigin.Begin)
            szFile.Read(bD, 0, CInt(szFile.Length))
            m_SearchView.SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
            m_SearchView.SearchData = bD
            m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
        Else
            m_SearchView.SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM
            ' The caller's own stream is handed over and stays open until Close closes it.
            m_SearchView.SearchDataFileStream = szFile
            m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM
        End If
    End Sub
    Public Sub SetFileData(szFile As String)
        Dim fil As IO.FileStream
        Dim bD() As Byte
        ' A missing path returns silently, and any failure while opening or reading is swallowed
        ' below; in both cases the previous search data is kept.
        If My.Computer.FileSystem.FileExists(szFile) = False Then Exit Sub
        Try
            fil = New IO.FileStream(szFile, IO.FileMode.Open, IO.FileAccess.Read)
            If fil.Length < 16777216 Then
                ReDim bD(0 To CInt(fil.Length - 1))
                fil.Read(bD, 0, CInt(fil.Length))
                m_SearchView.SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
                m_SearchView.SearchData = bD
                m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES
                ' The small file is closed once copied, while the large-file branch keeps fil open
                ' for the view until Close.
                fil.Close()
            Else
                m_SearchView.SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM
                m_SearchView.SearchDataFileStream = fil
                m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Non-modal: validates the data, positions the view and returns SEARCH_OK at once, so Result
    ''' is not updated here; offsets arrive through Results as the view raises ReturnValue.
    ''' </summary>
    Public Function Show(parent As Form, pos As FormStartPosition) As Search_Errors
        If m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES Then
            If m_SearchView.SearchData Is Nothing Then Return Search_Errors.SEARCH_DATA_NOTSET
            If m_SearchView.SearchData.Length = 0 Then Return Search_Errors.SEARCH_DATA_NOTSET
        Else
            If m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM Then
                If m_SearchView.SearchDataFileStream Is Nothing Then Return Search_Errors.SEARCH_DATA_NOTSET
                If m_SearchView.SearchDataFileStream.Length = 0 Then Return Search_Errors.SEARCH_DATA_NOTSET
            End If
        End If
        ' Centers over the parent: with parent Left 100, Width 800 and a view 400 wide, tMove is
        ' 400 and Left becomes 100 + 200 = 300. Any other start position leaves the view where it
        ' is.
        If pos = FormStartPosition.CenterParent Then
            Dim tMove As Single = parent.Width - m_SearchView.Width
            m_SearchView.Left = CInt(parent.Left + tMove / 2)
            tMove = parent.Height - m_SearchView.Height
            m_SearchView.Top = CInt(parent.Top + tMove / 2)
        ElseIf pos = FormStartPosition.CenterScreen Then
            ' Uses half the spare width and height of the screen's working area as Left and Top.
            Dim tMove As Single = My.Computer.Screen.WorkingArea.Width - m_SearchView.Width
            m_SearchView.Left = CInt(tMove / 2)
            tMove = My.Computer.Screen.WorkingArea.Height - m_SearchView.Height
            m_SearchView.Top = CInt(tMove / 2)
        End If
        m_SearchView.Show(parent)
        Return Search_Errors.SEARCH_OK
    End Function
    ''' <summary>
    ''' Modal counterpart of Show with the same checks and placement. It also sets the blue progress
    ''' scheme, blocks until the view closes, then stores the view's SearchResultOffset in Result.
    ''' </summary>
    Public Function ShowDialog(parent As Form, pos As FormStartPosition) As Search_Errors
        If m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_BYTES Then
            If m_SearchView.SearchData Is Nothing Then Return Search_Errors.SEARCH_DATA_NOTSET
            If m_SearchView.SearchData.Length = 0 Then Return Search_Errors.SEARCH_DATA_NOTSET
        Else
            If m_SearchType = frmSearchView.SEARCH_TYPES.SEARCH_FILESTREAM Then
                If m_SearchView.SearchDataFileStream Is Nothing Then Return Search_Errors.SEARCH_DATA_NOTSET
                If m_SearchView.SearchDataFileStream.Length = 0 Then Return Search_Errors.SEARCH_DATA_NOTSET
            End If
        End If
        m_SearchView.prog.ColorScheme = GSProgressBar.GSPB_COLORSCHEME.GS_BLUE
        If pos = FormStartPosition.CenterParent Then
            Dim tMove As Single = parent.Width - m_SearchView.Width
            m_SearchView.Left = CInt(parent.Left + tMove / 2)
            tMove = parent.Height - m_SearchView.Height
            m_SearchView.Top = CInt(parent.Top + tMove / 2)
        ElseIf pos = FormStartPosition.CenterScreen Then
            Dim tMove As Single = My.Computer.Screen.WorkingArea.Width - m_SearchView.Width
            m_SearchView.Left = CInt(tMove / 2)
            tMove = My.Computer.Screen.WorkingArea.Height - m_SearchView.Height
            m_SearchView.Top = CInt(tMove / 2)
        End If
        m_SearchView.ShowDialog(parent)
        ' Read only after ShowDialog returns, so it reflects the offset the view held when it
        ' closed.
        m_Result = m_SearchView.SearchResultOffset
        Return Search_Errors.SEARCH_OK
    End Function
    ''' <summary>
    ''' Releases what the view holds: closes the stream with errors ignored and swaps any byte array
    ''' for a one-byte array so a large buffer can be freed.
    ''' </summary>
    Public Sub Close()
        If m_SearchView.SearchDataFileStream Is Nothing = False Then
            Try
                m_SearchView.SearchDataFileStream.Close()
            Catch
            End Try
        End If
        If m_SearchView.SearchData Is Nothing = False Then
            ' bD(0) declares one element, not zero.
            Dim bD(0) As Byte
            m_SearchView.SearchData = bD
        End If
    End Sub
    ''' <summary>
    ''' ReDim Preserve to m_Results.Length grows the array by one, so the new offset lands at the
    ''' old length; from the empty array left by ClearResults that is index 0.
    ''' </summary>
    Private Sub vint_ReturnValue() Handles m_SearchView.ReturnValue
        If m_Results Is Nothing = False Then
            ReDim Preserve m_Results(0 To m_Results.Length)
        Else
            ReDim m_Results(0)
        End If
        m_Results(UBound(m_Results)) = m_SearchView.SearchResultOffsetLive
    End Sub
    Private Sub vint_ClearResults() Handles m_SearchView.ClearResults
        ' An upper bound of -1 leaves an empty array rather than Nothing, so the next ReturnValue
        ' takes the Preserve branch.
        ReDim m_Results(-1)
    End Sub
    ''' <summary>
    ''' Throws unless the drive whose letter matches the first character of the application
    ''' directory has serial number iValue. If no drive letter matches, construction completes.
    ''' </summary>
    Public Sub New(iValue As Integer)
        m_SearchView = New frmSearchView
        Dim x As New IWshRuntimeLibrary.FileSystemObject
        Dim dv As IWshRuntimeLibrary.Drive
        For Each dv In x.Drives
            If My.Application.Info.DirectoryPath.Substring(0, 1).ToUpper = dv.Path.Substring(0, 1).ToUpper Then
                If iValue = dv.SerialNumber Then
                    Exit For
                Else
                    Throw New Exception
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the index of the first occurrence of bytFind in bD at or after lngOffset, or -1 when
    ''' it is not found, the search is cancelled or bytFind is empty. The progress bar and cancel
    ''' check advance once per 64 KiB segment.
    ''' </summary>
    Public Function Find(bD() As Byte, bytFind() As Byte, lngOffset As Long, bProg As Boolean) As Long
        Dim l1 As Long = UBound(bD)
        Dim i As Integer
        Dim lngN As Long
        Dim ibFromSeg As Long
        Dim ibToSeg As Long
        ' With l1 = 200000 (a 200001-byte array), l1 Mod 65536 is 3392 and l1 >> 16 is 3, so i
        ' becomes 4. Segment 4 starts at 262144, its end is clamped to 200000, and its inner loop
        ' runs zero times.
        Dim ibLastSegRemainder As Integer = CInt(l1 Mod &H10000)
        Dim ibOffsetSeg = CInt(lngOffset >> 16)
        Dim bFound As Boolean
        Dim [iN] As Integer
        Dim lFind As Long
        Dim progFind As New frmProg

        ' An empty pattern has no first byte to look for, so it is never found.
        If bytFind.Length = 0 Then Return -1
        If bProg Then
            progFind = New frmProg
            progFind.prog.Minimum = 0
            progFind.prog.Value = 0
            progFind.prog.Maximum = CInt(l1 \ &H10000)
            progFind.prog.Refresh()
            progFind.prog.BringToFront()
            progFind.Show()
        End If
        If ibLastSegRemainder = 0 Then
            i = CInt(l1 >> 16)
        Else
            i = CInt((l1 >> 16) + 1)
        End If
        '16 bit segments
        For lngN = ibOffsetSeg To i
            If lngN = ibOffsetSeg Then
                ' Mod binds tighter than +, so lngOffset 70000 gives segment 1 and start 65536 +
                ' 4464 = 70000. The end is l1, so this first pass runs from lngOffset through the
                ' last byte.
                ibFromSeg = (lngN << 16) + lngOffset Mod 65536
                ibToSeg = l1
            ElseIf lngN = i Then
                ibFromSeg = lngN << 16
                ibToSeg = ibFromSeg + (l1 Mod 65536)
            Else
                ibFromSeg = lngN << 16
                ibToSeg = ibFromSeg + 65536
            End If
            ' Keeps the index inside bD for the last segment and for any segment whose computed
            ' end passes the array.
            If ibToSeg > l1 Then ibToSeg = l1
            For lFind = ibFromSeg To ibToSeg
                If bD(CInt(lFind)) = bytFind(0) Then
                    bFound = True
                    For [iN] = 1 To UBound(bytFind)
                        ' OrElse stops before indexing past the end, so a partial match at the
                        ' tail counts as a miss.
                        If lFind + [iN] > l1 OrElse bD(CInt(lFind + [iN])) <> bytFind([iN]) Then
                            bFound = False
                            Exit For
                        End If
                    Next
                    If bFound Then
                        If bProg Then progFind.Close()
                        Return lFind
                    End If
                End If
            Next
            ' Checked once per segment, so a Cancel click takes effect only after the current
            ' segment finishes.
            If progFind.CancelledOP Then Return -1
            If bProg Then
                progFind.prog.Value += 1
                progFind.BringToFront()
                ' Lets the window handle a click on Cancel.
                Application.DoEvents()
            End If
        Next
        If bProg Then progFind.Close()
        Return -1
    End Function
    ''' <summary>
    ''' Reads begin at lngOffset; each ReadByte advances the stream's Position.
    ''' </summary>
    Public Function Find(file As IO.FileStream, bytFind() As Byte, lngOffset As Long, bProg As Boolean) As Long
        ' Stream form of the scan with the same segment arithmetic; the loop counter lFind and the
        ' stream Position stay in step except where a failed match forces a reset.
        Dim l1 As Long = file.Length - 1
        Dim i As Integer
        Dim lngN As Long
        Dim ibFromSeg As Long
        Dim ibToSeg As Long
        Dim ibLastSegRemainder As Integer = CInt(l1 Mod &H10000)
        Dim ibOffsetSeg = lngOffset >> 16
        Dim bFound As Boolean
        Dim [iN] As Integer
        Dim lFind As Long
        Dim progFind As frmProg = Nothing

        If bytFind.Length = 0 Then Return -1
        If bProg Then
            progFind = New frmProg
            progFind.prog.Minimum = 0
            progFind.prog.Value = 0
            progFind.prog.Maximum = CInt(l1 >> 16)
            progFind.prog.Refresh()
            progFind.prog.BringToFront()
            progFind.Show()
        End If
        If ibLastSegRemainder = 0 Then
            i = CInt(l1 >> 16)
        Else
            i = CInt((l1 >> 16) + 1)
        End If
        '16 bit segments
        For lngN = CInt(ibOffsetSeg) To i
            If lngN = ibOffsetSeg Then
                ibFromSeg = (lngN << 16) + lngOffset Mod 65536
                ' Position is set only for the starting segment, and later segments continue from
                ' wherever the reads left it.
                file.Position = ibFromSeg
                ibToSeg = l1
            ElseIf lngN = i Then
                ibFromSeg = lngN << 16
                ibToSeg = ibFromSeg + (l1 Mod 65536)
            Else
                ibFromSeg = lngN << 16
                ibToSeg = ibFromSeg + 65536
            End If
            For lFind = ibFromSeg To ibToSeg
                If file.ReadByte = bytFind(0) Then
                    bFound = True
                    For [iN] = 1 To UBound(bytFind)
                        ' ReadByte returns -1 at end of stream, which never equals a byte, so a
                        ' match cut off by the end fails.
                        If file.ReadByte <> bytFind([iN]) Then
                            bFound = False
                            Exit For
                        End If
                    Next
                    If bFound Then
                        If bProg Then progFind.Close()
                        Return lFind
                    End If
                    ' Rewinds to just after the candidate start so the bytes consumed by the
                    ' failed comparison are scanned again. For pattern A,B in data A,A,B, the
                    ' check fails at 0 after reading two bytes, resets to 1, and matches there.
                    file.Position = lFind + 1
                End If
            Next
            If progFind IsNot Nothing AndAlso progFind.CancelledOP Then Return -1
            If bProg Then
                progFind.prog.Value += 1
                progFind.BringToFront()
                ' Lets the window handle a click on Cancel.
                Application.DoEvents()
            End If
        Next
        If bProg Then progFind.Close()
        Return -1
    End Function
    ''' <summary>
    ''' Searches for lngFind as eight bytes, most significant first, so &amp;H0102030405060708
    ''' becomes 01 02 03 04 05 06 07 08. The mask after the arithmetic shift keeps each value in
    ''' 0..255, negative input included.
    ''' </summary>
    Public Function Find(file As IO.FileStream, lngFind As Long, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 7) As Byte
        Dim i As Integer

        For i = 0 To 7
            bFind(i) = CByte((lngFind >> (8 * (7 - i))) And &HFF)
        Next
        Return Find(file, bFind, lngOffset, bProg)
    End Function
    Public Function Find(bD() As Byte, lngFind As Long, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 7) As Byte
        Dim i As Integer

        For i = 0 To 7
            bFind(i) = CByte((lngFind >> (8 * (7 - i))) And &HFF)
        Next
        Return Find(bD, bFind, lngOffset, bProg)
    End Function
    ''' <summary>
    ''' Same big-endian packing over four bytes: &amp;H12345678 becomes 12 34 56 78.
    ''' </summary>
    Public Function Find(file As IO.FileStream, lngFind As Integer, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 3) As Byte
        Dim i As Integer

        For i = 0 To 3
            bFind(i) = CByte((lngFind >> (8 * (3 - i))) And &HFF)
        Next
        Return Find(file, bFind, lngOffset, bProg)
    End Function
    Public Function Find(bD() As Byte, lngFind As Integer, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 3) As Byte
        Dim i As Integer

        For i = 0 To 3
            bFind(i) = CByte((lngFind >> (8 * (3 - i))) And &HFF)
        Next
        Return Find(bD, bFind, lngOffset, bProg)
    End Function
    ''' <summary>
    ''' Two bytes, high byte first: -2 (&amp;HFFFE) becomes FF FE.
    ''' </summary>
    Public Function Find(file As IO.FileStream, lngFind As Short, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 1) As Byte
        Dim i As Integer

        For i = 0 To 1
            bFind(i) = CByte((lngFind >> (8 * (1 - i))) And &HFF)
        Next
        Return Find(file, bFind, lngOffset, bProg)
    End Function
    Public Function Find(bD() As Byte, lngFind As Short, lngOffset As Long, bProg As Boolean) As Long
        Dim bFind(0 To 1) As Byte
        Dim i As Integer

        For i = 0 To 1
            bFind(i) = CByte((lngFind >> (8 * (1 - i))) And &HFF)
        Next
        Return Find(bD, bFind, lngOffset, bProg)
    End Function
    ''' <summary>
    ''' A single byte is wrapped in a one-element array and searched like any other pattern.
    ''' </summary>
    Public Function Find(file As IO.FileStream, bytFind As Byte, lngOffset As Long, bProg As Boolean) As Long
        Return Find(file, New Byte() {bytFind}, lngOffset, bProg)
    End Function
    Public Function Find(bD() As Byte, bytFind As Byte, lngOffset As Long, bProg As Boolean) As Long
        Return Find(bD, New Byte() {bytFind}, lngOffset, bProg)
    End Function
    ''' <summary>
    ''' Unicode selects UTF-16 little-endian with two bytes per character, so "AB" becomes 41 00 42
    ''' 00. Otherwise ASCII is used, which turns characters outside ASCII into '?'. An empty string
    ''' gives an empty pattern and returns -1.
    ''' </summary>
    Public Function Find(file As IO.FileStream, strFind As String, lngOffset As Long, bProg As Boolean, Unicode As Boolean) As Long
        If Unicode Then
            Return Find(file, System.Text.Encoding.Unicode.GetBytes(strFind), lngOffset, bProg)
        Else
            Return Find(file, System.Text.Encoding.ASCII.GetBytes(strFind), lngOffset, bProg)
        End If
    End Function
    ''' <summary>
    ''' Array counterpart of the string search, with the same encoding choice.
    ''' </summary>
    Public Function Find(bD() As Byte, strFind As String, lngOffset As Long, bProg As Boolean, Unicode As Boolean) As Long
        If Unicode Then
            Return Find(bD, System.Text.Encoding.Unicode.GetBytes(strFind), lngOffset, bProg)
        Else
            Return Find(bD, System.Text.Encoding.ASCII.GetBytes(strFind), lngOffset, bProg)
        End If
    End Function
End Class
