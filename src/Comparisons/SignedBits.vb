' Reinterprets the bits of a signed value as unsigned, without any overflow.
Namespace Comparisons
Public Module SignedBits
    Public Function ToUnsigned(ByVal value As Short) As UInt16
        ' The sign bit is masked off for the conversion and then set again, so -2 (&HFFFE) becomes
        ' 65534.
        If (value And &H8000S) <> 0 Then Return CUShort(value And &H7FFFS) Or &H8000US
        Return CUShort(value)
    End Function
    Public Function ToUnsigned(ByVal value As Integer) As UInt32
        If (value And &H80000000I) <> 0 Then Return CUInt(value And &H7FFFFFFFI) Or &H80000000UI
        Return CUInt(value)
    End Function
End Module
End Namespace
