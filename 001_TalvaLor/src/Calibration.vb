' Holds the state of one calibration editing session: device selection, loaded tables, objects and
' groups, grid and chart display flags, animation and comparison settings. The constructor records
' the language, picks a communication object, stores the shared device data and loads two menu
' datasets, then calls Initialize to size the working arrays and create the collections. The
' device path setters resolve device keys through the shared device data, and the key getters
' return them upper-cased. Close disposes the server nodes and datasets the constructor created.
' Filtered_Gestione_MsgBox wraps the common message box so a silent caller gets the default
' button's answer without a dialog.
Imports RemoteDeviceManagementInterface
Imports DorroLio
Imports GallaNor
Imports CalneZa

Partial Public Class Calibration

    Private WithEvents EvaluatorTest As New Evaluator

    Private _remoteDeviceInterface As IRemoteDeviceManagementInterface
    Private _sharedData As EvmeLor
    ''' <summary>
    ''' Starts at the enum's zero value; the constructor overwrites it with the caller's mode.
    ''' </summary>
    Private _alterDeviceMode As EvmeLor.AlterDeviceEnum = 0
    Private _deviceNames As List(Of String)
    Private DisplayIdentifierIndex As Integer
    Private _languageCode As String
    Private TextDataSet As System.Data.DataSet
    Private DictionaryDataSet As System.Data.DataSet
    Private IsPickerShowing As Boolean

    Public Dati3d As TypeDati3d
    Public extern_animation_referenceOK As Boolean
    Public extern_animation_activeVar As Boolean
    Public extern_animation_requested As Boolean
    Public IndiceOggettoLim() As Integer
    Public limiticalcolati() As Double
    Public OGGETTI_ARRAY() As OggettoDescrittoreClass
    Public GRUPPI_ARRAY() As CalneZa.EvneZa.GRUPPO_TIPO
    Public Tabella_array_0based() As Byte
    Public historys() As calibrationHistoryClass
    Public FactoryNameDictionary As Dictionary(Of String, Integer)
    Public DisplayIdentifierDictionary As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Declared with upper bound -1, so it begins as a zero-length array rather than Nothing and
    ''' can be iterated or resized before any change is recorded.
    ''' </summary>
    Public StepChangedBufferInfo(-1) As CalneZa.EvneZa.ModifiedByteInfo
    Public numero_variabili_in_albero As Integer
    Public GruppiVisibili As Boolean
    Public OggettiDelGruppoVisibili As Boolean
    Public Vettoreflag As Boolean
    Public VisualizzazioneGrid As Boolean
    Public Visualizzazione2d As Boolean
    Public Visualizzazione3d As Boolean
    Public BasicCalibrationInfo As CalibrationInfoType
    Public oggetto_NomeEData As New OggettoDescrittoreClass
    Public HaOggettoNomeEdata As Boolean
    Public Notes As String
    Public ListaNomiTabelle As List(Of String)
    Public ListaNomiTabelleConfigurazione As List(Of String)
    Public FormLoaded As Boolean
    Public Sottomodalita_comunicazione As Short
    Public FormWineditorPrimoResize As Boolean
    Public StatoDatiModificati As Boolean
    Public FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE As Boolean
    Public NewToBeSaved As Boolean
    Public richiesta_esplicita_di_caricamento As Boolean
    Public CanaliAnimazioni() As CtrlWinClass
    Public CalibrationEditingGUID As String
    Public tipo_descrittore As Byte
    Public nome_descrittore As String
    Public nome_descrittorenote As String
    Public nome_descrittore_Sezione As String
    Public IllegalNameAndDateField As Boolean
    Public NomeInCalibrazione As String
    Public DataInCalibrazione As String
    Public OraInCalibrazione As String
    Public CalibrazioneCaricata As Boolean
    Public AlberoDescrittoreCaricato As Boolean
    Public ComunicazioneInizializzata As Boolean

    Public file_tabella As String

    Public tabella_selezionata As Integer

    ''' <summary>
    ''' Both selected-device fields start as empty strings, so Device_selezionato_DeviceKey can call
    ''' ToUpper before any device path has been assigned.
    ''' </summary>
    Private _selectedDeviceFullPathName As String = ""
    Private _selectedDeviceKey As String = ""
    Public device_selezionato_nomeELF As String = ""
    Public device_selezionato_descrizione_IDSymbol As String = ""
    Public device_selezionato_data As DateTime
    Public device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica As String = ""
    ''' <summary>
    ''' The same holds for the calibration device key, which Device_della_calibrazione_DeviceKey
    ''' reads.
    ''' </summary>
    Private _calibrationDeviceFullPathName As String = ""
    Private _calibrationDeviceKey As String = ""
    Public device_della_calibrazione_Checksum As Integer = 0
    Public MapInfoVisible As Boolean
    Public MapNameVisible As Boolean
    Public GroupsVisible As Boolean
    Public currentGroup As Integer
    Public default_Calibration_Type As Integer
    Private SelectedCategoryIndex As Integer
    Public memorySize As Long
    Public num_gruppi As Integer
    Public num_oggetti As Integer
    Public DIRTROVATA_EDITOR As String
    Public GiaLettaTutta As Boolean
    Public sto_organizzando_INTERFACCIA_EDITOR As Boolean
    Public aggiornamento_lista_tabelle_in_corso As Boolean
    Public GridTotRows As Integer
    Public GridTotCols As Integer
    Public indice_oggetto As Integer
    Public MEMO_indice_oggetto_modificato As Integer
    Public selchange_proibito As Boolean
    Public tabella_modificata_var As Boolean
    Public Dentro_Grid_EnterCell As Boolean
    Private _editableTableCount As Integer
    Public CalibrationDescription1Based() As String
    Public indice_ultimo_oggetto_selezionato As Integer
    Public insert_delete_bp As Boolean
    Public BPModificabileNelVettoreCorrente As Boolean
    Public BPsInFaseEditazione As Boolean


#Region "Definizione parametri"

    Public StripTitle As String
    Public StripVXName As String
    Public StripVYName As String
    Public GPanelleft, GPaneltop, GPanelwidth, GPanelheight As Integer

    Public TargetForExport As Integer


    Public LastBp2_trovato As Integer
    Public LastBp1_trovato As Integer
    Public Lastz_trovato As Integer

    Public LastDatoX_Graph() As String
    Public LastDatoX_Grid() As String
    Public MandatoryGridRefresh As Boolean
    Public LastY As Double
    Public SymbolClearingStatus As Boolean
    Public EditBpValue As Double
    Public EditBpValue_INDEX As Integer

    Public ValGraficoMin As Double
    Public ValGraficoMax As Double
    Public AssexGraficoMin As Double
    Public AssexGraficoMax As Double

    Public ChartVar_animated_pre_Bp1_BP As Integer
    Public ChartVar_animated_pre_Bp2_BP As Integer
    Public ChartVar_animated_pre_Bp1_BP_Val As Double
    Public ChartVar_animated_pre_Bp2_BP_Val As Double
    Public ChartVar_animated_pre_Bp1_Val As Double
    Public ChartVar_animated_pre_Bp2_Val As Double
    Public ChartVar_ValidAnimationPoint As Boolean
    Public ChartVar_animated_x_BP As Integer
    Public ChartVar_animated_y_BP As Integer
    Public ChartVar_animated_x_BP_Val As Double
    Public ChartVar_animated_y_BP_Val As Double
    Public ChartVar_animated_x_Val As Double
    Public ChartVar_animated_y_Val As Double
    Public ChartVar_bp1_corrente As Integer
    Public ChartVar_bp2_corrente As Integer


    Public ChartVar_animated_2D_BP As Integer
    Public ChartVar_animated_2D_BP_Val As Double
    Public ChartVar_animated_2D_Val As Double
    Public ChartVar_bp_2D_corrente As Integer


    Public finestra_confronto As Integer

    Public CompareMode_DISPLAYID_Possibile As Boolean
    Public CompareMode_NAME_Possibile As Boolean
    Public CompareMode_ING_Possibile As Boolean

    Public CompareMode_Class As Integer

    Public memberCompareMode As Integer
    Public confronto_svalidato As Boolean

    Public ReferenceCalibrationType As Boolean
    Public ReferenceCalibrationLoaded As Boolean
    Public ReferenceCalibrationIndex As Integer


    Public SessionDataLocalCopy As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione

    Private _debugEnabled As Boolean
    Private _serverNodes As List(Of ECTServerNode)

    Private _communication As SyneBex


    Public CalibECTDevicesXMLClassObj As EvmeLor

    Public Parola_richiesta As Boolean


    ''' <summary>
    ''' Returns the communication object chosen in the constructor: either the caller's own object
    ''' or the one belonging to the first discovered server node.
    ''' </summary>
    Public ReadOnly Property ECTCommObj() As SyneBex
        Get
            Return _communication
        End Get
    End Property
#End Region

#Region "Requested_Calibration_Type"

    ''' <summary>
    ''' Read through this property and written through Requested_Calibration_Type_assignment; both
    ''' use SelectedCategoryIndex, which starts at 0.
    ''' </summary>
    Public ReadOnly Property Requested_Calibration_Type() As Integer
        Get
            Return SelectedCategoryIndex
        End Get
    End Property

    Public WriteOnly Property Requested_Calibration_Type_assignment() As Integer
        Set(ByVal value As Integer)
            SelectedCategoryIndex = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Setting the path also replaces the calibration device key with the one the shared device
    ''' data resolves from it; the key is stored as returned and upper-cased only by its getter.
    ''' </summary>
    Public Property Device_della_calibrazione_fullPathDeviceName() As String
        Get
            Return _calibrationDeviceFullPathName
        End Get
        Set(ByVal Value As String)

            _calibrationDeviceFullPathName = Value

            Dim cal_key As String = _sharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(Value)

            _calibrationDeviceKey = cal_key

        End Set
    End Property

    ''' <summary>
    ''' The key is upper-cased on write and again on read, so comparisons against it never depend on
    ''' the casing the lookup returned.
    ''' </summary>
    Public ReadOnly Property Device_selezionato_DeviceKey() As String
        Get
            Return _selectedDeviceKey.ToUpper()
        End Get

    End Property


    Public ReadOnly Property Device_della_calibrazione_DeviceKey() As String
        Get
            Return _calibrationDeviceKey.ToUpper()
        End Get

    End Property


    ''' <summary>
    ''' Stores the path unchanged and resolves its device key through _sharedData, upper-casing it
    ''' at once; _sharedData is assigned only by the constructor, so the caller's device data object
    ''' must not be Nothing.
    ''' </summary>
    Public Property Device_selezionato_fullPathDeviceName() As String
        Get
            Return _selectedDeviceFullPathName
        End Get
        Set(ByVal Value As String)

            _selectedDeviceFullPathName = Value

            Dim App_Key As String = _sharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(Value)

            Me._selectedDeviceKey = App_Key.ToUpper()

        End Set
    End Property


