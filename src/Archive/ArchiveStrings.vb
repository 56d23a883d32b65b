Namespace Archive
<Extension()> _
Public Module ArchiveStrings
  ' .NET serves Windows-1252 only through the code-pages provider.
  Friend Windows1252Encoding As System.Text.Encoding = System.Text.CodePagesEncodingProvider.Instance.GetEncoding(1252)

  <Extension()> _
  Public Function ReadString(ByVal stream As Common.BinaryStream) As String
    Dim bytes As List(Of Byte)
    ' The length byte counts the whole padded slot, so a slot holds at most 255 bytes.
    Dim count As Byte = stream.ReadByte()
    bytes = New List(Of Byte)
    For index As Integer = 0 To count - 1
      Dim value As Byte = stream.ReadByte()
      If value <> 0 Then
        bytes.Add(value)
      Else
        ' A zero ends the text, and skipping the rest of the slot leaves the stream after it; e.g.
        ' count 8 with "abc" finds the zero at index 3 and then skips 8-3-1 = 4.
        stream.ReadBytes(count - index - 1)
        Exit For
      End If
    Next
    Return New String(Windows1252Encoding.GetChars(bytes.ToArray()))
  End Function

  <Extension()> _
  Public Sub WriteString(ByVal stream As Common.BinaryStream, ByVal value As String)
    Dim bytes() As Byte = Windows1252Encoding.GetBytes(value)
    ' Rounds up to a multiple of four, so 5 bytes become 8, while exactly 4 stay 4 with no zero,
    ' which ReadString reads in full.
    Dim paddedLength As Integer = ((bytes.Length + 3) \ 4) * 4
    stream.WriteByte(CByte(paddedLength))
    stream.WriteBytes(bytes)
    For index As Integer = bytes.Length To paddedLength - 1
      stream.WriteByte(0)
    Next
  End Sub
End Module
End Namespace
