Namespace DeviceEditor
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

    ''' <summary>The panels placed in their pages (each fills itself from the device when its page is first shown), the general page shown.</summary>
    Private Sub Carica_Dati_finali()
        GetScalingsControl() : GetIncrementsControl() : GetGroupsControl() : GetFormulasControl() : GetCalibrationValuesControl()
        For Each pannello As IxdeLio.ArrayContainerControl In {GetCalibrationSharedAxesControl(), GetCalibrationCurvesControl(), GetCalibrationMapsControl(), GetCalibrationCuboidsControl()}
            FormHelpers.BindArrayPanel(pannello, DeviceDataSet.Tables(pannello.NomeTabella))
            pannello.Visible = True
        Next
        GestionePaginaDatalogger()
        ' The interface page: the device's display colours.
        Dim interfaccia As New TabPage(GetLangItem(Name, "TAB_INTERFACE", Nothing))
        interfaccia.Controls.Add(New IxdeLio.InterfaceControl With {.Dock = DockStyle.Fill})
        MainTabs.TabPages.Add(interfaccia)
        ' The memory download's page (the second custom page, its panel switched with expert mode) on the device's download addresses.
        Dim download As New IxdeLio.MemoryDownloadControl With {.Dock = DockStyle.Fill, .Enabled = ExpertModeActive}
        MemoryDownloadNavigatorBindingSource = New BindingSource(DeviceDataSet, "TabDownloadAddresses")
        download.MemoryDownloadNavigator.BindingSource = MemoryDownloadNavigatorBindingSource
        CustomTabPage2 = New TabPage(GetLangItem(Name, "TAB_MEMORYDOWNLOAD", Nothing))
        CustomTabPage2.Controls.Add(download)
        MainTabs.TabPages.Add(CustomTabPage2)
        MainTabs.SelectedIndex = 0
    End Sub

    ''' <summary>The data logger's page (CustomTabPage1, its panel DataLoggerControl) shown while the device has a data logger (TabDatalogger, which the special functions add and remove).</summary>
    Friend Sub GestionePaginaDatalogger()
        If DeviceDataSet.Tables.Contains("TabDatalogger") = (CustomTabPage1 IsNot Nothing) Then Exit Sub
        If CustomTabPage1 Is Nothing Then
            CustomTabPage1 = New TabPage(GetLangItem(Name, "TAB_DATALOGGER", Nothing))
            CustomTabPage1.Controls.Add(New IxdeLio.DataLoggerControl With {.Dock = DockStyle.Fill})
            MainTabs.TabPages.Add(CustomTabPage1)
        Else
            MainTabs.TabPages.Remove(CustomTabPage1)
            CustomTabPage1.Dispose()
            CustomTabPage1 = Nothing
        End If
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

    ''' <summary>The download addresses (TabDownloadAddresses, which the programmer's memory download offers) with every column the memory download's page edits.</summary>
    Private Sub VerificaStrutturaMemoryDownload()
        If Not DeviceDataSet.Tables.Contains("TabDownloadAddresses") Then DeviceDataSet.Tables.Add("TabDownloadAddresses")
        Dim tabella As DataTable = DeviceDataSet.Tables("TabDownloadAddresses")
        For Each campo As Object() In {({"Description", 10, ""}), ({"Type", 10, ""}), ({"XA_StartAddress", 10, ""}), ({"Size", 10, "0"}), ({"ASCII", 4, 0}), ({"MaxDownloadBuffer", 4, 8192}), ({"Comparison", 1, False})}
            If Not tabella.Columns.Contains(CStr(campo(0))) Then tabella.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo(CStr(campo(0)), CInt(campo(1)), campo(2)))
        Next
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
        Return GetELFName(elfDate)
    End Function

    ''' <summary>The device validated against the ELF (the load's call of OpenElf_DialogConfirmation, same arguments).</summary>
    Private Sub ValidationOk(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        OpenElf_DialogConfirmation(elfFile, checkSumEnabled, elfEcuComp, selectedEcuComp, selectedInsideFiles, onlyCheckSumMessage)
    End Sub

    ''' <summary>The ELF read for the device's validation with the window's ELF settings (its variables then fill the ELF lists), the device's addresses set to the ELF's.</summary>
    Friend Sub OpenElf_DialogConfirmation(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        If ElfClassObject Is Nothing Then ElfClassObject = New IxdeLio.ElfClass
        Dim errorText As String = ""
        Dim errorNumber As Long
        If Not System.IO.File.Exists(elfFile) Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        If ElfClassObject.LoadElfForValidation(True, elfFile, ExcludedPrefixesList(), useIncludedAddresses.Checked, ParseIncludedAddressRanges(False), False, "", 0, errorText, errorNumber) Then
            ECTDeviceValidationModule.CheckAddressesAgainstElf(DeviceDataSet, ElfClassObject, New List(Of String), True)
            If DeviceDataSet.HasChanges Then MakeSaveButtonsAvailable(False)
        End If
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

    ''' <summary>The array panels (shared axes, curves, maps, cuboids) add records in expert mode.</summary>
    Private Sub ApplyExpertModeToTables()
        For Each pannello As IxdeLio.ArrayContainerControl In {GetCalibrationSharedAxesControl(), GetCalibrationCurvesControl(), GetCalibrationMapsControl(), GetCalibrationCuboidsControl()}
            pannello.Array_Navigator_Aggiungi.Visible = ExpertModeActive
        Next
    End Sub

    ' ---- the general page's helpers ----

    ''' <summary>The notes of the device: the window holds no notes database to connect.</summary>
    Private Sub ConnettiDBAnnotazioni()
    End Sub

    ''' <summary>The application's CAN id (the device asks on it) in decimal and hexadecimal, e.g. "2016 (0x7E0)".</summary>
    Private Sub RefreshApplicationIdBox()
        CanAdrBox.Text = Trim(Str(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI)) & " (0x" & Hex(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI) & ")"
    End Sub

    ''' <summary>The window that holds the kernel's boxes.</summary>
    Private ReadOnly Property MainKernelForm As frmDeviceEditor
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The general page's boxes enabled again after the kernel header changed, as expert mode allows.</summary>
    Public Sub EnableAll(ByVal enabled As Boolean)
        If enabled Then ApplyExpertMode()
    End Sub

    ''' <summary>The ELF variable that holds the device's ID string, chosen in the list of the loaded ELF's variables (ELFIDString* of ELFData).</summary>
    Private Sub SelezionaVariabileID(ByVal filter As String, ByVal multiSelect As Boolean)
        Using lista As New IxdeLio.FrmListaOggettiELF
            Dim tabella As DataTable = lista.My_Dataset.Tables.Add("Tabella0")
            For Each colonna As String In {"_isUsed:Boolean", "Index:Int32", "Livello:String", "Static:Boolean", "Module:String", "Function:String", "Name:String", "Address:String", "Size:Int32", "NByteSingleValue:Int32", "ELFVarType:Byte", "First:Boolean", "FullName:String", "StructuredVariables:Boolean"}
                tabella.Columns.Add(colonna.Split(":"c)(0), Type.GetType("System." & colonna.Split(":"c)(1)))
            Next
            lista.My_ColumnNameToSort = "Address"
            lista.My_Rowfilter = filter
            lista.My_MultiSelectFlag = multiSelect
            lista.My_ElfColumnsToShow = New String(,) {{"Name", "Name"}, {"Address", "Address"}, {"Size", "Size"}}
            lista.CaricaValoriElfici()
            lista.ShowDialog(Me)
            If lista.My_Record Is Nothing OrElse lista.My_RecordsCount = 0 Then Exit Sub
            Dim elfRow As DataRow = DeviceDataSet.Tables("ELFData").Rows(0)
            elfRow("ELFIDStringName") = lista.My_Record(0)("FullName")
            elfRow("ELFIDStringAddress") = lista.My_Record(0)("Address")
            elfRow("ELFIDStringSize") = lista.My_Record(0)("Size")
            AziendaDeviceModified(True)
        End Using
    End Sub

    ''' <summary>The device's tab (TabCan row) whose tables the byte order and kernel id apply to.</summary>
    Private CurrentSpecificSourceTabCanIndex As Integer = 0

    ''' <summary>After the byte order or the kernel id changed the channels are shown again and the device marked changed.</summary>
    Private Sub ReOrderTheTables(ByVal tabCanIndex As Integer, ByRef labelsChecked As Boolean)
        labelsChecked = False
        AziendaDeviceModified(True)
        GetChannelsControl().RiempiDataGridCanali()
        MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>A change of the memory map or of the CAN-id list: the device changed (when modified) and Save offered.</summary>
    Public Sub VisualizzaMemoryMapByteModificata_pezzo_di_memoria(Optional ByVal modified As Boolean = False)
        If modified Then AziendaDeviceModified(True)
        MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>With automatic validation switched on, the device is validated against the ELF at once (same arguments as OpenElf_DialogConfirmation).</summary>
    Private Sub addAppInFileChangedDictionary(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        OpenElf_DialogConfirmation(elfFile, checkSumEnabled, elfEcuComp, selectedEcuComp, selectedInsideFiles, onlyCheckSumMessage)
    End Sub

    ' ---- closing: the grids' column layout kept in the editor's settings, the panels released ----

    ''' <summary>The columns of a panel's grid (width, shown, order) kept in the editor's settings under the panel's name.</summary>
    Private Sub Db_OperDynamicFields(ByVal panel As String, ByVal grid As DataGridView)
        If grid Is Nothing Then Exit Sub
        If AppSettings.SettingsData.Tables.Contains(panel) Then AppSettings.SettingsData.Tables.Remove(panel)
        Dim layout As DataTable = AppSettings.SettingsData.Tables.Add(panel)
        layout.Columns.Add("Name", GetType(String))
        layout.Columns.Add("Width", GetType(Integer))
        layout.Columns.Add("Visible", GetType(Boolean))
        layout.Columns.Add("DisplayIndex", GetType(Integer))
        For Each c As DataGridViewColumn In grid.Columns
            layout.Rows.Add(c.Name, c.Width, c.Visible, c.DisplayIndex)
        Next
    End Sub

    Private Sub ResetCurvesData()
        If GetCalibrationCurvesControl() IsNot Nothing Then GetCalibrationCurvesControl().ARRAY_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetMapsData()
        If GetCalibrationMapsControl() IsNot Nothing Then GetCalibrationMapsControl().ARRAY_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetCuboidsData()
        If GetCalibrationCuboidsControl() IsNot Nothing Then GetCalibrationCuboidsControl().ARRAY_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetChannelsData()
        If GetChannelsControl() IsNot Nothing Then GetChannelsControl().CHANNELS_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetVirtualChannelsData()
        ' Without a VirtualChannels table the load took its page away: no panel is made for it.
        If TabPageVirtualChannels.Parent IsNot Nothing Then GetVirtualChannelsControl().VIRTUALCHANNELS_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetValuesData()
        If GetCalibrationValuesControl() IsNot Nothing Then GetCalibrationValuesControl().VALUES_ALL.DataSource = Nothing
    End Sub

    Private Sub ResetGroupsData()
        If GetGroupsControl() IsNot Nothing Then GetGroupsControl().GROUP_DATAGRID.DataSource = Nothing
    End Sub

    ''' <summary>The page's grid drawn again when its page is shown.</summary>
    Private Sub AggiornaVistaTab(ByVal grid As DataGridView, ByVal owner As Form)
        grid.Refresh()
    End Sub

    ' ---- the ELF-oriented switch ----

    ''' <summary>The ELF's fields of the general page shown again once ELFData was cleared.</summary>
    Private Sub ResetElfData(ByVal clear As Boolean)
        If clear AndAlso ElfClassObject IsNot Nothing Then ElfClassObject.MyElfoLetto = False
        ValorizzaDatiELF()
    End Sub

    ''' <summary>The ELF chosen by hand: the device validated against it (DisassembleElf's file, same arguments as OpenElf_DialogConfirmation).</summary>
    Private Sub DisassembleElf(ByVal ask As Boolean)
        Dim elfName As String = ""
        If ask Then SelectElfFile("", elfName)
        If elfName = "" Then Exit Sub
        DeviceDataSet.Tables("ELFData").Rows(0)("ELFName") = UCase(System.IO.Path.GetFileNameWithoutExtension(elfName))
        DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate") = DataFormattata(FileDateTime(elfName))
        AziendaDeviceModified(True)
    End Sub

    ''' <summary>The device written before it is read again as ELF-oriented (ReloadDeviceData reads the file).</summary>
    Private Sub PrepareDisassemble(ByVal save As Boolean)
        If save AndAlso (DeviceDataSet.HasChanges OrElse HasPendingModifications()) Then SaveProject(False, CurrentSaveProjectType)
    End Sub

    ''' <summary>The CAN-id list grid, drawn again from the device after a base id changed.</summary>
    Private ReadOnly Property GridSuArray As DataGridView
        Get
            Return IDGrid
        End Get
    End Property

    Private Sub SetDataGridSuArray(ByVal grid As DataGridView, ByVal editable As Boolean)
        CanIDs()
    End Sub

    ' ---- the ELF loaded by hand (CaricaStrutturaAC): the device read against it, its views drawn again ----

    Private DeviceNameSorgente_UnitIndex As String = ""
    Private curva1 As String = ""

    ''' <summary>The ELF's name as the device keeps it (upper case, no extension): True when there is one.</summary>
    Private Function SetActualElfFileName(ByRef elfName As String, ByVal upperCase As Boolean) As Boolean
        If upperCase Then elfName = UCase(elfName)
        Return elfName <> ""
    End Function

    Private Sub GestioneValidationElf(ByVal elfFile As String)
        AutomaticValidationIsEnabled.Checked = EnableAutomaticValidation
    End Sub

    Private Sub AggiornaUnitIndex(ByRef sourceUnit As String, ByRef updated As Boolean)
        updated = False
    End Sub

    Private Sub SetMultiEdit(ByVal enabled As Boolean)
        SetEventsEnabled(enabled)
    End Sub

    ''' <summary>The device read against the ELF (same arguments as OpenElf_DialogConfirmation).</summary>
    Private Sub CaricaProgettoPerModificaWithAutoWeeding(ByVal elfFile As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByVal onlyCheckSumMessage As Boolean)
        OpenElf_DialogConfirmation(elfFile, checkSumEnabled, elfEcuComp, selectedEcuComp, selectedInsideFiles, onlyCheckSumMessage)
    End Sub

    Private Sub ElfImageReload()
        ValorizzaDatiELF()
    End Sub

    Private Sub ResetGridProperty()
    End Sub

    Private Sub InitCurva()
    End Sub

    Private Sub ResetCh()
        ResetChannelsData()
    End Sub

    Private Sub ReAllocateExternalData(ByVal resize As Boolean)
    End Sub

    Private Sub InitChannel()
        GetChannelsControl().RiempiDataGridCanali()
    End Sub

    ''' <summary>The ELF's ID string for the ECU: the editor holds no line to the ECU, the programmer sends it.</summary>
    Private Sub SendSourceIDStringToDevice(ByVal sourceId As String)
    End Sub

    Private Sub SetChangedFields()
        MakeSaveButtonsAvailable(False)
    End Sub

    Private Sub StartThread()
    End Sub

    ''' <summary>Virtual channel index (base 0) made current in its grid, which shows it in the panel.</summary>
    Private Sub ValorizzaControlliVirtuali(ByVal index As Integer, ByVal reload As Boolean)
        Dim grid As DataGridView = GetVirtualChannelsControl().VIRTUALCHANNELS_ALL
        If index < 0 OrElse index >= grid.Rows.Count OrElse grid.Columns.Count = 0 Then Exit Sub
        grid.CurrentCell = grid.Rows(index).Cells(Math.Max(0, grid.FirstDisplayedScrollingColumnIndex))
    End Sub

End Class
End Namespace
