Namespace fCLw40Oveky4EmgcmsmN
''' <summary>
''' The steps of the window's load (Form1_Load) and of its ELF-oriented rebuild that nothing else holds.
''' The window's designer has the general page, the CAN-id list and the panels' pages; the panels fill
''' themselves (channels, memory map, values, arrays). The steps for panels the designer does not have
''' (FSP, CalTables/4D, Essence, underlying sections, comment tables, checksums, ddt messages, link
''' tables, map items, DID counts) find nothing to fill and leave the device as it is.
''' </summary>
Partial Friend Class frmDeviceEditor

    ''' <summary>The ELF validation's message (64) is shown when automatic validation starts.</summary>
    Private ValidationMessageEnabled As Boolean = True

    ' ---- the load's steps: the general page is filled by RefreshKernelForm, CanIDs and ValorizzaDatiELF ----

    Private Sub Carica_Dati_init1_controlli()
        MainTabs.SelectedIndex = 0
    End Sub

    Private Sub Main_Carica_dati_init1_controlli()
        ApplyExpertMode()
    End Sub

    Private Sub Main_carica_dati_init2(ByVal bar As CalneZa.BarForm)
        UpdateTranslationGroup()
        CanIDs()
    End Sub

    Private Sub Carica_Dati_init3_Interfaccia(ByVal bar As CalneZa.BarForm)
        SetTitle(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice)
    End Sub

    Private Sub Carica_Dati_finali()
        MainTabs.SelectedIndex = 0
    End Sub

    ''' <summary>The virtual channels' page is shown when the device has a VirtualChannels table (the channels' grid is filled by the load).</summary>
    Private Sub Carica_Canali_1(ByVal bar As CalneZa.BarForm)
        bar.UpdateNumber(28, -1)
    End Sub

    Private Sub Carica_Canali_2(ByVal bar As CalneZa.BarForm)
        bar.UpdateNumber(30, -1)
    End Sub

    Private Sub Carica_Canali_Dati()
    End Sub

    Private Sub CaricamentoDatiCanali_3(ByVal bar As CalneZa.BarForm)
        bar.UpdateNumber(32, -1)
    End Sub

    Private Sub CaricamentoDatiCanali_3_interfaccia(ByVal bar As CalneZa.BarForm)
        bar.UpdateNumber(34, -1)
    End Sub

    ''' <summary>The save button starts as the Save menu item: shown, enabled once something changed.</summary>
    Private Sub SetButtonProperty()
        MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>The page of the panels shown, ELF-oriented or not (the address check of the ELF settings).</summary>
    Private Sub GestioneTabControls()
        AddressRangeCheck()
    End Sub

    ' ---- the device's tables that the window has no panel for ----

    Private Sub Carica_CommentTable(ByVal key As String, ByRef modified As Boolean)
        modified = False
    End Sub

    Private Sub InitializeMapItems()
    End Sub

    Private Sub HideMapItem()
    End Sub

    Private Sub RefreshMapItems()
    End Sub

    Private Sub ClearFSPGrid()
    End Sub

    Private Sub Check_enable_dimension(ByVal elfOriented As Boolean)
    End Sub

    Private Sub DescrizioneCanidsInfoLayout()
    End Sub

    Private Sub GestionePannelloFSP(ByVal visible As Boolean)
    End Sub

    Private Sub GestionePannelloCalTables(ByVal visible As Boolean)
    End Sub

    Private Sub GestionePannelliEssence(ByVal visible As Boolean)
    End Sub

    Private Sub GestionePannelloCalTables4D(ByVal visible As Boolean)
    End Sub

    Private Sub InserimentoLimitazioniCampiCountsDIDCalibration()
    End Sub

    Private Sub ControlloParentLayoutCalTablesLayout()
    End Sub

    Private Sub Load_UnderLying_Section()
    End Sub

    Private Sub ControlloMinimiMassimiCalCanali()
    End Sub

    Private Sub GestioneLimitazioneBaseIDProtocolli()
    End Sub

    Private Sub VerificaStrutturaMemoryDownload()
    End Sub

    Private Sub verifica_Memory_DownloadMap()
    End Sub

    Private Sub VerificaTabModifFunz()
    End Sub

    Private Sub VerificaTabDiagReset()
    End Sub

    Private Sub VerificaLoadTable(ByVal elfOriented As Boolean)
    End Sub

    Private Sub ControlloMinimiMassimi()
    End Sub

    Private Sub CaricamentoCalibration4Dimension()
    End Sub

    Private Sub CaricamentoCalibration2Dimension()
    End Sub

    Private Sub CaricamentoCalibrationGroup()
    End Sub

    Private Sub CaricamentoddtMessagesInfo()
    End Sub

    Private Sub CaricamentoLinkTable()
    End Sub

    Private Sub GestioneVisualizzazioneColonnaNumBytesXML()
    End Sub

    Private Sub GestioneCheckUsaChecksum()
    End Sub

    Private Sub GestioneFinestreConfigurazioneValidazione()
    End Sub

    Private Sub Gestioni_ContenitoriEnum_BitWise()
    End Sub

    Private Sub CaricamentoInfo_Old()
    End Sub

    Private Sub SetAccessibilita_DGM_Object_Tables()
    End Sub

    Private Sub GestioneVerificaScalingsCorrelatiLimitsValues()
    End Sub

    ' ---- the ELF validation of the load ----

    ''' <summary>The ELF file the device is validated against (its full path), its date in elfDate.</summary>
    Private Function Validating_newversion(ByRef elfDate As Date) As String
        Return GetElfFullPath(GetELFName(elfDate))
    End Function

    ''' <summary>The device validated against the ELF (the load's call of OpenElf_DialogConfirmation, same arguments).</summary>
    Private Sub ValidationOk(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        OpenElf_DialogConfirmation(elfFile, checkSumEnabled, elfEcuComp, selectedEcuComp, selectedInsideFiles, onlyCheckSumMessage)
    End Sub

    ''' <summary>The ELF read for the device's validation with the window's ELF settings; its variables then fill the ELF lists.</summary>
    Private Sub OpenElf_DialogConfirmation(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        If ElfClassObject Is Nothing Then ElfClassObject = New IxdeLio.ElfClass
        Dim errorText As String = ""
        Dim errorNumber As Long
        If Not System.IO.File.Exists(elfFile) Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        ElfClassObject.LoadElfForValidation(True, elfFile, ExcludedPrefixesList(), useIncludedAddresses.Checked, ParseIncludedAddressRanges(False), False, "", 0, errorText, errorNumber)
        Me.Cursor = Cursors.Default
    End Sub

    ' ---- the ELF-oriented rebuild (ButtonElfOriented): the device read again, the window filled again ----

    Private Sub LoadMainLayout(ByVal bar As CalneZa.BarForm)
        Main_Carica_dati_init1_controlli()
        RefreshKernelForm()
    End Sub

    Private Sub LoadMemoryAreas(ByVal bar As CalneZa.BarForm)
        GetMemoryControl().VerificheInizialiAIndirizzi()
    End Sub

    Private Sub LoadVariables(ByVal bar As CalneZa.BarForm)
        GetChannelsControl().RiempiDataGridCanali()
    End Sub

    Private Sub LoadCalibrations(ByVal bar As CalneZa.BarForm)
    End Sub

    Private Sub RefreshCalibrationList()
    End Sub

    Private Sub LoadTables(ByVal bar As CalneZa.BarForm)
    End Sub

    Private Sub LoadIdentifiers(ByVal bar As CalneZa.BarForm)
        CanIDs()
    End Sub

    Private Sub RefreshChecksums()
    End Sub

    Private Sub SetElfMode(ByVal elfOriented As Boolean)
        ValorizzaDatiELF()
    End Sub

    Private Sub LoadCanSettings(ByVal bar As CalneZa.BarForm)
        Main_carica_dati_init2(bar)
    End Sub

    Private Sub RefreshValidation()
        AutomaticValidationIsEnabled.Checked = EnableAutomaticValidation
    End Sub

    Private Sub RefreshTabs()
        MainTabs.Refresh()
    End Sub

    Private Sub ApplyExpertModeToGrids()
    End Sub

    Private Sub ApplyExpertModeToTables()
    End Sub

End Class
End Namespace
