Imports System.Windows.Forms
''' <summary>
''' Parameters of one map row. The computed min/max limits are cached after the first calculation.
''' </summary>
Public Class RigaClass
    Implements IDisposable, ICloneable

    ' Flag: Has Dispose already been called?
    Protected disposed As Boolean = False

    Public Assoluto As Boolean
    Public VarName As String  'oppure testo dei parametri dimensionali nel caso di una colonna
    Public Unita As String
    Public TMP_PRO_DES_ParaDes0 As Integer ' -1 = MAPPA NORMALE, 0 = "RPM, OTHERWISE"
    Public ParaDes1 As Double
    Public ParaDes2 As Double
    Public ParaDes3 As Double
    Public ParaDes4 As Double
    'INFO PER CONTROLLO NUOVO VALORE EDITATO SU PC
    Public MinEdit As Double
    Public MaxEdit As Double
    Public MinMaxEditflag As Boolean
    'INFO PER OTTIMIZZARE AL MASSIMO IL CALCOLO DEL MIN E MAX
    Private MinCalcolato As Double '(calcolato: min ammissibile)   
    Private MaxCalcolato As Double '(calcolato: max ammissibile) 
    Private MinMaxCalcolatoFlag As Boolean
    'informazioni da immagazzinare nell'xml e che non vanno perse
    Public StatTabOFactoryName As String = ""
    Public Fulladdress As ULong
    Public NByte As Integer
    Public cpversion As Byte
    Public indice_correlato As Integer
    Public dtbg1 As Double
    Public dtbg2 As Double
    Public dtbo1 As Double
    Public dtbo2 As Double
    Public dtbcomp2 As Boolean
    Public dtbFloat As Boolean
    Public Format As String
    Public dtbFormula As String
    Public dtbFormulaInversa As String
    Public RangeCorrectionModeForEquiSpacedBPInRow As Double        '0   TIPO NORMALE, 1-n riscalatura MODE
    Public Tipo_di_aggancio_al_limite As Int16

    Public Sub Reset()
        Assoluto = False
        VarName = ""
        Unita = ""
        ParaDes1 = 0
        ParaDes2 = 0
        ParaDes3 = 0
        ParaDes4 = 0
        StatTabOFactoryName = ""
        MinEdit = 0
        MaxEdit = 0
        MinMaxEditflag = False
        MinCalcolato = 0
        MaxCalcolato = 0
        MinMaxCalcolatoFlag = False
        StatTabOFactoryName = ""

        Fulladdress = 0
        NByte = 0
        cpversion = 0
        indice_correlato = 0
        dtbg1 = 0
        dtbg2 = 0
        dtbo1 = 0
        dtbo2 = 0
        dtbcomp2 = False
        dtbFloat = False
        dtbFormula = ""
        dtbFormulaInversa = ""
        Format = "#0.###"

        RangeCorrectionModeForEquiSpacedBPInRow = 0 '(lasciare zero !!!!)
        Tipo_di_aggancio_al_limite = 0

    End Sub
    Public Sub RigaMinMaxIngCalcolato( _
ByVal BytesSingolaVar As Byte, _
  ByVal lunghezza As ByteBitClass, _
ByVal Signed As Boolean, _
ByVal Floatvalue As Boolean, _
ByRef Minimo As Double, _
ByRef Massimo As Double)

        ' The cache fills on the first call. Later calls ignore every argument and return the
        ' cached pair, even if ParaDes1-4 have changed, until Reset clears the flag.
        If MinMaxCalcolatoFlag = False Then
            'DEVO CALCOLARE min e max, IMPOSTO IL PARA DI RIFERIMENTO 1 OPPURE 2 CON UNA FUNZIONE DLL

            Call EvneZa.MinMaxIngCalcolato( _
            ParaDes1, _
            ParaDes2, _
            ParaDes3, _
            ParaDes4, _
            BytesSingolaVar, _
            lunghezza.QBit, _
            Signed, _
            Floatvalue, _
            Minimo, _
            Massimo, 0, 0)

            'MEMORIZZO PER LE CHIAMATE SUCCESSIVE
            MinCalcolato = Minimo
            MaxCalcolato = Massimo
            MinMaxCalcolatoFlag = True

        Else
            'HO GIA' M&M
            Minimo = MinCalcolato
            Massimo = MaxCalcolato

        End If

    End Sub
    '
    Public Sub riduci_i_limiti( _
    ByVal BytesSingolaVar As Byte, _
    ByVal lunghezzainbytes As ByteBitClass, _
    ByVal Signed As Boolean, _
    ByVal Floatvalue As Boolean)

        Dim V_Min As Double
        Dim V_Max As Double
        Call RigaMinMaxIngCalcolato(BytesSingolaVar, lunghezzainbytes, Signed, Floatvalue, V_Min, V_Max)
        ' User limits are converted to raw binary and back, so they snap to values the encoding
        ' can hold. They are then clamped inside the computed limits.
        If MinMaxEditflag = True Then
            'F() funzione simile alla b->i con solo gli opportuni riferimenti e segni nel caso 8, 16 32. F(x)=Q(P+S*x) esempio S=+0,5 oppure S=-32767
            Dim MinAsBin As ULong = EvneZa.Ingtobin_X(MinEdit, ParaDes1, ParaDes2, ParaDes3, ParaDes4, BytesSingolaVar, Signed, False)
            Dim MaxAsBin As ULong = EvneZa.Ingtobin_X(MaxEdit, ParaDes1, ParaDes2, ParaDes3, ParaDes4, BytesSingolaVar, Signed, False)

            'Minimo = Q(V_Min/S) userò il massimo fra i due numeri
            MinEdit = EvneZa.Bintoing_X(MinAsBin, ParaDes1, ParaDes2, ParaDes3, ParaDes4, BytesSingolaVar, Signed)
            'Massimo = Q(V_Max/S) userò il minimo fra i due numeri
            MaxEdit = EvneZa.Bintoing_X(MaxAsBin, ParaDes1, ParaDes2, ParaDes3, ParaDes4, BytesSingolaVar, Signed)
            ' The tighter of the two limits wins on each side.
            If V_Min > MinEdit Then MinEdit = V_Min
            If V_Max < MaxEdit Then MaxEdit = V_Max
        Else
            ' With no user limits, the computed ones are used as they are.
            MinEdit = V_Min
            MaxEdit = V_Max
        End If
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' The clone also copies the cache flag and cached limits; DtbScaling gets its own copy.
        Dim copia As RigaClass = CType(Me.MemberwiseClone(), RigaClass)
        If DtbScaling IsNot Nothing Then copia.DtbScaling = CType(DtbScaling.Clone(), GallaNor.ScaleConverter)
        Return copia
    End Function

    ' Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        Reset()
    End Sub


    ' Protected implementation of Dispose pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No resources are held. Dispose only records that it ran, and repeated calls return here.
        If disposed Then
            Return
        End If

        If disposing Then
        End If

        disposed = True
    End Sub
    ' The four dimensional parameters of a limit object's rows under the names the calibration
    ' editor's limit code gives them.
    Public ReadOnly Property XD1 As Double
        Get
            Return ParaDes1
        End Get
    End Property
    Public ReadOnly Property XD2 As Double
        Get
            Return ParaDes2
        End Get
    End Property
    Public ReadOnly Property ZN1 As Double
        Get
            Return ParaDes3
        End Get
    End Property
    Public ReadOnly Property ZN2 As Double
        Get
            Return ParaDes4
        End Get
    End Property

End Class
