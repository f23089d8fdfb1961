' The editor window's and panels' state flags, which their pieces test and set but none declares (each False at start).

Namespace IxdeLio
Partial Class ArrayContainerControl
    Private POD_TypeModification As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class BpControl
    Private Carico_navigator_In_corso As Boolean
    Private IsTheApplicationConnectedToAnSQLdatabase As Boolean
    Private StopBuildingForm As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class ChannelsControl
    Private AUTOMATICVALIDATIONENABLED As Boolean
    Private Modifica_Bloccata As Boolean
    ''' <summary>
    ''' This is the only flag in these declarations that starts as True, so ChannelsControl begins
    ''' with binding on until its code clears it.
    ''' </summary>
    Private bindingEnabled As Boolean = True
End Class
End Namespace

Namespace IxdeLio
Partial Class DataLoggerControl
    Private i_exit As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class FrmSpecialFunctions
    Private ModificheSuFileOPF As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class GroupsControl
    Private FormCaricata As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class IncrementsControl
    Private Bloccodone_eventi As Boolean
    Private FreezeFormeChannels As Boolean
    Private PermetteModificare As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class MemoryDownloadControl
    Private AllowUserInteraction As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class Memory_Control
    Private ServerOnClient As Boolean
    ''' <summary>The memory map is edited in the window's expert mode.</summary>
    Private ReadOnly Property AbilitazioniInFunzioneDiExpertMode As Boolean
        Get
            ' Reads the window's Friend field ExpertModeActive on every access and keeps no copy,
            ' so a change of the window's expert mode shows at the next read.
            Return frmDeviceEditor.ExpertModeActive
        End Get
    End Property
    Private DuranteInizializzazione As Boolean
    Private MMReadyToWork As Boolean
    Private TxRx_Mode As Boolean
    Private blnFinestraMostrata As Boolean
    Private myLockGrid As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class ScalingsControl
    Private saveContinuous As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class TypesControl
    Private GestioneEventiAttiva As Boolean
    Private SupressAggiornaHeaderBidirectionalEvent As Boolean
    Private UserEnabled As Boolean
    Private VisibilitaVersioneAvanzata As Boolean
    Private VisibilitaVersioneProfessionale As Boolean
End Class
End Namespace

Namespace IxdeLio
Partial Class Values_Control
    ''' <summary>An ELF device's values are ELF variables: picked from the ELF (Complete with device), not added by hand.</summary>
    Private ReadOnly Property OnlyELFSections As Boolean
        Get
            ' Evaluated on each read, so it follows Using_ELF_For_Validation whenever that value
            ' changes.
            Return Using_ELF_For_Validation
        End Get
    End Property
End Class
End Namespace

Namespace IxdeLio
Partial Class VirtualChannelsControl
    Private ApertaQualcheFinestra As Boolean
    Private OPERAZIONE_IN_CORSO As Boolean
    Private PERMETTI_CARICA_TABELLE_ As Boolean
    Private VABUONOQUESTO As Boolean
End Class
End Namespace

Namespace DeviceEditor
Partial Class frmDeviceEditor
    Private CTSP_Running As Boolean
    Private CheckStart As Boolean
    Private ControlloDatiTabPageELF As Boolean
    Private EnableAutomaticValidation As Boolean
    ''' <summary>
    ''' This is Friend and not Private because Memory_Control's AbilitazioniInFunzioneDiExpertMode
    ''' reads it from outside the window class.
    ''' </summary>
    Friend ExpertModeActive As Boolean
    Private FeatureAddNewItem As Boolean
    Private FixedInternalNameModified As Boolean
    ''' <summary>
    ''' Stays 0 until the window's code assigns it, so anything it multiplies gives 0 before then.
    ''' </summary>
    Private FontScale As Single
    ''' <summary>
    ''' The four scale bases share one declaration, and each is a Single that starts at 0.
    ''' </summary>
    Private BASE_24X24, BASE_BUTTONS, BASE_24X24B, BASE_32X32B As Single
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 7 by 101 = 707 flags, indexed 0–6 by 0–100.
    ''' </summary>
    Private Dat_calcolated2(6, 100) As Boolean
    Private ImageListTabella As ImageList
    Private PrintMemoryMap, PrintMemoryMap_KERNEL1 As Boolean
    Private ChannelsHaveASAPName As Boolean
    Private Select_TabPage_0_Signal As Boolean
    Private version_exteneddevicedatabase As CalneZa.VersionModule.MyVersion
    ''' <summary>
    ''' The six flags in this one declaration are each a separate Boolean.
    ''' </summary>
    Private NOREAD_DB, IsRebuilding, UserClick, bIgnora_LoadProject_RaiseEvent, GRUPPO_AFFERENTE_MSGBOX, FromHandlerNotOking As Boolean
    Private MustSetELFKernelFlag, MustSetKernelFlag As Boolean
    Private g_VISIBILITY_FORCED_MODE As Boolean
End Class
End Namespace
