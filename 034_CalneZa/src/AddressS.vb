Imports System.Xml.Serialization
<Serializable()> Public Class AddressS
    Implements ICloneable

    ''' <summary>
    ''' Indirizzo in formato intero senza segno
    ''' </summary>
    Dim mAddress As ULong
    ''' <summary>
    ''' Proprieta da attribuire o meno all'indirizzo
    ''' </summary>
    <NonSerialized()> _
    Dim mOk As Boolean

    ''' <summary>
    ''' Clona la Classe
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Permette di attribuire o meno la proprieta all'indirizzo
    ''' </summary>
    ''' <param name="Ok">true=indirizzo proprietario, FALSE=indirizzo non di proprietà</param>
    Public Sub SetOK(ByVal Ok As Boolean)
        mOk = Ok
    End Sub

    ''' <summary>
    ''' Permette di attribuire un indirizzo OK
    ''' </summary>
    ''' <param name="IAddress">Indirizzo</param>
    Public Sub SetAddress(ByVal IAddress As ULong)
        mAddress = IAddress
        mOk = True
    End Sub
    ''' <summary>
    ''' Permette di attribuire un indirizzo che potrebbe forse essere OK
    ''' </summary>
    ''' <param name="IAddress">Indirizzo</param>
    Public Sub SetDoubtAddress(ByVal IAddress As Long)
        SetDoubtAddressValue(IAddress)
    End Sub
    ''' <summary>
    ''' Permette di attribuire un indirizzo che potrebbe forse essere OK
    ''' </summary>
    ''' <param name="IAddress">Indirizzo</param>
    Public Sub SetDoubtAddress(ByVal IAddress As Double)
        SetDoubtAddressValue(IAddress)
    End Sub

    Private Sub SetDoubtAddressValue(ByVal a As Object)
        Try
            ' A negative value is stored as its absolute value, so -12 gives 12. Fractions are
            ' rounded, so 2.5 gives 2.
            Dim dobV As Double = Val(a)
            If dobV < 0 Then
                mAddress = -dobV
            Else
                mAddress = dobV
            End If

            ' A value above the ULong range throws before this line. The catch then leaves
            ' mAddress unchanged and marks it not OK.
            mOk = True
        Catch ex As Exception
            mOk = False
        End Try
    End Sub

    ''' <summary>
    ''' Resistuisce il valore forse attendibile (controllare con l'IsOK)
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadOnlyAddressValue() As ULong
        Return mAddress
    End Function

    ''' <summary>
    ''' informazioni attendibilita indirizzo
    ''' </summary>
    ''' <returns></returns>
    Public Function IsOK() As Boolean
        Return mOk
    End Function

    Public Sub New()
        Me.Initialize()
    End Sub
    ''' <summary>
    ''' initializza 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Initialize()
        mAddress = 0
        ' 0 converts to False.
        mOk = 0
    End Sub
End Class
