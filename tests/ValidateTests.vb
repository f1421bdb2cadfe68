Imports MKVDisplay

Public Class ValidateTests

    ''' <summary>
    ''' With again, Start is clicked once more after the first run, and the list holds both runs.
    ''' </summary>
    Private Shared Function Validate(Optional again As Boolean = False) As List(Of String)
        Dim lines As New List(Of String)
        Ui.OnDialog = Sub(f) ReadWhenDone(CType(f, Validation), lines, again)
        Ui.Click("mnuValidate_Click")
        Return lines
    End Function

    ''' <summary>
    ''' The check runs in the dialog's Load and lets the message loop run; the list is read once
    ''' the button says Start again.
    ''' </summary>
    Private Shared Sub ReadWhenDone(v As Validation, lines As List(Of String), again As Boolean)
        If v.btnStartValidation.Text <> "Start" Then
            Ui.handled.Remove(v)
            Ui.OnDialog = Sub(f) ReadWhenDone(v, lines, again)
            Return
        End If
        If again Then v.btnStartValidation.PerformClick()
        lines.AddRange(v.lbValidStatus.Items.Cast(Of String))
        v.Close()
    End Sub

    <Fact>
    Public Sub ValidateListsOnlyWhatTheFileBreaks()
        Ui.Run(
            Sub()
                Ui.OpenCopy("sample.mkv")
                Dim lines = Validate()
                Assert.Contains("There were 1 voids for 92 bytes.", lines)
                Assert.Contains("Chapters was not referenced in the Primary Seek", lines)
                Assert.DoesNotContain(lines, Function(l) l.Contains("Invalid node") OrElse l.Contains("mandatory") OrElse
                    l.Contains("No Segment Info") OrElse l.StartsWith("Segment Info was not") OrElse l.Contains("Seek at") OrElse
                    l.Contains("is greater than DocType"))
                ' A second Start finds the same again.
                Assert.Equal(lines.Concat(lines), Validate(True))

                ' A file read with Display in Hex on holds its numbers in hex: the same list.
                Ui.Click("mnuDisplayHex_Click")
                Ui.OpenCopy("sample.mkv")
                Dim hexLines = Validate()
                Ui.Click("mnuDisplayHex_Click")
                Assert.Equal(lines, hexLines)

                ' Display in Hex after a decimal read writes offsets and sizes in hex, values as read: the same list.
                Ui.OpenCopy("sample.mkv")
                Ui.Click("mnuDisplayHex_Click")
                Dim mixedLines = Validate()
                Ui.Click("mnuDisplayHex_Click")
                Assert.Equal(lines, mixedLines)
            End Sub)
    End Sub

    <Fact>
    Public Sub ValidateReportsBrokenSeeksBlocksAndMissingChildren()
        Ui.Run(
            Sub()
                ' SeekPosition of SegmentInfo 161 -> 162, the first SimpleBlock's track 1 -> 2,
                ' CodecID's ID 86 -> EC (a Void), and DocTypeReadVersion 2 -> 5.
                Ui.OpenCopy("sample.mkv",
                    Sub(b)
                        b(39) = 5
                        b(76) = &HA2
                        b(600) = &H82
                        b(349) = &HEC
                    End Sub)
                Dim lines = Validate()
                Assert.Contains("Seek at  points to 162  which should have a 1549A966 but actually has a 49A9", lines)
                Assert.Contains("Track 2 referenced in block is not valid.", lines)
                Assert.Contains("TrackEntry doesn't have mandatory subitem CodecID", lines)
                Assert.Contains("There were 2 voids for 109 bytes.", lines)
                Assert.Contains("DocTypeReadVersion (5) is greater than DocTypeVersion (4)", lines)
            End Sub)
    End Sub

    <Fact>
    Public Sub ValidateReportsATopCropWithFreeAspectRatio()
        Ui.Run(
            Sub()
                Ui.OpenCopy("blockgroups.mkv")
                Assert.Contains("Video track has unconstrained aspect ration and a top crop of 2", Validate())
            End Sub)
    End Sub

End Class
