' Converts between ascending start offsets and the lengths between them. When the offsets begin at
' 0, FromDeltas(0, lengths) undoes ToDeltas(offsets, total).
Namespace Sequences
Public Module ArrayDeltas
  Public Function ToDeltas(ByVal values() As Integer, ByVal total As Integer) As Integer()
    Dim deltas(values.Length - 1) As Integer
    Dim current As Integer = total
    For index As Integer = values.Length - 1 To 0 Step -1
      ' Walks backwards so each length runs to the next offset and the last one runs to total;
      ' offsets 0, 5, 12 with a total of 20 give 5, 7, 8. Empty input yields an empty array.
      deltas(index) = current - values(index)
      current = values(index)
    Next
    Return deltas
  End Function

  Public Function FromDeltas(ByVal start As Integer, ByVal deltas() As Integer) As Integer()
    Dim values(deltas.Length - 1) As Integer
    Dim current As Integer = start
    For index As Integer = 0 To deltas.Length - 1
      values(index) = current
      current += deltas(index)
    Next
    Return values
  End Function
End Module
End Namespace
