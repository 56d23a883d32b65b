Imports System.IO
Imports Xunit

''' <summary>
''' A SubStream is a window onto its source's file: bytes 4 to 7 of a 10-byte file here.
''' </summary>
Public Class SubStreamTests
  Inherits FolderTest
  Private ReadOnly Name As String = Path.Combine(Folder, "ten.bin")
  Private ReadOnly Window As Streams.SubStream

  Public Sub New()
    File.WriteAllBytes(Name, {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
    Window = New Streams.SubStream(New Common.BinaryStream(Name, FileMode.Open, FileAccess.ReadWrite), 4, 4)
  End Sub

  Public Overrides Sub Dispose()
    Window.Dispose()
    MyBase.Dispose()
  End Sub

  <Fact>
  Public Sub ReadsAndWritesWithinTheWindow()
    Assert.Equal({CByte(4), CByte(5), CByte(6)}, Window.ReadBytes(3))
    Assert.Equal(3L, Window.Position)
    Window.Seek(-1, SeekOrigin.End)
    Assert.Equal(CByte(7), Window.ReadByte())
    Window.Position = 1
    Window.WriteBytes({50, 60})
    Window.Dispose()
    Assert.Equal({CByte(0), CByte(1), CByte(2), CByte(3), CByte(4), CByte(50), CByte(60), CByte(7), CByte(8), CByte(9)}, File.ReadAllBytes(Name))
    Using source As New Common.BinaryStream(Name, FileMode.Open, FileAccess.Read)
      Call New Streams.SubStream(source, 4, 4, True).Dispose()
      Assert.Equal(10L, source.Length)
    End Using
  End Sub

  <Fact>
  Public Sub RefusesReadsPastLengthAndWritesPastCapacity()
    Window.Position = 2
    Assert.Throws(Of EndOfStreamException)(Function() Window.ReadBytes(3))
    Window.SetLength(1)
    Window.Position = 0
    Assert.Throws(Of EndOfStreamException)(Function() Window.ReadInt32())
    Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Window.SetLength(5))
    Window.Position = 2
    Assert.Throws(Of EndOfStreamException)(Sub() Window.WriteInt32(0))
  End Sub
End Class
