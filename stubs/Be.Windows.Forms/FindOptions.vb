' Stand-in for the Be.Windows.Forms.HexBox package (not served here): the options passed to HexBox.Find.

Public Enum FindType
    Text
    Hex
End Enum

Public Class FindOptions
    ' Text searches compare the Latin-1 bytes of Text; Hex searches compare the bytes of Hex exactly.
    Public Property Type As FindType = FindType.Text
    Public Property MatchCase As Boolean
    Public Property Text As String
    Public Property Hex As Byte()
End Class
