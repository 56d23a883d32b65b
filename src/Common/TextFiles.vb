Namespace Common
Public Module Encodings
  ''' <summary>
  ''' The .idx and .txt files are UTF-8.
  ''' </summary>
  Public Function GetFileEncoding() As System.Text.Encoding
    Return System.Text.Encoding.UTF8
  End Function
  ''' <summary>
  ''' The text blob holds Windows-1252 bytes, like the archive's other strings.
  ''' </summary>
  Public Function GetTextEncoding() As System.Text.Encoding
    Return Archive.ArchiveStrings.Windows1252Encoding
  End Function
End Module

''' <summary>
''' One entry a line: a break inside an entry is written as the two characters \n and read back as
''' NewLine, so that entries keep their line numbers. A backslash is written as \\, so that a \n
''' already in the text comes back unchanged.
''' </summary>
Public Module TextFiles
  Public Sub WriteLines(ByVal path As String, ByVal encoding As System.Text.Encoding, ByVal lines() As String)
    System.IO.File.WriteAllLines(path, Array.ConvertAll(lines, Function(line) line.Replace("\", "\\").Replace(TextChars.NewLine, "\n")), encoding)
  End Sub
  Public Function ReadLines(ByVal path As String, ByVal encoding As System.Text.Encoding) As String()
    Return Array.ConvertAll(System.IO.File.ReadAllLines(path, encoding), Function(line) System.Text.RegularExpressions.Regex.Replace(line, "\\(.)", Function(escape) If(escape.Groups(1).Value = "n", TextChars.NewLine, escape.Groups(1).Value)))
  End Function
End Module

Public NotInheritable Class TextChars
  Public Const NewLine As String = ControlChars.CrLf
  Public Const LineFeed As Char = ControlChars.Lf
  Public Const CarriageReturn As Char = ControlChars.Cr
End Class

Public Module TextHelper
  Public Function ToText(ByVal value As Char) As String
    Return CStr(value)
  End Function
End Module
End Namespace
