Public Class SearchForData
    Friend byteArray(0) As Byte

    Private Sub SearchForData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MKVInfo.hexboxDisplay.SelectionStart = 0
        MKVInfo.hexboxDisplay.SelectionLength = 0
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        If rbText.Checked AndAlso tbString.Text = "" Then
            ' DialogResult becomes OK only once the checks pass, so the dialog stays open; the hex
            ' copy below waits for OK too, so byteArray keeps the byte rbHex_CheckedChanged drops.
            DialogResult = DialogResult.None
            LogError("Please specify a string to search for")
        ElseIf rbHex.Checked AndAlso hexBoxEntry.ByteProvider.Length = 0 Then
            DialogResult = DialogResult.None
            LogError("One of the two fields must be specified.")
        Else
            DialogResult = DialogResult.OK
        End If

        If rbHex.Checked AndAlso DialogResult = DialogResult.OK Then
            Dim dbp As Be.Windows.Forms.DynamicByteProvider
            ' The cast holds because rbHex_CheckedChanged sets a DynamicByteProvider whenever
            ' rbHex becomes checked.
            dbp = CType(hexBoxEntry.ByteProvider, Be.Windows.Forms.DynamicByteProvider)
            byteArray = dbp.Bytes.ToArray()
        End If

    End Sub

    Private Sub rbHex_CheckedChanged(sender As Object, e As EventArgs) Handles rbHex.CheckedChanged
        tbString.Enabled = False
        hexBoxEntry.Enabled = True
        hexBoxEntry.ByteProvider = New Be.Windows.Forms.DynamicByteProvider(byteArray)
        ' Drops the single byte byteArray is declared with, so the entry box starts empty.
        hexBoxEntry.ByteProvider.DeleteBytes(0, 1)
        hexBoxEntry.Focus()
    End Sub

    Private Sub rbText_CheckedChanged(sender As Object, e As EventArgs) Handles rbText.CheckedChanged
        tbString.Enabled = True
        hexBoxEntry.Enabled = False
    End Sub

    Private Sub cbMatchCase_CheckedChanged(sender As Object, e As EventArgs) Handles cbMatchCase.CheckedChanged
        ' With the same check in cbUnicode_CheckedChanged, Unicode is never left ticked without
        ' match case, since a Unicode search matches the bytes exactly.
        If cbUnicode.Checked AndAlso Not cbMatchCase.Checked Then
            LogError("Case insensitive matching for Unicode not supported.")
            cbMatchCase.Checked = True
        End If
    End Sub

    Private Sub cbUnicode_CheckedChanged(sender As Object, e As EventArgs) Handles cbUnicode.CheckedChanged
        If cbUnicode.Checked AndAlso Not cbMatchCase.Checked Then
            LogError("Case insensitive matching for Unicode not supported.")
            cbMatchCase.Checked = True
        End If
    End Sub

End Class
