' Editor-form handlers that keep the device DataSet, the device settings and the on-screen
' controls in step when the user changes the communication line, the kernel mode or the CAN frame
' format, or edits special tables. Each handler first writes its change into DeviceDataSet tables
' such as CommunicationLineSettings, CAN_Id or PrgProgrammerHeader. It then calls
' CaricaDeviceSettings to reload the settings, and finally refreshes validation, formatting and
' the save buttons. Most steps exit early until StartupModule.ApplicationReady is set, so control
' events raised while the form is still loading do not rewrite the data.
Imports Arction.WinForms.Charting
Imports Arction.WinForms.Charting.Axes
Imports Arction.WinForms.Charting.Views
Imports Arction.WinForms.Charting.Markers
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports RemoteDeviceManagementInterface.clsDevice_Management_Interface
Imports RemoteDeviceManagementStartStop
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports IxdeLio

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' After the modal special-functions dialog closes, the editor reloads the ELF when the device
    ''' uses one and then refreshes every view, because the dialog may have changed the underlying
    ''' tables.
    ''' </summary>
    Private Sub SpeTabManToolStripMenuItem_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles SpeTabManToolStripMenuItem.Click

        FrmSpecialFunctions.ShowDialog(Me)

        ' Passing False to MakeSaveButtonsAvailable is the same call each edit path here makes
        ' after it changes data.
        MakeSaveButtonsAvailable(False)

        If DeviceSettingsList(DeviceKey).ElfOriented Then

            Dim NewFileName As String
            Dim FileDate As Date

            ' GetELFName receives FileDate as an argument and returns the ELF file name, which is
            ' then used for the reload.
            NewFileName = GetELFName(FileDate)
            ' The previous ElfClass instance is disposed before a new one replaces it, so only one
            ' ELF object is held at a time.
            If ElfClassObject IsNot Nothing Then
                ElfClassObject.Dispose()
                ElfClassObject = Nothing
            End If
            ElfClassObject = New ElfClass
            ' These flags set how ReloadElf runs: the checksum check is off, ECU comparison is off
            ' with an empty selection, inside files are selected and only the checksum message is
            ' requested.
            Dim CheckSumEnabled As Boolean = False
            Dim ElfEcuComp As Boolean = False
            Dim SelectedEcuComp As String = ""
            Dim SelectedInsideFiles As Boolean = True
            Dim MyOnlyCheckSumMessage As Boolean = True

            FormHelpers.ReloadElf(NewFileName, CheckSumEnabled, ElfEcuComp, SelectedEcuComp, SelectedInsideFiles, MyOnlyCheckSumMessage)
        End If

        FormHelpers.RefreshKernelForm()
        FormHelpers.ShowElfData()
        FormHelpers.RefreshCanIds()
        FormHelpers.RefreshDescriptors()
        FormHelpers.RefreshChannels()


        ' Each calibration panel is bound to its own DeviceDataSet table by name, so a table that
        ' was rebuilt is shown again.
        FormHelpers.BindArrayPanel(GetCalibrationCurvesControl(), DeviceDataSet.Tables("CalibrationCurves"))
        FormHelpers.BindArrayPanel(GetCalibrationMapsControl(), DeviceDataSet.Tables("CalibrationMaps"))
        FormHelpers.BindArrayPanel(GetCalibrationCuboidsControl(), DeviceDataSet.Tables("CalibrationCuboids"))
        FormHelpers.BindArrayPanel(GetCalibrationSharedAxesControl(), DeviceDataSet.Tables("CalibrationSharedAxes"))
        FormHelpers.RefreshPages()
    End Sub

    ''' <summary>
    ''' Switching the kernel combo adds or removes the PrgProgrammerHeader table. Index 0 removes
    ''' it, and index 1 creates it.
    ''' </summary>
    Private Sub KernelCombo_SelectedIndexChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles KernelCombo.SelectedIndexChanged
        Dim NewTableShow As DataTable
        If StartupModule.ApplicationReady Then
            ' Index 0 with a new-kernel device means dropping the header, after the user confirms.
            If ((KernelCombo.SelectedIndex = 0) And (DeviceSettingsList(DeviceKey).NewKernel)) Then
                If (DeviceDataSet.Tables.Contains("PrgProgrammerHeader")) Then
                    If (Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 7, Nothing) = MsgBoxResult.Yes) Then
                        DeviceDataSet.Tables.Remove("PrgProgrammerHeader")
                        Dim MyEnabler As Boolean
                        CaricaDeviceSettings(MyEnabler)
                        RefreshKernelForm()
                        SetChangedflag(True)
                        MakeSaveButtonsAvailable(False)
                    Else
                        ' When the user declines, the combo returns to 1. That change fires this
                        ' handler again, but with index 1 and NewKernel still True neither branch
                        ' matches, so the handler does not loop.
                        KernelCombo.SelectedIndex = 1
                    End If
                End If
            ElseIf ((KernelCombo.SelectedIndex = 1) And Not (DeviceSettingsList(DeviceKey).NewKernel)) Then
                If Not (DeviceDataSet.Tables.Contains("PrgProgrammerHeader")) Then
                    Dim myresultrefresh As MsgBoxResult
                    myresultrefresh = MsgBoxResult.Yes
                    ' The confirmation appears only when the combo is enabled. A disabled combo
                    ' changed by code creates the table without asking.
                    If Me.KernelCombo.Enabled = True Then
                        myresultrefresh = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 6, Nothing)
                    End If
                    If (myresultrefresh = MsgBoxResult.Yes) Then

                        ' The new header table has one row with these defaults: PhysicalLayer 0,
                        ' FrameDelay 0, KernelID 0 and an empty EcuInfo.
                        NewTableShow = New DataTable("PrgProgrammerHeader")
                        Dim MyColumn As DataColumn
                        MyColumn = New DataColumn("PhysicalLayer", GetType(System.Byte))
                        MyColumn.DefaultValue = 0
                        NewTableShow.Columns.Add(MyColumn)
                        MyColumn = New DataColumn("FrameDelay", GetType(System.UInt16))
                        MyColumn.DefaultValue = 0
                        NewTableShow.Columns.Add(MyColumn)
                        MyColumn = New DataColumn("KernelID", GetType(System.Int32))
                        MyColumn.DefaultValue = 0
                        NewTableShow.Columns.Add(MyColumn)

                        MyColumn = New DataColumn("EcuInfo", GetType(System.String))
                        MyColumn.DefaultValue = ""
                        NewTableShow.Columns.Add(MyColumn)

                        NewTableShow.Rows.Add()

                        ' EcuInfo is copied from the first MemoryMap row with a non-empty EcuInfo.
                        ' If the table or the column is missing, or no row has a value, it stays
                        ' empty.
                        Dim EcuNameString As String = ""
                        If (DeviceDataSet.Tables.Contains("MemoryMap")) Then
                            If (DeviceDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo")) Then
                                For Each MyRow As DataRow In DeviceDataSet.Tables("MemoryMap").Rows
                                    Dim MyStr As String = StringaNonNull(MyRow, "EcuInfo")
                                    If (MyStr <> "") Then
                                        EcuNameString = MyStr
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                        NewTableShow.Rows(0)("EcuInfo") = EcuNameString

                        ' KernelID is derived from the VIRT2 CAN base id minus 80. For example, if
                        ' ValEsa yields 96, the result is 16 and it is stored. A result of 0 or
                        ' less, or 256 or more, leaves the default of 0.
                        Dim MyKernelID As Integer = Convert.ToInt32(CDec(ValEsa(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2))) - 80)

                        If ((MyKernelID > 0) And (MyKernelID < 256)) Then
                            NewTableShow.Rows(0)("KernelID") = MyKernelID
                        End If

                        DeviceDataSet.Tables.Add(NewTableShow)
                        Dim MyEnabler As Boolean
                        CaricaDeviceSettings(MyEnabler)
                        RefreshKernelForm()
                        SetChangedflag(True)
                        MakeSaveButtonsAvailable(False)
                    Else
                        ' Declining returns the combo to 0. On re-entry, the first branch needs
                        ' NewKernel True, so nothing further happens.
                        KernelCombo.SelectedIndex = 0
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both the index and the text events apply the line. The EFI id layout is shown only when
    ''' index 0, the CAN line, is selected.
    ''' </summary>
    Private Sub LineApp_SelectedIndexChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles LineApp.SelectedIndexChanged
        ApplyAppLine()
        AggiornaColoreDebugUtilityLine()
        TableLayout_ID_EFI.Visible = (LineApp.SelectedIndex = 0)
    End Sub

    Private Sub LineApp_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles LineApp.TextChanged
        ApplyAppLine()
        AggiornaColoreDebugUtilityLine()
        TableLayout_ID_EFI.Visible = (LineApp.SelectedIndex = 0)
    End Sub

    Private Sub LineKer_SelectedIndexChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles LineKer.SelectedIndexChanged
        ApplyKernelLine()
        AggiornaColoreDebugUtilityLine()
    End Sub

    Private Sub LineKer_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles LineKer.TextChanged
        ApplyKernelLine()
        AggiornaColoreDebugUtilityLine()
    End Sub

    ''' <summary>
    ''' Maps the application line combo to a line name, adapts the labels and bitrate controls,
    ''' writes the name into CommunicationLineSettings row 0 when it differs, and then revalidates
    ''' the CAN ids. CommunicationLineSettings must have at least one row.
    ''' </summary>
    Public Sub ApplyAppLine()
        If Not StartupModule.ApplicationReady Then Exit Sub
        If LineApp.SelectedIndex < 0 Then Exit Sub
        Dim PysLine As String
        Select Case LineApp.SelectedIndex
            Case 0
                PysLine = "CAN"
            Case 1
                PysLine = "K-LINE"
            Case 2
                PysLine = "ETHERNET"
            ' Any index other than 0, 1 or 2 falls back to CAN.
            Case Else
                PysLine = "CAN"

        End Select
        Select Case PysLine
            Case "CAN"
                LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateApp.Visible = True
                BitRateApp.Visible = True
                LayoutExtendedID_App.Visible = True

                ' CAN keeps the current frame format and picks the first entry only when nothing
                ' is selected yet.
                If (CANFRAMEFORMATLIST_APP.SelectedIndex < 0) Then
                    CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                End If

            Case "K-LINE"
                ' On K-LINE the bitrate entry at index 4 is not kept and is moved down to index 3.
                If (BitRateApp.SelectedIndex = 4) Then
                    BitRateApp.SelectedIndex = 3
                End If
                LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateApp.Visible = True
                BitRateApp.Visible = True


                ' The lines that are not CAN force frame-format index 0 and hide the extended-id
                ' layout, so the extended option cannot stay active.
                CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                LayoutExtendedID_App.Visible = False

            Case "ETHERNET"
                LabelIndcanbaseLabel_ECU_PC.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateApp.Visible = False
                BitRateApp.Visible = False

                CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                LayoutExtendedID_App.Visible = False
        End Select

        ' The stored line and its applied bitrate are rewritten, and the settings reloaded, only
        ' when the name actually changes. Re-selecting the same line therefore does not mark the
        ' data as changed.
        If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
            If (CStr(DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line")) <> PysLine) Then
                DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line") = PysLine
                DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = SharedVars.ECTDevicesXMLClassObj.Applied_BitRate_Application_Calculation(DeviceDataSet)
                Dim MyEn As Boolean
                CaricaDeviceSettings(MyEn)
                MakeSaveButtonsAvailable(False)
            End If
        End If
        ' The id validation, formatting and bitrate list refresh run even when the stored line did
        ' not change.
        ValidateCanIDApp(True)
        TextChanged_App(True)
        Formattazione()
        RefreshBitRateLists()

    End Sub
    ''' <summary>
    ''' This is the kernel counterpart of ApplyAppLine. It uses the _K labels, the kernel bitrate
    ''' and frame-format controls, and the Line_Kernel and Applied_BitRate_Kernel columns, and it
    ''' ends by updating the kernel combo.
    ''' </summary>
    Public Sub ApplyKernelLine()
        If Not StartupModule.ApplicationReady Then Exit Sub
        If LineKer.SelectedIndex < 0 Then Exit Sub
        Dim PysLine As String
        Select Case LineKer.SelectedIndex
            Case 0
                PysLine = "CAN"
            Case 1
                PysLine = "K-LINE"
            Case 2
                PysLine = "ETHERNET"
            Case Else
                PysLine = "CAN"
        End Select
        Select Case PysLine
            Case "CAN"
                LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateKernel.Visible = True
                BitRateKer.Visible = True
                LayoutExtendedID_Kernel.Visible = True

                If (CANFRAMEFORMATLIST_KER.SelectedIndex < 0) Then
                    CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                End If

            Case "K-LINE"
                ' On K-LINE the kernel bitrate entry at index 4 is demoted to index 3, as on the
                ' application side.
                If (BitRateKer.SelectedIndex = 4) Then
                    BitRateKer.SelectedIndex = 3
                End If
                LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateKernel.Visible = True
                BitRateKer.Visible = True


                CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                LayoutExtendedID_Kernel.Visible = False

            Case "ETHERNET"
                LabelIndcanbaseLabel_ECU_PC_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC", Nothing)
                LabelIndcanbaseLabel_PC_ECU_K.Text = GetLangItem("frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU", Nothing)
                LabelBitrateKernel.Visible = False
                BitRateKer.Visible = False

                CANFRAMEFORMATLIST_KER.SelectedIndex = 0
                LayoutExtendedID_Kernel.Visible = False
        End Select

        ' The kernel line is written, and the settings reloaded, only when Line_Kernel differs
        ' from the newly chosen name.
        If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
            If (CStr(DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel")) <> PysLine) Then
                DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel") = PysLine
                DeviceDataSet.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = SharedVars.ECTDevicesXMLClassObj.Applied_BitRate_Kernel_Calculation(DeviceDataSet)
                Dim MyEn As Boolean
                CaricaDeviceSettings(MyEn)
                MakeSaveButtonsAvailable(False)
            End If
        End If
        ValidateCanIDKernel(True)
        ControlloEstremi_Kernel(True)
        Formattazione()
        UpdateKernelCombo()
        RefreshBitRateLists()

    End Sub
    ''' <summary>
    ''' Switches the application CAN ids between the standard and extended frame formats. It does
    ''' nothing unless the selected format differs from the App_Extended_CAN_Id_Flag stored in
    ''' CAN_Id row 0.
    ''' </summary>
    Public Sub ApplyAppFrameFormat()

        If Not StartupModule.ApplicationReady Then Exit Sub
        Dim ExtendedID As Boolean = False
        Dim Base_u16 As Integer
        Dim IdArraytemp_u16() As String
        Dim IdBase_App_u16 As Integer
        Dim ValId_b18 As Integer

        ' With no selection the format stays standard, so the stored flag is compared against
        ' False.
        If CANFRAMEFORMATLIST_APP.SelectedIndex >= 0 Then

            Select Case CANFRAMEFORMATLIST_APP.SelectedIndex
                Case 0
                    ExtendedID = False
                Case 1
                    ExtendedID = True
                Case Else
                    ExtendedID = False
            End Select
        End If

        If Not CBool(DeviceDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag")) = ExtendedID Then

            ' Going extended asks for an 18-bit value through FrmBits. The dialog opens with
            ' 262143 and the current to-ECU base id.
            If (ExtendedID) Then
                IdArraytemp_u16 = {}
                Base_u16 = 262143
                IdBase_App_u16 = ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_App.Text, False)
                Do
                    Dim newFrmBits As New FrmBits(Base_u16, IdBase_App_u16)
                    newFrmBits.ShowDialog(Me)
                    ' Cancel puts the combo back to standard and leaves the stored flag and the
                    ' ids untouched.
                    If newFrmBits.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        Me.CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                        Exit Sub
                    End If
                    Base_u16 = newFrmBits.Get_b18()
                    Try
                        ValId_b18 = Base_u16
                        ' The dialog repeats until its value lies between 0 and 0x3FFFF, the
                        ' largest 18-bit value. Conversion errors are only printed, and the prompt
                        ' is shown again.
                        If (ValId_b18 >= 0 And ValId_b18 <= CInt(ValTollerante_EsaDecSeparatori("0x3FFFF", False))) Then
                            Exit Do
                        End If
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Loop
                DeviceDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag") = ExtendedID
                ' The 18 bits are placed above the 11 standard-id bits. For example, b18 = 0x5
                ' gives 0x2800, and OR-ing it with a base of 0x123 gives 0x2923.
                Dim IdBitConfigurator As Integer = ValId_b18 << 11
                Dim OredValue As Integer
                ' Both the to-ECU and the to-PC base ids receive the same upper bits. The results
                ' are written back to the text boxes and to the VIRT1 and VIRT3 entries.
                OredValue = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_App.Text, False)) Or IdBitConfigurator
                CanIDBaseToEcu_App.Text = "0x" + Hex(OredValue)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1) = CanIDBaseToEcu_App.Text
                OredValue = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text, False)) Or IdBitConfigurator
                CanIDBaseToPC_App.Text = "0x" + Hex(OredValue)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3) = CanIDBaseToPC_App.Text
            Else
                DeviceDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag") = ExtendedID
                Dim NewBase As Integer
                ' Going standard masks each base id with &H7FF, so only the low 11 bits remain.
                ' For example, 0x2923 becomes 0x123.
                NewBase = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToEcu_App.Text, False)) And &H7FF
                CanIDBaseToEcu_App.Text = "0x" + Hex(NewBase)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1) = CanIDBaseToEcu_App.Text
                NewBase = CInt(ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text, False)) And &H7FF
                CanIDBaseToPC_App.Text = "0x" + Hex(NewBase)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3) = CanIDBaseToPC_App.Text
            End If
            Dim CanboolValueChanged As Boolean

            ' The settings are reloaded so that CanAdrBox can show the recomputed application base
            ' id in decimal and hex, for example "291 (0x123)".
            CaricaDeviceSettings(CanboolValueChanged)
            CanAdrBox.Text = Trim(Str(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI)) + " (0x" + Hex(DeviceSettingsList(DeviceKey).AskBaseCANId_Application_IDEFI) + ")"
            ValidateCanIDApp(True)
            TextChanged_App(True)
            Formattazione()
            ValidateCanIDApp(True)
            TextChanged_App(True)
            Formattazione()
            SetChangedflag(True)
            ' The changed data is recorded: the changed flag is set, the internal name is marked
            ' as modified, and "CAN_Id" is appended to DataModification on a new line.
            FixedInternalNameModified = True
            DataModification += vbNewLine + "CAN_Id"
            MakeSaveButtonsAvailable(False)
        End If
    End Sub
End Class
End Namespace
