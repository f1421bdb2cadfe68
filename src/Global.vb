' Shared state and helpers for reading EBML-style element headers and values from a BinaryReader,
' and for turning those values into display text. GetID reads an element's variable-length ID and
' then, through GetDataSize, its variable-length size, leaving the reader at the start of the
' element's data and recording header sizes in an MKID and in IDPlusLen. The dataTypes table maps
' a one-character type code to a reader delegate and a display delegate, and GetReadFunction and
' GetDisplayFunction look them up. The display functions read the shared displayHex flag, the
' block formatters add the shared lastClusterTimecode, and LogErrorAbortIgnore sets the shared
' cancel flag when the user chooses Abort.
Imports System.IO
Imports System.Text
Imports System.BitConverter
Module [Global]

	Friend Const MajorVersion As Integer = 0
	Friend Const MinorVersion As Integer = 1

	Friend fileName As String

	''' <summary>
	''' One element header as read by GetID: the ID as hex text, the stream offset of the first ID
	''' byte, the data length (-1 when it could not be read), and the byte counts of the ID field
	''' and of the size field.
	''' </summary>
	Structure MKID
		Dim ID As String
		Dim offset As Long
		Dim len As Long
		Dim IDLen As Integer
        Dim dsLen As Integer
		Sub New(ByVal i As String, ByVal o As Long, ByVal l As Long, ByVal idl As Integer, ByVal d As Integer)
			ID = i
			offset = o
			len = l
			IDLen = idl
            dsLen = d
		End Sub
	End Structure

	''' <summary>
	''' Links a type code to its reader and formatter; the "m" entry has Nothing for both, so
	''' lookups for a container return Nothing.
	''' </summary>
	Structure DataType
		Dim chType As Char
		Dim description As String
		Dim ReadFunction As ReadObject
		Dim DisplayFunction As DisplayObject
		Sub New(c As Char, d As String, r As ReadObject, dobj As DisplayObject)
			chType = c
			description = d
			ReadFunction = r
			DisplayFunction = dobj
		End Sub
	End Structure

	'each data type is designated by a character representing it's state table type
	' u = unsigned integer; big endian, can be 1-8 bytes long
	' i = signed integer; big endian, can be 1-8 bytes long
	' s = printable ASCII characters (0x20 to 0x7E), zero padded when needed
	' 8 = string encoded with UTF-8
	' b = binary data, 0 or more bytes
	' f = floating point number, big endian, either 4 or 8 bytes
	' d = date, 8 bytes; signed 8 bytes integer in nanoseconds with 0 indicating the precise
	'		beginning of the millennium (2001-01-01T00:00:00,000000000 UTC)
	' m = container element

	Public dataTypes() As DataType = { _
	  New DataType("m"c, "Master", Nothing, Nothing), _
	  New DataType("u"c, "unsigned int", AddressOf ReadUint, AddressOf DisplayUint), _
	  New DataType("i"c, "signed int", AddressOf ReadInt, AddressOf DisplayInt), _
	  New DataType("s"c, "string", AddressOf ReadString, AddressOf DisplayString), _
	  New DataType("8"c, "UTF-8 string", AddressOf ReadUTF8, AddressOf DisplayUTF8), _
	  New DataType("b"c, "binary", AddressOf ReadBinary, AddressOf DisplayBinary), _
	  New DataType("f"c, "float", AddressOf ReadFloat, AddressOf DisplayFloat), _
	  New DataType("d"c, "date", AddressOf ReadDate, AddressOf DisplayDate)}

	Friend Structure Level1Element
		Dim name As String
		Dim offset As Long

		Sub New(ByVal n As String, ByVal o As Long)
			name = n
			offset = o
		End Sub
	End Structure

	Structure MKVTags
		Dim name As String
		Dim artist As String
		Dim director As String
		Dim producer As String
		Dim screenWriter As String
		Dim studio As String
		Dim comment As String
		Dim genre As String
		Dim releaseDate As String
		Dim kind As String
		Dim description As String
		Dim longDescription As String
		Dim contentRating As String
		Dim sortName As String
		Dim copyright As String
		Dim encodingTool As String
		Dim encodedBy As String
		Dim keywords As String
		Dim duration As Long
        Dim chapters() As chapData
        Dim coverArt As coverData
        Dim MuxApp As String
        Dim WriteApp As String
        Dim title As String
        Dim nameToggle As Boolean
        Dim artistToggle As Boolean
        Dim directorToggle As Boolean
        Dim producerToggle As Boolean
        Dim screenwriterToggle As Boolean
        Dim studioToggle As Boolean
        Dim commentToggle As Boolean
        Dim genreToggle As Boolean
        Dim releaseDateToggle As Boolean
        Dim kindToggle As Boolean
        Dim descriptionToggle As Boolean
        Dim longDescriptionToggle As Boolean
        Dim contentRatingToggle As Boolean
        Dim sortNameToggle As Boolean
        Dim copyrightToggle As Boolean
        Dim encodingToolToggle As Boolean
        Dim encodedByToggle As Boolean
        Dim keywordsToggle As Boolean
        Dim chaptersToggle As Boolean
        Dim coverArtToggle As Boolean
    End Structure

    Public Structure chapData
        Dim title As String
        Dim startTime As UInteger
        Dim endTime As UInteger
        Dim UID As Long
    End Structure

    Public Structure coverData
        Dim filename As String
        Dim mimeType As String 'application/x-bmp
        Dim data As Byte()
    End Structure

    Friend lastDir As String

    ''' <summary>
    ''' Header size (ID bytes plus size bytes) of the last element whose length GetID could read; an
    ''' element with length -1 leaves the earlier value in place.
    ''' </summary>
    Friend IDPlusLen As Long
    ''' <summary>
    ''' Base added to each block's relative timecode by DisplayBlock and DisplaySimpleBlock, so the
    ''' caller must set it for the current cluster before formatting its blocks.
    ''' </summary>
    Friend lastClusterTimecode As Decimal

    ' Delegate types to hold the read & display functions
    Friend Delegate Function ReadObject(ByVal br As BinaryReader, ByVal len As Long) As Object
    Friend Delegate Function DisplayObject(ByVal o As Object) As String

    Friend segmentOffset As Long
    Friend skipClusters As Boolean
    Friend displayHex As Boolean
    Friend mandatoryItemsHash As New Hashtable
    Friend NameToID As New Hashtable
    Friend SeekTargets As New ArrayList
    Friend expandAll As Boolean
    Friend hexEdit As Boolean

    Friend cancel As Boolean


    ' This function should always be called just before reading the data length.
    '  This should be accomplished by either recording BR.BaseStream.Position
    '  or by calling GetID to get the ID.
    Friend Function GetID(ByVal br As BinaryReader) As MKID
        Dim thisElement As MKID
        Dim thisID As String

        Dim i As Integer
        Dim b As Byte

        ' Recorded before any byte is consumed, so offset and IDLen are measured from the first ID
        ' byte.
        Dim startOffset As Long = br.BaseStream.Position

        b = br.ReadByte()
        Dim lenID As Integer = IDLength(b)

        ' Each byte is appended as hex without zero padding, so 1A 45 DF A3 gives "1A45DFA3",
        ' while a byte below 0x10 adds only one character.
        thisID = b.ToString("X")
        ' The first byte is already read, so lenID - 1 more bytes complete the ID; with lenID = 1
        ' the loop runs zero times.
        For i = 0 To lenID - 2
            b = br.ReadByte()
            thisID = thisID & b.ToString("X")
        Next i

        thisElement.ID = thisID
        thisElement.offset = startOffset
        thisElement.IDLen = br.BaseStream.Position - startOffset

        ' dsLen is filled through the ByRef argument; if the first size byte is 0xFF it stays 0
        ' and len is -1.
        thisElement.len = GetDataSize(br, thisElement.dsLen)
        If thisElement.len <> -1 Then
            IDPlusLen = br.BaseStream.Position - startOffset
        End If

        GetID = thisElement
    End Function

    ' IDLength returns the number from 1 to 4 of bytes an ID should have based on the leading byte.
    ' B is the leading byte to be examined to determine the length.
    Friend Function IDLength(ByVal b As Byte) As Integer
        ' Only the top nibble decides the length: 0x1A has nibble 1 and gives 4 bytes, 0x42 has
        ' nibble 4 and gives 2, 0xA3 has nibble 10 and gives 1. A zero nibble also gives 4.
        b = b >> 4
        If b >= 8 Then
            Return 1
        ElseIf b >= 4 Then
            Return 2
        ElseIf b >= 2 Then
            Return 3
        Else
            Return 4
        End If
    End Function

    ' The return is the total length of the field, including the ID.
    Friend Function DataSizeLength(ByVal b As Byte) As Integer

        ' A zero top nibble means the marker bit lies in the low nibble, so it is moved up and 4
        ' is added: 0x08 becomes 0x80, giving 1 + 4 = 5 bytes, and 0x01 becomes 0x10, giving 4 + 4
        ' = 8.
        If b >> 4 = 0 Then
            b = b << 4
            Return IDLength(b) + 4
        Else
            Return IDLength(b)
        End If

    End Function

    Friend Function GetDataSize(ByVal br As BinaryReader, ByRef fieldLen As Integer) As Long
        Dim result As Long = 0
        Try
            Dim pos As Integer
            Dim b As Byte = br.ReadByte

            ' Only a single 0xFF byte is recognised as the unknown-length marker; the caller
            ' receives -1.
            If b = 255 Then
                LogError("Unknown length not supported.")
                Return -1
            End If

            ' DataSizeLength tells us how many bytes to read
            fieldLen = DataSizeLength(b)

            If fieldLen = 1 Then
                ' Drops the marker bit of a one-byte size: 0x85 gives 5.
                Return b And 127
            ElseIf fieldLen < 8 Then
                ' clear the length marker bit from the first byte
                result = b Xor (1 << (8 - fieldLen))
            End If

            ' For an 8-byte size (first byte 0x01) result is still 0 here, so the marker byte adds
            ' nothing and the next 7 bytes make up the value. Example: 40 10 has fieldLen 2, 0x40
            ' Xor 0x40 = 0, then (0 << 8) + 0x10 = 16.
            For pos = 0 To fieldLen - 2
                '  make room in the number for another byte
                b = br.ReadByte
                result = result << 8
                '  read the next byte and or in with the rest
                result += b
            Next pos
        Catch ex As Exception
            ' Any read failure, including end of stream, is reported and turned into -1, the same
            ' value used for an unknown length.
            MsgBox("Failed reading file at " & br.BaseStream.Position)
            Return -1
        End Try
        Return result
    End Function

    Friend Function NumberToByteArray(ByVal num As Double, ByVal len As Integer) As Byte()
        ' CLng rounds to the nearest integer, with halves going to the even value, before the Long
        ' overload does the work.
        Return NumberToByteArray(CLng(num), len)
    End Function

    ''' <summary>
    ''' Takes the lowest len bytes of num, most significant first: 258 with len 2 gives {01, 02}.
    ''' BitConverter yields least significant first on little-endian hardware, hence the reversed
    ''' copy; len must be 1 to 8.
    ''' </summary>
    Friend Function NumberToByteArray(ByVal num As Long, ByVal len As Integer) As Byte()
        Dim result(len - 1) As Byte
        Dim littleEndian() As Byte = System.BitConverter.GetBytes(num)
        Dim pos As Integer = 0
        For i As Integer = (len - 1) To 0 Step -1
            result(pos) = littleEndian(i)
            pos += 1
        Next
        Return result
    End Function

    Friend Function GetReadFunction(ByVal ch As Char) As ReadObject
        ' Linear search over the table; an unknown code returns Nothing.
        For Each typ As DataType In dataTypes
            If typ.chType = ch Then Return typ.ReadFunction
        Next
        Return Nothing
    End Function

    Friend Function GetDisplayFunction(ByVal ch As Char) As DisplayObject
        For Each typ As DataType In dataTypes
            If typ.chType = ch Then Return typ.DisplayFunction
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Big-endian accumulation; len 0 returns 0, and with len 8 the first byte's top bit becomes
    ''' the sign bit.
    ''' </summary>
    Friend Function ReadLong(ByVal br As BinaryReader, ByVal len As Long) As Long
        Dim result As Long = 0
        For pos As Integer = 0 To len - 1
            result = result << 8
            Dim Readbyte As Byte = br.ReadByte
            result += Readbyte
        Next
        Return result
    End Function

    ''' <summary>
    ''' Same big-endian accumulation as ReadLong but unsigned, so an 8-byte value with the top bit
    ''' set stays positive.
    ''' </summary>
    Friend Function ReadUint(ByVal br As BinaryReader, ByVal len As Long) As ULong
        Dim result As ULong
        For pos As Long = 0 To len - 1
            result = result << 8
            Dim readbyte As Byte = br.ReadByte
            result += readbyte
        Next
        Return result
    End Function

    Friend Function ReadInt(ByVal br As BinaryReader, ByVal len As Long) As Long
        Dim result As Long
        ' With len 8 the first byte's top bit lands directly in the sign bit, so no extension is
        ' needed.
        For pos As Integer = 0 To len - 1
            result = result << 8
            Dim Readbyte As Byte = br.ReadByte
            result += Readbyte
        Next
        ' Extends the sign of a value shorter than 8 bytes, so D8 gives -40.
        If len > 0 AndAlso len < 8 AndAlso result >= (1L << (8 * len - 1)) Then result -= 1L << (8 * len)
        Return result
    End Function

    Friend Function ReadString(ByVal br As BinaryReader, ByVal len As Long) As String
        ' ReadBytes returns fewer bytes at end of stream, giving a shorter string. ASCII decoding
        ' turns bytes above 0x7F into "?". The zero padding at the end is dropped.
        Dim result() As Byte = br.ReadBytes(len)
        Return (New ASCIIEncoding).GetString(result).TrimEnd(ChrW(0))
    End Function

    Friend Function ReadUTF8(ByVal br As BinaryReader, ByVal len As Long) As String
        ' Same as ReadString but decoded as UTF-8, so multi-byte characters survive; trailing zero
        ' padding is dropped the same way.
        Dim result() As Byte = br.ReadBytes(len)
        Return (New UTF8Encoding).GetString(result).TrimEnd(ChrW(0))
    End Function

    Friend Function ReadBinary(ByVal br As BinaryReader, ByVal len As Long) As Byte()
        Return br.ReadBytes(len)
    End Function

    Friend Function ReadFloat(ByVal br As BinaryReader, ByVal len As Long) As Double
        Dim b4() As Byte
        Dim b4Reorder(3) As Byte
        Dim b8() As Byte
        Dim b8Reorder(7) As Byte

        ' The stored bytes are big-endian and BitConverter expects the machine's little-endian
        ' order, so each case reverses them. Any len other than 4 reads exactly 8 bytes.
        Select Case len
            Case 4
                b4 = br.ReadBytes(4)
                b4Reorder(0) = b4(3)
                b4Reorder(1) = b4(2)
                b4Reorder(2) = b4(1)
                b4Reorder(3) = b4(0)
                Return ToSingle(b4Reorder, 0)
            Case Else
                b8 = br.ReadBytes(8)
                b8Reorder(0) = b8(7)
                b8Reorder(1) = b8(6)
                b8Reorder(2) = b8(5)
                b8Reorder(3) = b8(4)
                b8Reorder(4) = b8(3)
                b8Reorder(5) = b8(2)
                b8Reorder(6) = b8(1)
                b8Reorder(7) = b8(0)
                Return ToDouble(b8Reorder, 0)
        End Select
    End Function

    Friend Function ReadDate(ByVal br As BinaryReader, ByVal len As Long) As Date
        Dim temp As Long = ReadInt(br, len)
        ' Nanoseconds become 100-nanosecond ticks by dividing by 100, rounding to nearest:
        ' 1,000,000,000 gives 10,000,000 ticks, one second after 2001-01-01 00:00:00.
        Return (New Date(2001, 1, 1)).Add(New TimeSpan(CLng(temp / 100)))
    End Function

    Friend Function DisplayLong(ByVal o As Object) As String
        ' Hex of a negative Long gives its 16-digit two's-complement form.
        If displayHex Then Return "0X" & Hex(CLng(o)) Else Return CLng(o).ToString
    End Function

    Friend Function DisplayUint(ByVal o As Object) As String
        If displayHex Then Return "0X" & Hex(CULng(o)) Else Return CULng(o).ToString
    End Function

    Friend Function DisplayInt(ByVal o As Object) As String
        ' Hex output has no padding: 255 shows as "0XFF".
        If displayHex Then Return "0X" & Hex(CInt(o)) Else Return CInt(o).ToString
    End Function

    Friend Function DisplayString(ByVal o As Object) As String
        Return CStr(o)
    End Function

    Friend Function DisplayUTF8(ByVal o As Object) As String
        Return CStr(o)
    End Function

    Friend Function DisplayBinary(ByVal o As Object) As String
        Dim sb As New System.Text.StringBuilder
        Dim bTemp() As Byte = CType(o, Byte())

        ' More than 16 bytes shows only the first 16, each followed by a space, then "...".
        If bTemp.Length > 16 Then
            For i As Integer = 0 To 15
                If displayHex Then
                    sb.Append("0X" & Hex(bTemp(i)) & " ")
                Else
                    sb.Append(bTemp(i).ToString & " ")
                End If
            Next
            Return sb.ToString & "..."
        End If

        For Each b As Byte In bTemp
            If displayHex Then
                sb.Append("0X" & Hex(b) & " ")
            Else
                sb.Append(b.ToString & " ")
            End If
        Next

        ' Removes the trailing space left by the last byte; an empty array gives an empty string.
        If sb.Length > 1 Then
            sb.Remove(sb.Length - 1, 1)
        End If

        Return sb.ToString
    End Function

    Friend Function DisplayFloat(ByVal o As Object) As String
        Return CDbl(o).ToString
    End Function

    Friend Function DisplayDate(ByVal o As Object) As String
        ' Uses the current culture's short date and short time formats.
        Return CDate(o).ToShortDateString & " " & CDate(o).ToShortTimeString
    End Function

    Friend Function DisplayBlock(ByVal bytes() As Byte) As String
        Dim sb As New System.Text.StringBuilder
        Dim trackNumber, f As Integer
        Dim lacing As Integer
        Dim timecode As Decimal

        Dim sLacing() As String = {"no", "Xiph", "EBML", "fixed-size"}

        ' A block starts with the track number as a variable-length integer, then a signed two-byte
        ' timecode, then a flags byte. f is the byte count of the track number, so it indexes the
        ' timecode. Example: 81 00 64 gives track 1 and timecode 100 / 1000 = 0.1.
        f = GetIntFromBytes(bytes, 0, trackNumber)
        ' The two timecode bytes are swapped before ToInt16, which reads machine (little-endian)
        ' order, so FF FF gives -1 and -0.001.
        timecode = ToInt16({bytes(f + 1), bytes(f)}, 0) / 1000
        f += 2
        Dim flags As Integer = bytes(f)
        ' Lacing is bits 1 and 2 of the flags byte and indexes sLacing: flags 0x06 gives 3,
        ' "fixed-size".
        lacing = (flags And &H6) >> 1

        sb.Append(" (")
        sb.Append("track number " & trackNumber & ", ")
        ' Shows the relative timecode and its sum with lastClusterTimecode.
        sb.Append("timecode " & timecode & " = " & (timecode + lastClusterTimecode) & ", ")
        sb.Append(sLacing(lacing) & " lacing)")
        Return sb.ToString
    End Function

    Friend Function DisplaySimpleBlock(ByVal bytes() As Byte) As String
        Dim sb As New System.Text.StringBuilder
        Dim trackNumber, f As Integer
        Dim lacing As Integer
        Dim timecode As Decimal
        Dim bKey As Boolean

        Dim sLacing() As String = {"no", "Xiph", "EBML", "fixed-size"}

        f = GetIntFromBytes(bytes, 0, trackNumber)
        ' Header layout matches DisplayBlock: variable-length track number, swapped signed
        ' two-byte timecode in thousandths, then the flags byte.
        timecode = ToInt16({bytes(f + 1), bytes(f)}, 0) / 1000
        f += 2
        Dim flags As Integer = bytes(f)

        ' Bit 0x80 of the flags marks a keyframe; the And result is nonzero exactly when that bit
        ' is set.
        If flags And &H80 Then bKey = True
        lacing = (flags And &H6) >> 1

        sb.Append(" (")
        If bKey Then sb.Append("key, ")
        sb.Append("track number " & trackNumber & ", ")
        sb.Append("timecode " & timecode & " = " & (timecode + lastClusterTimecode) & ", ")
        sb.Append(sLacing(lacing) & " lacing)")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Decodes the variable-length number at the front of the array into field and returns its byte
    ''' count: 81 gives field 1 and 1, and 40 02 gives field 2 and 2.
    ''' </summary>
    Function GetIntFromBytes(ByVal bytes() As Byte, ByVal start As Integer, ByRef field As Integer) As Integer
        Dim length As Integer
        length = DataSizeLength(bytes(0))
        If length = 1 Then
            field = bytes(0) And 127
        Else
            field = bytes(0) Xor (1 << (8 - length))
            For J As Integer = 1 To length - 1
                field = field << 8
                field += bytes(J)
            Next
        End If
        Return length
    End Function

    Friend Sub LogStatus(ByVal s As String)
        ' Clearing first keeps only the latest message in the status strip.
        MKVInfo.ssStatus.Items.Clear()
        MKVInfo.ssStatus.Items.Add(s)
    End Sub

    Friend Sub LogError(ByVal s As String)
        MsgBox(s)
    End Sub

    ''' <summary>
    ''' Only Abort changes state, by setting the shared cancel flag; Retry is reported as
    ''' unavailable and behaves like Ignore.
    ''' </summary>
    Friend Sub LogErrorAbortIgnore(ByVal s As String)
        Dim result As MsgBoxResult
        result = MsgBox(s, MsgBoxStyle.AbortRetryIgnore)
        Select Case result
            Case MsgBoxResult.Abort
                cancel = True
            Case MsgBoxResult.Retry
                MsgBox("Retry, not available.  Ignoring.")
            Case MsgBoxResult.Ignore
                ' do nothing
            Case Else
                MsgBox("Invalid return from msgbox: " & result.ToString)
        End Select
    End Sub

End Module
