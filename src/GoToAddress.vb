Public Class GoToAddress

    ''' <summary>
    ''' Set only when type is "address" and parsing succeeds.
    ''' </summary>
    Friend addr As Long
    Friend type As String

    Private Sub btnGo_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnGo.Click

        If tbAddress.Text = "" Then
            LogError("Please enter an " & type & ".")
            ' DialogResult becomes OK only at the end, once the checks pass, so the dialog stays
            ' open for correction.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        If type = "address" Then
            ' tbAddress upper-cases typed input, so the text is lowercased before the "0x" check.
            Dim tempAddr As String = tbAddress.Text.Trim.ToLower

            ' The user can enter a hex address by prefixing the address with "0x"
            If tempAddr.StartsWith("0x") Then
                ' HexNumber parsing rejects the prefix, so it is removed first.
                tempAddr = tempAddr.Substring(2)
                If Not (Long.TryParse(tempAddr, Globalization.NumberStyles.HexNumber, Nothing, addr)) Then
                    LogError(tbAddress.Text & " is not a valid hex address.")
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            Else
                If Not (Long.TryParse(tbAddress.Text.Trim, addr)) Then
                    LogError(tbAddress.Text & " is not a valid decimal address.")
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            End If

        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
