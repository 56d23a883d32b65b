Namespace Support
''' <summary>
''' Carries no data. Applies only to assemblies, classes and methods, once each.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly Or AttributeTargets.Class Or AttributeTargets.Method)> _
Public NotInheritable Class MarkerAttribute
  Inherits Attribute

  Public Sub New()
  End Sub
End Class
End Namespace
