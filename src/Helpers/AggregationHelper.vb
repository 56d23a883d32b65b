Namespace Helpers
<Extension()> _
Public Module Sums
  <Extension()> _
  Public Function Sum(ByVal source As IEnumerable(Of Integer)) As Integer
    ' Null is rejected before enumeration with the parameter name, and an empty sequence sums to
    ' 0.
    If source Is Nothing Then Throw ArgumentHelper.CreateArgumentNull("source")
    Dim total As Integer = 0
    For Each value As Integer In source : total += value : Next
    Return total
  End Function
End Module

Friend Module ArgumentHelper
  ''' <summary>
  ''' Returns the exception rather than throwing it, so the caller writes Throw at the call site.
  ''' </summary>
  Friend Function CreateArgumentNull(ByVal paramName As String) As Exception
    Return New ArgumentNullException(paramName)
  End Function
End Module
End Namespace