#Region "New"

    Public Sub New(ByVal IN_selected_Language As Integer, ByVal IN_ECTCommObj As SyneBex, ByVal in_debugfile As Boolean, ByVal IN_ECTDevicesXMLClassObj As EvmeLor, ByVal IN_MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal IN_MyAlterParameter As EvmeLor.AlterDeviceEnum, ByVal IN_myLines As List(Of String))

        Me.DisplayIdentifierIndex = IN_selected_Language
        ' Str puts a leading space before a non-negative number, which Trim removes: language 2
        ' gives " 2", then "2", so the code becomes "L2".
        Me._languageCode = "L" & Trim(Str(DisplayIdentifierIndex))


        ' With no communication object passed, server nodes are discovered and the first node's
        ' object is used, so discovery must return at least one node. Otherwise an empty node list
        ' is kept, and Close then disposes nothing the caller supplied.
        If (IN_ECTCommObj Is Nothing) Then
            _serverNodes = EvneZa.GetIps(in_debugfile)
            _communication = _serverNodes(0).ECTCommObj
        Else
            _serverNodes = New List(Of ECTServerNode)
            _communication = IN_ECTCommObj
        End If

        _debugEnabled = in_debugfile

        _sharedData = IN_ECTDevicesXMLClassObj
        CalibECTDevicesXMLClassObj = IN_ECTDevicesXMLClassObj
        Me._remoteDeviceInterface = IN_MyRemotableInterface
        Me._alterDeviceMode = IN_MyAlterParameter
        Me._deviceNames = IN_myLines

        TextDataSet = New System.Data.DataSet
        DictionaryDataSet = New System.Data.DataSet


        ' Menu text is loaded into the two datasets before Initialize runs; Close disposes both.
        Call CalneZa.EvneZa.CaricaFileMenu("DalmeTra", TextDataSet)
        Call CalneZa.EvneZa.CaricaFileMenu("MelsaVik", DictionaryDataSet)

        ' Initialize runs last, after the shared data and datasets are in place. It is public, so
        ' calling it again resets the arrays, lists, dictionaries and reference-calibration fields
        ' it touches.
        Call Initialize()
    End Sub

    Public Sub Initialize()
        Parola_richiesta = True
        ' ReDim with upper bound 30 gives 31 elements, indices 0 to 30, all zero.
        ReDim Me.IndiceOggettoLim(30)
        ReDim limiticalcolati(30)


        ' Upper bound 0 leaves one element, so these arrays are not Nothing after Initialize; each
        ' starts with a single default slot.
        ReDim Me.OGGETTI_ARRAY(0)
        ReDim Me.GRUPPI_ARRAY(0)
        ReDim Me.Tabella_array_0based(0)


        ' Resizing to 0 leaves historys as an empty array rather than Nothing, so its Length reads
        ' 0.
        Array.Resize(historys, 0)

        Me.BasicCalibrationInfo = New CalibrationInfoType

        ' Three slots are created, but only indices 1 and 2 receive objects. Index 0 stays
        ' Nothing, so code using channels 1 and 2 finds live objects while index 0 does not hold
        ' one.
        ReDim CanaliAnimazioni(2)
        CanaliAnimazioni(1) = New CtrlWinClass
        CanaliAnimazioni(2) = New CtrlWinClass

        ListaNomiTabelle = New List(Of String)

        ListaNomiTabelleConfigurazione = New List(Of String)

        ' -1 lies below every array index, so no group counts as current until one is assigned.
        Me.currentGroup = -1


        ' Upper bound 2 gives three entries, indices 0 to 2, each Nothing until assigned.
        ReDim Me.LastDatoX_Graph(2)
        ReDim Me.LastDatoX_Grid(2)

        ReferenceCalibrationLoaded = False
        ' Together with the two False flags, -1 marks that no reference calibration is loaded.
        ReferenceCalibrationIndex = -1
        ReferenceCalibrationType = False

        SessionDataLocalCopy.Initialize()
        ' Ridimensiona la matrice di 0 elementi
        Array.Resize(StepChangedBufferInfo, 0)

        ' Associazioni a tabella per facilitare la ricerca del nome

        FactoryNameDictionary = New Dictionary(Of String, Integer)
        ' Both dictionaries start empty on each Initialize, dropping any name mappings from
        ' earlier use.
        DisplayIdentifierDictionary = New Dictionary(Of String, Integer)

        Me.oggetto_NomeEData = New OggettoDescrittoreClass
    End Sub

