Imports CalneZa
''' <summary>
''' The Source is the random access generic source: in the Calibration file is a Connection To memory
''' </summary>
''' <remarks></remarks>
Public Class Source
    Implements ICloneable
    Public Type As ECTConst.AddressType

#Region "Private variables"
    Private mFactoryName As String
    Private mMemAddress As New AddressS
    Private mCalibrationOffset As Long '0: if the address is already relative, -1: if the address must be computed
    Private mStaticTableIndex As Integer
    Private mVariableDesignedSize As Integer
    Private mCustomSize As Integer
    Private mUnreadableLevel As Integer
#End Region

#Region "Constructor"

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' The level starts at 0, so a fresh source reads as readable until an address or size setter
    ''' checks it.
    ''' </summary>
    Public Sub Initialize()
        Type = ECTConst.AddressType.TYPE_GENERIC
        mFactoryName = ""
        mMemAddress.Initialize()
        mCalibrationOffset = -1 'not calibrated
        mStaticTableIndex = -1
        mVariableDesignedSize = 0
        mCustomSize = 0
        mUnreadableLevel = 0
    End Sub

#End Region

    ''' <summary>
    ''' Requires equal Type, then matches on StaticTableIndex for SPECIAL_INDEXED, on FactoryName
    ''' for FACTORY, or for any type on equal offset and address. And/Or evaluate every operand, so
    ''' a Nothing operand throws NullReferenceException.
    ''' </summary>
    Shared Operator =(ByVal s1 As Source, ByVal s2 As Source) As Boolean

        Return s1.Type = s2.Type _
            And ((s1.Type = ECTConst.AddressType.TYPE_SPECIAL_INDEXED And s1.StaticTableIndex = s2.StaticTableIndex) _
            Or (s1.Type = ECTConst.AddressType.TYPE_FACTORY And s1.FactoryName = s2.FactoryName) _
            Or (s1.mCalibrationOffset = s2.mCalibrationOffset And s1.mMemAddress.ReadOnlyAddressValue = s2.mMemAddress.ReadOnlyAddressValue))

    End Operator

    Shared Operator <>(ByVal s1 As Source, ByVal s2 As Source) As Boolean
        Return Not (s1 = s2)
    End Operator

    ''' <summary>
    ''' SPECIAL_INDEXED sources count only failures seen on line, up to 3; other types are marked at
    ''' once whatever on_line is.
    ''' </summary>
    Public Sub Increase_UnreadableLevel(ByVal on_line As Boolean)
        Select Case Type
            Case ECTConst.AddressType.TYPE_SPECIAL_INDEXED
                If mUnreadableLevel < 3 Then
                    If on_line = True Then mUnreadableLevel += 1
                End If
            Case Else
                mUnreadableLevel = 1
        End Select
    End Sub

    Public Sub Reset_UnreadableLevel()
        mUnreadableLevel = 0
    End Sub

    Public Function Illeggibile() As Boolean
        Select Case Type
            Case ECTConst.AddressType.TYPE_SPECIAL_INDEXED
                ' An indexed source becomes unreadable after three on-line failures, any other
                ' after the first.
                Return (mUnreadableLevel >= 3)
            Case Else
                Return (mUnreadableLevel > 0)
        End Select
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone copies fields shallowly; the address is then replaced with its own
        ' Clone.
        Dim cloned As Source = Me.MemberwiseClone
        cloned.mMemAddress = Me.mMemAddress.Clone
        Return cloned
    End Function

#Region "Properties"

    ''' <summary>
    ''' Factory name is the calibration address as mapped in the Factory Calibration file (.tab)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FactoryName() As String
        Get
            Return mFactoryName
        End Get
        Set(ByVal value As String)
            mFactoryName = value
        End Set
    End Property

    ''' <summary>
    ''' Full address is the AddressS of the ECU memory/peripheral that the calibration is related
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property FullAddressProperty(ByVal on_line As Boolean) As AddressS
        Get
            ' The getter ignores on_line; the setter passes it on to Increase_UnreadableLevel.
            Return mMemAddress
        End Get
        Set(ByVal AddressS As AddressS)
            mMemAddress = AddressS

            ' Readable needs a valid address, a nonzero CustomSize and a last byte below 2^32:
            ' address 4294967280 passes with size 16 but fails with 32. Or does not short-circuit,
            ' so with size 0 Block_DimB clamps the -1.
            If mMemAddress.IsOK = False Or mCustomSize = 0 Or Not VALID_Generic(mMemAddress.ReadOnlyAddressValue + Block_DimB(Custom_SizeBlockCounter(mVariableDesignedSize, mCustomSize) - 1)) Then
                Increase_UnreadableLevel(on_line)
            Else
                Reset_UnreadableLevel()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Calibration Offset is the delta added to the Full Address Abs address in order to compute a Rel Address, a) if the Calibration Offset is 0 the Full_Address is already relative (no computing with the memory address occurs), b) when the value is -1 a computing occurs  
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CalibrationOffset() As Long
        Get
            Return mCalibrationOffset
        End Get
        Set(ByVal value As Long)
            mCalibrationOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Static Table Index is the number specified in the Static Tables file that is associated with the Source (.tab)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StaticTableIndex() As Integer
        Get
            Return mStaticTableIndex
        End Get
        Set(ByVal value As Integer)
            mStaticTableIndex = value
        End Set
    End Property

    Public Property VariableDesignedSize(ByVal on_line As Boolean) As Integer
        Get
            Return mVariableDesignedSize
        End Get
        Set(ByVal value As Integer)
            mVariableDesignedSize = value
            ' Without a custom size the designed size is adopted, so the zero-size test passes.
            If mCustomSize = 0 Then mCustomSize = mVariableDesignedSize
            If mMemAddress.IsOK = False Or mCustomSize = 0 Or Not VALID_Generic(mMemAddress.ReadOnlyAddressValue + Block_DimB(Custom_SizeBlockCounter(mVariableDesignedSize, mCustomSize) - 1)) Then
                Increase_UnreadableLevel(on_line)
            Else
                Reset_UnreadableLevel()
            End If
        End Set
    End Property

    Public Property CustomSize(ByVal on_line As Boolean) As Integer
        Get
            Return mCustomSize
        End Get
        Set(ByVal value As Integer)
            mCustomSize = value
            ' Setting 0 always marks the source unreadable.
            If mMemAddress.IsOK = False Or mCustomSize = 0 Or Not VALID_Generic(mMemAddress.ReadOnlyAddressValue + Block_DimB(Custom_SizeBlockCounter(mVariableDesignedSize, mCustomSize) - 1)) Then
                Increase_UnreadableLevel(on_line)
            Else
                Reset_UnreadableLevel()
            End If
        End Set
    End Property

    Private Function VALID_Generic(ByVal Utarget_reserved As ULong) As Boolean '13.11.11
        ' 4294967296 is 2^32, so the last byte must fit a 32-bit address.
        Return Utarget_reserved < 4294967296
    End Function

    Private Function Block_DimB(ByVal i As Long) As Long '03.03.19
        If i < 0 Then i = 0
        Return i
    End Function

    Private Function Custom_SizeBlockCounter(ByVal a As Integer, ByVal b As Integer) As Integer
        ' The larger of the two sizes decides the range checked.
        Return If(a > b, a, b)
    End Function

#End Region
End Class
