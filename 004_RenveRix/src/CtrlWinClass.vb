Imports CalneZa

''' <summary>
''' Settings and live state of one on-screen control. Clone gives the copy its own data source,
''' range lists and smoothing buffer, while the other reference fields stay shared.
''' </summary>
Public Class CtrlWinClass
    Implements ICloneable
    Implements IDisposable

    Public Structure StripChartStruct
        Dim offsetd, scaled As Double
    End Structure

    Public Structure ValueRange
        Public Mimimum As Double
        Public Maximum As Double
    End Structure

#Region " VARIABILI PUBBLICHE DI USO GESTIONALE"
    '#######################################################################################################

    '#######################################################################################################
#End Region

#Region " VARIABILI PER L'ALLINEAMENTO"
    '#######################################################################################################
    Public sorted As Boolean
    Public AlignToDB As Boolean
    Public tmp_alignment_x1 As Integer
    Public tmp_alignment_y1 As Integer
    Public tmp_alignment_x2 As Integer
    Public tmp_alignment_y2 As Integer
    Public tmp_alignment_row As Integer
    Public tmp_alignment_column As Integer
    '#######################################################################################################
#End Region

#Region "Variabili per il trascinamento con mouse"
    '#######################################################################################################
    Public Selected As Boolean
    Public dx_vertice_selezione As Integer
    Public dy_vertice_selezione As Integer
    '#######################################################################################################
#End Region

#Region "Variabili per lo store"
    '#######################################################################################################
    Public ID As Integer
    Public OrdineScritturaPerLogStoreEChart As Integer
    Public MyKeyInCollection As String 'Tutti gli oggetti fd sono contenuti in collection, a cui va passata una chiave. Questa è la chiave.
    Public windowindex As Short
    Public tipo As Short
    '#######################################################################################################
#End Region

#Region " DIMENSIONI ESPRESSE IN TWIPS E COORDINATE IN PIXEL"
    '#######################################################################################################
    Public posx, posy As Integer
    Public Fonte As System.Drawing.Font
    '#######################################################################################################
#End Region

#Region " VARIABILI PER LA PARTE DI CALIBRAZIONE"
    '#######################################################################################################

    '#######################################################################################################
#End Region

#Region " DATI ESTERNI ALLE STRUCTURES, CONTENUTI IN CALIBRAZIONE ONLINE/OFFLINE"
    '#######################################################################################################

    '#######################################################################################################
#End Region

#Region " DATI IN DATABASE MISURE"
    '#######################################################################################################

    '#######################################################################################################
#End Region

#Region " INTRODOTTI DALLA VER 1.9.771"
    '#######################################################################################################


    '#######################################################################################################
#End Region

#Region " PARAMETRI STRUTTURALI DA VER 1.9.1072 in poi"
    '#######################################################################################################


    '#######################################################################################################
#End Region

#Region " CUSTOM VARS"

#End Region

#Region " VARIABILI UTILIZZATE PER LE TABELLE LATERALI DI SELEZIONE DELLO STEP"
    '#######################################################################################################
    Public VarAddressAndSize As MyVarAddressAndSize 'Può contenere un addressandize se siamo in RAM,
    Public EsponenteBase2NByteMemDumpRiga As Integer
    Public SliderOrientation As Short 'ma può anche contenere informazioni sulla provenìenza del dato, 
    ''se siamo in ROM: ad esempio, provenienza da midutil su PC. La variablePropertyAndAddress è invece 
    'la classica che invece presuppone avrei ACCESSO alla ECU.
    '#######################################################################################################

    '#######################################################################################################
#End Region

