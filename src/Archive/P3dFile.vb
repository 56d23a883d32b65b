' Holds a node tree whose root header begins at offset 0 of a stream that starts with the bytes
' P3D, and writes the tree back through that root.
Namespace Archive
Public Class P3dFile
  Friend Root As ArchiveNode
  Public Sub New(ByVal Entry As Streams.InputEntry)
    Dim Header As String
    Dim DataReader As Common.BinaryStream = Entry.GetStream()
    Header = DataReader.ReadString(3)
    If Header <> "P3D" Then Throw New System.IO.InvalidDataException()
    ' The magic bytes are part of the root header, so parsing restarts at 0 and those bytes become
    ' part of the root Id, which Write emits again.
    DataReader.Position = 0
    Me.Root = New ArchiveNode(Sequences.NodeEntry.Create(DataReader))
  End Sub
  Public Sub Write(ByVal Entry As Common.OutputEntry)
    Dim DataWriter As Common.BinaryStream = Entry.GetStream()
    Me.Root.Write(Sequences.NodeEntry.Create(DataWriter))
  End Sub
End Class
End Namespace
