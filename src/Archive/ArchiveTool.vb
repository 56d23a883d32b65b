' Command-line entry point that handles each argument by kind. A .p3d file is unpacked into a
' folder of per-node .bin files, a folder is packed back into the .p3d beside it, and some fixed
' or patterned .bin, .dds and .txt names are converted to and from companion files. ExtractNode
' and ImportNode walk the node tree and build the same Index-Id names, so each file maps back to
' the node it came from.
Imports Common
Imports Comparisons
Imports Streams
Imports Support

Namespace Archive
Public Module ArchiveTool
  <STAThread()> _
  Public Sub Main(ByVal Args() As String)
    Dim FileName As String
    Dim DataReader, DstDataWriter, SrcDataReader, SrcDataWriter As BinaryStream
    Dim DataDirectory As String
    Dim ArchiveFile As P3dFile
    Dim RootNode As ArchiveNode
    Dim ExportTable, ImportTable As ResourceTable
    For Each Item As String In Args
      FileName = GetFileName(Item)
      ' MatchesPattern uses Like under Option Compare Text, so these tests ignore case, and only
      ' the file-name part of the argument is tested.
      If MatchesPattern(FileName, "*.p3d") Then
          DataReader = New BinaryStream(Item, System.IO.FileMode.Open, System.IO.FileAccess.Read)
          Try
              ArchiveFile = New P3dFile(InputEntry.Create(DataReader))
              ' An empty extension makes ReplaceExtension drop the extension, so data.p3d unpacks
              ' into a sibling folder named data.
              DataDirectory = ReplaceExtension(Item, "")
              If Not System.IO.Directory.Exists(DataDirectory) Then System.IO.Directory.CreateDirectory(DataDirectory)
              RootNode = ArchiveFile.Root
              ' Only root children are written out, numbered from 0; the root's own data always
              ' comes from the existing archive.
              For I As Integer = 0 To RootNode.Children.Count - 1 : ExtractNode(RootNode.Children(I), DataDirectory, I) : Next
          Finally
              If DataReader IsNot Nothing Then DataReader.Dispose()
          End Try
      ElseIf System.IO.Directory.Exists(Item) Then
          ' A folder is packed into the .p3d of the same name, which must already exist. That file
          ' supplies the node Ids, their order, and the data for any node that has no matching
          ' .bin.
          DstDataWriter = New BinaryStream(Item + ".p3d", System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
          Try
              ArchiveFile = New P3dFile(InputEntry.Create(DstDataWriter))
              DataDirectory = ReplaceExtension(Item, "")
              If Not System.IO.Directory.Exists(DataDirectory) Then System.IO.Directory.CreateDirectory(DataDirectory)
              RootNode = ArchiveFile.Root
              For I As Integer = 0 To RootNode.Children.Count - 1 : ImportNode(RootNode.Children(I), DataDirectory, I) : Next
              ' The whole tree is already in memory, so the file can be rewound and truncated
              ' before writing; this stops old bytes trailing a shorter rebuilt archive.
              DstDataWriter.Position = 0 : DstDataWriter.SetLength(0)
              ArchiveFile.Write(OutputEntry.Create(DstDataWriter))
          Finally
              If DstDataWriter IsNot Nothing Then DstDataWriter.Dispose()
          End Try
      Else
          If MatchesPattern(FileName, "0-00019002.bin") Then
              SrcDataReader = New BinaryStream(Item, System.IO.FileMode.Open, System.IO.FileAccess.Read)
              Try
                  SrcDataWriter = New BinaryStream(ReplaceExtension(Item, "dds"), System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
                  Try
                      ' Export skips the first 4 bytes of the .bin and copies the remainder into
                      ' the .dds.
                      SrcDataReader.Position = 4
                      SrcDataWriter.CopyFrom(SrcDataReader, SrcDataReader.Length - 4)
                  Finally
                      If SrcDataWriter IsNot Nothing Then SrcDataWriter.Dispose()
                  End Try
              Finally
                  If SrcDataReader IsNot Nothing Then SrcDataReader.Dispose()
              End Try
          ElseIf MatchesPattern(FileName, "0-00019002.dds") Then
              SrcDataReader = New BinaryStream(Item, System.IO.FileMode.Open, System.IO.FileAccess.Read)
              Try
                  SrcDataWriter = New BinaryStream(ReplaceExtension(Item, "bin"), System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
                  Try
                      ' Import prepends the .dds byte count as a 32-bit value; for example, a
                      ' 1000-byte .dds becomes a 1004-byte .bin that starts with 1000.
                      SrcDataWriter.WriteInt32(CInt(SrcDataReader.Length)) : SrcDataWriter.CopyFrom(SrcDataReader, SrcDataReader.Length)
                  Finally
                      If SrcDataWriter IsNot Nothing Then SrcDataWriter.Dispose()
                  End Try
              Finally
                  If SrcDataReader IsNot Nothing Then SrcDataReader.Dispose()
              End Try
          ElseIf MatchesPattern(FileName, "*-00018202.bin") Then
              SrcDataReader = New BinaryStream(Item, System.IO.FileMode.Open, System.IO.FileAccess.Read)
              Try
                  ' The paired text data is read from a folder named after this file without its
                  ' extension, matching the layout ExtractNode gives a node's children.
                  SrcDataWriter = New BinaryStream(CombinePath(GetDirectoryName(Item), CombinePath(GetFileNameWithoutExtension(Item), "0-00018201.bin")), System.IO.FileMode.Open, System.IO.FileAccess.Read)
                  Try
                      ExportTable = New ResourceTable(InputEntry.Create(SrcDataReader), InputEntry.Create(SrcDataWriter))
                      ' Keys go to .idx and texts to .txt beside the source, one entry per line in
                      ' the same order.
                      TextFiles.WriteLines(ReplaceExtension(Item, "idx"), Encodings.GetFileEncoding(), ExportTable.Keys) : TextFiles.WriteLines(ReplaceExtension(Item, "txt"), Encodings.GetFileEncoding(), ExportTable.Texts)
                  Finally
                      If SrcDataWriter IsNot Nothing Then SrcDataWriter.Dispose()
                  End Try
              Finally
                  If SrcDataReader IsNot Nothing Then SrcDataReader.Dispose()
              End Try
          ElseIf MatchesPattern(FileName, "*-00018202.txt") Then
              DstDataWriter = New BinaryStream(ReplaceExtension(Item, "bin"), System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
              Try
                  Dim TextDataWriter As BinaryStream = New BinaryStream(CombinePath(GetDirectoryName(Item), CombinePath(GetFileNameWithoutExtension(Item), "0-00018201.bin")), System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                  Try
                      ImportTable = New ResourceTable(InputEntry.Create(DstDataWriter), InputEntry.Create(TextDataWriter))
                      ' The existing tables are parsed first to keep their titles and versions,
                      ' then keys and texts are replaced wholesale. The key count sets the entry
                      ' count, so the .txt needs at least as many lines as the .idx.
                      ImportTable.Keys = TextFiles.ReadLines(ReplaceExtension(Item, "idx"), Encodings.GetFileEncoding())
                      ImportTable.Texts = TextFiles.ReadLines(Item, Encodings.GetFileEncoding())
                      ' Both files are rewound and emptied only after all input has been read,
                      ' because Write rebuilds them from offset 0 and the result may be shorter.
                      DstDataWriter.Position = 0 : TextDataWriter.Position = 0 : DstDataWriter.SetLength(0) : TextDataWriter.SetLength(0)
                      ImportTable.Write(OutputEntry.Create(DstDataWriter), OutputEntry.Create(TextDataWriter))
                  Finally
                      If TextDataWriter IsNot Nothing Then TextDataWriter.Dispose()
                  End Try
              Finally
                  If DstDataWriter IsNot Nothing Then DstDataWriter.Dispose()
              End Try
          ElseIf MatchesPattern(FileName, "0-FE000000.bin") Then
          End If
      End If
    Next
  End Sub
  ''' <summary>
  ''' Writes the node's data to Index-Id.bin, with Id as 8 upper-case hex digits (index 3 with Id
  ''' 255 gives 3-000000FF.bin). It then recurses into a folder of the same name that holds the
  ''' node's children.
  ''' </summary>
  Public Sub ExtractNode(ByVal Node As ArchiveNode, ByVal ParentDirectory As String, ByVal Index As Integer)
    Dim ChildDirectory As String
    Dim ContentName As String = Index.ToString() + "-" + Node.Id.ToString("X8")
    Using EntryWriter As BinaryStream = New BinaryStream(CombinePath(ParentDirectory, ContentName + ".bin"), System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
      EntryWriter.WriteBytes(Node.Data)
    End Using
    ChildDirectory = CombinePath(ParentDirectory, ContentName)
    ' Leaf nodes get no folder, so no empty directories are created.
    If Node.Children.Count = 0 Then Exit Sub
    If Not System.IO.Directory.Exists(ChildDirectory) Then System.IO.Directory.CreateDirectory(ChildDirectory)
    For I As Integer = 0 To Node.Children.Count - 1 : ExtractNode(Node.Children.Item(I), ChildDirectory, I) : Next
  End Sub
  ''' <summary>
  ''' Mirrors ExtractNode by replacing each node's data with the whole of its .bin file. The tree's
  ''' shape and Ids come from the archive, so extra or renamed files in the folder are ignored.
  ''' </summary>
  Public Sub ImportNode(ByVal Node As ArchiveNode, ByVal ParentDirectory As String, ByVal Index As Integer)
    Dim ChildDirectory, DataPath As String
    Dim ContentName As String = Index.ToString() + "-" + Node.Id.ToString("X8")
    DataPath = CombinePath(ParentDirectory, ContentName + ".bin")
    ' A missing .bin leaves this node and all its descendants unchanged, because the method
    ' returns before recursing.
    If Not System.IO.File.Exists(DataPath) Then Exit Sub
    Using EntryReader As BinaryStream = New BinaryStream(DataPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
      ' The new data may change length; ArchiveNode.Write recomputes both size fields.
      Node.Data = EntryReader.ReadBytes(CInt(EntryReader.Length))
    End Using
    ChildDirectory = CombinePath(ParentDirectory, ContentName)
    If Node.Children.Count = 0 Then Exit Sub
    For I As Integer = 0 To Node.Children.Count - 1 : ImportNode(Node.Children.Item(I), ChildDirectory, I) : Next
  End Sub
End Module
End Namespace
