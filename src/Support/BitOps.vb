' Shift helpers that accept any count, plus routines that pack bit ranges from several bytes into
' one integer and unpack them again. Each range is given as high and low bit positions within a
' byte. Packing puts the first field in the most significant bits. Unpacking reads the same layout
' and writes each slice back into its byte's range, keeping that byte's other bits.
Namespace Support
<Extension()> _
Public Module BitOps
  <Extension()> _
  Public Function ShiftLeftByte(ByVal value As Byte, ByVal count As Integer) As Byte
    ' Visual Basic masks a Byte shift count to its low 3 bits, so without this test a count of 8
    ' would shift by 0. Negative counts shift the other way.
    If count >= 8 Then Return 0
    If count < 0 Then Return ShiftRightByte(value, -count)
    Return value << count
  End Function
  <Extension()> _
  Public Function ShiftRightByte(ByVal value As Byte, ByVal count As Integer) As Byte
    If count >= 8 Then Return 0
    If count < 0 Then Return ShiftLeftByte(value, -count)
    Return value >> count
  End Function
  <Extension()> _
  Public Function ShiftLeftInt(ByVal value As Integer, ByVal count As Integer) As Integer
    ' Integer shift counts are masked to 5 bits, hence the same guard at 32.
    If count >= 32 Then Return 0
    If count < 0 Then Return ShiftRightInt(value, -count)
    Return value << count
  End Function
  <Extension()> _
  Public Function ShiftRightInt(ByVal value As Integer, ByVal count As Integer) As Integer
    ' Acts like an arithmetic shift run to the end: it gives 0 for non-negative values and -1 for
    ' negative ones.
    If count >= 32 Then Return If((value And &H80000000) = 0, 0, -1)
    If count < 0 Then Return ShiftLeftInt(value, -count)
    Return value >> count
  End Function
  <Extension()> _
  Public Function ExtractBits(ByVal value As Byte, ByVal high As Integer, ByVal low As Integer) As Byte
    ' width is the number of bits from low to high inclusive. For example, &B10110100 with high 5
    ' and low 2 has width 4 and mask &HF, and returns 13. An empty range gives 0.
    Dim width As Integer = high - low + 1
    Dim mask As Byte
    Select Case width
      Case Is <= 0 : mask = 0
      Case Is >= 8 : mask = &HFF
      Case Else : mask = CByte(ShiftLeftByte(1, width) - 1)
    End Select
    Return ShiftRightByte(value, low) And mask
  End Function
  Public Function PackFourFields(ByVal field1 As Byte, ByVal high1 As Integer, ByVal low1 As Integer, ByVal field2 As Byte, ByVal high2 As Integer, ByVal low2 As Integer, ByVal field3 As Byte, ByVal high3 As Integer, ByVal low3 As Integer, ByVal field4 As Byte, ByVal high4 As Integer, ByVal low4 As Integer) As Integer
    Dim bits1 As Integer = ExtractBits(field1, high1, low1), bits2 As Integer = ExtractBits(field2, high2, low2), bits3 As Integer = ExtractBits(field3, high3, low3), bits4 As Integer = ExtractBits(field4, high4, low4)
    ' Each field is shifted left by the total width of the fields after it, and each is already
    ' masked to its width, so fields never overlap.
    Return ((ShiftLeftInt(bits1, high2 - low2 + 1 + high3 - low3 + 1 + high4 - low4 + 1) Or ShiftLeftInt(bits2, high3 - low3 + 1 + high4 - low4 + 1)) Or ShiftLeftInt(bits3, high4 - low4 + 1)) Or bits4
  End Function
  Public Function PackThreeFields(ByVal field1 As Byte, ByVal high1 As Integer, ByVal low1 As Integer, ByVal field2 As Byte, ByVal high2 As Integer, ByVal low2 As Integer, ByVal field3 As Byte, ByVal high3 As Integer, ByVal low3 As Integer) As Integer
    Dim bits1 As Integer = ExtractBits(field1, high1, low1), bits2 As Integer = ExtractBits(field2, high2, low2), bits3 As Integer = ExtractBits(field3, high3, low3)
    ' Widths 3, 2, 3 with values 5, 1, 6 give 5<<5 Or 1<<3 Or 6, which is 174.
    Return (ShiftLeftInt(bits1, high2 - low2 + 1 + high3 - low3 + 1) Or ShiftLeftInt(bits2, high3 - low3 + 1)) Or bits3
  End Function
  Public Sub UnpackFourFields(ByRef field1 As Byte, ByVal high1 As Integer, ByVal low1 As Integer, ByRef field2 As Byte, ByVal high2 As Integer, ByVal low2 As Integer, ByRef field3 As Byte, ByVal high3 As Integer, ByVal low3 As Integer, ByRef field4 As Byte, ByVal high4 As Integer, ByVal low4 As Integer, ByVal packed As Integer)
    ' Subtraction binds tighter than And, so the mask is (1 << width) - 1. The slice for field1
    ' sits above the combined widths of fields 2 to 4.
    Dim bits1 As Integer = ShiftRightInt(packed, high2 - low2 + 1 + high3 - low3 + 1 + high4 - low4 + 1) And ShiftLeftInt(1, high1 - low1 + 1) - 1
    ' The target range is cleared and then filled, so the other bits survive. Positions must lie
    ' within 0 to 7, or CByte overflows.
    field1 = field1 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high1 - low1 + 1) - 1, low1))
    field1 = field1 Or CByte(ShiftLeftInt(bits1, low1))
    Dim bits2 As Integer = ShiftRightInt(packed, high3 - low3 + 1 + high4 - low4 + 1) And ShiftLeftInt(1, high2 - low2 + 1) - 1
    field2 = field2 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high2 - low2 + 1) - 1, low2))
    field2 = field2 Or CByte(ShiftLeftInt(bits2, low2))
    Dim bits3 As Integer = ShiftRightInt(packed, high4 - low4 + 1) And ShiftLeftInt(1, high3 - low3 + 1) - 1
    field3 = field3 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high3 - low3 + 1) - 1, low3))
    field3 = field3 Or CByte(ShiftLeftInt(bits3, low3))
    Dim bits4 As Integer = packed And ShiftLeftInt(1, high4 - low4 + 1) - 1
    field4 = field4 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high4 - low4 + 1) - 1, low4))
    field4 = field4 Or CByte(ShiftLeftInt(bits4, low4))
  End Sub
  Public Sub UnpackTwoFields(ByRef field1 As Byte, ByVal high1 As Integer, ByVal low1 As Integer, ByRef field2 As Byte, ByVal high2 As Integer, ByVal low2 As Integer, ByVal packed As Integer)
    ' With ranges 7..4 and 3..0 and packed &H5A, 5 goes into the upper half of field1 and &HA into
    ' the lower half of field2.
    Dim bits1 As Integer = ShiftRightInt(packed, high2 - low2 + 1) And ShiftLeftInt(1, high1 - low1 + 1) - 1
    field1 = field1 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high1 - low1 + 1) - 1, low1))
    field1 = field1 Or CByte(ShiftLeftInt(bits1, low1))
    Dim bits2 As Integer = packed And ShiftLeftInt(1, high2 - low2 + 1) - 1
    field2 = field2 And Not CByte(ShiftLeftInt(ShiftLeftInt(1, high2 - low2 + 1) - 1, low2))
    field2 = field2 Or CByte(ShiftLeftInt(bits2, low2))
  End Sub
End Module
End Namespace
