<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchForData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tbString = New System.Windows.Forms.TextBox()
        Me.cbUnicode = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.hexBoxEntry = New Be.Windows.Forms.HexBox()
        Me.rbText = New System.Windows.Forms.RadioButton()
        Me.cbMatchCase = New System.Windows.Forms.CheckBox()
        Me.rbHex = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'tbString
        '
        Me.tbString.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbString.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbString.Location = New System.Drawing.Point(57, 53)
        Me.tbString.Name = "tbString"
        Me.tbString.Size = New System.Drawing.Size(400, 24)
        Me.tbString.TabIndex = 1
        '
        'cbUnicode
        '
        Me.cbUnicode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbUnicode.AutoSize = True
        Me.cbUnicode.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUnicode.Location = New System.Drawing.Point(267, 23)
        Me.cbUnicode.Name = "cbUnicode"
        Me.cbUnicode.Size = New System.Drawing.Size(82, 22)
        Me.cbUnicode.TabIndex = 2
        Me.cbUnicode.Text = "Unicode"
        Me.cbUnicode.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(109, 227)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 27)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(296, 227)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 27)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'hexBoxEntry
        '
        Me.hexBoxEntry.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hexBoxEntry.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.hexBoxEntry.Location = New System.Drawing.Point(57, 112)
        Me.hexBoxEntry.Name = "hexBoxEntry"
        Me.hexBoxEntry.ShadowSelectionColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.hexBoxEntry.Size = New System.Drawing.Size(400, 96)
        Me.hexBoxEntry.TabIndex = 7
        '
        'rbText
        '
        Me.rbText.AutoSize = True
        Me.rbText.Checked = True
        Me.rbText.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbText.Location = New System.Drawing.Point(54, 23)
        Me.rbText.Name = "rbText"
        Me.rbText.Size = New System.Drawing.Size(54, 22)
        Me.rbText.TabIndex = 8
        Me.rbText.TabStop = True
        Me.rbText.Text = "Text"
        Me.rbText.UseVisualStyleBackColor = True
        '
        'cbMatchCase
        '
        Me.cbMatchCase.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbMatchCase.AutoSize = True
        Me.cbMatchCase.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbMatchCase.Location = New System.Drawing.Point(133, 25)
        Me.cbMatchCase.Name = "cbMatchCase"
        Me.cbMatchCase.Size = New System.Drawing.Size(104, 22)
        Me.cbMatchCase.TabIndex = 9
        Me.cbMatchCase.Text = "Match case"
        Me.cbMatchCase.UseVisualStyleBackColor = True
        '
        'rbHex
        '
        Me.rbHex.AutoSize = True
        Me.rbHex.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbHex.Location = New System.Drawing.Point(57, 84)
        Me.rbHex.Name = "rbHex"
        Me.rbHex.Size = New System.Drawing.Size(52, 22)
        Me.rbHex.TabIndex = 10
        Me.rbHex.Text = "Hex"
        Me.rbHex.UseVisualStyleBackColor = True
        '
        'SearchForData
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(483, 272)
        Me.Controls.Add(Me.rbHex)
        Me.Controls.Add(Me.cbMatchCase)
        Me.Controls.Add(Me.rbText)
        Me.Controls.Add(Me.hexBoxEntry)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cbUnicode)
        Me.Controls.Add(Me.tbString)
        Me.Name = "SearchForData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search For Data"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbString As System.Windows.Forms.TextBox
    Friend WithEvents cbUnicode As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents hexBoxEntry As Be.Windows.Forms.HexBox
    Friend WithEvents rbText As System.Windows.Forms.RadioButton
    Friend WithEvents cbMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents rbHex As System.Windows.Forms.RadioButton
End Class
