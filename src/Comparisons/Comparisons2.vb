' Returns the larger of two comparable values; on a tie, or when first is Nothing, it returns
' first.
Namespace Comparisons
Public Module Comparisons2
  Public Function Max(Of T As IComparable)(ByVal first As T, ByVal second As T) As T
    If first IsNot Nothing AndAlso first.CompareTo(second) < 0 Then Return second
    Return first
  End Function
End Module
End Namespace
