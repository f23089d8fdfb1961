''' <summary>
''' Holds an unsigned address plus a flag recording whether it has been set. New and Initialize
''' reset it to 0 and not set. SetAddress and both SetDoubtAddress overloads store a value and set
''' the flag, while SetOK changes only the flag. CULng throws on negative or out-of-range input and
''' rounds fractional doubles to the nearest whole number.
''' </summary>
Public Class AddressS : Implements ICloneable
    Private Address As ULong
    Private Done As Boolean

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim newistance As AddressS = CType(MemberwiseClone(), AddressS)
        Clone = newistance
    End Function
    Public Sub SetOK(ByVal Ok As Boolean)
        Done = Ok
    End Sub
    Public Sub SetAddress(ByVal IAddress As ULong)
        Address = IAddress
        Done = True
    End Sub
    Public Sub SetDoubtAddress(ByVal IAddress As Long)
        SetAddress(CULng(IAddress))
    End Sub
    Public Sub SetDoubtAddress(ByVal IAddress As Double)
        SetAddress(CULng(IAddress))
    End Sub

    Public Function ReadOnlyAddressValue() As ULong
        Return Address
    End Function
    Public Function IsOK() As Boolean
        Return Done
    End Function

    Public Sub New()
        MyBase.New()
        Call Initialize()
    End Sub
    Public Sub Initialize()
        Address = 0
        Done = False
    End Sub
End Class
