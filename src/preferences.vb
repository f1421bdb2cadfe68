''' <summary>
''' Lets the user pick a font, starting from the tvItems font, then previews it on lblCurrentFont
''' and keeps it in newFont.
''' </summary>
Public Class Preferences

    Friend newFont As Font = MKVInfo.tvItems.Font

    Private Sub btnChooseFont_Click(sender As Object, e As EventArgs) Handles btnChooseFont.Click
        Dim fontDialog As New FontDialog
        fontDialog.FontMustExist = True
        fontDialog.Font = MKVInfo.tvItems.Font
        ' Cancelling leaves newFont and the preview as they were.
        If fontDialog.ShowDialog() = DialogResult.OK Then
            newFont = fontDialog.Font
            lblCurrentFont.Font = newFont
        End If
    End Sub
End Class