#End Region


    Public Function Get_Numero_Tabelle_Editor() As Integer
        ' Returns the count last passed to Set_Numero_Tabelle_Editabili_online, or 0 if that was
        ' never called.
        Return _editableTableCount
    End Function

    Public Sub Set_Numero_Tabelle_Editabili_online(ByVal numero As Integer)

        _editableTableCount = numero

        ' The upper bound equals the count, so descriptions sit at indices 1 to count and index 0
        ' is unused; for 3 the array holds four slots, 0 to 3. Preserve keeps existing
        ' descriptions, and lowering the count drops those above the new bound.
        ReDim Preserve CalibrationDescription1Based(_editableTableCount)


    End Sub


    Public Sub Close()

        ' When a communication object was passed to the constructor, the node list is empty and
        ' this loop does nothing, leaving that object to its owner.
        For Each ecCommObj As ECTServerNode In Me._serverNodes
            ecCommObj.Dispose()
        Next

        TextDataSet.Dispose()
        DictionaryDataSet.Dispose()


    End Sub

    Public Function Filtered_Gestione_MsgBox(ByVal silent_mode As Boolean, ByVal owner As System.Windows.Forms.Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal MyStyle As MsgBoxStyle, ByVal ID As Short, ByVal ParamArray Arg() As String) As MsgBoxResult


        ' In silent mode no dialog is shown, and the result is the button the style marks as
        ' default.
        If silent_mode Then

            ' Masking with 1 Or 2 Or 4 (value 7) keeps the button-set bits, which also cover
            ' YesNoCancel (3) and RetryCancel (5). The second mask keeps bits 256 and 512, and
            ' DefaultButton1 is 0.
            Dim buttons As MsgBoxStyle = MyStyle And (MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.YesNo)
            Dim defaultButton As MsgBoxStyle = MyStyle And (MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.DefaultButton3)

            ' OkOnly is 0, so a style with no button bits returns Ok here whatever its icon bits.
            If buttons = MsgBoxStyle.OkOnly Then
                Return MsgBoxResult.Ok
            End If

            ' With only two buttons, any default-button bit gives Cancel.
            If buttons = MsgBoxStyle.OkCancel Then
                If defaultButton = MsgBoxStyle.DefaultButton1 Then
                    Return MsgBoxResult.Ok
                Else
                    Return MsgBoxResult.Cancel
                End If
            End If

            ' When both default bits are set (768), the DefaultButton2 test runs first, so Retry
            ' is returned.
            If buttons = MsgBoxStyle.AbortRetryIgnore Then
                If defaultButton = MsgBoxStyle.DefaultButton1 Then
                    Return MsgBoxResult.Abort
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    Return MsgBoxResult.Retry
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    Return MsgBoxResult.Ignore
                End If

            End If

            ' Example: YesNoCancel with DefaultButton3 gives buttons 3 and defaultButton 512, so
            ' the first two tests fail and Cancel is returned.
            If buttons = MsgBoxStyle.YesNoCancel Then
                If defaultButton = MsgBoxStyle.DefaultButton1 Then
                    Return MsgBoxResult.Yes
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    Return MsgBoxResult.No
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    Return MsgBoxResult.Cancel
                End If
            End If

            ' A combination with no match here, such as YesNo with DefaultButton3, drops through
            ' to the real dialog below even in silent mode.
            If buttons = MsgBoxStyle.YesNo Then
                If defaultButton = MsgBoxStyle.DefaultButton1 Then
                    Return MsgBoxResult.Yes
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    Return MsgBoxResult.No
                End If
            End If

            If buttons = MsgBoxStyle.RetryCancel Then
                If defaultButton = MsgBoxStyle.DefaultButton1 Then
                    Return MsgBoxResult.Retry
                ElseIf (MyStyle And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    Return MsgBoxResult.Cancel
                End If
            End If


        End If


        ' The previous IsPickerShowing value is saved and restored rather than reset to False, so
        ' after a nested call returns, the outer caller's flag is still set while its own dialog
        ' is open.
        Dim temp As Boolean = IsPickerShowing
        Me.IsPickerShowing = True
        ' The caption is the application's title; the ID and the Arg values pass unchanged to the
        ' shared message box routine.
        Dim result As MsgBoxResult = FormAndControlModule.Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, MyStyle, ID, Arg)
        Me.IsPickerShowing = temp
        Return result

    End Function

End Class
