Imports System.IO
Imports Xunit

''' <summary>
''' The checks that the jobs rest on when an archive or a table is read.
''' </summary>
Public Class ArchiveRuleTests
  Inherits FolderTest

  Private Function Open(ByVal ParamArray parts As Byte()()) As Common.BinaryStream
    Dim name As String = Path.Combine(Folder, Path.GetRandomFileName())
    File.WriteAllBytes(name, Concat(parts))
    Return New Common.BinaryStream(name, FileMode.Open, FileAccess.ReadWrite)
  End Function

  <Fact>
  Public Sub P3dFileRefusesAnotherMagic()
    Using stream As Common.BinaryStream = Open(Latin1Bytes("P3X" & ChrW(&HFF)), Int(12), Int(12))
      Assert.Throws(Of InvalidDataException)(Function() New Archive.P3dFile(Streams.InputEntry.Create(stream)))
    End Using
  End Sub

  <Theory>
  <InlineData(11)>
  <InlineData(17)>
  Public Sub ArchiveNodeRefusesASizeBelowTheHeaderOrPastTheEnd(ByVal size As Integer)
    Using stream As Common.BinaryStream = Open(Int(1), Int(size), Int(size), Latin1Bytes("data"))
      Assert.Throws(Of InvalidDataException)(Function() New Archive.ArchiveNode(Sequences.NodeEntry.Create(stream)))
    End Using
  End Sub

  <Fact>
  Public Sub ResourceTableRefusesAKeyCountPastTheEnd()
    Using table As Common.BinaryStream = Open({0}, Int(1), Int(9), {0, 0, 0, 0}), blob As Common.BinaryStream = Open({0}, New Byte(7) {})
      Assert.Throws(Of InvalidDataException)(Function() New Archive.ResourceTable(Streams.InputEntry.Create(table), Streams.InputEntry.Create(blob)))
    End Using
  End Sub

  <Theory>
  <InlineData("Text")>
  <InlineData("Strings")>
  Public Sub ArchiveStringsReadsBackWhatWriteStringWrote(ByVal value As String)
    Using stream As Common.BinaryStream = Open()
      Archive.ArchiveStrings.WriteString(stream, value)
      stream.WriteInt32(-1)
      stream.Position = 0
      Assert.Equal(value, Archive.ArchiveStrings.ReadString(stream))
      Assert.Equal(-1, stream.ReadInt32())
    End Using
  End Sub
End Class
