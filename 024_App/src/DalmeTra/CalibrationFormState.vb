Imports CalneZa
Imports TalvaLor, DorroLio

Namespace DalmeTra
''' <summary>
''' Working state of one calibration editor window. The constructor runs Initialize, which resets
''' only the collections, the group selection and the reference-calibration fields; all other flags
''' and indexes keep their values.
''' </summary>
Public Class CalibrationFormState
    Public numero_variabili_in_albero As Int32
    Public GruppiVisibili As Boolean
    Public OggettiDelGruppoVisibili As Boolean
    Public Vettoreflag As Boolean
    Public VisualizzazioneGrid As Boolean
    Public Visualizzazione2d As Boolean
    Public Visualizzazione3d As Boolean
    Public Base As CalibrationInfoType
    Public HaOggettoNomeEdata As Boolean
    Public Notes As String
    Public ListaNomiTabelle As List(Of String)
    Public ListaNomiTabelleConfigurazione As List(Of String)
    Public FormLoaded As Boolean
    Public Sottomodalita_comunicazione As Int32
    Public FormWineditorPrimoResize As Boolean
    Public StatoDatiModificati As Boolean
    Public FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE As Boolean
    Public NewToBeSaved As Boolean
    ''' <summary>
    ''' A bound of -1 gives an empty array rather than Nothing, so Length and For Each work before
    ''' anything is buffered.
    ''' </summary>
    Public StepChangedBufferInfo(-1) As CalneZa.EvneZa.ModifiedByteInfo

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
    ''-1 Editor Offline, indica che non è stata "aperta" una calibrazione!

    Public tabella_selezionata As Integer

    Public device_selezionato_devicebasename As String

    Public device_selezionato_nome As String
    Public device_selezionato_nomeELF As String
    Public device_selezionato_descrizione_IDSymbol As String
    Public device_selezionato_data As Date
    Public device_selezionato_indiceDevice As Integer
    Public device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica As Integer

    Public device_della_calibrazione_nome As String
    Public device_della_calibrazione_indiceDevice As Integer
    Public device_della_calibrazione_Checksum As Integer

    Public MapInfoVisible As Boolean
    Public MapNameVisible As Boolean
    Public GroupsVisible As Boolean
    Public currentGroup As Int32
    Public default_Calibration_Type As Integer
    Public requested_Calibration_Type As Integer
    Public memorySize As Long 'Peso Totale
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


    '****************************************************************************************************************************************
    ' Il numero va impostato in attivazione maschera
    ' Va inizializzato in Pre_Load maschera di editor
    '****************************************************************************************************************************************
    Private Numero_Tabelle_Editabili_online As Integer

    ''' <summary>
    ''' Returns 0 until Set_Numero_Tabelle_Editabili_online has been called.
    ''' </summary>
    Public Function Get_Numero_Tabelle_Editor() As Integer
        Return Numero_Tabelle_Editabili_online
    End Function

    ''' <summary>
    ''' This is the only place that allocates CalibrationDescription1Based. Until it runs, that
    ''' array is Nothing.
    ''' </summary>
    Public Sub Set_Numero_Tabelle_Editabili_online(ByVal numero As Integer)
        Numero_Tabelle_Editabili_online = numero
        ' The array gets numero + 1 slots so that tables can be indexed from 1. For example,
        ' numero = 5 gives indices 0..5, with 0 unused. Preserve keeps the descriptions already
        ' stored; shrinking drops the ones above the new bound.
        ReDim Preserve CalibrationDescription1Based(Numero_Tabelle_Editabili_online)
    End Sub

    Public CalibrationDescription1Based() As String
    Public indice_ultimo_oggetto_selezionato As Integer

    Public insert_delete_bp As Boolean
    ''Flag che indica se il bp è modificabile nella grid di editor
    ''del valore e se il vettore può essere resizato o meno
    ''Non dipende dalle impostazioni in Library del bp ma solo e unicamente dalle proprietà del vettore corrente.
    Public BPModificabileNelVettoreCorrente As Boolean
    Public BPsInFaseEditazione As Boolean

    ''' <summary>
    ''' variabili ereditate da tutte le finestre di editor
    ''' Info relative al "grafico corrente" per ogni chart che viene usato nel corso dello sviluppo della procedura!
    ''' STRIP
    ''' Asse X variabile successiva a quella principale presente nel vettore usato come Y (2 nel vettore 1,2,3 della caratteristica in questo caso!)
    ''' Asse Y variabile successiva a quella principale presente nel vettore usato come Y (3 nel vettore 1,2,3 della caratteristica in questo caso!)
    '''  I dati principali vanno intesi come quelli delle variabili successive IMMEDIATE a quella principale ed usate come Y e che costituiscono le varie curve.
    '''  Sono quelle che vengono usate per creare le curve nel caso di variabile e di strip ed infatti vengono ripetute nel vettore in considerazione
    ''' Da usare per identificare la variabile principale in UpdateGridView_from_GraphicView dato che l'indice di riga da solo non è sufficiente desumendolo
    ''' come indice di array uguale a quello indicato dall'indice selezionato.
    ''' Calcolabile anche dal numero di nodi presenti nell'albero.
    '''  NON PUO' ESSERE RICAVATA DALL'ALBEROOOO!! 
    ''' </summary>
    ''' <remarks></remarks>
    Public StripTitle As String
    Public StripVXName As String
    Public StripVYName As String


    Public GPanelleft As Int32
    Public GPaneltop As Int32
    Public GPanelwidth As Int32
    Public GPanelheight As Int32

    Public TargetForExport As Int32

    Public LastBp2_trovato As Int32
    Public LastBp1_trovato As Int32
    Public Lastz_trovato As Int32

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

    Public finestra_confronto As Int32
    Public CompareMode_DISPLAYID_Possibile As Boolean
    Public CompareMode_NAME_Possibile As Boolean
    Public CompareMode_ING_Possibile As Boolean
    Public CompareMode_Class As Int32
    Public memberCompareMode As Int32
    Public confronto_sporcato As Boolean

    Public ReferenceCalibrationType As Boolean
    Public ReferenceCalibrationLoaded As Boolean
    Public ReferenceCalibrationIndex As Int32

    Public VirtualCalibration As Boolean
    Public SessionDataLocalCopy As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' This can be called again to reset the state. It does not touch the modified-data or loaded
    ''' flags.
    ''' </summary>
    Public Sub Initialize()
        Base = New CalibrationInfoType
        ' Indices 0..2 are allocated, but only channels 1 and 2 get an instance. Slot 0 stays
        ' Nothing, so loops must start from 1.
        ReDim CanaliAnimazioni(2)
        CanaliAnimazioni(1) = New CtrlWinClass
        CanaliAnimazioni(2) = New CtrlWinClass
        ListaNomiTabelle = New List(Of String)
        ListaNomiTabelleConfigurazione = New List(Of String)
        ' -1 means no group is selected.
        currentGroup = -1
        ' Three slots (0..2) that start as Nothing until a value is stored.
        ReDim LastDatoX_Graph(2)
        ReDim LastDatoX_Grid(2)
        ReferenceCalibrationLoaded = False
        ' -1 pairs with ReferenceCalibrationLoaded = False, meaning no reference calibration is
        ' loaded. Keep the two in step.
        ReferenceCalibrationIndex = -1
        ReferenceCalibrationType = False
        VirtualCalibration = False
        ' Every Initialize call clears the session data copy, so data from a previous editing
        ' session is not carried over.
        SessionDataLocalCopy.Initialize()
        ' Resizing to 0 empties the buffer but keeps a non-Nothing array, matching the
        ' declaration.
        Array.Resize(StepChangedBufferInfo, 0)
    End Sub
End Class
End Namespace
