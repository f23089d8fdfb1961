' Prepares the device editor form when it opens and settles the loaded device dataset before the
' user can edit it. The dataset is first marked unchanged. Then the device name, version, device
' settings, comment tables and line settings are corrected where needed. Each correction sets the
' modified flags and, for most of them, adds a reason to DataModification. Next the form scales to
' the screen DPI, fills translated captions, line-type and bitrate lists, and loads channels,
' memory maps and calibrations while a progress window runs with control events switched off. For
' ELF-oriented devices it ends by running or skipping validation, then turns events on and
' attaches the remaining handlers.
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Runtime.InteropServices
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports Arction.WinForms.Charting.Axes
Imports Arction.WinForms.Charting
Imports Arction.WinForms.Charting.SeriesXY
Imports System.IO
Imports System.ComponentModel
Imports CalneZa
Imports DorroLio
Imports EditorGlobals
Imports DevClientUtility
Imports DeviceData
Imports CommonUtility
Imports Messages
Imports ApplicationState
Imports FormsManagement
Imports MapKernel
Imports CommentTables
Imports FSPManagement

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits Form

    ''' <summary>
    ''' Gestion Load Forms
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub Form1_Load(ByVal e As Object, ByVal m As System.EventArgs) Handles MyBase.Load

        ' These locals are passed to Carica_BitRate further down. The two bitrates are then
        ' matched against the bitrate lists, and ElfDate goes to Validating_newversion.
        Dim ApplicativoBitrate As Integer
        Dim KernelBitrate As Integer
        Dim PcToEcuMsgID As Integer
        Dim EcuToPcMsgID As Integer
        Dim ElfDate As Date

        ' Double buffering with user painting done only in WM_PAINT cuts flicker while the many
        ' controls below are filled and redrawn.
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)

        ' Starts True. The ELF branch near the end sets it to False when validation is declined or
        ' cannot run, and AutomaticValidationIsEnabled shows its final value.
        EnableAutomaticValidation = True

        SetChangedflag(False)

        WriteLog("inizio load", False)


        ' The DPI scale is taken against the 96 DPI baseline. At 144 DPI, FontScale is 1.5, so
        ' BASE_24X24 becomes 24, BASE_BUTTONS 27, BASE_24X24B 30 and BASE_32X32B 39. The Graphics
        ' object is disposed at once because CreateGraphics holds a GDI resource.
        Dim g As Graphics = Me.CreateGraphics()

        FontScale = g.DpiX / 96
        g.Dispose()

        BASE_24X24 = 16 * FontScale

        BASE_BUTTONS = 18 * FontScale

        BASE_24X24B = 20 * FontScale

        BASE_32X32B = 26 * FontScale

        ' The progress window has a maximum of 100, and the UpdateNumber calls below report 22,
        ' 24, 27 and finally 100. It is closed and disposed before any validation dialog appears.
        Dim EF As New CalneZa.BarForm("")

        EF.Show()

        EF.Refresh()

        EF.SetMax(100, True)

        EF.Refresh()

        ' AcceptChanges makes the loaded data the baseline. After this, DeviceDataSet.HasChanges
        ' is True only for corrections made during this load or by validation, and that is what
        ' later decides whether saving is offered.
        DeviceDataSet.AcceptChanges()

        ' Clears the modified state. Each correction below calls this again with True.
        AziendaDeviceModified(False)

        Dim u As Integer
        Dim i As Integer

        'Settaggi
        For u = 0 To 6
            ' Resets a 7 by 101 block of flags, indices 0 to 6 and 0 to 100, so the array must be
            ' declared at least that large.
            For i = 0 To 100
                Dat_calcolated2(u, i) = False
            Next
        Next

        '*****DEVICE EDITOR****'
        '****CONTROLLO NOME DEVICE*****'

        If DeviceDataSet.DataSetName <> SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(extern_shared_IndiceDevice) Then
            ' The message gets two arguments: the current dataset name first, then the base name
            ' from the device database at extern_shared_IndiceDevice.
            Dim ss(1) As String
            ss(0) = DeviceDataSet.DataSetName
            ss(1) = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(extern_shared_IndiceDevice)

            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 38, ss)
            ' The dataset name is replaced with the database name, so the title set further down
            ' already shows the corrected name.
            DeviceDataSet.DataSetName = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(extern_shared_IndiceDevice)
            AziendaDeviceModified(True)
            FixedInternalNameModified = True
            ' DataModification collects one reason per line for every correction made during load.
            DataModification &= vbNewLine & "fixed internal name"
        End If
        '****CONTROLLO NOME DEVICE*****'

        GetExtendedDeviceDatabaseVersion(version_exteneddevicedatabase)
        '****CONTROLLO VERSIONE******'
        If VersioneMaggioreOUguale_COMPLETA(version_exteneddevicedatabase, BriraLix.DeviceDatabaseEvolutionVersion) = True Then
        Else
            ' This branch runs only when the extended database version is lower than
            ' DeviceDatabaseEvolutionVersion. All four parts of row 0 of the Version table are
            ' then raised to that version; an equal or higher version is left as it is. The table
            ' must hold at least one row.
            DeviceDataSet.Tables("Version").Rows(0).Item("Major") = BriraLix.DeviceDatabaseEvolutionVersion.Major
            DeviceDataSet.Tables("Version").Rows(0).Item("Minor") = BriraLix.DeviceDatabaseEvolutionVersion.Minor
            DeviceDataSet.Tables("Version").Rows(0).Item("Build") = BriraLix.DeviceDatabaseEvolutionVersion.Build
            DeviceDataSet.Tables("Version").Rows(0).Item("Revision") = BriraLix.DeviceDatabaseEvolutionVersion.Revision
            AziendaDeviceModified(True)
            FixedInternalNameModified = True
            DataModification &= vbNewLine & "Version"
        End If

        WriteLog("caricamento - finiti controlli su checksum e versione", False)

        '******************'
        Carica_Dati_init1_controlli()
        '*****************'

        Dim ModificationDeviceSettings As Boolean

        ' CaricaDeviceSettings reports through the Boolean whether it changed anything. This
        ' correction only marks the device modified; it sets neither FixedInternalNameModified nor
        ' DataModification.
        CaricaDeviceSettings(ModificationDeviceSettings)

        If ModificationDeviceSettings Then AziendaDeviceModified(True)

        WriteLog("caricamento - entro in form", False)

        'Entro in form
        EF.UpdateNumber(22, -1)
        '**************'

        '*****************************************************************'
        'inserimento di paramterri grafici'
        SharedVars.CurrentForm = Me

        ' CurrentForm has just been set to this form, so every Filtered_Gestione_MsgBox call from
        ' here on receives it.
        Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(Me, Name)

        Text = Text & " " & DeviceDataSet.DataSetName

        Select_TabPage_0_Signal = True

        ' The Virtual Channels tab is removed when the dataset has no VirtualChannels table, so
        ' code must not assume that page exists.
        If DeviceDataSet.Tables.Contains("VirtualChannels") = False Then
            MainTabs.TabPages.RemoveByKey("TabPageVirtualChannels")
        End If

        If DeviceDataSet.Tables("Channels").Columns.Contains("ASAPName") = True Then
            ' ChannelsHaveASAPName records whether the Channels table has an ASAPName column. Code
            ' elsewhere can then branch on the flag instead of checking the schema again.
            ChannelsHaveASAPName = True

        Else
            ChannelsHaveASAPName = False
        End If

        InitializeMapItems()
        '***inserimento di paramterri grafici***'
        '***************************************''
        ImageListTabella = New ImageList
        With ImageListTabella
            ' The order of the images sets their indices: 0 is Good, 1 is ExclamationMark and 2 is
            ' Good again. Both tab controls refer to images by these indices.
            .Images.Clear()
            .Images.Add(My.Resources.Good)
            .Images.Add(My.Resources.ExclamationMark)
            .Images.Add(My.Resources.Good)
        End With

        ExpertMode.Image = My.Resources.glasses_disable

        MainTabs.ImageList = ImageListTabella
        TabCalibrationsObjects.ImageList = ImageListTabella
        salvaToolStripMenuItem.Visible = True
        ' Save starts disabled. It is enabled through MakeSaveButtonsAvailable when the load or
        ' validation leaves changes pending.
        salvaToolStripMenuItem.Enabled = False
        validaIstantaneo.Enabled = False
        listadevicecommand.Visible = True
        listadevicecommand.Enabled = True
        CheckStart = False

        ' Control events stay off while controls are filled. They come back on, together with
        ' CheckStart = True, only after the progress window reaches 100.
        SetEventsEnabled(False)

        PrintMemoryMap = False
        PrintMemoryMap_KERNEL1 = False

        SetButtonProperty()

        'inserimento tasti traduzioni'
        KernelCombo.Items.Clear()
        ' The two kernel entries are translated; code reading KernelCombo by index relies on this
        ' order.
        KernelCombo.Items.Add(GetLangItem(Me.Name, "KERNEL1", Nothing))
        KernelCombo.Items.Add(GetLangItem(Me.Name, "KERNEL2", Nothing))
        ' The kernel boxes shown once the kernel list holds its two items.
        RefreshKernelForm()
        salvaToolStripMenuItem.Text = GetLangItem(Me.Name, "BUTTON_CMD2", Nothing) 'SAVE
        validaIstantaneo.Text = GetLangItem(Me.Name, "BUTTON_CMD10", Nothing) 'VALIDATE
        validaIstantaneo.ToolTipText = GetLangItem("ToolTip", "VALIDATE", Nothing)
        ASAP2ToolStripMenuItem.ToolTipText = GetLangItem("ToolTip", "ASAP2", Nothing)
        HTMLToolStripMenuItem.ToolTipText = GetLangItem("ToolTip", "HTML", Nothing)
        listadevicecommand.Text = GetLangItem(Me.Name, "BUTTON_CMD5", Nothing)
        ExpertMode.Text = GetLangItem(Me.Name, "BUTTON_EXPERTMODE_OFF", Nothing)
        SpeTabManToolStripMenuItem.Text = GetLangItem(Me.Name, "BUTTON_SPECIAL_TABLES_MANAGEMENT", Nothing)
        TabPageGeneral.Text = GetLangItem("frmDeviceEditor", "TAB_GENERAL", Nothing)
        TabPageScalings.Text = GetLangItem("frmDeviceEditor", "TAB_SCALINGS", Nothing)
        TabPageIncrements.Text = GetLangItem("frmDeviceEditor", "TAB_INCREMENTS", Nothing)
        TabPageGroups.Text = GetLangItem("frmDeviceEditor", "TAB_GROUPS", Nothing)
        TabPageChannels.Text = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
        TabPageVirtualChannels.Text = GetLangItem("frmDeviceEditor", "TAB_VIRTUALCHANNELS", Nothing)
        TabPageCalibrations.Text = GetLangItem("frmDeviceEditor", "TAB_CALIBRATIONS", Nothing)
        TabPageMemoryMap.Text = GetLangItem("frmDeviceEditor", "TAB_MEMORYMAP", Nothing)
        TabPageCalibrationTypes.Text = GetLangItem("frmDeviceEditor", "TAB_CALIBRATIONTYPES", Nothing)
        TabPageCalibrationLimits.Text = GetLangItem("frmDeviceEditor", "TAB_LIMITS", Nothing)
        TabPageCalibrationValues.Text = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
        TabPageCalibrationCurves.Text = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
        TabPageCalibrationMaps.Text = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
        TabPageCalibrationCuboids.Text = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)
        TabPageCalibrationSharedAxes.Text = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        'fine inserimento tasti traduzioni'
        ToolTip1.SetToolTip(ProtocolTypeBox, GetLangItem("ToolTip", "PROTOCOLTYPE", Nothing))

        Dim ToolTipProtocol As String = ""
        ' The protocol tooltip is built from an info.xml file in the same folder as the file path
        ' stored in the registry value FileName. Each folder or file check that fails leaves the
        ' translated default tooltip in place.
        Dim percorsoFILE As String = CalneZa.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName")

        If percorsoFILE <> "" Then
            If File.Exists(percorsoFILE) = True Then
                Dim folderElf As String = System.IO.Path.GetDirectoryName(percorsoFILE)
                Dim Ecuinfoxml As String = System.IO.Path.Combine(folderElf, "info.xml")

                If File.Exists(Ecuinfoxml) = True Then

                    Try

                        Dim DATAInfo As New DataSet

                        DATAInfo.ReadXml(Ecuinfoxml)

                        If DATAInfo.Tables.Contains("protocol") = True Then
                            For Each drrRow As DataRow In DATAInfo.Tables("protocol").Rows
                                Dim lingua As String
                                ' The text column is chosen by language: it_IT when
                                ' extern_Selected_Language is 0, en_US otherwise. For example, a
                                ' row with id 3 adds the line "3 = " followed by that column's
                                ' text.
                                If SharedVars.extern_Selected_Language = 0 Then
                                    lingua = "it_IT"
                                Else
                                    lingua = "en_US"

                                End If
                                ToolTipProtocol &= Convert.ToString(drrRow("id")) + " = " + Convert.ToString(drrRow(lingua)) & Environment.NewLine
                            Next
                        End If
                    Catch ex As Exception
                        ' A file that cannot be read, or a row missing the id or language column,
                        ' only logs the message. The tooltip text built so far is still used.
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If
        End If
        ' The default tooltip is replaced only when at least one protocol row produced text.
        If ToolTipProtocol <> "" Then
            ToolTip1.SetToolTip(ProtocolTypeBox, ToolTipProtocol)
        End If
        ToolTip1.SetToolTip(EcuInfoBox, GetLangItem("ToolTip", "ECUINFO", Nothing))

        ' These handlers are attached in code each time Load runs, not through a Handles clause.
        AddHandler ProtocolTypeBox.MouseEnter, AddressOf ShowTooltipFormat
        AddHandler ProtocolTypeBox.MouseLeave, AddressOf HideTooltipFormat
        WriteLog("caricamento - settati parametri grafici", False)

        'inserimento tasti traduzioni'
        EF.UpdateNumber(24, -1)

        ''*****Carica Comment Tables****'
        Dim ModificationCommentTables As Boolean = False
        ' Comment tables are loaded for DeviceKey. A reported change is recorded like the other
        ' load-time corrections.
        Carica_CommentTable(DeviceKey, ModificationCommentTables)

        If ModificationCommentTables = True Then
            AziendaDeviceModified(True)
            FixedInternalNameModified = True
            DataModification &= vbNewLine & "CommunicationLineSettings"
        End If

        DescrizioneCanidsInfoLayout()

        Dim PCtoECU_extID As Integer
        PCtoECU_extID = DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI
        ' Str puts a leading space before positive numbers, which Trim removes. The ID is shown in
        ' decimal and hex; for example, 1792 is shown as "1792 (0x700)".
        CanAdrBox.Text = Trim(Str(PCtoECU_extID)) + " (0x" + Hex(PCtoECU_extID) + ")"

        ' Each of the four base-ID boxes is filled from CanbaseECTIDEFI with the kind that matches
        ' its direction, application or kernel, toward the PC or the ECU.
        CanIDBaseToPC_App.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3)
        CanIDBaseToPC_Kernel.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4)
        CanIDBaseToEcu_App.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1)
        CanIDBaseToEcu_Kernel.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2)
        GestionePannelloFSP(False)
        GestionePannelloCalTables(False)
        GestionePannelliEssence(False)
        GestionePannelloCalTables4D(False)
        InserimentoLimitazioniCampiCountsDIDCalibration()
        ControlloParentLayoutCalTablesLayout()

        WriteLog("caricamento - fine verifiche su parametri comunicazione", False)

        'Carica UnderLying Sections'
        Load_UnderLying_Section()

        ''Versione ECU e altre info'
        ValorizzaDatiELF()

        ControlloMinimiMassimiCalCanali()

        ' preparazione dei settaggi delle caratteristiche delle tabelle
        Dim ECU_i0 As String = ""
        Dim ECU_i1 As String = ""

        Dim ModifSett As Boolean = False
        ' ECU_i0 and ECU_i1, read after this call, are the line types for the application and the
        ' kernel. They drive the two Select Case blocks below. ModifSett marks the device
        ' modified.
        SharedVars.ECTDevicesXMLClassObj.Carica_BitRate(DeviceDataSet, ApplicativoBitrate, KernelBitrate, New List(Of String), ECU_i0, ECU_i1, PcToEcuMsgID, EcuToPcMsgID, ModifSett)
        If ModifSett = True Then
            AziendaDeviceModified(True)
            FixedInternalNameModified = True
            DataModification &= vbNewLine & "CommunicationLineSettings"
        End If

        CanIDs()

        Dim modifSett_memorymap As Boolean = False
        GetMemoryControl().LeggiValoriRecordMemoryMap()

        If modifSett_memorymap = True Then
            AziendaDeviceModified(True)
            FixedInternalNameModified = True
            DataModification &= vbNewLine & "MemoryMap"
        End If

        Me.CANFRAMEFORMATLIST_APP.Items.Clear()
        ' The order matters: index 0 is the standard frame format and index 1 the extended one.
        ' The extended CAN ID flags select index 1 further down.
        Me.CANFRAMEFORMATLIST_APP.Items.Add(GetLangItem("Lists", "CANFRAME01", Nothing))
        Me.CANFRAMEFORMATLIST_APP.Items.Add(GetLangItem("Lists", "CANFRAME02", Nothing))

        Me.CANFRAMEFORMATLIST_KER.Items.Clear()
        Me.CANFRAMEFORMATLIST_KER.Items.Add(GetLangItem("Lists", "CANFRAME01", Nothing))
        Me.CANFRAMEFORMATLIST_KER.Items.Add(GetLangItem("Lists", "CANFRAME02", Nothing))

        Me.LineApp.Items.Clear()
        ' The order matches the Select Case blocks and the SelectedIndex checks below: 0 is CAN, 1
        ' is K-LINE and 2 is ETHERNET.
        Me.LineApp.Items.Add("CAN")
        Me.LineApp.Items.Add("K-LINE")
        Me.LineApp.Items.Add("ETHERNET")

        Me.LineKer.Items.Clear()
        Me.LineKer.Items.Add("CAN")
        Me.LineKer.Items.Add("K-LINE")
        Me.LineKer.Items.Add("ETHERNET")

        ' K-LINE switches to the K base-address labels and hides the extended-ID layout. ETHERNET
        ' hides the bitrate controls and the extended-ID layout. Any other value, including an
        ' empty string, falls back to the CAN setup. The grid headers join the group caption and
        ' the label on two lines.
        Select Case ECU_i0
            Case "CAN"
                Me.LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_EFI_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_APPEFIID", Nothing)
                IDGrid.Columns("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                IDGrid.Columns("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LineApp.SelectedIndex = 0
                LabelBitrateApp.Visible = True
                BitRateApp.Visible = True
                LayoutExtendedID_App.Visible = True
            Case "K-LINE"
                Me.LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_EFI_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_APPEFIID", Nothing)
                IDGrid.Columns("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                IDGrid.Columns("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                LineApp.SelectedIndex = 1
                LabelBitrateApp.Visible = True
                BitRateApp.Visible = True
                LayoutExtendedID_App.Visible = False
            Case "ETHERNET"
                Me.LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_EFI_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_APPEFIID", Nothing)
                IDGrid.Columns("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                IDGrid.Columns("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LineApp.SelectedIndex = 2
                LabelBitrateApp.Visible = False
                BitRateApp.Visible = False
                LayoutExtendedID_App.Visible = False
            Case Else
                Me.LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_EFI_ID").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_APPEFIID", Nothing)
                IDGrid.Columns("APP_PC_ECU").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("APP_ECU_PC").HeaderText = GruppoCanidsApplicativo.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                IDGrid.Columns("KER_PC_ECU").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                IDGrid.Columns("KER_ECU_PC").HeaderText = GruppoCanidsKernel.Text & Environment.NewLine & GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LineApp.SelectedIndex = 0
                LabelBitrateApp.Visible = True
                BitRateApp.Visible = True
                LayoutExtendedID_App.Visible = True
        End Select
        ' The kernel line uses the same mapping but leaves the IDGrid headers alone, because the
        ' application block above already set the kernel columns.
        Select Case ECU_i1
            Case "CAN"
                Me.LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LineKer.SelectedIndex = 0
                LabelBitrateKernel.Visible = True
                BitRateKer.Visible = True
                LayoutExtendedID_Kernel.Visible = True
            Case "K-LINE"
                Me.LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                LineKer.SelectedIndex = 1
                LabelBitrateKernel.Visible = True
                BitRateKer.Visible = True
                LayoutExtendedID_Kernel.Visible = False
            Case "ETHERNET"
                Me.LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LineKer.SelectedIndex = 2
                LabelBitrateKernel.Visible = False
                BitRateKer.Visible = False
                LayoutExtendedID_Kernel.Visible = False
            Case Else
                Me.LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                Me.LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LineKer.SelectedIndex = 0
                LabelBitrateKernel.Visible = True
                BitRateKer.Visible = True
                LayoutExtendedID_Kernel.Visible = True
        End Select
        'FINE inserimento tasti traduzioni'
        GestioneLimitazioneBaseIDProtocolli()

        If Me.LineApp.SelectedIndex = 0 Then
            Dim BitrateList As New List(Of String)
            ' CAN bitrates come from the remote agent when one is connected. Otherwise the fixed
            ' list 125, 250, 500 and 1000 is used.
            If SharedVars.MyRemotable32AgentInterfaceObj IsNot Nothing Then
                BitrateList = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList
            Else
                BitrateList.Add("125")
                BitrateList.Add("250")
                BitrateList.Add("500")
                BitrateList.Add("1000")
            End If
            Me.BitRateApp.Items.Clear()
            Me.BitRateApp.Items.AddRange(BitrateList.ToArray)
            ' The extended CAN ID flag in the device settings selects frame format index 1 and the
            ' tooltips for extended IDs; otherwise index 0 and the tooltips for standard IDs are
            ' used.
            If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_APP.SelectedIndex = 1
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANEXTENDEDID", Nothing))
            Else
                CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANID", Nothing))
            End If
        ElseIf Me.LineApp.SelectedIndex = 1 Then
            ' K-Line offers the four baud rates from K_BITRATE and always uses frame format index
            ' 0. Both ID boxes get the same K-Line tooltip.
            Me.BitRateApp.Items.Clear()
            Me.BitRateApp.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K9600)))
            Me.BitRateApp.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K19200)))
            Me.BitRateApp.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K38400)))
            Me.BitRateApp.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K57600)))
            CANFRAMEFORMATLIST_APP.SelectedIndex = 0
            ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "KLINEID", Nothing))
            ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "KLINEID", Nothing))
        Else
            ' For Ethernet no bitrate list is filled here, because the bitrate controls were
            ' hidden above.
            CANFRAMEFORMATLIST_APP.SelectedIndex = 0
        End If

        If LineKer.SelectedIndex = 0 Then
            Me.BitRateKer.Items.Clear()
            Dim BitrateList As New List(Of String)
            If SharedVars.MyRemotable32AgentInterfaceObj IsNot Nothing Then
                BitrateList = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList
            Else
                BitrateList.Add("125")
                BitrateList.Add("250")
                BitrateList.Add("500")
                BitrateList.Add("1000")
            End If
            Me.BitRateKer.Items.AddRange(BitrateList.ToArray)
            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then
                CANFRAMEFORMATLIST_KER.SelectedIndex = 1
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANEXTENDEDID", Nothing))
            Else
                CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANID", Nothing))
            End If
        ElseIf LineKer.SelectedIndex = 1 Then
            Me.BitRateKer.Items.Clear()
            Me.BitRateKer.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K9600)))
            Me.BitRateKer.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K19200)))
            Me.BitRateKer.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K38400)))
            Me.BitRateKer.Items.Add(Trim(Str(SharedConstants.K_BITRATE.K57600)))
            CANFRAMEFORMATLIST_KER.SelectedIndex = 0
            ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "KLINEID", Nothing))
            ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "KLINEID", Nothing))
        Else
            CANFRAMEFORMATLIST_KER.SelectedIndex = 0
        End If


        ' The item whose trimmed text equals the stored bitrate is selected; for example, an
        ' application bitrate of 500 selects "500".
        For time As Integer = 0 To Me.BitRateApp.Items.Count - 1
            If CStr(ApplicativoBitrate) = BitRateApp.Items(time).ToString.Trim Then
                Me.BitRateApp.SelectedIndex = time
                Exit For
            End If
        Next

        ' When no item matches, the last item is chosen, which is "1000" with the default CAN
        ' list. With an empty list, Count - 1 is -1 and the combo stays unselected.
        If Me.BitRateApp.SelectedIndex = -1 Then
            Me.BitRateApp.SelectedIndex = Me.BitRateApp.Items.Count - 1
        End If

        For time As Integer = 0 To Me.BitRateKer.Items.Count - 1
            If CStr(KernelBitrate) = BitRateKer.Items(time).ToString.Trim Then
                Me.BitRateKer.SelectedIndex = time
                Exit For

            End If
        Next
        ' The kernel bitrate uses the same fallback: the last item when nothing matches, and no
        ' selection when the list is empty.
        If Me.BitRateKer.SelectedIndex = -1 Then
            Me.BitRateKer.SelectedIndex = Me.BitRateKer.Items.Count - 1
        End If

        WriteLog("caricamento - fine verifiche su parametri 2", False)

        EF.UpdateNumber(27, -1)

        CheckStart = False
        ' Events are disabled again before the heavy loading steps, so that nothing the code above
        ' did has turned them back on.
        SetEventsEnabled(False)

        If DeviceSettingsList(DeviceKey).ElfOriented = True Then
            If ElfClassObject IsNot Nothing Then
                ' Any previous ElfClass instance is disposed before a new one replaces it, so only
                ' one stays alive for the device.
                ElfClassObject.Dispose()
                ElfClassObject = Nothing
            End If
            ElfClassObject = New ElfClass()
        End If
        WriteLog("caricamento - fine caricamento elf", False)
        ' The order of these two calls matters, because the second one receives the progress
        ' window and continues the loading.
        Main_Carica_dati_init1_controlli()

        WriteLog("caricamento - fine Main_Carica_dati_init1_controlli", False)

        Main_carica_dati_init2(EF)

        WriteLog("caricamento - fine Main_Carica_dati_init2", False)

        ' The two checkboxes always hold opposite values, taken from MC_LSBMSB in row 0 of the
        ' Microchip table, which must exist.
        LSBMSB.Checked = DeviceDataSet.Tables("Microchip").Rows(0).Item("MC_LSBMSB")
        MSBLSB.Checked = Not LSBMSB.Checked

        ControlloDatiTabPageELF = False

        If DeviceSettingsList(DeviceKey).ElfOriented = True Then
            ' ControlloDatiTabPageELF becomes True only when the device is ELF-oriented and the ELF file named
            ' in row 0 of ELFData exists on disk. It alone decides whether validation can be
            ' offered below.
            If File.Exists(GetElfFullPath(StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))) = True Then
                ControlloDatiTabPageELF = True
            End If
        End If

        ' The channel grid is filled first, then the channel loading steps run in sequence,
        ' several of them advancing the progress window.
        GetChannelsControl().RiempiDataGridCanali()
        Carica_Canali_1(EF)
        Carica_Canali_2(EF)
        Carica_Canali_Dati()
        CaricamentoDatiCanali_3(EF)
        CaricamentoDatiCanali_3_interfaccia(EF)
        WriteLog("caricamento - fine CaricamentoDatiCanali_3_interfaccia", False)
        '''''''''''''''''''''''''Verifica struttura Memory Download ''''''''''''''''''''''''''''''''''''''
        VerificaStrutturaMemoryDownload()

        WriteLog("caricamento - fine VerificaStrutturaMemoryDownload", False)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        verifica_Memory_DownloadMap()
        ' Address checks on the memory map run after the download-map checks above.
        GetMemoryControl().VerificheInizialiAIndirizzi()
        WriteLog("caricamento - fine VerificaMemoryMap", False)
        VerificaTabModifFunz()
        VerificaTabDiagReset()
        WriteLog("caricamento - fine VerificaStrutturaTabDiagReset", False)
        'Verifica presenza di almeno un comando nella tabella load
        VerificaLoadTable(DeviceSettingsList(DeviceKey).ElfOriented)

        'Controllo Minimi e Massimi
        ControlloMinimiMassimi()
        WriteLog("caricamento - fine VerificaMinimiEMassimi", False)

        Carica_Dati_init3_Interfaccia(EF)

        WriteLog("caricamento - fine Main_Carica_dati_init3_interfaccia", False)

        ' The calibration structures, groups, message info and link table load in this order,
        ' after the interface setup step.
        CaricamentoCalibration4Dimension()

        CaricamentoCalibration2Dimension()

        ' CALIBRATION GROUP
        CaricamentoCalibrationGroup()

        'Gestione dei vari messaggi
        CaricamentoddtMessagesInfo()

        'Caricamento table link
        CaricamentoLinkTable()

        WriteLog("caricamento - fine CaricamentoDatiInfo", False)
        '********************'
        WriteLog("caricamento - dati caricati", False)
        '********************'

        GestioneTabControls()

        '************
        GestioneVisualizzazioneColonnaNumBytesXML()

        ' This handler is attached only after all loading, so setting the translation checkbox
        ' during load does not run it.
        AddHandler TranslationDisabled.CheckedChanged, AddressOf TranslationDisabled_CheckedChanged

        GestioneCheckUsaChecksum()

        EF.UpdateNumber(100, -1)
        ' From here on, control changes count as user edits.
        CheckStart = True
        SetEventsEnabled(True)

        Cursor.Current = Cursors.Default

        ' The progress window is closed and disposed before any validation message box, so it
        ' never covers those dialogs.
        EF.Close()
        EF.Dispose()

        WriteLog("caricamento - valuto validazione", False)

        If DeviceSettingsList(DeviceKey).ElfOriented = True Then
            If EnableAutomaticValidation = True Then
                If ValidationMessageEnabled = True Then
                    ' The ELF path is shown only when automatic validation is still enabled and
                    ' ValidationMessageEnabled is set.
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 64, New String() {GetElfFullPath(StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))})
                End If
            End If

            If ControlloDatiTabPageELF = True Then
                'inserimento tasti traduzioni'
                Dim risp As MsgBoxResult
                ' When the device does not require automatic validation, the user is asked through
                ' a Yes/No message. When it does, validation runs without asking.
                If Not CBool(DeviceDataSet.Tables("ELFData").Rows(0).Item("AutomaticValidation")) Then
                    risp = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 20, {""})
                Else
                    risp = MsgBoxResult.Yes
                End If
                If risp = MsgBoxResult.Yes Then
                    WriteLog("caricamento - validazione inizio", False)
                    Dim str As String
                    'Funzione Validazione'
                    str = Validating_newversion(ElfDate)
                    Dim ChangesPending As Boolean = DeviceDataSet.HasChanges Or HasPendingModifications()
                    'aggiunto il 15/01/2011
                    'aggiunta esclusivamente per eseguire la validazione dei dati aggiunti o modificati
                    'riguardanti i checksum, visto che comunque non e' prevista alcuna modifica lato ecu
                    Dim ValidazioneNecessaria As Boolean = True
                    ' This records whether changes were pending before ValidationOk, so the
                    ' message below appears only when validation alone introduced them.
                    Dim DeviceHasChanged As Boolean = DeviceDataSet.HasChanges Or HasPendingModifications()
                    If ValidazioneNecessaria = True Then
                        WriteLog("caricamento - validazione 0", False)
                        ValidationOk(str, False, False, "", False, True)
                        WriteLog("caricamento - validazione 1", False)
                    End If
                    ' For example, a device that loaded with no corrections but whose checksum
                    ' data validation then changed goes from no pending changes to pending
                    ' changes. Message 43 is then shown, and the device is marked as fixed.
                    If Not DeviceHasChanged And (DeviceDataSet.HasChanges Or HasPendingModifications()) Then
                        Dim ss(-1) As String
                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 43, ss)
                        FixedInternalNameModified = True
                    End If
                    If DeviceDataSet.HasChanges Or HasPendingModifications() Then
                        'abilita o meno la possibilita' di salvare il device
                        MakeSaveButtonsAvailable(False)
                    End If
                    WriteLog("caricamento - validazione fine", False)
                Else
                    ' When validation is declined, automatic validation is switched off, map items
                    ' are hidden, the FSP grid is cleared and the dimension checks rerun. The
                    ' branch for a missing ELF file repeats these same steps.
                    EnableAutomaticValidation = False
                    HideMapItem()
                    ClearFSPGrid()
                    Check_enable_dimension(DeviceSettingsList(DeviceKey).ElfOriented)
                    RefreshMapItems()
                    If DeviceDataSet.HasChanges Or HasPendingModifications() Then

                        'abilita o meno la possibilita' di salvare il device
                        MakeSaveButtonsAvailable(False)
                    End If
                End If

            Else
                ' Reached when the device is ELF-oriented but the ELF file named in ELFData does not exist.
                ' Validation cannot run, and message 32 is shown only if the device requires
                ' automatic validation.
                EnableAutomaticValidation = False
                If CBool(DeviceDataSet.Tables("ELFData").Rows(0).Item("AutomaticValidation")) Then
                    'inserimento tasti traduzioni'
                    Dim ss(0) As String
                    ss(0) = ""
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 32, ss)
                End If
                'FINE inserimento tasti traduzioni'
                HideMapItem()
                ClearFSPGrid()
                Check_enable_dimension(DeviceSettingsList(DeviceKey).ElfOriented)
                RefreshMapItems()
                If DeviceDataSet.HasChanges Or HasPendingModifications() Then

                    'abilita o meno la possibilita' di salvare il device
                    MakeSaveButtonsAvailable(False)
                End If
                ' Only the branch for a missing ELF file calls this.
                GestioneFinestreConfigurazioneValidazione()
            End If

            ' The first checkbox shows the requirement stored in ELFData. The second shows whether
            ' validation was actually enabled. Its CheckedChanged handler is attached only
            ' afterwards, so setting Checked here does not run it.
            AutomaticValidationIsRequiredByUser.Checked = DeviceDataSet.Tables("ELFData").Rows(0).Item("AutomaticValidation")
            AutomaticValidationIsEnabled.Checked = EnableAutomaticValidation
        Else
            ' When the device is not ELF-oriented no validation runs, and save depends only on load-time corrections.
            If DeviceDataSet.HasChanges Or HasPendingModifications() Then

                'abilita o meno la possibilita' di salvare il device
                MakeSaveButtonsAvailable(False)
            End If
        End If
        'aggiunto il 07-04-2011

        Carica_Dati_finali()

        Gestioni_ContenitoriEnum_BitWise()

        'Assegnazione dei Texts
        CaricamentoInfo_Old()

        'fine inserimento tasti traduzioni'
        SetAccessibilita_DGM_Object_Tables()

        ' The checksum check runs a second time, after validation and the final loading steps.
        GestioneCheckUsaChecksum()

        GestioneVerificaScalingsCorrelatiLimitsValues()

        HTMLToolStripMenuItem.Visible = True
        ' These handlers are attached last, so none of the programmatic changes made during load
        ' reach them.
        AddHandler AutomaticValidationIsEnabled.CheckedChanged, AddressOf AutomaticValidationIsEnabled_CheckedChanged
        SetCanIdEventHandlers(True)
        ' ApplicationReady is set only after all loading, validation and handler wiring have
        ' finished.
        StartupModule.ApplicationReady = True
        WriteLog("caricamento - fine form load", False)
    End Sub

End Class
End Namespace
