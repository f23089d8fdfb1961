''' <summary>
''' Struttura di Byte e Bit
''' </summary>
<Serializable()> Public Class ByteBitClass
    Implements ICloneable
    ''' <summary>
    ''' Pairs a byte count with a bit count; neither field is range-checked.
    ''' </summary>
    Public QByte As Integer
    Public QBit As Byte

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public Sub New()
        Me.QByte = 0
        Me.QBit = 0
    End Sub

    ''' <summary>
    ''' QBit keeps its default of 0 here.
    ''' </summary>
    Public Sub New(ByVal bytes As Integer)
        Me.QByte = bytes
    End Sub

    Public Sub New(ByVal bytes As Integer, ByVal bits As Byte)
        Me.QByte = bytes
        Me.QBit = bits
    End Sub

End Class
