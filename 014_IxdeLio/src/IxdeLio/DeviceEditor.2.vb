' Keeps the device editor form in step with its DeviceDataSet: it writes an edited application CAN
' base ID back, turns ELF orientation on or off and rebuilds every editor, validates the kernel ID
' box, switches expert mode, and reloads an editor's record when its binding changes. Both ELF
' paths follow the same fixed order. IsRebuilding is set, StartupModule.ApplicationReady is
' cleared and events are disabled. Then the data is reloaded and each editor section is loaded and
' refreshed, and readiness and events are restored at the end. Expert mode is a single flag,
' ExpertModeActive, which several Apply methods read to enable or hide controls.
Imports System.Data.OleDb
Imports CalneZa
Imports CalneZa.CommonModuleAC


Imports System.Math
Imports IxdeLio.ECTSCLibrary
Imports GallaNor.DialogModuleAC
Imports CalneZa.BriraLix
Imports GallaNor.FileFolderModule
Imports CalneZa.StringModule
Imports CalneZa.VersionModule



Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Optional extra tab pages. ApplyExpertMode checks each one for Nothing and then enables or
    ''' disables only its first child control.
    ''' </summary>
    Public CustomTabPage1 As System.Windows.Forms.TabPage
    Public CustomTabPage2 As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Writes the application PC-bound CAN base ID from the text box into the dataset. It does this
    ''' only when the parsed values differ and the box is still white. If both sides parse to the
    ''' same number, nothing is written and the changed flag stays as it was.
    ''' </summary>
    Public Sub CanIdAppUpdate()

        If ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3)) <> ValTollerante_EsaDecSeparatori(CanIDBaseToPC_App.Text) Then
            ' A non-white background marks an input that validation rejected, so a rejected value
            ' is never stored.
            If CanIDBaseToPC_App.BackColor = Color.White Then
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3) = CanIDBaseToPC_App.Text
                SetDataGridSuArray(GridSuArray, False)
                SetChangedflag(True)

            End If
        End If
        ' The colours are reset and the text is reloaded from the dataset whether or not a write
        ' happened. The box then shows the stored value in its stored formatting, and
        ' ValidateCanIDApp re-marks it if needed.
        CanIDBaseToPC_App.BackColor = Color.White
        CanIDBaseToPC_App.ForeColor = Color.Black

        CanIDBaseToPC_App.Text = CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT3)

        ValidateCanIDApp(True)


        TextChanged_App(True)
        Formattazione()
    End Sub

    ''' <summary>
    ''' Toggles the device between ELF-oriented and non-ELF operation, then rebuilds the whole
    ''' editor from the reloaded device data.
    ''' </summary>
    Private Sub ButtonElfOriented_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles ButtonElfOriented.Click
        Dim s As Integer
        Dim ac As BarForm
        Dim ad As Boolean

        If DeviceSettingsList(DeviceKey).ElfOriented Then
            s = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseIndex(extern_shared_IndiceDevice)

            ' A device whose base index has more than one child is not converted back. Message 55
            ' is shown and nothing else changes.
            If SharedVars.ECTDevicesXMLClassObj.GetDevice_ChildrenCount(s) > 1 Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 55, Nothing)

            Else
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 54, Nothing) = MsgBoxResult.Yes Then
                    ac = New BarForm("")
                    ' On failure, the Catch restores readiness and events before rethrowing, so
                    ' the form is not left frozen. The Finally always closes the progress form.
                    Try
                    ac.Show()
                    ac.Refresh()
                    IsRebuilding = True

                    ' Copies the device file over the path returned by
                    ' GetDevice_BaseFormFullPath_FromIndex, overwriting it, and then deletes the
                    ' original. The copy must succeed before the delete runs, or the device file
                    ' would be lost.
                    System.IO.File.Copy(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseFormFullPath_FromIndex(extern_shared_IndiceDevice), True)
                    System.IO.File.Delete(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))

                    ' Clears the ELF name and date in row 0 of ELFData. This assumes that row
                    ' exists, otherwise an exception goes to the Catch.
                    DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFName") = ""
                    DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFDate") = ""

                    ResetElfData(True)
                    SharedVars.ECTDevicesXMLClassObj.SetDtbElfEstName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, "")
                    SetDataGridSuArray(GridSuArray, ad)
                    SetChangedflag(True)
                    StartupModule.ApplicationReady = False

                    ' Events stay off during the reload, so change handlers such as the binding
                    ' handlers below do not fire on half-loaded data.
                    SetEventsEnabled(False)

                    ' The ELF object is disposed and recreated only if the device is still
                    ' ELF-oriented after the steps above.
                    If DeviceSettingsList(DeviceKey).ElfOriented Then
                        If ElfClassObject IsNot Nothing Then
                            ElfClassObject.Dispose()
                            ElfClassObject = Nothing
                        End If

                        ElfClassObject = New ElfClass()

                    End If

                    ' The load order matters. ReloadDeviceData must come first, and the byte-order
                    ' radio buttons are set from MC_LSBMSB before the area, variable, calibration,
                    ' table and identifier sections load. Validation, range checks and tab refresh
                    ' run last, on fully loaded data.
                    ReloadDeviceData()
                    LoadMainLayout(ac)
                    LSBMSB.Checked = DeviceDataSet.Tables("Microchip").Rows(0).Item("MC_LSBMSB")
                    MSBLSB.Checked = Not LSBMSB.Checked
                    LoadMemoryAreas(ac)
                    LoadVariables(ac)
                    LoadCalibrations(ac)
                    RefreshCalibrationList()
                    LoadTables(ac)
                    LoadIdentifiers(ac)
                    CanIDs()
                    RefreshChecksums()
                    RefreshKernelForm()
                    UpdateTranslationGroup()
                    SetElfMode(DeviceSettingsList(DeviceKey).ElfOriented)
                    LoadCanSettings(ac)
                    ApplyAppLine()
                    ApplyKernelLine()
                    AddressRangeCheck()
                    RefreshValidation()
                    RefreshTabs()
                    StartupModule.ApplicationReady = True

                    SetEventsEnabled(True)
                    SetTitle(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice)
                    DeviceExplorer.RefreshDeviceList()
                    Catch
                        IsRebuilding = False
                        StartupModule.ApplicationReady = True
                        SetEventsEnabled(True)
                        Throw
                    Finally
                        ac.Dispose()
                    End Try
                End If

            End If
        Else
            ' Disassembly path for a device that is not yet ELF-oriented. It runs the same rebuild
            ' sequence without a Try block, so an exception here leaves ApplicationReady False and
            ' events disabled.
            Dim ag As BarForm

            Try
                DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringName") = "" 'Se si preme il bottone Disassemble forzo lo IDStringname disallineato per evitare false coincidenze
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

            ' DisassembleElf and PrepareDisassemble run before the progress form appears and
            ' before events are disabled.
            DisassembleElf(True)
            PrepareDisassemble(True)
            ag = New BarForm("")
            ag.Show()
            ag.Refresh()
            IsRebuilding = True

            StartupModule.ApplicationReady = False

            SetEventsEnabled(False)

            If DeviceSettingsList(DeviceKey).ElfOriented Then
                If ElfClassObject IsNot Nothing Then
                    ElfClassObject.Dispose()
                    ElfClassObject = Nothing
                End If

                ElfClassObject = New ElfClass()

            End If

            ReloadDeviceData()
            LoadMainLayout(ag)
            LSBMSB.Checked = DeviceDataSet.Tables("Microchip").Rows(0).Item("MC_LSBMSB")
            MSBLSB.Checked = Not LSBMSB.Checked
            LoadMemoryAreas(ag)
            LoadVariables(ag)
            LoadCalibrations(ag)
            RefreshCalibrationList()
            LoadTables(ag)
            LoadIdentifiers(ag)
            CanIDs()
            RefreshChecksums()
            RefreshKernelForm()
            UpdateTranslationGroup()

            SetElfMode(DeviceSettingsList(DeviceKey).ElfOriented)
            LoadCanSettings(ag)
            ApplyAppLine()
            ApplyKernelLine()
            AddressRangeCheck()
            RefreshValidation()
            RefreshTabs()
            StartupModule.ApplicationReady = True

            SetEventsEnabled(True)
            SetTitle(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice)
            ag.Dispose()

        End If
    End Sub


    ''' <summary>
    ''' Uses conversion as the check. The text must convert to a Byte, and ProtocolType must convert
    ''' to UInt32. Any exception turns the box red, and success turns it white.
    ''' </summary>
    Public Sub ValidateKernelId()

        Try

            Dim kernelId As Byte
            Dim parameterValue As UInt32

            ' Assigning to a Byte throws when the parsed value lies outside 0–255. For example,
            ' 300 fails and the box turns red.
            kernelId = ValTollerante_EsaDecSeparatori(KernelIdBox.Text)
            parameterValue = ValTollerante_EsaDecSeparatori(CStr(DeviceSettingsList(DeviceKey).ProtocolType))

            KernelIdBox.BackColor = Color.White

        Catch ex As Exception

            SuperDebugPrint(ex.Message)

            KernelIdBox.BackColor = Color.Red

        End Try

    End Sub

    ''' <summary>
    ''' The button text and image describe the state after the click. Going from active to inactive
    ''' shows the "OFF" label, and going from inactive to active shows the "ON" label.
    ''' </summary>
    Private Sub ExpertMode_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles ExpertMode.Click
        If ExpertModeActive Then
            ExpertMode.Text = GetLangItem(Me.Name, "BUTTON_EXPERTMODE_OFF", Nothing) 'DisattivaExpert Mode
            ExpertMode.Image = My.Resources.glasses_disable
            ExpertModeActive = False
        Else
            ExpertMode.Text = GetLangItem(Me.Name, "BUTTON_EXPERTMODE_ON", Nothing) 'AttivaExpert Mode
            ExpertMode.Image = My.Resources.glasses

            ExpertModeActive = True

        End If
        ' These four calls must follow the flag change, because each one reads ExpertModeActive.
        ApplyExpertMode()
        ApplyExpertModeToGrids()
        ApplyExpertModeToTables()
        UpdateTranslationGroup()
    End Sub

    ''' <summary>
    ''' Shows or hides the translation group and sets row 3 of the first-page layout to 70 or 0. A
    ''' height of 0 collapses the empty row instead of leaving a gap.
    ''' </summary>
    Public Sub UpdateTranslationGroup()
        If ExpertModeActive Then
            ContenitorePrimaPagina.RowStyles.Item(3).Height = 70
            TranslationGroup.Visible = True
        Else
            TranslationGroup.Visible = False
            ContenitorePrimaPagina.RowStyles.Item(3).Height = 0
        End If

    End Sub

    ''' <summary>
    ''' Enables expert-only controls from ExpertModeActive. It hides the expert button and the save
    ''' menu item for encrypted devices, whatever the mode.
    ''' </summary>
    Public Sub ApplyExpertMode()

        Dim mi As Boolean = False
        Dim encrypted As Boolean = False



        ' Both values start False and are set through ByRef arguments. Only the encrypted flag is
        ' used here.
        SharedVars.ECTDevicesXMLClassObj.GetDeviceIsEncrypted(extern_shared_IndiceDevice, encrypted, mi)

        ExpertMode.Visible = Not encrypted
        salvaToolStripMenuItem.Visible = Not encrypted

        ModificaDes.Enabled = ExpertModeActive
        BitRateApp.Enabled = ExpertModeActive
        CanIDBaseToEcu_App.Enabled = ExpertModeActive
        CanIDBaseToPC_App.Enabled = ExpertModeActive

        BitRateKer.Enabled = ExpertModeActive
        CanIDBaseToEcu_Kernel.Enabled = ExpertModeActive
        CanIDBaseToPC_Kernel.Enabled = ExpertModeActive
        IDListLayout.Enabled = ExpertModeActive
        onk.Enabled = ExpertModeActive
        KernelIdBox.Enabled = ExpertModeActive
        ProtocolTypeBox.Enabled = ExpertModeActive
        FrameDelayBox.Enabled = ExpertModeActive

        EcuInfoBox.Enabled = ExpertModeActive
        MSBLSB.Enabled = ExpertModeActive
        LSBMSB.Enabled = ExpertModeActive
        ButtonElfOriented.Enabled = ExpertModeActive
        ButtonLoadElf.Enabled = ExpertModeActive

        CambiaVariabileID.Enabled = ExpertModeActive


        'Disabilito l'EASY MODE
        useIncludedAddresses.Enabled = ExpertModeActive
        ExcludedPrefixes.Enabled = ExpertModeActive
        AutomaticValidationIsRequiredByUser.Enabled = ExpertModeActive
        AutomaticValidationIsEnabled.Enabled = ExpertModeActive

        SpeTabManToolStripMenuItem.Visible = ExpertModeActive


        Dim DataBaseVersion As CalneZa.VersionModule.MyVersion
        DataBaseVersion = DeviceDatabaseEvolutionVersion()

        Dim VersioneMinimaAbilitata As CalneZa.VersionModule.MyVersion
        VersioneMinimaAbilitata.Major = 4
        VersioneMinimaAbilitata.Minor = 12
        VersioneMinimaAbilitata.Build = 0
        VersioneMinimaAbilitata.Revision = 0

        If VersioneMaggioreOUguale_Main(DataBaseVersion, VersioneMinimaAbilitata) Then
            LineApp.Enabled = ExpertModeActive
            LineKer.Enabled = ExpertModeActive
        Else
            LineApp.Enabled = False
            LineKer.Enabled = False
        End If

        CANFRAMEFORMATLIST_APP.Enabled = ExpertModeActive
        CANFRAMEFORMATLIST_KER.Enabled = ExpertModeActive

        ' GetTypesControl is called once to check for Nothing and again for each control, so it
        ' must return the same instance each time.
        If GetTypesControl() IsNot Nothing Then
            GetTypesControl().TYPE_ADDRESS.Enabled = ExpertModeActive
            GetTypesControl().TYPE_VARIABLENAME.Enabled = ExpertModeActive
            GetTypesControl().TYPE_MAXSIZE.Enabled = ExpertModeActive
            GetTypesControl().CalibrationSizeCalculator.Enabled = ExpertModeActive
        End If


        If Me.CustomTabPage1 IsNot Nothing Then
            Me.CustomTabPage1.Controls(0).Enabled = ExpertModeActive
        End If

        If Me.CustomTabPage2 IsNot Nothing Then
            Me.CustomTabPage2.Controls(0).Enabled = ExpertModeActive
        End If


    End Sub

    ''' <summary>
    ''' Binding-change handlers reload the editor's current record only when its navigator is
    ''' enabled and Position + 1 ≤ Count. For example, Count 3 with Position 2 passes, while
    ''' Position 3 does not. In VB, "And" evaluates both operands.
    ''' </summary>
    Private Sub ValuesBinding_Changed(ByVal e As Object, ByVal m As System.EventArgs)
        If GetCalibrationValuesControl().Values_Navigator.Enabled And GetCalibrationValuesControl().Values_Navigator.BindingSource.List.Count >= GetCalibrationValuesControl().Values_Navigator.BindingSource.Position + 1 Then GetCalibrationValuesControl().CambiaRecordSecco()
    End Sub

    ''' <summary>
    ''' Same guard as the values handler, applied to the variables binding.
    ''' </summary>
    Private Sub VariablesBinding_Changed(ByVal e As Object, ByVal m As System.EventArgs)
        If VariablesEditor().MyNavigator.Enabled And VariablesBinding().List.Count >= VariablesBinding().Position + 1 Then VariablesEditor().CambiaRecordSecco()

    End Sub

    ''' <summary>
    ''' Same guard as the values handler, applied to the calibrations binding.
    ''' </summary>
    Private Sub CalibrationsBinding_Changed(ByVal e As Object, ByVal m As System.EventArgs)
        If CalibrationsEditor().MyNavigator.Enabled And CalibrationsBinding().List.Count >= CalibrationsBinding().Position + 1 Then CalibrationsEditor().CambiaRecordSecco()

    End Sub

    ''' <summary>
    ''' Same guard as the values handler, applied to the tables binding.
    ''' </summary>
    Private Sub TablesBinding_Changed(ByVal e As Object, ByVal m As System.EventArgs)
        If TablesEditor().MyNavigator.Enabled And TablesBinding().List.Count >= TablesBinding().Position + 1 Then TablesEditor().CambiaRecordSecco()
    End Sub

    ''' <summary>
    ''' Same guard as the values handler, applied to the identifiers binding.
    ''' </summary>
    Private Sub IdentifiersBinding_Changed(ByVal e As Object, ByVal m As System.EventArgs)
        If IdentifiersEditor().MyNavigator.Enabled And IdentifiersBinding().List.Count >= IdentifiersBinding().Position + 1 Then IdentifiersEditor().CambiaRecordSecco()
    End Sub

End Class
End Namespace
