Imports System
Imports System.Windows.Forms
Imports System.Math
Imports System.Drawing
Imports System.IO
Imports System.Collections.Generic
Imports System.Array
Imports System.Enum
Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports GallaNor
Imports CalneZa
Imports System.Text.RegularExpressions

Public Class CtrlWinClass
    Implements ICloneable, IDisposable

    ''' <summary>
    ''' This accepts an optional sign and digits with at most one dot, such as "-3.5", ".5" or "5.",
    ''' plus trailing CR/LF. It rejects exponents, spaces, thousands separators and any string
    ''' without a digit, including "" and ".".
    ''' </summary>
    Private numberRegex As New Regex("^[+-]?(?:\d+\.?\d*|\d*\.?\d+)[\r\n]*$", RegexOptions.Compiled)
    Public Const NO_VALID_VALUE As String = "NONE"
    Protected disposed As Boolean = False
    Public sorted As Boolean
    Public AlignToDB As Boolean
    Public tmp_alignment_x1 As Integer
    Public tmp_alignment_y1 As Integer
    Public tmp_alignment_x2 As Integer
    Public tmp_alignment_y2 As Integer
    Public tmp_alignment_row As Integer
    Public tmp_alignment_column As Integer
    Public Selected As Boolean
    Public dx_vertice_selezione As Integer
    Public dy_vertice_selezione As Integer
    Public ID As Integer
    Public OrdineScritturaPerLogStoreEChart As Integer
    Public MyKeyInCollection As String
    Public windowindex As Short
    Public tipo As Short
    Dim autorizzatoValue As Boolean
    Dim dbMisBasePuro As String      'nome puro devicedta
    Dim dbMisBase As String      'percorso e nome mappale del device senza job
    Dim dbMisCompleto As String      'percorso nome mappale e nome elf device 
    Dim dbMisDescrizione As String   'descrizione della mappa
    Public posx As Integer
    Public posy As Integer
    Public Fonte As Font
    Public VarAddressAndSize As New MyVarAddressAndSize 'deve essere inizializzata subito dal costruttore    
    Public EsponenteBase2NByteMemDumpRiga As Integer
    Public PotSliderOrientation As Short 'orientation          0=normal 1=simmetrical 2=(crescente dir.opp.) 
    Public CtrlAggiornabile As Boolean   'indice helement     
    Public LarghezzaTesto1 As Integer
    Public LarghezzaTesto2 As Integer
    Public LarghezzaTestoV As Integer
    Public CalibrazionePassaggio As New PassaggioDatiEditazioneCalibrazione 'USATO SOLO PER PASSARE I PARAMETRI DALLA TABELLA AL FORM DI EDITAZIONE CALIBRAZIONE (chiamato ciclicamente)
    Public StoreDescriptorName As String  'nome della variabile da usare per la calibrazione nella tabella
    Public StoreToCalibration1Enable As Boolean   'abilitazione alla calibrazone da un potenziometro (la seconda e terza tabella sono accessorie sempre e solo alla prima e pertanto
    Public StoreMapVisibility As Boolean          'una volta nascoste rimangono nascoste para default
    Public PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk As Boolean 'serve a non dover chiedere ogni volta la password nel caso sia stata accettata per un potenziometro della medesima MAPPA 
    Public GraphColor As Integer
    Public LeftAxisIsVisible As Boolean 'parametri canale
    Public RightAxisIsVisible As Boolean
    Public GraphAutomaticMinimum As Boolean
    Public GraphAutomaticMaximum As Boolean
    Public AsapName As String
    Public AsapIndex As Short
    Public DtbTitle() As String   'TITOLO e DESCRIZIONE per il dato scalato riferito all'i-esima voce scalatrice del database
    Public DtbDescription() As String   'TITOLO e DESCRIZIONE per il dato scalato riferito all'i-esima voce scalatrice del database
    Public DtbAuxiliaryText As String
    Public DtbScaling As New ScaleConverter
    Public DtbLimMinimum_ING_scaled As Double
    Public DtbLimMaximum_ING_scaled As Double
    Public DtbELFVarType As Byte                        'SERVE PER IL DATO READ ONLY non per custom
    Public DtbConversionANDType As Integer               'SERVE PER IL DATO READ ONLY non per custom
    Public DtbFormat As String    'per variabili che sono codificate
    Public DtbChannelIndex As Integer      'serve a tutti gli array monodimensionali memorizzati nel database (puntatore all'array)
    Public DtbNByte As Integer
    Public CondizioneRispettoADatabase As Byte     '0=non esiste   1=ok  2=icona custom
    Public CustomTitle As String   ' titolo centrale e descrizione centrale per il dato scalato riferito ad uno scalatore CUSTOM
    Public CustomAuxiliaryText As String
    Public CustomTitlePosition As Short
    Public CustomAuxiliaryTextPosition As Short
    Public CustomDescription As String
    Public CustomTitleForeColor As Integer
    Public CustomTitleBackColor As Integer
    Public CustomValueBackcolor As Integer
    Public CustomValueForecolor As Integer
    Public CustomScaling As New ScaleConverter
    Public Custom_TEXTCONTROL_LimMinimum_ING_scaled As Double
    Public Custom_TEXTCONTROL_LimMaximum_ING_scaled As Double
    Public CustomConversionANDType As Integer
    Public CustomFormat As String 'per variabili che sono codificate
    Public CustomSliderManagement As Boolean = False
    Public SliderEnabled As Boolean = False
    Public SliderNonAutomaticDisabling As Boolean = False
    Public SliderMaximumPercentageChange As Integer = ECTConst.CONST_DEFAULT_maxchangesteppercentage
    Public SliderChangeInstantlyApplied As Boolean = False
    Public GaugeRequestedDivider As Integer = 0
    Public GaugeDelay As Double = 0.5
    Public GaugeMajor As Double = 0.0
    Public UMisEn As Byte           'SERVEa definire se deve essere usata la scaling conversion V=A*X+B oppure V=Xn*(Eb/Sb)^(Ea/Sa) non serve alla tabella per il semplice fatto che in quel caso non è un byte
    Public PotLimMaxCustom_NOT_scaled As ULong
    Public PotLimMinCustom_NOT_scaled As ULong
    Public PotMinStrutturale_ING_scaled As Double   'ricavate da ultimaconversione dopo la calibrazione che riguarda solo le minimum maximum passate deilre unità ing
    Public PotMaxStrutturale_ING_scaled As Double
    Public PotSliderID As Short
    Public LedLimMinIng As Double
    Public LedLimMaxIng As Double
    Public LowerBound As Boolean
    Public UpperBound As Boolean
    Public LedColorID As Short
    Public LedCondition As Boolean
    Public LedOrGaugeOrCustomControlSize As Integer    'SERVE PER LED CUSTOM DOVE e OBBLIGATORIA e PER OROLOGI SEMPRE QUADRATI E COLORE ROSSO
    Public RedAlertRangesValuesArray As New List(Of ValueRange)
    Public YellowAlertRangesValuesArray As New List(Of ValueRange)
    Public OkRangesValuesArray As New List(Of ValueRange)
    Public AbilitatoAllaComunicazione As Boolean
    Dim smoothingLevelValue As Integer
    Private datoScaledArray As List(Of Double)
    Public DtbDatoDefaultInBinario_positivo As ULong
    Public DtbPotSpedDefaultSeDisab As Short
    Public CustomDatoDefaultInBinario_positivo As ULong
    Public CustomPotSpedDefaultSeDisab As Short
    Public DatoHex_Originale As String
    Public DatoHex_Interpretato As String
    Public Valore_ULONG_DaDevice As ULong
    Public Valore_FLOAT_DaDevice As Double
    Public Rappresentabile As Boolean
    Public RisultatoUltimaLettura As Boolean
    Public LatestReadTime As Long
    Public LatestErrorReasonCode As DisplayErrorReason
    Public LetturaContinua As Boolean
    Public DaRefreshareInQuestoGiro As Boolean
    Public CommIdListIndex As Integer
    Public LastF4ValorePotComeStringa_ING As String
    Public CorrectionTypeDaDDBReadOnly As Integer                 'memorizza il tipo di conversione del dato e può avere due diversi valori (0=divisione, 1=moltiplicazione)
    Public BitSequence As String
    Public BitIndex As Long
    Public CommandEnabled As Boolean
    Public CommandValue_ON As String
    Public CommandValue_OFF As String
    Public CommandImage_Type As Byte
    Public CommandShortCutIndex As Integer
    Public CommandSizeIsDefined As Boolean
    Public CommandSize As Integer
    Public CommandHue As Single
    Public LastAssignedSwitchStatus As Byte
    Public MinimumSamplingIntervalInSeconds As Double
    Public SamplingType As ECTConst.SamplingTypes
    Public CalibrationArray_Reset_Layout As Boolean
    Public CalibrationArray_First_Run As Boolean
    Public GridIsVisible As Boolean
    Public ThreeDChartIsVisible As Boolean
    Public ThreeDChartElevation As Single
    Public ThreeDChartRotation As Single
    Public TwoDChartType As Integer
    Public TwoDChartSingleCurve As Boolean

    Structure StripChartStruct
        Public offsetd As Double
        Public scaled As Double
    End Structure
    Public StripChartValues As StripChartStruct

    Public Structure ValueRange
        Public Mimimum As Double
        Public Maximum As Double
    End Structure

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone copies every field by reference. Only the objects reassigned below are
        ' separate in the clone. Fonte and the DtbTitle and DtbDescription arrays stay shared with
        ' the original.
        Dim clonedControl As CtrlWinClass = CType(Me.MemberwiseClone(), CtrlWinClass)

        ' Clonazione profonda degli oggetti ValueScaleConverter
        clonedControl.VarAddressAndSize = CType(Me.VarAddressAndSize.Clone(), MyVarAddressAndSize)
        clonedControl.DtbScaling = CType(Me.DtbScaling.Clone(), GallaNor.ScaleConverter)
        clonedControl.CustomScaling = CType(Me.CustomScaling.Clone(), GallaNor.ScaleConverter)

        ' Clonazione profonda di CalibrazionePassaggio
        clonedControl.CalibrazionePassaggio = Me.CalibrazionePassaggio  'value types sono gia clonati

        ' Clonazione profonda della lista dei valori scalati
        clonedControl.datoScaledArray = New List(Of Double)()

        ' Clonazione della lista RedAlertRangesValuesArray
        clonedControl.RedAlertRangesValuesArray = New List(Of ValueRange)()
        ' ValueRange is a structure, so each Add stores a copy, and edits on the clone's lists
        ' never reach the original.
        For Each originalrange As CtrlWinClass.ValueRange In Me.RedAlertRangesValuesArray
            Dim clonedrange As New CtrlWinClass.ValueRange()
            clonedrange.Mimimum = originalrange.Mimimum
            clonedrange.Maximum = originalrange.Maximum
            clonedControl.RedAlertRangesValuesArray.Add(clonedrange)
        Next

        ' Clonazione della lista YellowAlertRangesValuesArray
        clonedControl.YellowAlertRangesValuesArray = New List(Of ValueRange)()
        For Each originalrange As CtrlWinClass.ValueRange In Me.YellowAlertRangesValuesArray
            Dim clonedrange As New CtrlWinClass.ValueRange()
            clonedrange.Mimimum = originalrange.Mimimum
            clonedrange.Maximum = originalrange.Maximum
            clonedControl.YellowAlertRangesValuesArray.Add(clonedrange)
        Next

        ' Clonazione della lista OkRangesValuesArray
        clonedControl.OkRangesValuesArray = New List(Of CtrlWinClass.ValueRange)()
        For Each originalrange As CtrlWinClass.ValueRange In Me.OkRangesValuesArray
            Dim clonedrange As New CtrlWinClass.ValueRange()
            clonedrange.Mimimum = originalrange.Mimimum
            clonedrange.Maximum = originalrange.Maximum
            clonedControl.OkRangesValuesArray.Add(clonedrange)
        Next

        Return clonedControl
    End Function

    Public Function CanCommunicate(ByVal servernodeslist As ECTServerNode) As Boolean
        ' A failed last read blocks communication before the device table is consulted.
        If RisultatoUltimaLettura = False Then Return False 'in questo caso la variabile illeggibile è ancora settata per non aver provato una successiva lettura

        ' An empty device name returns False before the dictionary lookup, so the indexer below
        ' only runs with a key known to exist.
        If Me.DbMisBasePuro_get = "" Then
            Return False
        ElseIf servernodeslist.ECTCommObj.DevIDVAR.ContainsKey(Me.DbMisBasePuro_get) = False Then
            Return False
        Else
            ' True only when the device is listed and its static table start address is valid.
            Return servernodeslist.ECTCommObj.DevIDVAR(Me.DbMisBasePuro_get()).StaticTableStartAddress.IsOK()
        End If
    End Function

    'verifica che il dispositivo attuale sia in grado di comunicare, usato nella piattaforma di interfacciamento col device
    Public Function NoCommunicationDictionaryID(ByVal is_connected_to_server As Boolean, ByVal isMyTurn As Boolean, ByVal servernode As ECTServerNode, ByVal CalibrationPass_Ok As Boolean) As DisplayErrorReason

        ' Only the first matching cause is reported. Disconnection wins over the server lock, the
        ' lock over authorization, and authorization over an unknown address.
        Dim errorcode As DisplayErrorReason = DisplayErrorReason.NOERROR
        If CanCommunicate(servernode) = False Then
            If is_connected_to_server = False Then
                errorcode = DisplayErrorReason.DISCONNECTEDFROMSERVER
            ElseIf isMyTurn = False Then
                errorcode = DisplayErrorReason.SERVERISLOCKEDBYANOTHERCLIENT
            ElseIf Me.Autorizzato = False Then
                errorcode = DisplayErrorReason.UNAUTHORIZEDFEATURE
            ElseIf Me.VarAddressAndSize.VarSource.CustomSize(True) <= 0 Or Me.VarAddressAndSize.VarSource.Illeggibile Then
                errorcode = DisplayErrorReason.UNKNOWNADDRESS
            ElseIf CanCommunicate(servernode) = False Then 'questa condizione copre la mancata configurazione della variabile anche se non si è connessi al server
                ' This is the reason reported when none of the earlier causes applies.
                errorcode = DisplayErrorReason.CANNOTCOMMUNICATE
            End If

        ElseIf tipo = 103 And CalibrationPass_Ok = False Then 'in questo caso la variabile manca di OTP
            errorcode = DisplayErrorReason.PASSWORDPROTECTEDCALIBRATION
        End If

        Return errorcode

    End Function

    Public Sub SetRedAlertRangeValuesFromString(RedAlertRangesString As String)

        ' The list is cleared first, so malformed input leaves fewer ranges, or none, rather than
        ' the old ones.
        RedAlertRangesValuesArray.Clear()

        ' The text format is "min;max&min;max". An empty string gives one empty entry, which is
        ' skipped, so the list ends up empty.
        Dim RedAlertRanges As String() = Split(RedAlertRangesString, "&")

        For Each singleredvaluerange As String In RedAlertRanges

            Dim RedValues As String() = Split(singleredvaluerange, ";")

            ' Entries without exactly two ';' fields are skipped silently. Minimum and maximum are
            ' stored in the order given and are not checked against each other.
            If RedValues.Length = 2 Then

                Dim RedRange As ValueRange
                RedRange.Mimimum = ValVirgole(RedValues(0))
                RedRange.Maximum = ValVirgole(RedValues(1))
                RedAlertRangesValuesArray.Add(RedRange)

            End If

        Next

    End Sub

    Public Sub SetYellowAlertRangeValuesFromString(YellowAlertRangesString As String)

        YellowAlertRangesValuesArray.Clear()

        Dim YellowAlertRanges As String() = Split(YellowAlertRangesString, "&")

        For Each singleyellowvaluerange As String In YellowAlertRanges

            Dim YellowValues As String() = Split(singleyellowvaluerange, ";")

            ' Same rules as the red ranges: "min;max&min;max", entries without exactly two fields
            ' are skipped, and unparsable numbers become 0.0.
            If YellowValues.Length = 2 Then

                Dim YellowRange As ValueRange
                YellowRange.Mimimum = ValVirgole(YellowValues(0))
                YellowRange.Maximum = ValVirgole(YellowValues(1))
                YellowAlertRangesValuesArray.Add(YellowRange)

            End If

        Next

    End Sub

    Public Sub SetOkRangeValuesFromString(OkRangesString As String)

        OkRangesValuesArray.Clear()

        Dim OkRanges As String() = Split(OkRangesString, "&")

        For Each singleokvaluerange As String In OkRanges

            Dim OkValues As String() = Split(singleokvaluerange, ";")

            ' Same rules as the red ranges: "min;max&min;max", entries without exactly two fields
            ' are skipped, and unparsable numbers become 0.0.
            If OkValues.Length = 2 Then
                Dim OkRange As ValueRange
                OkRange.Mimimum = ValVirgole(OkValues(0))
                OkRange.Maximum = ValVirgole(OkValues(1))
                OkRangesValuesArray.Add(OkRange)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Each list is cleared and rebuilt independently, so an empty string clears only its own
    ''' colour.
    ''' </summary>
    Public Sub SetRangeValuesFromStrings(ByVal RedAlertRangesString As String, YellowAlertRangesString As String, OkRangesString As String)

        SetRedAlertRangeValuesFromString(RedAlertRangesString)
        SetYellowAlertRangeValuesFromString(YellowAlertRangesString)
        SetOkRangeValuesFromString(OkRangesString)

    End Sub

    Public Function GetRedAlertRangeValuesString() As String

        Dim RedAlertReadyString As String = ""
        Dim RedRangeStringArray As New List(Of String)

        For Each singlevalueRed As ValueRange In RedAlertRangesValuesArray
            ' The ';' and '&' separators match what SetRedAlertRangeValuesFromString parses, and
            ' the dot decimal separator is accepted by ValVirgole, so a saved string loads back.
            RedRangeStringArray.Add(NUM_to_STRINGA_decimali_significativi(singlevalueRed.Mimimum, 10, ".") & ";" & NUM_to_STRINGA_decimali_significativi(singlevalueRed.Maximum, 10, ".")) 'MINIMUM ; MAXIMUM
        Next

        ' No ranges give an empty string, which the Set method turns back into an empty list.
        If RedRangeStringArray.Count > 0 Then
            RedAlertReadyString = Join(RedRangeStringArray.ToArray, "&")
        Else
            RedAlertReadyString = ""
        End If

        Return RedAlertReadyString

    End Function

    Public Function GetYellowAlertRangeValuesString() As String

        Dim YellowAlertReadyString As String = ""
        Dim YellowRangeStringArray As New List(Of String)

        For Each singlevalueYellow As ValueRange In YellowAlertRangesValuesArray
            ' Written in the same "min;max&..." form that SetYellowAlertRangeValuesFromString
            ' reads back.
            YellowRangeStringArray.Add(NUM_to_STRINGA_decimali_significativi(singlevalueYellow.Mimimum, 10, ".") & ";" & NUM_to_STRINGA_decimali_significativi(singlevalueYellow.Maximum, 10, ".")) 'MINIMUM ; MAXIMUM
        Next

        If YellowRangeStringArray.Count > 0 Then
            YellowAlertReadyString = Join(YellowRangeStringArray.ToArray, "&")
        Else
            YellowAlertReadyString = ""
        End If

        Return YellowAlertReadyString

    End Function

    Public Function GetOkRangeValuesString() As String

        Dim OkReadyString As String = ""
        Dim OkRangeStringArray As New List(Of String)

        For Each singlevalueOk As ValueRange In OkRangesValuesArray
            ' Written in the same "min;max&..." form that SetOkRangeValuesFromString reads back.
            OkRangeStringArray.Add(NUM_to_STRINGA_decimali_significativi(singlevalueOk.Mimimum, 10, ".") & ";" & NUM_to_STRINGA_decimali_significativi(singlevalueOk.Maximum, 10, ".")) 'MINIMUM ; MAXIMUM
        Next

        If OkRangeStringArray.Count > 0 Then
            OkReadyString = Join(OkRangeStringArray.ToArray, "&")
        Else
            OkReadyString = ""
        End If

        Return OkReadyString

    End Function

    Public Sub GetRangeValuesStrings(ByRef RedAlertRangesString As String, ByRef YellowAlertRangesString As String, ByRef OkRangesString As String)

        RedAlertRangesString = GetRedAlertRangeValuesString()
        YellowAlertRangesString = GetYellowAlertRangeValuesString()
        OkRangesString = GetOkRangeValuesString()

    End Sub

    Public Sub New()
        dbMisBasePuro = ""
        dbMisBase = ""
        dbMisCompleto = ""
        dbMisDescrizione = ""
        CommandEnabled = False
        CommandSizeIsDefined = False
        CommandValue_ON = ""
        CommandValue_OFF = ""
        LastAssignedSwitchStatus = 0 'INIZ INIT count per onoff
        MyKeyInCollection = ""
        dbMisCompleto = ""
        Me.CalibrazionePassaggio.Initialize()
        StoreToCalibration1Enable = False
        StoreDescriptorName = ""
        PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True
        AsapName = ""

        ' ReDim with 10 gives indexes 0 to 10, so each array holds 11 entries, and every one
        ' starts as "" instead of Nothing.
        ReDim DtbTitle(10)
        ReDim DtbDescription(10)

        For index As Integer = 0 To 10
            DtbTitle(index) = ""
            DtbDescription(index) = ""
        Next

        DtbScaling = New ScaleConverter
        DtbAuxiliaryText = ""
        DtbFormat = ""
        DtbELFVarType = VarTypeByte.ANONE
        CustomScaling = New ScaleConverter
        CustomTitle = ""
        CustomAuxiliaryText = ""
        CustomDescription = ""
        CustomFormat = ""
        DatoHex_Originale = ""
        DatoHex_Interpretato = ""
        BitSequence = ""
        Valore_ULONG_DaDevice = 0
        Valore_FLOAT_DaDevice = 0.0
        datoScaledArray = New List(Of Double)
        smoothingLevelValue = 0 'STD NO SMOOTH
        ' NO_VALID_VALUE marks that no potentiometer value has been taken yet.
        LastF4ValorePotComeStringa_ING = CtrlWinClass.NO_VALID_VALUE
        LetturaContinua = True
        MinimumSamplingIntervalInSeconds = 0.0
        SamplingType = 0
        ' The default font is cloned so this instance holds its own Font object.
        Me.Fonte = CType(Control.DefaultFont.Clone, Font)
        ' VarAddressAndSize is created with the field, and its source is initialized here before
        ' any size or readability check in NoCommunicationDictionaryID.
        Me.VarAddressAndSize.VarSource.Initialize()
    End Sub

    Public Function ComePotenziometroHaTabellaLaterale() As Boolean
        ' And evaluates all three terms. The side table is reported only when calibration is
        ' enabled, a descriptor name is set and the map is visible.
        Return (StoreToCalibration1Enable And Me.StoreDescriptorName <> "" And Me.StoreMapVisibility)
    End Function

    Public Sub SettaLetturaContinua()

        ' Only Continuous and Custom sampling count as continuous reading. Any other sampling type
        ' turns it off.
        LetturaContinua = (SamplingType = ECTConst.SamplingTypes.Continuous Or SamplingType = ECTConst.SamplingTypes.Custom)

    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No resource is released here. Dispose only records that the instance was disposed.
        If disposed = False Then
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Public Sub DbMis_set(ByVal FullDeviceFilePathWithOUTELFName As String, ByVal FullDeviceFilePathWITHELFName As String, ByVal DBmisDescrizione_IN As String)

        ' The pure device name is the file name without folder or extension, upper-cased, so
        ' "motor.dta" gives "MOTOR". This is the key CanCommunicate looks up.
        dbMisBasePuro = Path.GetFileNameWithoutExtension(FullDeviceFilePathWithOUTELFName).ToUpper
        dbMisBase = FullDeviceFilePathWithOUTELFName.ToUpper
        dbMisCompleto = FullDeviceFilePathWITHELFName.ToUpper
        dbMisDescrizione = DBmisDescrizione_IN

    End Sub

    Public Sub DbMisBasePuro_set(ByVal DeviceName As String)

        ' Unlike DbMis_set, the name is stored as given, not upper-cased. Only the getter trims
        ' it.
        dbMisBasePuro = DeviceName

    End Sub


    Public Function DbMisBasePuro_get() As String
        ' The getters trim, so any padding in the stored names never reaches lookups or
        ' comparisons.
        Return (dbMisBasePuro.Trim)
    End Function

    Public Function DbMisBase_get() As String
        Return (dbMisBase.Trim)
    End Function

    Public Function DbMisCompleto_get() As String
        Return (dbMisCompleto.Trim)
    End Function

    Public Function DbMisDescrizione_get() As String
        Return (dbMisDescrizione.Trim)
    End Function

    'Calcola la media degli ultimi x valori della lista ... il conteggio va fatto a parte nelle routine che leggono il dato
    Public Property Dato_ING_Scaled() As Double

        Get

            ' With no sample yet, such as after construction or Clone, this returns 0.0, not a "no
            ' value" marker.
            If datoScaledArray.Count > 0 Then
                Dim media As Double = 0.0
                For Each Value As Double In datoScaledArray
                    media = media + Value
                Next
                Return media / datoScaledArray.Count
            Else
                Return 0.0
            End If

        End Get
        Set

            ' Each set appends one sample and drops the oldest until SmoothingLevel + 1 remain.
            ' With level 2 and inputs 10, 20, 30, 40, the list keeps 20, 30, 40 and the getter
            ' returns 30. Lowering SmoothingLevel trims nothing until the next set.
            datoScaledArray.Add(Value)
            'rimuove i primi 
            Do Until datoScaledArray.Count <= smoothingLevelValue + 1
                datoScaledArray.RemoveAt(0)
            Loop

        End Set

    End Property

    Public Property SmoothingLevel() As Integer
        Get
            Return (smoothingLevelValue)
        End Get
        Set(ByVal value As Integer)
            ' The level is clamped to 0..10, so the averaging window always holds 1 to 11 samples,
            ' and 0 means the latest value only.
            If value < 0 Then
                value = 0
            End If
            If value > 10 Then
                value = 10
            End If
            smoothingLevelValue = value
        End Set
    End Property


    Public Property Autorizzato() As Boolean

        Get
            Return autorizzatoValue
        End Get

        Set(ByVal value As Boolean)
            autorizzatoValue = value
        End Set

    End Property

    Public Function ValVirgole(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Double

        ' Errore is reset on every call, and each rejected input returns 0.0 with Errore set. The
        ' range parsers ignore the flag, so a bad number becomes 0.0 there.
        Errore = False

        ' Verifica se la stringa non è nulla
        If stringa Is Nothing Then
            Errore = True
            Return 0.0 ' Gestione di input non valido
        End If

        ' Sostituisci la virgola con il punto decimale
        stringa = stringa.Replace(",", ".")


        ' Verifica se la stringa contiene solo un numero decimale valido
        If Not numberRegex.IsMatch(stringa) Then
            Errore = True
            Return 0.0 ' Gestione di input non valido
        End If

        ' Converti la stringa in un valore double
        Return Val(stringa)

    End Function

End Class

Public Module EvneZa

    Public Function GetIps(ByVal debugfile As Boolean) As List(Of ECTServerNode)

        '18/05/2011 tolto l'utilizzo della singola variabile globale semiinit e scritta direttamente nel file la stringa
        Dim total_list As New List(Of ECTServerNode)

        Dim indirizzoip As String
        indirizzoip = CaricaIPClientDaRegistro("")

        ' The list always holds exactly one node, built from the address stored in the registry.
        Dim newecthost As New ECTServerNode(indirizzoip, debugfile)

        total_list.Add(newecthost)

        Return total_list

    End Function

    <System.Runtime.InteropServices.DllImportAttribute("EcbClientDLL.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True, EntryPoint:="ecbObj_getCANBitRateList")> Private Function ecbObj_getCANBitRateList(ByRef OptionCount As Integer) As IntPtr

    End Function

    Public Sub SCO_GetCANBitRateList(ByRef BitRateList As List(Of String))

        Dim optionCount As Integer

        ' The export is checked first, so a DLL without it falls back to the fixed list instead of
        ' failing at the call.
        If FunctionExists_in_DLL("EcbClientDLL.dll", "ecbObj_getCANBitRateList") Then

            Try
                ' The native call returns an ANSI string pointer. Its entries are split on ';',
                ' and optionCount is not used to size the list.
                Dim BitRateString As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(ecbObj_getCANBitRateList(optionCount))
                Dim BitRateStringArray() As String = BitRateString.Split(";"c)
                ' Rates are appended to whatever the caller's list already holds. On an exception
                ' the error is only logged, and the list keeps any earlier content.
                BitRateList.AddRange(BitRateStringArray)
            Catch ex As Exception
                SuperDebugPrint("Catch: " & ex.Message)
            End Try

        Else

            ' In the fallback the caller's list is replaced, not appended to, with the common CAN
            ' rates.
            BitRateList = New List(Of String)({"125", "250", "500", "1000"})

        End If

    End Sub

End Module
