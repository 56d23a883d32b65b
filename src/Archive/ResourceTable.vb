' Reads and writes a string table split across two streams. The main stream holds a title, a
' version, an entry count, the keys, and then per-entry text offsets and sizes. The text stream
' holds its own title and version, the total text byte count, and then all texts concatenated.
' Texts are decoded with the text encoding, and their line breaks are normalised on the way in and
' on the way out.
Imports Common
Imports Sequences

Namespace Archive
Public Class ResourceTable
  Friend Title, TextTitle As String
  Friend Version, TextVersion As Integer
  Friend Keys, Texts As String()
  Public Sub New(ByVal Entry As Streams.InputEntry, ByVal TextEntry As Streams.InputEntry)
    Dim DataReader As BinaryStream = Entry.GetStream(), TextDataReader As BinaryStream = TextEntry.GetStream()
    Dim ArraySize As Integer
    Title = ArchiveStrings.ReadString(DataReader) : Version = DataReader.ReadInt32() : ArraySize = DataReader.ReadInt32()
    ' A negative count, or one larger than the bytes left, is rejected before any array is
    ' allocated.
    If ArraySize < 0 OrElse ArraySize > DataReader.Length - DataReader.Position Then Throw New System.IO.InvalidDataException()
    ReDim Keys(ArraySize - 1) : For I As Integer = 0 To ArraySize - 1 : Keys(I) = ArchiveStrings.ReadString(DataReader) : Next
    Dim Offsets(ArraySize - 1), Sizes(ArraySize - 1) As Integer
    For I As Integer = 0 To ArraySize - 1 : Offsets(I) = DataReader.ReadInt32() : Next
    For I As Integer = 0 To ArraySize - 1 : Sizes(I) = DataReader.ReadInt32() : Next
    TextTitle = ArchiveStrings.ReadString(TextDataReader) : TextVersion = TextDataReader.ReadInt32()
    ' Text lengths are computed from consecutive offsets and the stored total, not from the stored
    ' sizes. Offsets 0, 5, 12 with a total of 20 give lengths 5, 7, 8, and the texts are then read
    ' back to back.
    Dim TotalLength As Integer = TextDataReader.ReadInt32(), Lengths() As Integer = ArrayDeltas.ToDeltas(Offsets, TotalLength)
    ReDim Texts(ArraySize - 1)
    For I As Integer = 0 To ArraySize - 1
      If Lengths(I) < 0 OrElse Lengths(I) > TextDataReader.Length - TextDataReader.Position Then Throw New System.IO.InvalidDataException()
      ' TextChars.NewLine and lone CarriageReturn characters are first folded to LineFeed, then
      ' every LineFeed is expanded to TextChars.NewLine, so mixed break styles come out uniform.
      Texts(I) = New String(Encodings.GetTextEncoding().GetChars(TextDataReader.ReadBytes(Lengths(I)))).Replace(TextChars.NewLine, TextHelper.ToText(TextChars.LineFeed)).Replace(TextHelper.ToText(TextChars.CarriageReturn), TextHelper.ToText(TextChars.LineFeed)).Replace(TextHelper.ToText(TextChars.LineFeed), TextChars.NewLine)
    Next
  End Sub
  Public Sub Write(ByVal Entry As OutputEntry, ByVal TextEntry As OutputEntry)
    Dim DataWriter As BinaryStream = Entry.GetStream(), TextDataWriter As BinaryStream = TextEntry.GetStream()
    Dim ArraySize As Integer
    ArchiveStrings.WriteString(DataWriter, Title) : DataWriter.WriteInt32(Version) : ArraySize = Keys.Length : DataWriter.WriteInt32(ArraySize)
    For I As Integer = 0 To ArraySize - 1 : ArchiveStrings.WriteString(DataWriter, Keys(I)) : Next
    ArchiveStrings.WriteString(TextDataWriter, TextTitle) : TextDataWriter.WriteInt32(TextVersion)
    Dim TextBytes(ArraySize - 1)() As Byte, Sizes(ArraySize - 1) As Integer
    For I As Integer = 0 To ArraySize - 1
      ' Stored text keeps only LineFeed breaks; NewLine and CarriageReturn are folded to LineFeed
      ' before encoding.
      TextBytes(I) = Encodings.GetTextEncoding().GetBytes(Texts(I).Replace(TextChars.NewLine, TextHelper.ToText(TextChars.LineFeed)).Replace(TextHelper.ToText(TextChars.CarriageReturn), TextHelper.ToText(TextChars.LineFeed)))
      Sizes(I) = TextBytes(I).Length
    Next
    ' Offsets are running sums of the sizes starting at 0. Sizes 5, 7, 8 give offsets 0, 5, 12 and
    ' a total of 20, which the reader's ToDeltas turns back into lengths.
    Dim Offsets() As Integer = ArrayDeltas.FromDeltas(0, Sizes)
    TextDataWriter.WriteInt32(Helpers.Sums.Sum(Sizes))
    For I As Integer = 0 To ArraySize - 1 : TextDataWriter.WriteBytes(TextBytes(I)) : Next
    ' Offsets and sizes follow the keys in the main stream, in the order the reader expects.
    For I As Integer = 0 To ArraySize - 1 : DataWriter.WriteInt32(Offsets(I)) : Next
    For I As Integer = 0 To ArraySize - 1 : DataWriter.WriteInt32(Sizes(I)) : Next
  End Sub
End Class
End Namespace
