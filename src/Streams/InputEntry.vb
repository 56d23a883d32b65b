Namespace Streams
Public Class InputEntry
  Inherits Common.StreamEntry(Of InputEntry)
End Class
End Namespace
