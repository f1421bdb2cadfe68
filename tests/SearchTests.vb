Imports MKVDisplay

''' <summary>
''' Tests for the Go To Address, Find Element and Find Data commands. Each test opens a fresh copy
''' of sample.mkv on the one shared main window and clears Messages, so only its own message boxes
''' are counted.
''' </summary>
Public Class SearchTests

    ''' <summary>
    ''' Whether the dialog was still shown when the last ClickThen looked.
    ''' </summary>
    Private Shared stillOpen As Boolean

    ''' <summary>
    ''' Clicks button, then looks once the dialog's own loop has taken the click's result, and runs
    ''' [next] if the dialog is still shown.
    ''' </summary>
    Private Shared Sub ClickThen(button As Button, [next] As Action)
        ' The form is taken before the click, because a click that is accepted can close the
        ' dialog.
        Dim f = button.FindForm()
        ' Reset here so that, if the dialog closed before the check runs, the caller sees False.
        stillOpen = False
        ' The Go/OK handler runs at once. A refused entry opens a message box, which Ui's timer
        ' answers with Answer.
        button.PerformClick()
        ' Mono runs a BeginInvoke callback while its loop waits for a message, before the loop looks
        ' whether its form is closing; a timer tick is such a message, so the look follows it.
        Dim t As New Timer With {.Interval = 1}
        ' The tick disposes the timer first, so it fires only once.
        AddHandler t.Tick,
            Sub()
                t.Dispose()
                ' Later queues the check behind the dialog's own loop. Anything [next] throws
                ' closes f and is rethrown by Ui.Run, so a failed step cannot leave the dialog
                ' hanging.
                Ui.Later(f,
                    Sub()
                        stillOpen = f.Visible
                        ' If the click closed the dialog, [next] is skipped and stillOpen stays
                        ' False, which the test's Assert.True(stillOpen) then reports.
                        If stillOpen Then [next]()
                    End Sub)
            End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' AnswerDialogs clears OnDialog after one use, so this must be set again before each menu
    ''' click. The same GoToAddress form serves Go To Address, Find Element by Name and Find Element
    ''' by ID.
    ''' </summary>
    Friend Shared Sub Enter(text As String)
        Ui.OnDialog = Sub(f) Enter(CType(f, GoToAddress), text)
    End Sub

    ''' <summary>
    ''' Unlike ClickThen, this does not check whether the dialog stayed open after the click.
    ''' </summary>
    Private Shared Sub Enter(g As GoToAddress, text As String)
        g.tbAddress.Text = text
        g.btnGo.PerformClick()
    End Sub

    <Fact>
    Public Sub GoToAddressRefusesBadEntriesThenSelectsTheElement()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                ' The chain works in three steps: an empty entry is refused first, then "0xZZ" is
                ' refused, then "0x1E" is accepted. Each step runs only if the dialog survived the
                ' click before it.
                Ui.OnDialog =
                    Sub(f)
                        Dim g = CType(f, GoToAddress)
                        ClickThen(g.btnGo,
                            Sub()
                                g.tbAddress.Text = "0xZZ"
                                ClickThen(g.btnGo, Sub() Enter(g, "0x1E"))
                            End Sub)
                    End Sub
                Ui.Click("mnuGoToAddress_Click")
                Assert.True(stillOpen)
                ' There is one message per refused entry; the accepted entry opens none.
                Assert.Equal(2, Ui.Messages.Count)
                Assert.Equal("Please enter an address.", Ui.Messages(0))
                Assert.EndsWith("is not a valid hex address.", Ui.Messages(1))
                ' 0x1E is 30, which lies inside DocType's bytes 21 to 31, so the element holding
                ' the address is selected.
                Assert.StartsWith("DocType @ 21", Ui.Selected())

                ' OnDialog was used up by the first dialog, so it is armed again for this second
                ' one.
                Enter("229")
                Ui.Click("mnuGoToAddress_Click")
                Assert.StartsWith("TimecodeScale @ 224", Ui.Selected())
            End Sub)
    End Sub

    <Fact>
    Public Sub FindElementByNameThenFindNext()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                Enter("Seek")
                Ui.Click("mnuFindElementByName_Click")
                ' The two Seeks are adjacent: 63 + 14 = 77, which is where Find Next lands.
                Assert.Equal("Seek @ 63 size(14)", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.Equal("Seek @ 77 size(14)", Ui.Selected())
                Enter("Seeks")
                Ui.Click("mnuFindElementByName_Click")
                ' This is the only message, so the earlier name search and Find Next opened none.
                ' The rejected name leaves no new selection.
                Assert.Equal({"Seeks is not a valid element name."}, Ui.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub FindElementByIdThenEndOfFile()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                Enter("E7")
                Ui.Click("mnuFindElementByID_Click")
                ' E7 is read as the Matroska Timecode ID.
                Assert.Equal("Timecode @ 594 size(3) = 0", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                ' The sample holds no later Timecode, so Find Next reports the end of the file.
                Assert.Equal({"End of file."}, Ui.Messages)
            End Sub)
    End Sub

    ''' <summary>
    ''' fill runs through Ui.Later, and OK is clicked straight after it without checking whether the
    ''' dialog stayed open.
    ''' </summary>
    Private Shared Sub FindData(fill As Action(Of SearchForData))
        Ui.OnDialog =
            Sub(f)
                Dim s = CType(f, SearchForData)
                fill(s)
                s.btnOK.PerformClick()
            End Sub
        Ui.Click("mnuFindData_Click")
    End Sub

    <Fact>
    Public Sub FindDataByTextThenFindNextToTheEnd()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                FindData(Sub(s) s.tbString.Text = "lavf")
                ' A data search shows the hex view, which this test closes at its end because the
                ' main window is shared with later tests.
                Assert.True(Ui.Main.hexboxDisplay.Visible)
                Assert.StartsWith("MuxingApp @ 239", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("WritingApp @ 255", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("TagString @ 477", Ui.Selected())
                ' No message is shown while hits remain.
                Assert.Empty(Ui.Messages)
                Ui.Click("mnuFindNext_Click")
                Assert.Equal({"End of file."}, Ui.Messages)

                FindData(
                    Sub(s)
                        ' With Match Case on, the upper-case text matches none of the three hits
                        ' found above.
                        s.tbString.Text = "LAVF"
                        s.cbMatchCase.Checked = True
                    End Sub)
                Assert.Equal("String LAVF was not found.", Ui.Messages.Last())
                Ui.Click("mnuHexEdit_Click")
            End Sub)
    End Sub

    <Fact>
    Public Sub FindDataByHexBytes()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                Ui.OnDialog =
                    Sub(f)
                        Dim s = CType(f, SearchForData)
                        ' Hex is chosen with an empty byte entry, so the first OK is refused with
                        ' the message asserted below, and ClickThen goes on.
                        s.rbHex.Checked = True
                        ClickThen(s.btnOK,
                            Sub()
                                ' Text and back to Hex after the refused entry.
                                s.rbText.Checked = True
                                s.rbHex.Checked = True
                                ' 4D BB is the Matroska Seek ID, so the search stops at the two
                                ' Seek headers at 63 and 77.
                                CType(s.hexBoxEntry.ByteProvider, Be.Windows.Forms.DynamicByteProvider).Bytes.AddRange({&H4D, &HBB})
                                s.btnOK.PerformClick()
                            End Sub)
                    End Sub
                Ui.Click("mnuFindData_Click")
                Assert.True(stillOpen)
                Assert.StartsWith("Seek @ 63", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("Seek @ 77", Ui.Selected())
                Assert.Equal({"One of the two fields must be specified."}, Ui.Messages)
                Ui.Click("mnuHexEdit_Click")
            End Sub)
    End Sub

    <Fact>
    Public Sub AFilePastTwoGigabytesIsReadAndSearchedToItsEnd()
        ' The sample's Tags, Cluster and Cues again after a skipped cluster of 2 GiB (a sparse file),
        ' with the first TagName's ID made unknown as in UnknownIdBecomesJunkAndParsingGoesOn.
        Const tags As Long = 2835L + (1L << 31)
        ' tail(22) sits at tags + 22 = 2147486505 once written. That is the second byte of the ID
        ' that is reported at 2147486504.
        Dim tail = File.ReadAllBytes(Path.Combine(Ui.Folder, "data", "sample.mkv")).Skip(446).ToArray()
        tail(22) = &HA4
        Ui.Run(
            Sub()
                ' Skip Clusters is turned on so the 2 GiB cluster is stepped over; it is turned
                ' off again at the end with the answer No.
                Ui.Click("mnuSkipClusters_Click")
                Ui.Messages.Clear()
                ' Message boxes opened while reading the patched file are closed with Ignore.
                Ui.Answer = DialogResult.Ignore
                Dim fn = Ui.OpenCopy("sample.mkv",
                    Sub(b)
                        For i = 0 To 6
                            ' This writes tags + tail.Length - 52, the length from offset 52 to
                            ' the grown file's end, big-endian into bytes 45 to 51, with the
                            ' lowest byte at 51.
                            b(51 - i) = CByte(((tags + tail.Length - 52) >> (8 * i)) And &HFF)
                        Next
                    End Sub,
                    Sub(fs)
                        fs.Position = fs.Length
                        ' A Cluster header (ID 1F43B675) with an 8-byte size of 2^31 is appended
                        ' at the copy's old end.
                        fs.Write({&H1F, &H43, &HB6, &H75, 1, 0, 0, 0, &H80, 0, 0, 0}, 0, 12)
                        ' Seeking past the end and writing grows the file, and the unwritten gap
                        ' reads as zeros.
                        fs.Position = tags
                        fs.Write(tail, 0, tail.Length)
                    End Sub)
                Ui.Answer = DialogResult.OK
                ' These offsets above 2^31 show that positions are kept past the 32-bit range.
                Assert.Equal("Junk @ 2147486504 size(1)", Ui.Node("Junk").Text)
                Assert.Equal("Cues @ 2147488813 size(47)", Ui.Node("Segment").LastNode.Text)

                ' Find Next from the copied Tags reaches its TagString, as text and as bytes.
                FindData(Sub(s) s.tbString.Text = "lavf")
                ' 2147486483 is tags, the start of the copied Tags. Going there makes Find Next
                ' search on from it.
                Enter("2147486483")
                Ui.Click("mnuGoToAddress_Click")
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("TagString @ 2147486514", Ui.Selected())
                FindData(
                    Sub(s)
                        s.rbHex.Checked = True
                        CType(s.hexBoxEntry.ByteProvider, Be.Windows.Forms.DynamicByteProvider).Bytes.AddRange({&H4C, &H61, &H76, &H66})
                    End Sub)
                Enter("2147486483")
                Ui.Click("mnuGoToAddress_Click")
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("TagString @ 2147486514", Ui.Selected())
                ' The only message across the open and both searches is the unknown-ID report from
                ' reading.
                Assert.Equal({"No record for ID 45A4 at 2147486504"}, Ui.Messages)

                Ui.Click("mnuHexEdit_Click")
                Ui.Answer = DialogResult.No
                Ui.Click("mnuSkipClusters_Click")
                Ui.Answer = DialogResult.OK
                ' OpenCopy leaves its temporary copy behind, and this one is over 2 GiB.
                File.Delete(fn)
            End Sub)
    End Sub

    <Fact>
    Public Sub ADialogLetGoAfterAMessageDoesNotTakeTheProgramDown()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                For i = 1 To 8
                    Ui.OnDialog =
                        Sub(f)
                            Dim g = CType(f, GoToAddress)
                            ' Go with an empty entry opens the refusal message box.
                            g.btnGo.PerformClick()
                            ' Cancel is queued behind that message box and clicked only if the
                            ' dialog is still shown.
                            g.BeginInvoke(Sub() If g.Visible Then g.btnCancel.PerformClick())
                        End Sub
                    Ui.Click("mnuGoToAddress_Click")
                Next
                ' One refusal message is recorded per round.
                Assert.Equal(8, Ui.Messages.Count)
            End Sub)
        ' Finalizing an undisposed dialog that owned a message box kills Mono's finalizer thread.
        For i = 1 To 3
            ' Collecting three times forces the let-go dialogs to be finalized now. The Run below
            ' then checks that the program still answers.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Next
        Ui.Run(
            Sub()
                Enter("0x17")
                Ui.Click("mnuGoToAddress_Click")
                Assert.StartsWith("DocType @ 21", Ui.Selected())
            End Sub)
    End Sub

End Class
