' Stand-in for the Be.Windows.Forms.HexBox package (not served here): the byte providers a HexBox
' shows and edits.

Public Interface IByteProvider
    ''' <summary>
    ''' This interface has no LengthChanged or Changed events and no HasChanges, ApplyChanges or
    ''' SupportsWriteByte members, unlike the package's IByteProvider. Only FileByteProvider offers
    ''' saving, through members of its own class.
    ''' </summary>
    ReadOnly Property Length As Long
    Function ReadByte(index As Long) As Byte
    Sub WriteByte(index As Long, value As Byte)
    Sub InsertBytes(index As Long, bs() As Byte)
    Sub DeleteBytes(index As Long, length As Long)
    Function SupportsInsertBytes() As Boolean
    Function SupportsDeleteBytes() As Boolean
End Interface

' A file of fixed length. Written bytes stay in memory until ApplyChanges.
Public Class FileByteProvider
    Implements IByteProvider, IDisposable

    Private Const PageSize As Integer = 4096
    Private _stream As FileStream
    Private _fileName As String
    Private _length As Long
    Private _changes As New Dictionary(Of Long, Byte)
    Private _page(PageSize - 1) As Byte
    Private _pageStart As Long = -1
    Private _pageCount As Integer

    Public Sub New(fileName As String)
        Try
            _stream = New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
        Catch ex As UnauthorizedAccessException
            _stream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        End Try
        _length = _stream.Length
        _fileName = fileName
    End Sub

    Public ReadOnly Property FileName As String
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property Length As Long Implements IByteProvider.Length
        Get
            Return _length
        End Get
    End Property

    Public Function ReadByte(index As Long) As Byte Implements IByteProvider.ReadByte
        Dim b As Byte
        If _changes.TryGetValue(index, b) Then Return b
        If index < 0 OrElse index >= _length Then Throw New ArgumentOutOfRangeException("index")
        If index < _pageStart OrElse index >= _pageStart + _pageCount OrElse _pageStart < 0 Then
            If _stream Is Nothing Then Throw New ObjectDisposedException("FileByteProvider")
            _pageStart = index - (index Mod PageSize)
            _pageCount = ReadFromFile(_pageStart, _page, PageSize)
        End If
        Return _page(CInt(index - _pageStart))
    End Function

    ' Block read for the hex box, changes included; nothing once disposed.
    Friend Function ReadBlock(index As Long, buf() As Byte, count As Integer) As Integer
        If _stream Is Nothing Then Return 0
        Dim got As Integer = ReadFromFile(index, buf, count)
        For Each kv As KeyValuePair(Of Long, Byte) In _changes
            If kv.Key >= index AndAlso kv.Key < index + got Then buf(CInt(kv.Key - index)) = kv.Value
        Next
        Return got
    End Function

    Private Function ReadFromFile(index As Long, buf() As Byte, count As Integer) As Integer
        Dim got As Integer = 0
        Dim n As Integer = 1
        _stream.Position = index
        Do While got < count AndAlso n > 0
            n = _stream.Read(buf, got, count - got)
            got += n
        Loop
        Return got
    End Function

    Public Sub WriteByte(index As Long, value As Byte) Implements IByteProvider.WriteByte
        If index < 0 OrElse index >= _length Then Throw New ArgumentOutOfRangeException("index")
        _changes(index) = value
    End Sub

    Public Sub InsertBytes(index As Long, bs() As Byte) Implements IByteProvider.InsertBytes
        Throw New NotSupportedException()
    End Sub

    Public Sub DeleteBytes(index As Long, length As Long) Implements IByteProvider.DeleteBytes
        Throw New NotSupportedException()
    End Sub

    Public Function SupportsInsertBytes() As Boolean Implements IByteProvider.SupportsInsertBytes
        Return False
    End Function

    Public Function SupportsDeleteBytes() As Boolean Implements IByteProvider.SupportsDeleteBytes
        Return False
    End Function

    Public Function HasChanges() As Boolean
        Return _changes.Count > 0
    End Function

    Public Sub ApplyChanges()
        If _changes.Count = 0 Then Exit Sub
        If _stream Is Nothing Then Throw New ObjectDisposedException("FileByteProvider")
        For Each kv As KeyValuePair(Of Long, Byte) In _changes
            _stream.Position = kv.Key
            _stream.WriteByte(kv.Value)
        Next
        _stream.Flush()
        _changes.Clear()
        _pageStart = -1
    End Sub

    ' Safe to call twice; HasChanges still answers afterwards.
    Public Sub Dispose() Implements IDisposable.Dispose
        If _stream IsNot Nothing Then _stream.Dispose()
        _stream = Nothing
        _pageStart = -1
    End Sub
End Class

' Bytes in memory that can grow and shrink.
Public Class DynamicByteProvider
    Implements IByteProvider

    Private _bytes As List(Of Byte)

    Public Sub New(data() As Byte)
        _bytes = If(data Is Nothing, New List(Of Byte)(), New List(Of Byte)(data))
    End Sub

    Public ReadOnly Property Bytes As List(Of Byte)
        Get
            Return _bytes
        End Get
    End Property

    Public ReadOnly Property Length As Long Implements IByteProvider.Length
        Get
            Return _bytes.Count
        End Get
    End Property

    Public Function ReadByte(index As Long) As Byte Implements IByteProvider.ReadByte
        Return _bytes(CInt(index))
    End Function

    ''' <summary>
    ''' Writes, inserts and deletes here raise no Changed or LengthChanged events and set no change
    ''' flag, unlike the package's DynamicByteProvider.
    ''' </summary>
    Public Sub WriteByte(index As Long, value As Byte) Implements IByteProvider.WriteByte
        _bytes(CInt(index)) = value
    End Sub

    Public Sub InsertBytes(index As Long, bs() As Byte) Implements IByteProvider.InsertBytes
        _bytes.InsertRange(CInt(index), bs)
    End Sub

    Public Sub DeleteBytes(index As Long, length As Long) Implements IByteProvider.DeleteBytes
        _bytes.RemoveRange(CInt(index), CInt(length))
    End Sub

    Public Function SupportsInsertBytes() As Boolean Implements IByteProvider.SupportsInsertBytes
        Return True
    End Function

    Public Function SupportsDeleteBytes() As Boolean Implements IByteProvider.SupportsDeleteBytes
        Return True
    End Function
End Class
