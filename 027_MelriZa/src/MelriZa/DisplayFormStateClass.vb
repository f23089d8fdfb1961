' Holds a large set of public state fields for a display form, together with a cache of one device
' database that is loaded on demand. setCurrentDtb fills the
' update_controllo_da_vettore_DbDeviceDiverso structure with a device's DataSet only when the
' requested device differs from the cached one or nothing is loaded. CurrentChannelBaseView and
' CurrentCalibrationBaseView then build sorted DataViews over that DataSet the first time they are
' asked and reuse them until the cache is reloaded or cleared.
' update_controllo_da_vettore_DbDeviceDiverso_Azzeramento drops the cache, and azzera, which the
' constructor also calls, puts most of the other fields back to their starting values.
Namespace MelriZa
Public Class DisplayFormStateClass

    Dim M_DatiModificati As Boolean

    Public SomeControlsAreStacked As Boolean
    Public SomeControlsAreOutside As Boolean

    Public StatoLogEnable_StripChart As Boolean
    Public Auto_Align_Mode As Boolean

    Public Enum CONTAINER_TYPE
        CHANNELITEMS = 0
        CHANNELITEMS_LINK
        CALIBRATIONITEMS
        CALIBRATIONITEMS_LINK
        ITEMS_ALL = 9
        GROUP = 10
    End Enum
    ''' <summary>
    ''' Cache for one loaded device database: the DataSet, its encryption flag, the resolved path it
    ''' was read from, and two views over its tables that are built on first use.
    ''' </summary>
    Structure update_controllo_da_vettore_DbDeviceDiverso_Type
        Dim Dataset As DataSet
        Dim DeviceIsEncrypted As Boolean
        Dim FullPathDatabaseName As String
        Dim Channel_Base_View As DataView
        Dim Calibration_Base_View As DataView
    End Structure
    ''' <summary>
    ''' The views cached in this structure belong to the current Dataset, so any code that replaces
    ''' the Dataset must also set both views to Nothing.
    ''' </summary>
    Public update_controllo_da_vettore_DbDeviceDiverso As update_controllo_da_vettore_DbDeviceDiverso_Type
    Public ContainerType As CONTAINER_TYPE

    ''' <summary>
    ''' Returns True when the cache already matches the device or a fresh read succeeds, and False
    ''' only when the read fails. ownerform and MyRemotableInterface are only passed on to the
    ''' reader.
    ''' </summary>
    Public Function setCurrentDtb(ByVal ownerform As System.Windows.Forms.Form, ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal FullPathDeviceName As String, ByRef ECTDevicesXMLClassObj As DorroLio.EvmeLor) As Boolean
        ' A path of "*" returns True and leaves the cache as it is.
        If FullPathDeviceName = "*" Then
            Return True
        End If

        ' The cache is reused only when both names, with the extension removed and compared
        ' ignoring case, are equal and a Dataset exists. For example, names that reduce to "abc"
        ' and "ABC" reuse the cache. Because Or evaluates both sides, both names are always
        ' reduced.
        If UCase(CalneZa.FileModule.GetFileWithoutExt(update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName)) <> UCase(CalneZa.FileModule.GetFileWithoutExt(FullPathDeviceName)) Or update_controllo_da_vettore_DbDeviceDiverso.Dataset Is Nothing Then
            ' The old views point at tables of the Dataset that is about to be disposed, so they
            ' are cleared here and rebuilt later by the view getters.
            update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = Nothing
            update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = Nothing
            If update_controllo_da_vettore_DbDeviceDiverso.Dataset IsNot Nothing Then
                update_controllo_da_vettore_DbDeviceDiverso.Dataset.Dispose()
            End If
            ' The reader fills this new, empty DataSet, which is passed ByRef.
            update_controllo_da_vettore_DbDeviceDiverso.Dataset = New DataSet
            Dim I_DevaddrChangeStyle As Boolean
            Dim I_DeviceIsEncrypted As Boolean
            ' On failure the method returns False. FullPathDatabaseName and DeviceIsEncrypted keep
            ' their earlier values, and Dataset is left Nothing so the next call reloads.
            If ECTDevicesXMLClassObj.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, DorroLio.EvmeLor.AlterDeviceEnum.DoNotAlterDevice, _
                                                            update_controllo_da_vettore_DbDeviceDiverso.Dataset, ECTDevicesXMLClassObj.Xmlforce(ECTDevicesXMLClassObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FullPathDeviceName)), I_DevaddrChangeStyle, 0, False, False, 0, 0, True, I_DeviceIsEncrypted, False, False) Then
                ' The resolved path is stored instead of the argument, so the next comparison on
                ' the cached name uses the path that was actually loaded.
                update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName = ECTDevicesXMLClassObj.Xmlforce(ECTDevicesXMLClassObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(FullPathDeviceName))
                update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted = I_DeviceIsEncrypted
                Return True
            Else
                ' A failed read can already have set Dataset to Nothing.
                If update_controllo_da_vettore_DbDeviceDiverso.Dataset IsNot Nothing Then
                    update_controllo_da_vettore_DbDeviceDiverso.Dataset.Dispose()
                End If
                update_controllo_da_vettore_DbDeviceDiverso.Dataset = Nothing
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The channel view is built only when none is cached, so elforiented has an effect only on
    ''' that first call. Later calls return the cached view with its original sort until
    ''' setCurrentDtb reloads or the cache is cleared. A Dataset with a "Channels" table must
    ''' already be loaded. The sort is FactoryName when elforiented is set, otherwise TabAdr, with
    ''' no row filter.
    ''' </summary>
    Public Function CurrentChannelBaseView(ByVal elforiented As Boolean) As DataView

        If update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View Is Nothing Then
            If elforiented Then
                update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = New DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels"), "", "FactoryName", DataViewRowState.CurrentRows)
            Else
                update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = New DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels"), "", "TabAdr", DataViewRowState.CurrentRows)
            End If
        End If
        Return update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View
    End Function


    ''' <summary>
    ''' An empty tabellaname builds nothing and returns the cached view, which is Nothing if none
    ''' has been built yet. After the first build, the view is returned whatever table name is
    ''' passed. When elforiented is False the sort is OffsetByte instead of FactoryName.
    ''' </summary>
    Public Function CurrentCalibrationBaseView(ByVal tabellaname As String, ByVal elforiented As Boolean) As DataView

        If update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View Is Nothing Then
            If elforiented Then
                If tabellaname <> "" Then update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = _
                New DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables(tabellaname), "", "FactoryName", DataViewRowState.CurrentRows)
            Else
                If tabellaname <> "" Then update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = New DataView(update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables(tabellaname), "", "OffsetByte", DataViewRowState.CurrentRows)
            End If
        End If
        Return update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View
    End Function

    ''' <summary>
    ''' Clears the device cache so the next setCurrentDtb with a real path reloads, because Dataset
    ''' ends up Nothing.
    ''' </summary>
    Public Sub update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        update_controllo_da_vettore_DbDeviceDiverso.Calibration_Base_View = Nothing
        update_controllo_da_vettore_DbDeviceDiverso.Channel_Base_View = Nothing
        If update_controllo_da_vettore_DbDeviceDiverso.Dataset IsNot Nothing Then
            update_controllo_da_vettore_DbDeviceDiverso.Dataset.Dispose()
            ' Assigning Nothing to a structure variable sets every field to its default, so
            ' Dataset becomes Nothing and DeviceIsEncrypted becomes False.
            update_controllo_da_vettore_DbDeviceDiverso = Nothing
        End If
        ' This runs whether or not a Dataset existed, so FullPathDatabaseName is always left
        ' empty.
        update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName = ""
    End Sub

    ''' <summary>
    ''' Backed by M_DatiModificati, which azzera sets to False directly without going through this
    ''' setter.
    ''' </summary>
    Public Property StatoDatiModificati() As Boolean

        Get
            Return M_DatiModificati
        End Get

        Set(ByVal Value As Boolean)
            M_DatiModificati = Value
            If Value Then

            End If
        End Set

    End Property

    Public LogEnable As Boolean
    Public RealChild As Boolean
    Public Frozen As Boolean
    Public OperationCounter As Short
    Public OperationIndex As Short

    Public Flag_disegna_puntini As Boolean

    Public Oggetto_focusato As Integer
    Public Current_X_Position As Single
    Public Current_Y_Position As Single

    Public X_Punto1_areasel As Integer
    Public Y_Punto1_areasel As Integer
    Public X_Punto2_areasel As Integer
    Public Y_Punto2_areasel As Integer

    Public ChartSecondInterval As Integer
    Public Multiple_Track As Boolean
    Public Multiple_Track_Count As Integer
    Public ChartLegendDockMode As Integer
    Public SmoothingLevel As Integer

    Public QuantitaOggettiFinestra As Short

    Public Modifica_Abilitata As Boolean
    Public ultimo_dtb_aperto As String
    Public stato_ultima_win_aperta As Boolean
    Public CommIDListCount As Short
    Public Loaded As Boolean
    Public Databasepath As String
    Public DatabaseName As String
    Public DatabaseExtension As String
    Enum DISPLAYFORMMODE As Byte
        MODALITA_COMUNICAZIONE_DISPLAY = 0
        MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART = 1
        MODALITA_COMUNICAZIONE_CONFIGURAZIONE_STAZIONE = 2
        MODALITA_COMUNICAZIONE_CALIBRAZIONE = 3
        MODALITA_COMUNICAZIONE_INDEFINITA = 10
    End Enum
    Public Sottomodalita_comunicazione As DISPLAYFORMMODE

    Public FormWineditorPrimoResize As Boolean

    Public FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE As Boolean

    Public ComunicazioneInFail As Boolean

    Public CalibrazionePassaggio As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione

    Public Base As CalneZa.CalibrationInfoType
    Public CalibrationListType As Integer
    Public CalibrationSharedAxesBased As Boolean

    Public VirtualBP As Boolean

    Public CalibrationArrayElementBp1Prefix As String
    Public CalibrationArrayElementBp2Prefix As String
    Public CalibrationArrayElementValuesDataRow As DataRow
    Public CalibrationArrayElementBp1DataRow As DataRow
    Public CalibrationArrayElementBp2DataRow As DataRow
    Public CalibrationArrayElementScalingVObject As GallaNor.ScaleConverter
    Public CalibrationArrayElementScaling1Object As GallaNor.ScaleConverter
    Public CalibrationArrayElementScaling2Object As GallaNor.ScaleConverter
    Public CalibrationArrayElementFormulaVDataRow As DataRow
    Public CalibrationArrayElementFormula1DataRow As DataRow
    Public CalibrationArrayElementFormula2DataRow As DataRow
    Public CalibrationArrayElementIncrementVDataRow As DataRow
    Public ListaVariabiliFormule As Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)
    Public FormuleCaricate As Boolean
    Public CalibrationBpAreSortable As Boolean


    Public ReferenceChannel_BP1 As TalvaLor.OnTheFlyChannel
    Public ReferenceChannel_BP2 As TalvaLor.OnTheFlyChannel
    Public ReferenceChannelGraph As TalvaLor.OnTheFlyChannel

    Public StripTitle As String
    Public StripVXName As String
    Public StripVYName As String

    Public GPanelleft As Integer
    Public GPaneltop As Integer
    Public GPanelwidth As Integer
    Public GPanelheight As Integer

    Public TargetForExport As Integer

    Public Lastr_trovato As Integer
    Public Lastc_trovato As Integer
    Public Lastz_trovato As Integer

    Public LastDato_Graph As String
    Public LastDato1_Grid As String
    Public LastDato2_Grid As String

    Public MandatoryGridRefresh As Boolean

    Public LastY As Double
    Public SymbolClearingStatus As Boolean
    Public GridTotRows As Integer
    Public GridTotCols As Integer
    Public selchange_proibito As Boolean
    Public ValGraficoMin As Double
    Public ValGraficoMax As Double
    Public AssexGraficoMin As Double
    Public AssexGraficoMax As Double
    Public CURSOREX As Double
    Public CURSOREX_INDEX As Integer

    ''' <summary>
    ''' Puts the listed fields back to their starting values. Fields not assigned here keep their
    ''' current values, for example ContainerType, Auto_Align_Mode, RealChild, VirtualBP,
    ''' ReferenceChannelGraph, the graph limits, the cursor values and the device cache.
    ''' </summary>
    Public Sub azzera()
        LogEnable = False
        Frozen = False
        OperationCounter = 0
        OperationIndex = 0
        Flag_disegna_puntini = False
        Oggetto_focusato = 0
        Current_X_Position = 0
        Current_Y_Position = 0
        X_Punto1_areasel = 0
        Y_Punto1_areasel = 0
        X_Punto2_areasel = 0
        Y_Punto2_areasel = 0
        ChartSecondInterval = 0
        Multiple_Track = False
        ' Unlike most fields, these two do not reset to zero: the track count starts at 1 and the
        ' legend dock mode at 5.
        Multiple_Track_Count = 1
        ChartLegendDockMode = 5
        SmoothingLevel = 0
        QuantitaOggettiFinestra = 0
        Modifica_Abilitata = False
        ultimo_dtb_aperto = ""
        stato_ultima_win_aperta = False
        CommIDListCount = 0
        Loaded = False
        Databasepath = ""
        DatabaseName = ""
        DatabaseExtension = ""
        Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        FormWineditorPrimoResize = False
        M_DatiModificati = False
        FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
        ComunicazioneInFail = False
        CalibrazionePassaggio.Initialize()
        ' A new CalibrationInfoType instance is assigned, so any earlier Base object is no longer
        ' referenced by this class.
        Base = New CalneZa.CalibrationInfoType
        CalibrationListType = 0

        'calibration variables
        CalibrationArrayElementValuesDataRow = Nothing
        CalibrationArrayElementBp1DataRow = Nothing
        CalibrationArrayElementBp2DataRow = Nothing
        CalibrationArrayElementBp1Prefix = ""
        CalibrationArrayElementBp2Prefix = ""
        CalibrationArrayElementScalingVObject = Nothing
        CalibrationArrayElementScaling1Object = Nothing
        CalibrationArrayElementScaling2Object = Nothing

        CalibrationArrayElementFormulaVDataRow = Nothing
        CalibrationArrayElementFormula1DataRow = Nothing
        CalibrationArrayElementFormula2DataRow = Nothing
        CalibrationArrayElementIncrementVDataRow = Nothing

        ReferenceChannel_BP1 = Nothing
        ReferenceChannel_BP2 = Nothing

        StripTitle = ""
        StripVXName = ""
        StripVYName = ""
        GPanelleft = 0
        GPaneltop = 0
        GPanelwidth = 0
        GPanelheight = 0
        TargetForExport = 0
        Lastr_trovato = 0
        Lastc_trovato = 0
        Lastz_trovato = 0
        LastDato_Graph = ""
        LastDato1_Grid = ""
        LastDato2_Grid = ""
        MandatoryGridRefresh = False
        LastY = 0
        SymbolClearingStatus = False
        GridTotRows = 0
        GridTotCols = 0
        selchange_proibito = False
        ' A new dictionary is created on each reset, so code that kept a reference to the old one
        ' still sees its old contents.
        ListaVariabiliFormule = New Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)
        FormuleCaricate = False
    End Sub

    ''' <summary>
    ''' Calling azzera here means a new instance starts in the same state as one that has just been
    ''' reset.
    ''' </summary>
    Public Sub New()
        azzera()
    End Sub

End Class
End Namespace
