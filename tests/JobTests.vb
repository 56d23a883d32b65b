Imports System.IO
Imports Xunit

''' <summary>
''' Each job as a user starts it: file and folder names handed to ArchiveTool.Main.
''' </summary>
Public Class JobTests
  Inherits FolderTest
  Private ReadOnly Game As String = Path.Combine(Folder, "game")

  Private Sub Run(ByVal ParamArray names As String())
    Archive.ArchiveTool.Main(names)
  End Sub

  Private Function InGame(ByVal name As String) As String
    Return Path.Combine(Game, name)
  End Function

  <Fact>
  Public Sub UnpackWritesEachNodeIntoTheFolderTree()
    Run(WriteArchive(Folder))
    Assert.Equal(Texture, File.ReadAllBytes(InGame("0-00019002.bin")).Skip(4))
    Assert.Equal(PlainData, File.ReadAllText(InGame("2-00012345.bin")))
    Assert.EndsWith("C:\newGood" & vbLf & "bye", File.ReadAllText(InGame("1-00018202/0-00018201.bin")))
    Assert.Equal({"0-00019002.bin", "1-00018202.bin", "2-00012345.bin"}, Directory.GetFiles(Game).Select(AddressOf Path.GetFileName).Order())
  End Sub

  <Fact>
  Public Sub PackTakesEditedNodesAndKeepsDeletedOnes()
    Run(WriteArchive(Folder))
    File.WriteAllText(InGame("2-00012345.bin"), "edited")
    File.Delete(InGame("0-00019002.bin"))
    Run(Game)
    Directory.Delete(Game, True)
    Run(Game & ".p3d")
    Assert.Equal("edited", File.ReadAllText(InGame("2-00012345.bin")))
    Assert.Equal(Texture, File.ReadAllBytes(InGame("0-00019002.bin")).Skip(4))
    Assert.True(File.Exists(InGame("1-00018202/0-00018201.bin")))
  End Sub

  <Fact>
  Public Sub TextureOutDropsTheLengthPrefix()
    Run(WriteArchive(Folder), InGame("0-00019002.bin"))
    Assert.Equal(Texture, File.ReadAllBytes(InGame("0-00019002.dds")))
  End Sub

  <Fact>
  Public Sub TextureInRestoresTheLengthPrefix()
    Directory.CreateDirectory(Game)
    File.WriteAllBytes(InGame("0-00019002.dds"), Latin1Bytes("DDS |new"))
    Run(InGame("0-00019002.dds"))
    Assert.Equal(Int(8).Concat(Latin1Bytes("DDS |new")), File.ReadAllBytes(InGame("0-00019002.bin")))
  End Sub

  <Fact>
  Public Sub TextExportWritesOneEntryALine()
    Run(WriteArchive(Folder), InGame("1-00018202.bin"))
    Assert.Equal({"HELLO", "BYE"}, File.ReadAllLines(InGame("1-00018202.idx")))
    Assert.Equal({"C:\\new", "Good\nbye"}, File.ReadAllLines(InGame("1-00018202.txt")))
  End Sub

  <Fact>
  Public Sub TextImportRewritesTheTableAndItsBlob()
    Run(WriteArchive(Folder), InGame("1-00018202.bin"))
    Dim original As Byte() = File.ReadAllBytes(Game & ".p3d")
    Run(InGame("1-00018202.txt"), Game)
    Assert.Equal(original, File.ReadAllBytes(Game & ".p3d"))
    File.WriteAllLines(InGame("1-00018202.txt"), {"Hi\nthere", "Ciao"})
    Run(InGame("1-00018202.txt"), Game)
    Directory.Delete(Game, True)
    Run(Game & ".p3d", InGame("1-00018202.bin"))
    Assert.Equal({"HELLO", "BYE"}, File.ReadAllLines(InGame("1-00018202.idx")))
    Assert.Equal({"Hi\nthere", "Ciao"}, File.ReadAllLines(InGame("1-00018202.txt")))
  End Sub
End Class
