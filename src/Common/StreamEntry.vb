Namespace Common
''' <summary>
''' Hands a stream on to the reader or writer of one part of the archive. The stream is shared, so a
''' child reads on from where its parent stands, and the parent sees how far the child got.
''' </summary>
Public Class StreamEntry(Of T As {StreamEntry(Of T), New})
  Private Stream As BinaryStream
  Public Shared Function Create(ByVal stream As BinaryStream) As T
    Dim Entry As StreamEntry(Of T) = New T()
    Entry.Stream = stream
    Return Entry
  End Function
  Public Function GetStream() As BinaryStream
    Return Stream
  End Function
End Class

Public Class OutputEntry
  Inherits StreamEntry(Of OutputEntry)
End Class
End Namespace