#Region " VARIABILI CHE ASSEGNANO LE COLORAZIONI PER VISUALIZZARE ESITO DEI CONFRONTI"
    '''#######################################################################################################

    Public CtrlAggiornabile As Boolean

    Public LarghezzaTesto1 As Integer
    Public LarghezzaTesto2 As Integer
    Public LarghezzaTestoV As Integer

    Public CalibrazionePassaggio As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
#End Region

#Region " GESTIONI RELATIVE ALLE GRAPH"
    '#######################################################################################################
    Public StoreDescriptorName As String

    Public StoreToCalibration1Enable As Boolean
    Public StoreMapVisibility As Boolean

    Public StoreMap_ECUOnLine_WrongOrMissingPassword As Boolean

    Public GraphColor As Integer

    Public LeftAxisIsVisible As Boolean

    Public RightAxisIsVisible As Boolean

    Public GraphAutomaticMinimum As Boolean

    Public GraphAutomaticMaximum As Boolean

    '#######################################################################################################
#End Region

#Region " DEFINIZIONE DELLE PROPRIETA' DELLO STEP"
    '#######################################################################################################
    '''' <summary>
    '''' Le variabili che iniziano con "data" sono variabili binarie, non in formato esadecimale, come invece sono le variabili "databinary" per come 
    '''' sono gestite e trattate dall'utente.
    '''' Quando leggiamo un dato, lo recuperiamo in formato esadecimale, mediante la funzione ReadBinaryData. A questo punto il dato viene memorizzato in "Dato_Exa_Originale"
    '''' Se l'interpretazione dei dati, secondo il tipo di step, che si basa su un particolare record della Variables, non genera problemi, allora Dato_Exa_Interpretato =  Dato_Exa_Originale,
    '''' Altrimenti conterrà quel contenuto della misura, secondo le regole di interpretazione della variabile, che cambiare se la misura viene modificata.
    '''' </summary>
    Public AsapName As String
    Public AsapIndex As Short

    Public DtbTitle(10) As String
    Public DtbDescription(10) As String
    Public DtbAuxiliaryText As String
    Public DtbG1 As Double
    Public DtbO1 As Double
    Public DtbG2 As Double
    Public DtbO2 As Double
    Public DtbLimMinimumIng As Double
    Public DtbLimMaximumIng As Double
    Public DtbELFVarType As Byte
    Public DtbConversionANDType As Integer
    Public DtbFormat As String
    Public DtbChannelIndex As Integer
    Public DtbNByte As Integer
    Public CondizioneRispettoADatabase As Byte

    Public CustomTitle As String
    Public CustomAuxiliaryText As String
    Public CustomTitlePosition As Short
    Public CustomAuxiliaryTextPosition As Short
    Public CustomDescription As String
    Public CustomTitleForeColor As Integer
    Public CustomTitleBackColor As Integer
    Public CustomValueBackcolor As Integer
    Public CustomValueForecolor As Integer
    Public CustomG1 As Double
    Public CustomO1 As Double
    Public CustomG2 As Double
    Public CustomO2 As Double
    Public CustomLimMinimumIng As Double
    Public CustomLimMaximumIng As Double
    Public CustomConversionANDType As Integer
    Public CustomFormat As String
    Public GaugeRequestedDivider As Integer
    Public GaugeDelay As Double 'Granularità del tempo (in ms)
    Public GaugeMajor As Double


    Public UMisEn As Byte 'Ad ogni step è associato all'inizio una unità di misura. In assenza di Addressandize, può assumere i valori 0,1,7,8,11. Se il nome della variabile è con-
    'sistente con Addressandize, vale il valore di uMisEn contenuto in Addressandize.
    '#######################################################################################################

#End Region

#Region " DATI TECNICI CONTENENTI LE LIMITAZIONI ALLA LETTURA (FINESTRA STRUTTURA) E SALVATAGGIO DOPO LETTURA"

    'Dato in Binario senza segno associato ai limiti minimi e massimi strutturali, che non possono 
    'essere superati dalla conversione lineare
    Public PotLimMaxBinario_positivo As ULong
    Public PotLimMinBinario_positivo As ULong

    'Valore tecnico Float con segno per opera del formato !!!! associato ai limiti strutturali !!!!
    'in conseguenza di ciò, legato alla particola rapresentazione delle grandezze in formato Intel o
    'Motorola, che fa sì che le grandezze si possano rappresentare in modo complmentare alla grandezza
    'pari all'inverso delle potenza di due, può avere un valore assoluto maggiore di quello che moltiplica la
    'stessa potenza di 2
    'Pertanto il valore della costante della retta di conversione di questa grandezza, viene scelto "alla rovescia", in
    'modo tale da comprendere il differenziale suddetto. In pratica, l'errore di conversione è dovuto alla 
    'traslazione del ciclo di conversione, che è strutturale ed inevitabile. Non si può passare da un valore con
    'segno, che varia da -2^N a 2^N a un valore senza segno (binario puro) che varia da 0 a 2^N-1
    'senza avere queste discrapanze.
    Public PotMinBinStrutturale_con_segno As Double
    Public PotMaxBinStrutturale_con_segno As Double

    '#######################################################################################################
