Imports System.IO

''' <summary>
''' Writes a small archive byte by byte: a "P3D" root with a texture, a string table whose child is
''' its text blob, and one plain node.
''' </summary>
Friend Module TestArchive
  Friend ReadOnly Texture As Byte() = Latin1Bytes("DDS |texels")
  Friend Const PlainData As String = "plain"

  ''' <summary>
  ''' Writes folder/game.p3d and returns its path. The texts are "C:\new" and "Good", LF, "bye".
  ''' </summary>
  Friend Function WriteArchive(ByVal folder As String) As String
    Dim table As Byte() = Concat(Text("Strings"), Int(7), Int(2), Text("HELLO"), Text("BYE"), Int(0), Int(6), Int(6), Int(8))
    Dim blob As Byte() = Concat(Text("Text"), Int(3), Int(14), Latin1Bytes("C:\newGood" & vbLf & "bye"))
    Dim children As Byte() = Concat(Node(&H19002, Concat(Int(Texture.Length), Texture)), Node(&H18202, table, Node(&H18201, blob)), Node(&H12345, Latin1Bytes(PlainData)))
    Dim archive As String = Path.Combine(folder, "game.p3d")
    File.WriteAllBytes(archive, Node(BitConverter.ToInt32(Latin1Bytes("P3D" & ChrW(&HFF)), 0), Latin1Bytes("root"), children))
    Return archive
  End Function

  Friend Function Latin1Bytes(ByVal value As String) As Byte()
    Return System.Text.Encoding.Latin1.GetBytes(value)
  End Function

  Friend Function Int(ByVal value As Integer) As Byte()
    Return BitConverter.GetBytes(value)
  End Function

  ''' <summary>
  ''' A length byte, then the text padded with zeros to a multiple of 4.
  ''' </summary>
  Private Function Text(ByVal value As String) As Byte()
    Dim padded As Integer = ((value.Length + 3) \ 4) * 4
    Return Concat(New Byte() {CByte(padded)}, Latin1Bytes(value.PadRight(padded, ChrW(0))))
  End Function

  Private Function Node(ByVal id As Integer, ByVal data As Byte(), Optional ByVal children As Byte() = Nothing) As Byte()
    If children Is Nothing Then children = New Byte() {}
    Return Concat(Int(id), Int(12 + data.Length), Int(12 + data.Length + children.Length), data, children)
  End Function

  Friend Function Concat(ByVal ParamArray parts As Byte()()) As Byte()
    Return parts.SelectMany(Function(part) part).ToArray()
  End Function
End Module

''' <summary>
''' A test class with a temporary folder of its own, deleted after each test.
''' </summary>
Public MustInherit Class FolderTest
  Implements IDisposable
  Protected ReadOnly Folder As String = Directory.CreateTempSubdirectory().FullName

  Public Overridable Sub Dispose() Implements IDisposable.Dispose
    Directory.Delete(Folder, True)
  End Sub
End Class
