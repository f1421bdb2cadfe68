Imports MKVDisplay

Public Class WindowTests

    <Fact>
    Public Sub HexViewSelectsANodesBytesAndSavesTypedBytes()
        Ui.Run(
            Sub()
                Dim fn = Ui.OpenCopy("sample.mkv")
                Dim width = Ui.Main.Width
                Ui.Click("mnuHexEdit_Click")
                Dim hb = Ui.Main.hexboxDisplay
                Assert.True(hb.Visible)
                Assert.Equal(width + hb.RequiredWidth + 5, Ui.Main.Width)

                Dim docType = Ui.Node("DocType")
                Ui.Call("tvItems_NodeMouseClick", Ui.Main.tvItems, New TreeNodeMouseClickEventArgs(docType, MouseButtons.Left, 1, 0, 0))
                Assert.Equal(21L, hb.SelectionStart)
                Assert.Equal(11L, hb.SelectionLength)

                SearchTests.Enter("0x17")
                Ui.Click("mnuGoToAddress_Click")
                Assert.Equal(23L, hb.SelectionStart)
                Assert.Equal(4L, hb.SelectionLength)

                hb.ByteProvider.WriteByte(24, AscW("M"c))
                Ui.Messages.Clear()
                Ui.Answer = DialogResult.Yes
                Ui.Click("mnuHexEdit_Click")
                Ui.Answer = DialogResult.OK
                Assert.Equal({fn & " has changed.  Save changes?"}, Ui.Messages)
                Assert.False(hb.Visible)
                Assert.Equal(width, Ui.Main.Width)
                Assert.Equal("Matroska", Text.Encoding.ASCII.GetString(File.ReadAllBytes(fn), 24, 8))
            End Sub)
    End Sub

End Class
