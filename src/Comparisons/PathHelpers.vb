' Path helpers that accept both / and \ as separators. Option Compare Text makes the = comparisons
' and Like matching in this module ignore case.
Option Compare Text

Namespace Comparisons
Public Module PathHelpers
  Public Function GetFileName(ByVal path As String) As String
    If path = "" Then Return ""
    Dim start As Integer
    ' The scan advances separator by separator until start sits just past the last one, so
    ' a/b\c.txt gives c.txt.
    Dim separator As Integer = path.Replace("/", "\").IndexOf("\"c, start)
    While separator <> -1
      start = separator + 1
      separator = path.Replace("/", "\").IndexOf("\"c, start)
    End While
    Return path.Substring(start)
  End Function

  Public Function GetFileNameWithoutExtension(ByVal path As String) As String
    If path = "" Then Return ""
    Dim lastIndex, dot, start As Integer
    Dim separator As Integer = path.Replace("/", "\").IndexOf("\"c, start)
    While separator <> -1
      start = separator + 1
      separator = path.Replace("/", "\").IndexOf("\"c, start)
    End While
    lastIndex = path.Length - 1
    dot = path.LastIndexOf("."c, lastIndex)
    ' A dot counts only if it comes after the last separator, so a.b\c gives c while c.txt also
    ' gives c.
    If dot >= start Then lastIndex = dot - 1
    Return path.Substring(start, lastIndex - start + 1)
  End Function

  Public Function GetDirectoryName(ByVal path As String) As String
    Dim start, separator As Integer
    If path = "" Then Return ""
    ' separator starts at 0 so the loop runs at least once. The result stops before the last
    ' separator: a\b\c gives a\b, and \c gives an empty string.
    While separator <> -1
      start = separator + 1
      separator = path.Replace("/", "\").IndexOf("\"c, start)
    End While
    Return path.Substring(0, start - 1)
  End Function

  Public Function CombinePath(ByVal path As String, ByVal name As String) As String
    If path = "" Then Return name
    path = path.TrimEnd("\"c).TrimEnd("/"c)
    ' Trailing separators are trimmed from path, and each backslash is replaced by the platform
    ' separator.
    Return (path & "\" & name).Replace("\", CStr(System.IO.Path.DirectorySeparatorChar))
  End Function

  Public Function ReplaceExtension(ByVal path As String, ByVal extension As String) As String
    ' An empty extension becomes Nothing, which makes ChangeExtension remove both the extension
    ' and its dot.
    Return System.IO.Path.ChangeExtension(path, If(extension = "", Nothing, extension))
  End Function

  Public Function MatchesPattern(ByVal name As String, ByVal pattern As String) As Boolean
    Return name Like pattern
  End Function
End Module
End Namespace
