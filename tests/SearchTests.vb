Imports MKVDisplay

Public Class SearchTests

    Friend Shared Sub Enter(text As String)
        Ui.OnDialog =
            Sub(f)
                Dim g = CType(f, GoToAddress)
                g.tbAddress.Text = text
                g.btnGo.PerformClick()
            End Sub
    End Sub

    <Fact>
    Public Sub GoToAddressRefusesBadEntriesThenSelectsTheElement()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                Dim stillOpen As Boolean
                Ui.OnDialog =
                    Sub(f)
                        Dim g = CType(f, GoToAddress)
                        g.btnGo.PerformClick()
                        ' Looked at once the dialog's own loop has taken the click's result.
                        g.BeginInvoke(
                            Sub()
                                stillOpen = g.Visible
                                If Not stillOpen Then Return
                                g.tbAddress.Text = "0xZZ"
                                g.btnGo.PerformClick()
                                g.BeginInvoke(
                                    Sub()
                                        stillOpen = g.Visible
                                        If Not stillOpen Then Return
                                        g.tbAddress.Text = "0x1E"
                                        g.btnGo.PerformClick()
                                    End Sub)
                            End Sub)
                    End Sub
                Ui.Click("mnuGoToAddress_Click")
                Assert.True(stillOpen)
                Assert.Equal(2, Ui.Messages.Count)
                Assert.Equal("Please enter an address.", Ui.Messages(0))
                Assert.EndsWith("is not a valid hex address.", Ui.Messages(1))
                Assert.StartsWith("DocType @ 21", Ui.Selected())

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
                Assert.Equal("Seek @ 63 size(14)", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.Equal("Seek @ 77 size(14)", Ui.Selected())
                Enter("Seeks")
                Ui.Click("mnuFindElementByName_Click")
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
                Assert.Equal("Timecode @ 594 size(3) = 0", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.Equal({"End of file."}, Ui.Messages)
            End Sub)
    End Sub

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
                Assert.True(Ui.Main.hexboxDisplay.Visible)
                Assert.StartsWith("MuxingApp @ 239", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("WritingApp @ 255", Ui.Selected())
                Ui.Click("mnuFindNext_Click")
                Assert.StartsWith("TagString @ 477", Ui.Selected())
                Assert.Empty(Ui.Messages)
                Ui.Click("mnuFindNext_Click")
                Assert.Equal({"End of file."}, Ui.Messages)

                FindData(
                    Sub(s)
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
                Dim stillOpen As Boolean
                Ui.OnDialog =
                    Sub(f)
                        Dim s = CType(f, SearchForData)
                        s.rbHex.Checked = True
                        s.btnOK.PerformClick()
                        s.BeginInvoke(
                            Sub()
                                stillOpen = s.Visible
                                If Not stillOpen Then Return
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
    Public Sub ADialogLetGoAfterAMessageDoesNotTakeTheProgramDown()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Ui.Messages.Clear()
                For i = 1 To 8
                    Ui.OnDialog =
                        Sub(f)
                            Dim g = CType(f, GoToAddress)
                            g.btnGo.PerformClick()
                            g.BeginInvoke(Sub() If g.Visible Then g.btnCancel.PerformClick())
                        End Sub
                    Ui.Click("mnuGoToAddress_Click")
                Next
                Assert.Equal(8, Ui.Messages.Count)
            End Sub)
        ' Finalizing an undisposed dialog that owned a message box kills Mono's finalizer thread.
        For i = 1 To 3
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