#End Region

#Region " CONTENUTI NEGLI SLIDER E POTENZIOMETRI !"
    '#######################################################################################################
    Public SliderID As Short 'Numero che identifica lo slider. Ha un significato solo all'interno della finestra in cui viene contenuto.
    ' Questo numero serve ad ordinare lo scorrimento degli slider quando, mediante l'uso delle freccette, essi vengono posizionati sugli slider.
    Public PotCursorCurrentValue As Long '##############################  Indice del cursore

    '#######################################################################################################
#End Region

#Region " CONTENUTI NEL LED"
    '#######################################################################################################

    Public LedLimMinIng As Double  'Valore in ingegneristiche
    Public LedLimMaxIng As Double

    Public LowerBound As Boolean
    Public UpperBound As Boolean
    Public LedColorID As Short

    Public LedCondition As Boolean

    Public LedOrGaugeSize As Integer


    '#######################################################################################################
#End Region

#Region "Contenuti nei led, strip chart, gauge"
    '#######################################################################################################

    Public RedAlertRangesValuesArray As List(Of ValueRange)
    Public YellowAlertRangesValuesArray As List(Of ValueRange)
    Public OkRangesValuesArray As List(Of ValueRange)

    ''' <summary>
    ''' Replaces the list instead of merging into it. The input is "min;max" pairs joined by
    ''' "&amp;": "1,5;3&amp;4;5.2" gives [1.5, 3] and [4, 5.2]. A pair without exactly two
    ''' fields is skipped and an unreadable number becomes 0. Min greater than max is stored as
    ''' given. An empty string leaves the list empty.
    ''' </summary>
    Public Sub SetRedAlertRangeValuesFromString(RedAlertRangesString As String)
        RedAlertRangesValuesArray.Clear()
        Dim strarray_rangevalue() As String
        strarray_rangevalue = Split(RedAlertRangesString, "&")
        For index = 0 To strarray_rangevalue.Length - 1 Step 1
            Dim strarray() As String
            strarray = Split(strarray_rangevalue(index), ";")
            If strarray.Length = 2 Then
                Dim rangevalue As ValueRange
                rangevalue.Mimimum = ValVirgole(strarray(0))
                rangevalue.Maximum = ValVirgole(strarray(1))
                RedAlertRangesValuesArray.Add(rangevalue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same format and rules as SetRedAlertRangeValuesFromString.
    ''' </summary>
    Public Sub SetYellowAlertRangeValuesFromString(YellowAlertRangesString As String)
        YellowAlertRangesValuesArray.Clear()
        Dim strarray_rangevalue() As String
        strarray_rangevalue = Split(YellowAlertRangesString, "&")
        For index = 0 To strarray_rangevalue.Length - 1 Step 1
            Dim strarray() As String
            strarray = Split(strarray_rangevalue(index), ";")
            If strarray.Length = 2 Then
                Dim rangevalue As ValueRange
                rangevalue.Mimimum = ValVirgole(strarray(0))
                rangevalue.Maximum = ValVirgole(strarray(1))
                YellowAlertRangesValuesArray.Add(rangevalue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same format and rules as SetRedAlertRangeValuesFromString.
    ''' </summary>
    Public Sub SetOkRangeValuesFromString(OkRangesString As String)
        OkRangesValuesArray.Clear()
        Dim strarray_rangevalue() As String
        strarray_rangevalue = Split(OkRangesString, "&")
        For index = 0 To strarray_rangevalue.Length - 1 Step 1
            Dim strarray() As String
            strarray = Split(strarray_rangevalue(index), ";")
            If strarray.Length = 2 Then
                Dim rangevalue As ValueRange
                rangevalue.Mimimum = ValVirgole(strarray(0))
                rangevalue.Maximum = ValVirgole(strarray(1))
                OkRangesValuesArray.Add(rangevalue)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Each call replaces all three lists, and an empty string clears its list.
    ''' </summary>
    Public Sub SetRangeValuesFromStrings(RedAlertRangesString As String, YellowAlertRangesString As String, OkRangesString As String)
        SetRedAlertRangeValuesFromString(RedAlertRangesString)
        SetYellowAlertRangeValuesFromString(YellowAlertRangesString)
        SetOkRangeValuesFromString(OkRangesString)
    End Sub

    ''' <summary>
    ''' Writes pairs in the format SetRedAlertRangeValuesFromString reads, with "." as the
    ''' decimal separator and 8 decimal places passed, so a saved string loads back as the same
    ''' ranges within that precision. An empty list gives "".
    ''' </summary>
    Public Function GetRedAlertRangeValuesString() As String
        Dim RedAlertRangesString As String = ""
        Dim strlist_rangevalue As New List(Of String)
        For Each range As ValueRange In RedAlertRangesValuesArray
            strlist_rangevalue.Add(NUM_to_STRINGA_decimali_significativi(range.Mimimum, 8, ".") + ";" + NUM_to_STRINGA_decimali_significativi(range.Maximum, 8, "."))
        Next
        If strlist_rangevalue.Count > 0 Then
            RedAlertRangesString = Join(strlist_rangevalue.ToArray(), "&")
        Else
            RedAlertRangesString = ""
        End If
        Return RedAlertRangesString
    End Function

    ''' <summary>
    ''' Same format as GetRedAlertRangeValuesString, and it round-trips through
    ''' SetYellowAlertRangeValuesFromString.
    ''' </summary>
    Public Function GetYellowAlertRangeValuesString() As String
        Dim YellowAlertRangesString As String = ""
        Dim strlist_rangevalue As New List(Of String)
        For Each range As ValueRange In YellowAlertRangesValuesArray
            strlist_rangevalue.Add(NUM_to_STRINGA_decimali_significativi(range.Mimimum, 8, ".") + ";" + NUM_to_STRINGA_decimali_significativi(range.Maximum, 8, "."))
        Next
        If strlist_rangevalue.Count > 0 Then
            YellowAlertRangesString = Join(strlist_rangevalue.ToArray(), "&")
        Else
            YellowAlertRangesString = ""
        End If
        Return YellowAlertRangesString
    End Function

    ''' <summary>
    ''' Same format as GetRedAlertRangeValuesString, and it round-trips through
    ''' SetOkRangeValuesFromString.
    ''' </summary>
    Public Function GetOkRangeValuesString() As String
        Dim OkRangesString As String = ""
        Dim strlist_rangevalue As New List(Of String)
        For Each range As ValueRange In OkRangesValuesArray
            strlist_rangevalue.Add(NUM_to_STRINGA_decimali_significativi(range.Mimimum, 8, ".") + ";" + NUM_to_STRINGA_decimali_significativi(range.Maximum, 8, "."))
        Next
        If strlist_rangevalue.Count > 0 Then
            OkRangesString = Join(strlist_rangevalue.ToArray(), "&")
        Else
            OkRangesString = ""
        End If
        Return OkRangesString
    End Function

    ''' <summary>
    ''' Overwrites all three arguments, with "" for each empty list.
    ''' </summary>
    Public Sub GetRangeValuesStrings(ByRef RedAlertRangesString As String, ByRef YellowAlertRangesString As String, ByRef OkRangesString As String)
        RedAlertRangesString = GetRedAlertRangeValuesString()
        YellowAlertRangesString = GetYellowAlertRangeValuesString()
        OkRangesString = GetOkRangeValuesString()
    End Sub

    '#######################################################################################################
#End Region


#Region " CONTENUTI IN TUTTI I CONTROLLI, MA VALIDI SOLO PER LE SEZIONI SCRIBILI"

    Public AbilitatoAllaComunicazione As Boolean

    'Variabile in cui si accumula mediante la comunicazione il dato binario letto
    Public ValoreBinarioDaDevice_positivo As ULong

    'Variabile in cui si accumula mediante la comuinicazione il dato greggio
    'in formato float letto in ingegneristiche per il caso degli step numerici
    Public ValoreFloatDaDevice As Double

#End Region

#Region " GESTIONE SMOOTHING DEI VALORI LETTI SE LETTURA CONTINUA"

    Private smoothingSamples As List(Of Double)

    ''' <summary>
    ''' Reading returns the mean of the buffered samples, or 0 when none have been written yet,
    ''' which also holds right after Clone. Writing adds a sample instead of replacing the
    ''' value, so the value read back is generally not the value just written.
    ''' </summary>
    Public Property DatoConv As Double
        Get
            Dim total As Double = 0
            If smoothingSamples.Count > 0 Then
                For Each valore As Double In smoothingSamples
                    total = total + valore
                Next
                Return total / smoothingSamples.Count
            Else
                Return 0
            End If
        End Get
        Set(value As Double)
            smoothingSamples.Add(value)
            ' Keeps only the newest smoothingDepth+1 samples and drops the oldest first. With
            ' SmoothingLevel 2 and writes of 10, 20, 30 and 40, the buffer holds 20, 30 and
            ' 40, and DatoConv reads 30. Lowering SmoothingLevel does not trim the buffer
            ' until the next write.
            While smoothingSamples.Count > smoothingDepth + 1
                smoothingSamples.RemoveAt(0)
            End While
        End Set
    End Property

    Private smoothingDepth As Integer
    Public Property SmoothingLevel() As Integer
        Get
            Return smoothingDepth
        End Get
        Set(value As Integer)
            ' Clamped to 0..10, so the buffer never holds more than 11 samples. A level of 0
            ' means no smoothing: the last written value is returned as it is.
            If value < 0 Then
                value = 0
            End If
            If value > 10 Then
                value = 10
            End If
            smoothingDepth = value
        End Set
    End Property

#End Region

#Region " RISPOSTA ALLA LETTURA DA COMUNICAZIONE"

    Public DtbDatoDefaultInBinario_positivo As ULong
    Public DtbSpedDefaultSeDisab As Short 'Per memorizzare i dati default nel caso siano disabilitati

    '<*** 3.0.4 - 210503

    '<*** 4.0.0.12.440 ***************************
    Public CustomDatoDefaultInBinario_positivo As ULong
    Public CustomSpedDefaultSeDisab As Short

    Public DatoHex_Originale As String
    Public DatoHex_Interpretato As String

    Public Rappresentabile As Boolean 'Se contiene ad esempio variabili Integer su 4 byte, occorre avere un Double per gestirle
    'correttamente.... non altrettanto può dirsi se si hanno variabili di 4 byte ma float.

    Public RisultatoUltimaLettura As Boolean 'Esito lettura ultimo ciclo valido '14112011-4
    'Contiene l'esito dell'ultimo ciclo valido.
    Public LastReadTime As Long
    '*** 4.0.0.12.440 ***************************>
    '>*** 3.0.4 - 210503

    Public LetturaContinua As Boolean
    Public DaRefreshareInQuestoGiro As Boolean
    Public CommIdListIndex As Integer
    Public LastF4ValoreBinarioPotComeStringa As String 'Valore da confrontare con quello superiore, che non va sovrascritto ove strutturalmente
    'impossibilitato.

    Public CorrectionTypeDaDDBReadOnly As Integer

    Public Const NO_VALID_VALUE As String = "NONE"  'Valore che ha senso confrontare con quello
    'letto dal device per i casi di data > pot.



    Public BitSequence As String
    Public BitIndex As Long

    Public CommandEnabled As Boolean
    Public CommandValue_ON As String
    Public CommandValue_OFF As String
    Public CommandImage_Type As Byte
    Public CommandShortCutIndex As Integer
    Public CommandSizeIsDefined As Boolean     '06082008
    Public CommandSize As Integer

    Public LastAssignedSwitchStatus As Byte

    Public MinimumSamplingIntervalInSeconds As Double
    Public SamplingType As Integer

    Public CalibrationArray_Reset_Layout As Boolean
    Public CalibrationArray_First_Run As Boolean

    Public GridIsVisible As Boolean

    Public ThreeDChartIsVisible As Boolean
    Public ThreeDChartElevation, ThreeDChartRotation As Single


    Public TwoDChartType As Integer
    Public TwoDChartSingleCurve As Boolean
    Public StripChartValues As StripChartStruct

#End Region

    Public Function Clone() As Object Implements System.ICloneable.Clone

        Dim ris As CtrlWinClass
        ' MemberwiseClone is shallow: every reference field not replaced below, such as Fonte
        ' and the DtbTitle and DtbDescription arrays, stays shared between the original and
        ' the copy, so changing an array element in one shows in the other.
        ris = Me.MemberwiseClone()
        ' The copy gets its own VarAddressAndSize, so changes to the copy's data source do not
        ' reach the original.
        ris.VarAddressAndSize = Me.VarAddressAndSize.Clone()
        ris.CalibrazionePassaggio = Me.CalibrazionePassaggio
        ' The copy gets its own empty buffer, so the two objects never share smoothing samples
        ' and the copy's DatoConv starts at 0.
        ris.smoothingSamples = New List(Of Double)
        ' The range lists are rebuilt so that a Set...FromString call on one object cannot
        ' clear or fill the other's lists.
        ris.RedAlertRangesValuesArray = New List(Of ValueRange)
        Dim range As ValueRange
        For Each range In Me.RedAlertRangesValuesArray
            Dim rangevalue As ValueRange
            rangevalue.Mimimum = range.Mimimum
            rangevalue.Maximum = range.Maximum
            ris.RedAlertRangesValuesArray.Add(rangevalue)
        Next
        ris.YellowAlertRangesValuesArray = New List(Of ValueRange)
        For Each range In Me.YellowAlertRangesValuesArray
            Dim rangevalue As ValueRange
            rangevalue.Mimimum = range.Mimimum
            rangevalue.Maximum = range.Maximum
            ris.YellowAlertRangesValuesArray.Add(rangevalue)
        Next
        ris.OkRangesValuesArray = New List(Of ValueRange)
        For Each range In Me.OkRangesValuesArray
            Dim rangevalue As ValueRange
            rangevalue.Mimimum = range.Mimimum
            rangevalue.Maximum = range.Maximum
            ris.OkRangesValuesArray.Add(rangevalue)
        Next
        Return ris
    End Function

    Public Sub New()
        MyBase.New()
        VarAddressAndSize = New MyVarAddressAndSize
        CalibrazionePassaggio = Nothing
        GaugeRequestedDivider = 0
        GaugeDelay = 0.5
        GaugeMajor = 0
        RedAlertRangesValuesArray = New List(Of ValueRange)
        YellowAlertRangesValuesArray = New List(Of ValueRange)
        OkRangesValuesArray = New List(Of ValueRange)
        dbMisBasePuroValue = ""
        dbMisBaseValue = ""
        dbMisCompletoValue = ""
        dbMisDescrizioneValue = ""
        CommandEnabled = False
        CommandSizeIsDefined = False
        CommandValue_ON = ""
        CommandValue_OFF = ""
        LastAssignedSwitchStatus = Nothing
        MyKeyInCollection = ""


        dbMisCompletoValue = ""

        CalibrazionePassaggio.Initialize()

        StoreToCalibration1Enable = False
        StoreDescriptorName = ""
        StoreMap_ECUOnLine_WrongOrMissingPassword = False

        AsapName = ""
        Dim i As Integer
        ' DtbTitle(10) and DtbDescription(10) have 11 elements, indexes 0 to 10, so this loop
        ' fills every one.
        For i = 0 To 10
            DtbTitle(i) = ""
            DtbDescription(i) = ""
        Next
        DtbAuxiliaryText = ""
        DtbFormat = ""
        DtbELFVarType = Nothing
        CustomTitle = ""
        CustomAuxiliaryText = ""
        CustomDescription = ""
        CustomFormat = ""
        DatoHex_Originale = ""
        DatoHex_Interpretato = ""

        BitSequence = ""

        ValoreBinarioDaDevice_positivo = 0
        ValoreFloatDaDevice = 0

        smoothingSamples = New List(Of Double)
        smoothingDepth = 0

        ' "NONE" marks that no value has been stored yet. Compare against NO_VALID_VALUE
        ' rather than testing for "".
        LastF4ValoreBinarioPotComeStringa = NO_VALID_VALUE

        LetturaContinua = True
        MinimumSamplingIntervalInSeconds = 0
        SamplingType = 0

        ' Each instance holds its own Font object instead of the shared default font. A clone
        ' still shares this one with its original.
        Fonte = System.Windows.Forms.Control.DefaultFont.Clone

        VarAddressAndSize.VarSource.initialize()
    End Sub

    Public Function ComePotenziometroHaTabellaLaterale() As Boolean
        ' VB compares Nothing as equal to "", so an unset StoreDescriptorName counts as empty
        ' and the result is False.
        Return Me.StoreToCalibration1Enable And (Me.StoreDescriptorName <> "") And Me.StoreMapVisibility
    End Function

    Public Sub SettaLetturaContinua()
        ' SamplingType 0 or 1 turns continuous reading on, and any other value turns it off.
        ' The constructor's defaults, SamplingType 0 and LetturaContinua True, already agree
        ' with this rule.
        LetturaContinua = (SamplingType = 1) Or (SamplingType = 0)
    End Sub


    Protected disposed As Boolean = False

    ' Protected implementation of Dispose pattern. 
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Repeated calls return at once. This method releases nothing itself; it only marks
        ' the object as disposed.
        If disposed Then
            Return
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region " GESTIONI DATABASE MISURE"

    Public Sub DbMis_set(ByVal DbMisBase As String, ByVal DbMisCompleto As String, ByVal DBmisDescrizione_IN As String)
        ' The pure name keeps only the file name, without folder or extension, upper-cased:
        ' "data\meas.mdb" gives "MEAS". DbMisBase and DbMisCompleto must not be Nothing, or
        ' ToUpper throws. The description keeps its case.
        dbMisBasePuroValue = System.IO.Path.GetFileNameWithoutExtension(DbMisBase).ToUpper
        dbMisBaseValue = DbMisBase.ToUpper
        dbMisCompletoValue = DbMisCompleto.ToUpper
        dbMisDescrizioneValue = DBmisDescrizione_IN
    End Sub

    Public Sub DbMisBasePuro_set(ByVal DeviceName As String)
        ' Overrides only the pure name, stored as passed and not upper-cased.
        dbMisBasePuroValue = DeviceName
    End Sub

    Private dbMisBasePuroValue As String
    Private dbMisBaseValue As String
    Private dbMisCompletoValue As String
    Private dbMisDescrizioneValue As String

    ''' <summary>
    ''' Trim throws if the stored value is Nothing. The constructor starts all four values at
    ''' "".
    ''' </summary>
    Public Function DbMisBasePuro_get() As String
        Return dbMisBasePuroValue.Trim
    End Function
    Public Function DbMisBase_get() As String
        Return dbMisBaseValue.Trim
    End Function
    Public Function DbMisCompleto_get() As String
        Return dbMisCompletoValue.Trim()
    End Function

    Public Function DbMisDescrizione_get() As String
        Return dbMisDescrizioneValue.Trim()
    End Function

#End Region

#Region "Assegnaz. Valori LETTI DA DISP. (main polling)"
    '#####################################################################################################
    '#####################################################################################################
#End Region

    'NOTA: La differema tra LowBound e UpperBound è per vedere se si è in condizioni di draw
    ' e non quella di disegnare gas o meno (posso non disegnare gas anche quando sono compreso
    '  tra un limite minimo ed un limite massimo !!!

#Region " Contenuti nei Samplescope e nel checkbox"
    '******************************************************************************************
    '******************************************************************************************
#End Region

#Region " Gestiti direttamente nel controllo"

#End Region

#Region "Dati Memoria e varie"
    '********************************************************************************
    '********************************************************************************
#End Region

#Region "PERSONALE"

#End Region

#Region "Estrazione dati dalla varaddressandsize"
    '************************************************************************
    '************************************************************************
#End Region

#Region " NORMAL VARIABLES"

#End Region

#Region " FILTER VARIABLES"

#End Region

#Region " BIT VARIABLES"

#End Region

#Region " PREZZO VARIABLES"

#End Region

    ''' <summary>
    ''' Accepts an optional sign, then digits with at most one dot (such as "12", "-3." or
    ''' ".5"), then only trailing CR/LF. Spaces, thousand separators and exponents are rejected.
    ''' An empty string fails because at least one digit is required.
    ''' </summary>
    Private numberRegex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("^[+-]?(?:\d+\.?\d*|\d*\.?\d+)[\r\n]*$", System.Text.RegularExpressions.RegexOptions.Compiled)
    ''' <summary>
    ''' For Nothing, or any text the pattern rejects, this returns 0 and sets Errore. A caller
    ''' that ignores Errore cannot tell a failure from a real 0.
    ''' </summary>
    Public Function ValVirgole(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Double
        Errore = False
        If stringa Is Nothing Then
            Errore = True
            Return 0
        End If

        ' Commas become dots, so both "1,5" and "1.5" give 1.5. Val always reads "." as the
        ' decimal separator, whatever the current culture.
        stringa = stringa.Replace(",", ".")
        If Not numberRegex.IsMatch(stringa) Then
            Errore = True
            Return 0
        Else
            Return Val(stringa)
        End If
    End Function

End Class
