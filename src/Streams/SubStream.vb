' A window onto another BinaryStream's internal stream, starting at Origin and holding at most
' Limit bytes. Positions are translated by Origin. Reads are bounded by the logical Size and
' writes by Limit, and a write past the current end grows Size.
Namespace Streams
''' <summary>
''' Represents a portion of a <see cref="Common.BinaryStream" />.
''' </summary>
Public Class SubStream
    Inherits Common.BinaryStream

    ''' <summary>
    ''' Origin is the window's absolute start in the underlying stream; Limit is the most bytes the
    ''' window may ever hold.
    ''' </summary>
    Protected Origin, Limit As Long
    Protected LeaveOpen As Boolean
    ''' <summary>
    ''' Size is the logical length, and it starts equal to maxLength rather than 0.
    ''' </summary>
    Protected Size As Long

    Public Sub New(ByVal source As Common.BinaryStream, ByVal startOffset As Long, ByVal maxLength As Long, Optional ByVal leaveStreamOpen As Boolean = False)
        InternalStream = Common.BinaryStream.GetInternalStream(source)
        Origin = startOffset
        Limit = maxLength
        Size = maxLength
        ' Position is relative to the window, so this seeks the underlying stream to startOffset.
        Position = 0
        LeaveOpen = leaveStreamOpen
    End Sub

    Public Overrides Function ReadByte() As Byte
        ' Single-byte access is checked against Capacity, whereas Read below is checked against
        ' Length.
        If Position >= Capacity Then Throw New System.IO.EndOfStreamException
        Return MyBase.ReadByte()
    End Function
    Public Overrides Sub WriteByte(ByVal value As Byte)
        If Position >= Capacity Then Throw New System.IO.EndOfStreamException
        MyBase.WriteByte(value)
    End Sub

    Public Overrides ReadOnly Property Length() As Long
        Get
            Return Size
        End Get
    End Property
    Public Overridable ReadOnly Property Capacity() As Long
        Get
            Return Limit
        End Get
    End Property

    Public Overrides Property Position() As Long
        Get
            Return MyBase.Position - Origin
        End Get
        Set(ByVal value As Long)
            ' With Origin 100, window position 5 maps to absolute position 105.
            MyBase.Position = Origin + value
        End Set
    End Property
    Public Overrides Function Seek(ByVal offset As Long, ByVal seekOrigin As System.IO.SeekOrigin) As Long
        Select Case seekOrigin
            Case System.IO.SeekOrigin.Begin : Position = offset
            Case System.IO.SeekOrigin.Current : Position = Position + offset
            ' SeekOrigin.End is measured from the logical Size, not from Capacity.
            Case System.IO.SeekOrigin.End : Position = Length + offset
        End Select
        Return Position
    End Function
    Public Overrides Sub SetLength(ByVal value As Long)
        If value < 0 Then Throw New ArgumentOutOfRangeException
        If value > Capacity Then Throw New ArgumentOutOfRangeException
        ' Only the logical length changes; no underlying bytes are touched.
        Size = value
    End Sub

    Public Overrides Sub Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
        If Position + count > Length Then Throw New System.IO.EndOfStreamException
        MyBase.Read(buffer, offset, count)
    End Sub
    Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
        If Position + count > Capacity Then Throw New System.IO.EndOfStreamException
        MyBase.Write(buffer, offset, count)
        ' A write that ends beyond Size extends Size, which never passes Capacity because of the
        ' check above.
        If Position > Length Then Size = Position
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A Static local in an instance method is kept per instance, so a second Dispose on the
        ' same object returns at once.
        Static _disposed As Boolean = False
        If _disposed Then Exit Sub
        If LeaveOpen Then MyBase.Dispose(True) Else MyBase.Close()
        InternalStream = Nothing ' So MyBase won't close it again
        _disposed = True
    End Sub
End Class
End Namespace
