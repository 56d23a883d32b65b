' Reads and rebuilds a tree of nodes. Each node is a 12-byte header (Id, Size, ContainerSize),
' then Size − 12 data bytes, then child nodes filling the rest of ContainerSize. Reading recurses
' until the container end. Writing recurses the same way and fills in ContainerSize afterwards.
Namespace Archive
Public Class ArchiveNode
  Friend Id As Integer
  Friend Data() As Byte
  Friend Children As New List(Of ArchiveNode)
  Public Sub New(ByVal Entry As Sequences.NodeEntry)
    Dim DataReader As Common.BinaryStream = Entry.GetStream(), EntryOffset As Long = DataReader.Position
    Id = DataReader.ReadInt32()
    Dim Size As Integer = DataReader.ReadInt32()
    Dim ContainerSize As Integer = DataReader.ReadInt32(), DataSize As Integer = Size - 12
    ' Size includes the 12 header bytes, so a Size below 12, or data longer than the bytes left,
    ' is rejected before any allocation.
    If Size < 12 OrElse DataSize > DataReader.Length - DataReader.Position Then Throw New System.IO.InvalidDataException()
    Data = DataReader.ReadBytes(DataSize)
    Dim NextEntryOffset As Long = EntryOffset + ContainerSize
    ' ContainerSize is measured from the start of this node's header, so children are parsed until
    ' that end offset is reached.
    While DataReader.Position < NextEntryOffset : Children.Add(New ArchiveNode(Sequences.NodeEntry.Create(DataReader))) : End While
  End Sub
  Public Sub Write(ByVal Entry As Sequences.NodeEntry)
    Dim DataWriter As Common.BinaryStream = Entry.GetStream(), EntryOffset As Long = DataWriter.Position, Size As Integer = Data.Length + 12
    DataWriter.WriteInt32(Id) : DataWriter.WriteInt32(Size) : DataWriter.WriteInt32(0)
    DataWriter.WriteBytes(Data)
    For Each Item As ArchiveNode In Children : Item.Write(Sequences.NodeEntry.Create(DataWriter)) : Next
    Dim EndOffset As Long = DataWriter.Position
    ' ContainerSize is only known once the children are written, so the zero placeholder at offset
    ' 8 is patched here. For example, 20 data bytes plus one 40-byte child give Size 32 and
    ' ContainerSize 72.
    DataWriter.Position = EntryOffset + 8
    Dim ContainerSize As Integer = CInt(EndOffset - EntryOffset)
    DataWriter.WriteInt32(ContainerSize) : DataWriter.Position = EndOffset
  End Sub
End Class
End Namespace
