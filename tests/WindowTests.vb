Imports MKVDisplay

''' <summary>
''' Tests of the hex view, saving edits, saved preferences and window bounds, and the build output.
''' All but the last share Ui's one main window, so each puts back what it turns on.
''' </summary>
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
                ' Opening the hex view widens the window by the hex box's RequiredWidth plus 5.
                Assert.Equal(width + hb.RequiredWidth + 5, Ui.Main.Width)

                Dim docType = Ui.Node("DocType")
                Ui.Call("tvItems_NodeMouseClick", Ui.Main.tvItems, New TreeNodeMouseClickEventArgs(docType, MouseButtons.Left, 1, 0, 0))
                ' A left click on a node selects that element's bytes in the hex view: DocType
                ' starts at 21 and spans 11 bytes.
                Assert.Equal(21L, hb.SelectionStart)
                Assert.Equal(11L, hb.SelectionLength)

                SearchTests.Enter("0x17")
                Ui.Click("mnuGoToAddress_Click")
                ' Go To Address selects from the entered address 0x17 = 23, not from DocType's
                ' start at 21.
                Assert.Equal(23L, hb.SelectionStart)
                Assert.Equal(4L, hb.SelectionLength)

                ' This changes only the byte provider; the file is written when closing the hex
                ' view is answered Yes.
                hb.ByteProvider.WriteByte(24, AscW("M"c))
                Ui.Messages.Clear()
                Ui.Answer = DialogResult.Yes
                Ui.Click("mnuHexEdit_Click")
                Ui.Answer = DialogResult.OK
                Assert.Equal({fn & " has changed.  Save changes?"}, Ui.Messages)
                Assert.False(hb.Visible)
                ' Closing the hex view gives back exactly the width it added.
                Assert.Equal(width, Ui.Main.Width)
                Assert.Equal("Matroska", Text.Encoding.ASCII.GetString(File.ReadAllBytes(fn), 24, 8))

                ' Another file opened beside unsaved edits: they are offered for saving first.
                Ui.Click("mnuHexEdit_Click")
                hb.ByteProvider.WriteByte(24, AscW("N"c))
                Ui.Answer = DialogResult.Yes
                ' fn still names the old copy. Opening a new copy first prompts to save the old
                ' copy's edit, which Yes writes.
                Ui.OpenCopy("sample.mkv")
                Ui.Answer = DialogResult.OK
                Assert.Equal(fn & " has changed.  Save changes?", Ui.Messages.Last())
                Assert.Equal("Natroska", Text.Encoding.ASCII.GetString(File.ReadAllBytes(fn), 24, 8))
                Ui.Click("mnuHexEdit_Click")
            End Sub)
    End Sub

    <Fact>
    Public Sub PreferencesAndBoundsAreRestoredAtTheNextStart()
        Ui.Run(
            Sub()
                ' Before any file is opened, as at the start.
                Global.MKVDisplay.Global.fileName = Nothing
                Ui.OnDialog =
                    Sub(f)
                        Dim p = CType(f, Preferences)
                        p.cbHexEdit.Checked = True
                        p.cbDisplayHex.Checked = True
                        ' GenericMonospace at 14 points is checked in the new window below.
                        p.newFont = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 14)
                        p.btnOK.PerformClick()
                    End Sub
                Ui.Click("mnuPreferences_Click")
                ' With no file open, the hex-edit preference does not show the hex view yet.
                Assert.False(Ui.Main.hexboxDisplay.Visible)
                ' The hex view opens with the file.
                Ui.OpenCopy("sample.mkv")
                Assert.True(Ui.Main.hexboxDisplay.Visible)
                ' Back to the defaults in this window; the saved settings stay.
                Ui.Click("mnuHexEdit_Click")
                Ui.Click("mnuDisplayHex_Click")
                ' The global is reset by hand so that only the saved setting can bring it back in
                ' NewWindow.
                Global.MKVDisplay.Global.hexEdit = False

                Dim w = NewWindow()
                Assert.True(Global.MKVDisplay.Global.hexEdit)
                Assert.True(w.mnuDisplayHex.Checked)
                Assert.Equal(Drawing.FontFamily.GenericMonospace.Name, w.tvItems.Font.FontFamily.Name)
                Assert.Equal(14.0F, w.tvItems.Font.Size)
                w.Location = New Drawing.Point(30, 40)
                w.Size = New Drawing.Size(640, 480)
                ' Closing the window stores its bounds, which the next new window reads.
                w.Close()

                w = NewWindow()
                Assert.Equal(New Drawing.Rectangle(30, 40, 640, 480), w.Bounds)
                w.Close()
                ' These globals are reset so later tests see the defaults.
                Global.MKVDisplay.Global.hexEdit = False
                Global.MKVDisplay.Global.displayHex = False
            End Sub)
    End Sub

    ''' <summary>
    ''' A second main window, as the next start makes it; Load fills the shared tables again.
    ''' </summary>
    Private Shared Function NewWindow() As MKVInfo
        ' The tables are emptied so the new window's Load fills them from scratch, as at a real
        ' start.
        GenCode.MKVItems.Clear()
        Global.MKVDisplay.Global.NameToID.Clear()
        Global.MKVDisplay.Global.mandatoryItemsHash.Clear()
        Dim w As New MKVInfo()
        w.Show()
        Return w
    End Function

    <Fact>
    Public Sub HelpFileIsBuiltBesideTheProgram()
        Dim dir = Ui.Folder
        Assert.True(File.Exists(Path.Combine(dir, "MKVDisplay.exe")))
        Dim chm = Path.Combine(dir, "mkvdisplay.chm")
        ' A compiled HTML help file starts with the ASCII signature ITSF.
        Assert.Equal("ITSF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(chm), 0, 4))
    End Sub

End Class
