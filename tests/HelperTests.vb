Imports Comparisons
Imports Support
Imports Xunit

''' <summary>
''' The rules of the public helper modules, as their comments give them.
''' </summary>
Public Class HelperTests
  <Fact>
  Public Sub PathHelpersSplitOnBothSeparatorsAndIgnoreCaseInPatterns()
    Assert.Equal("c.txt", GetFileName("a/b\c.txt"))
    Assert.Equal("c", GetFileNameWithoutExtension("a.b\c"))
    Assert.Equal("b.c", GetFileNameWithoutExtension("a/b.c.txt"))
    Assert.Equal("a/b", GetDirectoryName("a/b\c"))
    Assert.Equal("", GetDirectoryName("name"))
    Assert.True(MatchesPattern("GAME.P3D", "*.p3d"))
    Assert.False(MatchesPattern("game.p3d.bak", "*.p3d"))
  End Sub

  <Fact>
  Public Sub ShiftsClearOrFillPastTheWidthAndTurnBackWhenNegative()
    Assert.Equal(CByte(0), ShiftLeftByte(&HFF, 8))
    Assert.Equal(CByte(0), ShiftRightByte(&HFF, 8))
    Assert.Equal(CByte(&H4), ShiftLeftByte(&H10, -2))
    Assert.Equal(CByte(&H40), ShiftRightByte(&H10, -2))
    Assert.Equal(0, ShiftLeftInt(-1, 32))
    Assert.Equal(-1, ShiftRightInt(-8, 32))
    Assert.Equal(0, ShiftRightInt(8, 40))
    Assert.Equal(2, ShiftLeftInt(8, -2))
    Assert.Equal(32, ShiftRightInt(8, -2))
  End Sub

  <Fact>
  Public Sub ExtractBitsTakesHighDownToLow()
    Assert.Equal(CByte(&HD), ExtractBits(&HB4, 5, 2))
    Assert.Equal(CByte(&HB4), ExtractBits(&HB4, 9, 0))
    Assert.Equal(CByte(0), ExtractBits(&HB4, 1, 2))
  End Sub

  <Fact>
  Public Sub PackedFieldsUnpackIntoTheirBitsAndKeepTheOthers()
    Assert.Equal(108, PackFourFields(1, 1, 0, 2, 1, 0, 3, 1, 0, 0, 1, 0))
    Assert.Equal(27, PackThreeFields(1, 1, 0, 2, 1, 0, 3, 1, 0))
    Dim field1 As Byte = &H1, field2 As Byte = &H0, field3 As Byte = &HF3, field4 As Byte = &H0
    UnpackFourFields(field1, 7, 6, field2, 5, 4, field3, 3, 2, field4, 1, 0, PackFourFields(&HC0, 7, 6, &H10, 5, 4, &H8, 3, 2, &H3, 1, 0))
    Assert.Equal({CByte(&HC1), CByte(&H10), CByte(&HFB), CByte(&H3)}, {field1, field2, field3, field4})
    UnpackTwoFields(field1, 3, 0, field2, 7, 4, &HA5)
    Assert.Equal({CByte(&HCA), CByte(&H50)}, {field1, field2})
  End Sub

  <Fact>
  Public Sub SignedBitsReinterpretTheSignBit()
    Assert.Equal(&HFFFFUS, SignedBits.ToUnsigned(-1S))
    Assert.Equal(&HFFFFFFFFUI, SignedBits.ToUnsigned(-1))
  End Sub

  <Fact>
  Public Sub ArrayDeltasUndoEachOther()
    Assert.Equal({5, 4, 3}, Sequences.ArrayDeltas.ToDeltas({0, 5, 9}, 12))
    Assert.Equal({0, 5, 9}, Sequences.ArrayDeltas.FromDeltas(0, {5, 4, 3}))
  End Sub

  <Fact>
  Public Sub SumRefusesNothing()
    Assert.Throws(Of ArgumentNullException)(Function() Helpers.Sums.Sum(Nothing))
  End Sub

  <Fact>
  Public Sub MaxReturnsTheLargerAndANothingFirstArgument()
    Assert.Equal(5, Max(3, 5))
    Assert.Equal(5, Max(5, 3))
    Assert.Null(Max(Nothing, "a"))
  End Sub
End Class
