Imports IxsaLin

''' <summary>
''' clsSearch as a licensed caller uses it: made with the serial of the drive that holds the
''' application, then searching a byte array, the same bytes as a file, and through its dialog.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)> Public Class SearchTests
    ''' <summary>
    ''' These four bytes are written twice by MakeData and found by most tests. Because the rest of
    ''' the data is zeros, they can match only where they were copied.
    ''' </summary>
    Private Shared ReadOnly Pattern As Byte() = {&HDE, &HAD, &HBE, &HEF}

    ''' <summary>
    ''' The serial of the drive that holds the application, read from the drive itself.
    ''' </summary>
    Private Shared Function DriveSerial() As Integer
        ' The first character of the base directory is taken as the drive letter and compared with
        ' each drive's Path.
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory.Substring(0, 1)
        ' First throws if no drive path starts with that character, so the test fails before any
        ' clsSearch is made.
        Return New IWshRuntimeLibrary.FileSystemObject().Drives.First(Function(d) d.Path.StartsWith(root)).SerialNumber
    End Function

    ''' <summary>
    ''' 300000 bytes with the pattern at 10 and across the 196608 segment boundary at 196606.
    ''' </summary>
    Private Shared Function MakeData() As Byte()
        ' data(299999) gives 300000 zero bytes. The copy at 196606 fills 196606 to 196609, so two
        ' bytes fall before 196608 and two after it, and the match spans the boundary.
        Dim data(299999) As Byte
        Pattern.CopyTo(data, 10)
        Pattern.CopyTo(data, 196606)
        Return data
    End Function

    Private Shared Function MakeFile(data As Byte()) As FileStream
        Dim name As String = Path.GetTempFileName()
        File.WriteAllBytes(name, data)
        ' The file is returned open for reading so that the same bytes can be searched as a
        ' stream. The caller disposes it.
        Return New FileStream(name, FileMode.Open, FileAccess.Read)
    End Function

    <Test> Public Sub WrongSerialIsRefused()
        ' NUnit's Assert.Throws(Of Exception) needs exactly System.Exception, not a derived type,
        ' from a serial one above the drive's. The matching serial must construct and Close
        ' without error.
        Assert.Throws(Of Exception)(Sub() Call New clsSearch(DriveSerial() + 1).Close())
        Assert.DoesNotThrow(Sub() Call New clsSearch(DriveSerial()).Close())
    End Sub

    <Test> Public Sub ArrayAndStreamFindTheSameMatchPastAnOffsetInALaterSegment()
        Dim search As New clsSearch(DriveSerial())
        Dim data As Byte() = MakeData()
        Using file As FileStream = MakeFile(data)
            ' An offset of 140000 skips the match at 10, so both the array and the stream
            ' overloads must return the boundary match at 196606.
            Assert.That(search.Find(data, Pattern, 140000, False), [Is].EqualTo(196606))
            Assert.That(search.Find(file, Pattern, 140000, False), [Is].EqualTo(196606))
            ' The stream was already searched once, so this call checks that the position left by
            ' the earlier search does not hide the match at 10.
            Assert.That(search.Find(file, Pattern, 0, False), [Is].EqualTo(10))
        End Using
    End Sub

    <Test> Public Sub NothingAtOrAfterTheOffsetGivesMinusOne()
        Dim search As New clsSearch(DriveSerial())
        Dim data As Byte() = MakeData()
        Using file As FileStream = MakeFile(data)
            ' 196607 is one past the start of the last match. A match that only partly lies after
            ' the offset does not count, so the result is -1.
            Assert.That(search.Find(data, Pattern, 196607, False), [Is].EqualTo(-1))
            Assert.That(search.Find(file, Pattern, 196607, False), [Is].EqualTo(-1))
        End Using
    End Sub

    <Test> Public Sub ValuesAreSearchedAsBigEndianBytes()
        Dim search As New clsSearch(DriveSerial())
        Dim data As Byte() = MakeData()
        Using file As FileStream = MakeFile(data)
            ' The long is searched as DE AD BE EF 00 00 00 00. At 10 that sequence also occurs,
            ' because bytes 14 to 17 are zero, but the offset of 100 skips it, leaving 196606.
            Assert.That(search.Find(file, &HDEADBEEF00000000L, 100, False), [Is].EqualTo(196606))
            ' &HADBEEF00 is searched as AD BE EF 00, which is the pattern's last three bytes plus
            ' the zero at 14, so the match starts at 11.
            Assert.That(search.Find(data, CInt(&HADBEEF00), 0, False), [Is].EqualTo(11))
            ' &HBEEFS is a Short, searched as BE EF. From offset 20 the first occurrence is 196606
            ' + 2 = 196608, just after the boundary.
            Assert.That(search.Find(file, &HBEEFS, 20, False), [Is].EqualTo(196608))
            ' The single byte EF first occurs at 13. Offset 14 skips it, leaving 196609.
            Assert.That(search.Find(data, CByte(&HEF), 14, False), [Is].EqualTo(196609))
        End Using
    End Sub

    <Test> Public Sub UnicodeStringIsSearchedAsUtf16()
        Dim search As New clsSearch(DriveSerial())
        Dim data(99999) As Byte
        ' The ASCII copy at 70000 and the UTF-16 copy at 80000 cannot match each other's search,
        ' because the UTF-16 bytes carry a zero after each letter. The last argument of Find
        ' therefore alone decides which offset is found.
        Text.Encoding.ASCII.GetBytes("index").CopyTo(data, 70000)
        Text.Encoding.Unicode.GetBytes("index").CopyTo(data, 80000)
        Using file As FileStream = MakeFile(data)
            Assert.That(search.Find(file, "index", 0, False, True), [Is].EqualTo(80000))
            Assert.That(search.Find(data, "index", 0, False, True), [Is].EqualTo(80000))
            Assert.That(search.Find(data, "index", 0, False, False), [Is].EqualTo(70000))
            ' An empty string gives -1 from both overloads instead of matching at the offset.
            Assert.That(search.Find(data, "", 0, False, False), [Is].EqualTo(-1))
            Assert.That(search.Find(file, "", 0, False, False), [Is].EqualTo(-1))
        End Using
    End Sub

    <Test> Public Sub CancelOnTheProgressWindowEndsTheSearch()
        Dim search As New clsSearch(DriveSerial())
        ' 16 * 65536 zero bytes never contain Pattern, so without Cancel the search would run to
        ' the end and leave the bar at Maximum.
        Dim data(16 * 65536 - 1) As Byte
        Dim bar As GSProgressBar = Nothing
        ' A Windows Forms timer raises Tick on this STA thread from the message loop, so the
        ' handler can act only while Find's progress window is handling messages.
        Dim clicker As New Timer With {.Interval = 1}
        AddHandler clicker.Tick, Sub()
                                     For Each f As Form In Application.OpenForms
                                         ' The progress form is matched by its type name string,
                                         ' not by a type reference.
                                         If f.GetType().Name = "frmProg" Then
                                             ' The timer is stopped first so that later ticks
                                             ' cannot click again.
                                             clicker.Stop()
                                             ' The bar is captured before the click so that its
                                             ' Value can still be read after Find returns.
                                             bar = f.Controls.OfType(Of GSProgressBar)().Single()
                                             f.Controls.OfType(Of Button)().Single().PerformClick()
                                             Exit For
                                         End If
                                     Next
                                 End Sub
        clicker.Start()
        Assert.That(search.Find(data, Pattern, 0, True), [Is].EqualTo(-1))
        Assert.That(bar, [Is].Not.Null, "the progress window was not shown")
        ' A Value below Maximum shows the search stopped before reaching the last segment.
        Assert.That(bar.Value, [Is].LessThan(bar.Maximum), "the search went on after Cancel")
    End Sub

    <Test> Public Sub DialogFindsTheHexItemsOffsetsInGivenData()
        Dim search As New clsSearch(DriveSerial())
        ' A file of 16 MiB is handed to the view as a stream; the bytes set after it replace it.
        Dim large As FileStream = MakeFile(New Byte(16777215) {})
        search.SetFileData(large)
        search.SetBinaryData(MakeData())
        ' The timer polls every 50 ms for the view. The first tick that finds it enters the item
        ' and starts the search, and later ticks wait for the search to end.
        Dim driver As New Timer With {.Interval = 50}
        Dim started As Boolean = False
        AddHandler driver.Tick, Sub()
                                    Dim view As Form = Application.OpenForms.OfType(Of frmSearchView)().SingleOrDefault()
                                    If view Is Nothing Then Return
                                    ' Find with True also searches nested containers such as tab
                                    ' pages. Single throws if a name is missing or repeated.
                                    Dim ctl = Function(name As String) view.Controls.Find(name, True).Single()
                                    Dim btnSearch = CType(ctl("btnSearchHex"), Button)
                                    If Not started Then
                                        ' Types the item, as a key release after typing does, and adds it.
                                        Dim hex = CType(ctl("txtHexBytes"), TextBox)
                                        hex.Text = "DEADBEEF"
                                        ' OnKeyUp is protected, so it is invoked through
                                        ' reflection on the TextBox.
                                        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(hex, {New KeyEventArgs(Keys.F)})
                                        CType(ctl("btnAddHex"), Button).PerformClick()
                                        btnSearch.PerformClick()
                                        started = True
                                    ElseIf btnSearch.Text = "Start Search" Then
                                        driver.Stop()
                                        Dim results = CType(ctl("lvwResults"), ListView)
                                        ' Column 1 shows offsets in hex: 0xA is 10 and 0x2FFFE is
                                        ' 196606. These are MakeData's matches, which shows that
                                        ' the zero-filled 16 MiB file was not the data searched.
                                        Assert.That(results.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text), [Is].EqualTo({"0xA", "0x2FFFE"}))
                                        results.Items(1).Selected = True
                                        ' GoTo on the second row closes the dialog with that row's
                                        ' offset as Result, which lets ShowDialog return.
                                        CType(ctl("btnGoTo"), Button).PerformClick()
                                    End If
                                End Sub
        driver.Start()
        ' ShowDialog blocks until the view closes, and the timer drives the whole dialog
        ' meanwhile.
        Assert.That(search.ShowDialog(Nothing, FormStartPosition.CenterScreen), [Is].EqualTo(clsSearch.Search_Errors.SEARCH_OK))
        ' Results keeps every match in decimal, while Result is only the row chosen with GoTo.
        Assert.That(search.Results, [Is].EqualTo({10, 196606}))
        Assert.That(search.Result, [Is].EqualTo(196606))
        search.Close()
        File.Delete(large.Name)
    End Sub

    <Test> Public Sub DialogReadsValuesAsHexAndStartsAgainAfterALimitOfNone()
        Dim search As New clsSearch(DriveSerial())
        Dim data(99999) As Byte
        ' 0x1A sits at 100 and 5 at 200. Every other byte is zero, so only the two values can
        ' match.
        data(100) = &H1A
        data(200) = 5
        search.SetBinaryData(data)
        Dim driver As New Timer With {.Interval = 50}
        Dim started As Boolean = False
        Dim afterNone As String = Nothing
        Dim found As String() = Nothing
        AddHandler driver.Tick, Sub()
                                    Dim view As Form = Application.OpenForms.OfType(Of frmSearchView)().SingleOrDefault()
                                    If view Is Nothing Then Return
                                    Dim ctl = Function(name As String) view.Controls.Find(name, True).Single()
                                    Dim btnSearch = CType(ctl("btnSearchValue"), Button)
                                    If Not started Then
                                        started = True
                                        CType(ctl("tabSearch"), TabControl).SelectedTab = CType(ctl("tabValue"), TabPage)
                                        ' A one-digit value with Check Reverse Order on, and one with a hex letter.
                                        For Each item As String In {"1A", "5"}
                                            ctl("txtValue").Text = item
                                            GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ctl("txtValue"), {New KeyEventArgs(Keys.D5)})
                                            CType(ctl("btnAddValue"), Button).PerformClick()
                                        Next
                                        CType(ctl("chkReverseValue"), CheckBox).Checked = True
                                        ' A result limit of 0 must leave the button back at "Start
                                        ' Search" straight after the click.
                                        ctl("txtResultsValue").Text = "0"
                                        btnSearch.PerformClick()
                                        afterNone = btnSearch.Text
                                        ' If the search stayed started, the view is closed so that
                                        ' ShowDialog returns and the assertion can report the
                                        ' failure.
                                        If afterNone <> "Start Search" Then view.Close() : Return
                                        ' A limit of 50 leaves room for both matches.
                                        ctl("txtResultsValue").Text = "50"
                                        btnSearch.PerformClick()
                                    ElseIf btnSearch.Text = "Start Search" Then
                                        driver.Stop()
                                        found = CType(ctl("lvwResults"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()
                                        view.Close()
                                    End If
                                End Sub
        driver.Start()
        search.ShowDialog(Nothing, FormStartPosition.CenterScreen)
        Assert.That(afterNone, [Is].EqualTo("Start Search"), "a search allowed no results stayed started")
        ' 0x64 is 100 and 0xC8 is 200. Finding 100 shows that "1A" was read as the hex byte 1A.
        ' Reverse order on the one-byte value 5 leaves it the same byte.
        Assert.That(found, [Is].EqualTo({"0x64", "0xC8"}))
    End Sub

    <Test> Public Sub StreamCacheReadsTheByteAtThePositionItIsGivenAndReports()
        Dim name As String = Path.GetTempFileName()
        Try
            Using file As New FileStream(name, FileMode.Open)
                For i As Integer = 0 To 99
                    file.WriteByte(CByte(i))
                Next
                ' Past 2 GiB; the file stays sparse.
                file.Position = 2600000000L
                file.WriteByte(7)
                Dim cache As New StreamCache(New StreamCacheFileStream(file))
                ' With an 8-byte cache, three reads must leave Position at 3.
                cache.CacheSize = 8
                cache.ReadByte()
                cache.ReadByte()
                cache.ReadByte()
                Assert.That(cache.Position, [Is].EqualTo(3))
                ' A new size reloads from offset 0, and reading starts there.
                cache.CacheSize = 16
                Assert.That(cache.ReadByte(), [Is].EqualTo(0))
                ' The start of the block after the loaded one.
                cache.Position = 16
                Assert.That(cache.ReadByte(), [Is].EqualTo(16))
                cache.Position = 2600000000L
                ' The long seek must load the far block and return the 7 written there.
                Assert.That(cache.ReadByte(), [Is].EqualTo(7))
            End Using
        Finally
            File.Delete(name)
        End Try
    End Sub

    <Test> Public Sub BarTakesAValueWhenMinimumEqualsMaximum()
        ' Maximum is set first so that Minimum never exceeds it. The resulting zero-width range
        ' must still accept Value 5 without throwing.
        Dim bar As New GSProgressBar With {.Maximum = 5}
        bar.Minimum = 5
        Assert.DoesNotThrow(Sub() bar.Value = 5)
    End Sub
End Class
