' Stand-in for the Be.Windows.Forms.HexBox package (not served here): a hex view and editor that
' shows a byte provider as lines of 16 bytes.

Public Class HexBox
    Inherits Control

    Private Const PerLine As Integer = 16
    Private Const EdgeGap As Integer = 4
    Private WithEvents vsb As New VScrollBar()
    Private _provider As IByteProvider
    Private _selStart, _selLength, _topLine, _findPos As Long
    Private _scrollScale As Long = 1
    Private _halfByte As Boolean        ' the first digit of the byte at the caret has been typed
    Private _abortFind As Boolean
    Private _mono As Font
    Private _cw, _lineH As Integer

    Public Property ColumnInfoVisible As Boolean
    Public Property LineInfoVisible As Boolean
    Public Property StringViewVisible As Boolean
    ''' <summary>
    ''' GroupSize and UseFixedBytesPerLine are only stored: this stub always draws 16 bytes per line
    ''' with no group separators. The package's HexBox instead fits the bytes per line to its width
    ''' when UseFixedBytesPerLine is False.
    ''' </summary>
    Public Property GroupSize As Integer = 4
    Public Property UseFixedBytesPerLine As Boolean
    Public Property ShadowSelectionColor As Color = Color.FromArgb(100, 60, 188, 255)

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                 ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        TabStop = True
        BackColor = SystemColors.Window
        vsb.Dock = DockStyle.Right
        vsb.Visible = False
        Controls.Add(vsb)
        MakeFont()
    End Sub

    Private _vsbVisible As Boolean
    Public Property VScrollBarVisible As Boolean
        Get
            Return _vsbVisible
        End Get
        Set(value As Boolean)
            _vsbVisible = value
            vsb.Visible = value
        End Set
    End Property

    Public Property ByteProvider As IByteProvider
        Get
            Return _provider
        End Get
        Set(value As IByteProvider)
            _provider = value
            Me.Select(0, 0)
        End Set
    End Property

    Public Property SelectionStart As Long
        Get
            Return _selStart
        End Get
        Set(value As Long)
            _selStart = Math.Max(0, value)
            _halfByte = False
            Invalidate()
        End Set
    End Property

    Public Property SelectionLength As Long
        Get
            Return _selLength
        End Get
        Set(value As Long)
            _selLength = Math.Max(0, value)
            _halfByte = False
            Invalidate()
        End Set
    End Property

    ' Selects and scrolls the start into view.
    Public Overloads Sub [Select](start As Long, length As Long)
        _selStart = Math.Max(0, start)
        _selLength = Math.Max(0, length)
        _halfByte = False
        ScrollByteIntoView(_selStart)
    End Sub

    Public Sub ScrollByteIntoView(index As Long)
        Dim line As Long = Math.Max(0, index) \ PerLine
        If line < _topLine Then _topLine = line
        If line >= _topLine + VisibleLines() Then _topLine = line - VisibleLines() + 1
        UpdateScrollBar()
        Invalidate()
    End Sub

    ' Offset column, 16 bytes in hex, string view and scroll bar.
    Public ReadOnly Property RequiredWidth As Integer
        Get
            Return If(StringViewVisible, StringX() + PerLine * _cw, HexX() + PerLine * 3 * _cw) + EdgeGap +
                   If(_vsbVisible, vsb.Width, 0)
        End Get
    End Property

    Public ReadOnly Property CurrentFindingPosition As Long
        Get
            Return _findPos
        End Get
    End Property

    Public Sub AbortFind()
        _abortFind = True
    End Sub

    ' Searches from the end of the selection and selects the match. Returns its position, -1 when
    ' there is none, -2 when AbortFind was called meanwhile.
    Public Function Find(options As FindOptions) As Long
        Dim pattern() As Byte = Nothing
        _abortFind = False
        If _provider Is Nothing Then Return -1
        If options.Type = FindType.Hex Then
            pattern = options.Hex
        ElseIf options.Text IsNot Nothing Then
            pattern = System.Text.Encoding.GetEncoding(28591).GetBytes(options.Text)
        End If
        If pattern Is Nothing OrElse pattern.Length = 0 Then Return -1

        ' Bytes are compared through fold, which lowers ASCII letters unless case matters.
        Dim fold(255) As Byte
        Dim ignoreCase As Boolean = options.Type = FindType.Text AndAlso Not options.MatchCase
        For i As Integer = 0 To 255
            fold(i) = CByte(If(ignoreCase AndAlso i >= 65 AndAlso i <= 90, i + 32, i))
        Next
        Dim n As Integer = pattern.Length
        Dim pat(n - 1) As Byte
        For i As Integer = 0 To n - 1
            pat(i) = fold(pattern(i))
        Next

        ' 64 KB blocks that overlap by n - 1 bytes, so a match across a block boundary is found.
        Dim total As Long = _provider.Length
        Dim pos As Long = _selStart + _selLength
        Dim buf(65536 + n - 2) As Byte
        _findPos = pos
        Do While pos + n <= total
            Dim got As Integer = ReadBlock(pos, buf, CInt(Math.Min(buf.Length, total - pos)))
            If got < n Then Exit Do
            For i As Integer = 0 To got - n
                If fold(buf(i)) = pat(0) Then
                    Dim j As Integer = 1
                    Do While j < n AndAlso fold(buf(i + j)) = pat(j)
                        j += 1
                    Loop
                    If j = n Then
                        _findPos = pos + i
                        Me.Select(pos + i, n)
                        Return pos + i
                    End If
                End If
            Next
            pos += got - n + 1
            _findPos = pos
            Application.DoEvents()
            If _abortFind Then Return -2
        Loop
        Return -1
    End Function

    Private Sub MakeFont()
        _mono = New Font(FontFamily.GenericMonospace, Font.Size)
        Dim sz As Size = TextRenderer.MeasureText("0000000000000000", _mono, New Size(10000, 1000), TextFormatFlags.NoPadding)
        _cw = CInt(Math.Ceiling(sz.Width / 16.0))
        _lineH = Math.Max(sz.Height, _mono.Height)
    End Sub

    Private Function OffsetDigits() As Integer
        If _provider Is Nothing Then Return 8
        Return Math.Max(8, _provider.Length.ToString("X").Length)
    End Function

    Private Function HexX() As Integer
        Return EdgeGap + If(LineInfoVisible, (OffsetDigits() + 2) * _cw, 0)
    End Function

    Private Function StringX() As Integer
        Return HexX() + (PerLine * 3 + 1) * _cw
    End Function

    Private Function TopY() As Integer
        Return If(ColumnInfoVisible, _lineH + 4, 2)
    End Function

    Private Function VisibleLines() As Integer
        Return Math.Max(1, (ClientSize.Height - TopY()) \ _lineH)
    End Function

    ' The caret may sit just past the data only when the provider can grow.
    Private Function MaxCaret() As Long
        If _provider Is Nothing Then Return 0
        If _provider.SupportsInsertBytes() Then Return _provider.Length
        Return Math.Max(0, _provider.Length - 1)
    End Function

    Private Sub UpdateScrollBar()
        Dim vis As Integer = VisibleLines()
        Dim maxTop As Long = Math.Max(0, If(_provider Is Nothing, 0, MaxCaret() \ PerLine + 1) - vis)
        _topLine = Math.Max(0, Math.Min(_topLine, maxTop))
        ' Scroll bar values are Integers, so huge providers scroll several lines per step.
        _scrollScale = maxTop \ 1000000000 + 1
        vsb.LargeChange = vis
        vsb.Maximum = CInt(maxTop \ _scrollScale) + vis - 1
        vsb.Value = CInt(_topLine \ _scrollScale)
        vsb.Enabled = maxTop > 0
    End Sub

    ' Reads count bytes at index in one go where the provider allows it.
    Private Function ReadBlock(index As Long, buf() As Byte, count As Integer) As Integer
        If count <= 0 Then Return 0
        If TypeOf _provider Is FileByteProvider Then Return CType(_provider, FileByteProvider).ReadBlock(index, buf, count)
        For i As Integer = 0 To count - 1
            buf(i) = _provider.ReadByte(index + i)
        Next
        Return count
    End Function

    ' Only the lines on screen are read and drawn.
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim fore As Color = If(Enabled, ForeColor, SystemColors.GrayText)
        Dim hx As Integer = HexX()
        Dim sx As Integer = StringX()
        Dim flags As TextFormatFlags = TextFormatFlags.NoPadding Or TextFormatFlags.NoPrefix
        g.Clear(If(Enabled, BackColor, SystemColors.Control))
        For i As Integer = 0 To PerLine - 1
            If ColumnInfoVisible Then TextRenderer.DrawText(g, i.ToString("X2"), _mono, New Point(hx + i * 3 * _cw, 2), SystemColors.GrayText, flags)
        Next
        If _provider Is Nothing Then Exit Sub

        Dim vis As Integer = VisibleLines() + 1
        Dim first As Long = _topLine * PerLine
        Dim buf(vis * PerLine - 1) As Byte
        Dim got As Integer = ReadBlock(first, buf, CInt(Math.Max(0, Math.Min(buf.Length, _provider.Length - first))))
        Dim lines As Long = Math.Min(vis, MaxCaret() \ PerLine + 1 - _topLine)
        Dim selBrush As New SolidBrush(If(Focused, SystemColors.Highlight, ShadowSelectionColor))
        Dim selFore As Color = If(Focused, SystemColors.HighlightText, fore)
        For ln As Integer = 0 To CInt(lines) - 1
            Dim y As Integer = TopY() + ln * _lineH
            If LineInfoVisible Then TextRenderer.DrawText(g, (first + ln * PerLine).ToString("X" & OffsetDigits()), _mono, New Point(EdgeGap, y), fore, flags)
            For i As Integer = 0 To Math.Min(PerLine, got - ln * PerLine) - 1
                Dim p As Long = first + ln * PerLine + i
                Dim b As Byte = buf(ln * PerLine + i)
                Dim c As Color = fore
                If p >= _selStart AndAlso p < _selStart + _selLength Then
                    ' The gap after a selected byte is filled too when the next one is selected.
                    g.FillRectangle(selBrush, hx + i * 3 * _cw, y, If(i < PerLine - 1 AndAlso p + 1 < _selStart + _selLength, 3, 2) * _cw, _lineH)
                    If StringViewVisible Then g.FillRectangle(selBrush, sx + i * _cw, y, _cw, _lineH)
                    c = selFore
                End If
                TextRenderer.DrawText(g, b.ToString("X2"), _mono, New Point(hx + i * 3 * _cw, y), c, flags)
                If StringViewVisible Then TextRenderer.DrawText(g, If(b >= 32 AndAlso b < 127, ChrW(b).ToString(), "."), _mono, New Point(sx + i * _cw, y), c, flags)
            Next
        Next
        selBrush.Dispose()

        ' The caret: a bar before the byte, or before its second digit once the first is typed.
        Dim cl As Long = _selStart \ PerLine - _topLine
        If Focused AndAlso _selLength = 0 AndAlso cl >= 0 AndAlso cl < vis Then
            Using br As New SolidBrush(fore)
                g.FillRectangle(br, hx + CInt(_selStart Mod PerLine) * 3 * _cw + If(_halfByte, _cw, 0), TopY() + CInt(cl) * _lineH, 2, _lineH)
            End Using
        End If
    End Sub

    Private Sub HexBox_Changed(sender As Object, e As EventArgs) Handles Me.FontChanged, Me.Resize, Me.GotFocus, Me.LostFocus
        If _mono Is Nothing OrElse _mono.Size <> Font.Size Then MakeFont()
        UpdateScrollBar()
        Invalidate()
    End Sub

    Private Sub vsb_Scroll(sender As Object, e As ScrollEventArgs) Handles vsb.Scroll
        _topLine = e.NewValue * _scrollScale
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        _topLine -= If(Math.Abs(e.Delta) >= 40, CInt(e.Delta * 3 / 120), Math.Sign(e.Delta))
        UpdateScrollBar()
        Invalidate()
    End Sub

    ' A click places the caret on the byte under the mouse, in the hex or the string column.
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        ' A click only moves the caret; dragging does not extend a selection, unlike in the
        ' package's HexBox.
        MyBase.OnMouseDown(e)
        Focus()
        If _provider Is Nothing Then Exit Sub
        Dim col As Integer = Math.Max(0, e.X - HexX()) \ (3 * _cw)
        If StringViewVisible AndAlso e.X >= StringX() Then col = (e.X - StringX()) \ _cw
        Dim line As Long = _topLine + Math.Max(0, e.Y - TopY()) \ _lineH
        _selStart = Math.Min(line * PerLine + Math.Min(col, PerLine - 1), MaxCaret())
        _selLength = 0
        _halfByte = False
        Invalidate()
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ' Typed characters reach the box rather than a mnemonic on the form.
    Protected Overrides Function IsInputChar(charCode As Char) As Boolean
        Return True
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If _provider Is Nothing Then Exit Sub
        ' Only the arrows, Backspace and Delete are handled. The package's HexBox also moves by
        ' page and with Home and End, extends the selection with Shift, and offers copy and paste.
        Select Case e.KeyCode
            Case Keys.Left : MoveCaret(-1)
            Case Keys.Right : MoveCaret(1)
            Case Keys.Up : MoveCaret(-PerLine)
            Case Keys.Down : MoveCaret(PerLine)
            Case Keys.Back, Keys.Delete : DeleteAtCaret(e.KeyCode = Keys.Back)
            Case Else : Exit Sub
        End Select
        e.Handled = True
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        Dim digit As Integer = "0123456789ABCDEF".IndexOf(Char.ToUpper(e.KeyChar))
        If digit < 0 OrElse _provider Is Nothing Then Exit Sub
        TypeDigit(digit)
        e.Handled = True
    End Sub

    Private Sub MoveCaret(delta As Integer)
        If _selStart + delta >= 0 AndAlso _selStart + delta <= MaxCaret() Then _selStart += delta
        Me.Select(_selStart, 0)
    End Sub

    ' The first digit writes the high half of the byte at the caret (appending a byte at the end
    ' when the provider can grow); the second writes the low half and moves the caret on.
    Private Sub TypeDigit(digit As Integer)
        Dim p As Long = _selStart
        If _selLength > 0 Then _halfByte = False
        _selLength = 0
        If _halfByte Then
            _provider.WriteByte(p, CByte((_provider.ReadByte(p) And &HF0) Or digit))
            _halfByte = False
            _selStart = Math.Min(p + 1, MaxCaret())
        Else
            If p < _provider.Length Then
                _provider.WriteByte(p, CByte((digit << 4) Or (_provider.ReadByte(p) And &HF)))
            ElseIf p = _provider.Length AndAlso _provider.SupportsInsertBytes() Then
                _provider.InsertBytes(p, New Byte() {CByte(digit << 4)})
            Else
                Exit Sub
            End If
            _halfByte = True
        End If
        ScrollByteIntoView(_selStart)
    End Sub

    ' Backspace removes the byte before the caret (or the half-typed one), Delete the one at it.
    Private Sub DeleteAtCaret(back As Boolean)
        If Not _provider.SupportsDeleteBytes() Then Exit Sub
        Dim p As Long = _selStart
        If back AndAlso Not _halfByte Then
            If p = 0 Then Exit Sub
            p -= 1
            _provider.DeleteBytes(p, 1)
        ElseIf p < _provider.Length Then
            _provider.DeleteBytes(p, 1)
        End If
        Me.Select(Math.Min(p, MaxCaret()), 0)
    End Sub
End Class
