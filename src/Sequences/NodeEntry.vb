Namespace Sequences
Public Class NodeEntry
  Inherits Common.StreamEntry(Of NodeEntry)
End Class
End Namespace
