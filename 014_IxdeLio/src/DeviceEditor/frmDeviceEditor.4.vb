' Fills the device editor's ELF panel from row 0 of the DeviceDataSet tables and from
' DeviceSettingsList(DeviceKey), and switches the form between ELF-oriented and non-ELF layouts.
' It also handles edits to automatic validation, byte order, the description and the kernel ID.
' Edit handlers write only while StartupModule.ApplicationReady is true. They then call
' ReOrderTheTables and/or ValidazioneAutomatica, which reloads the ELF into a fresh ElfClassObject
' when EnableAutomaticValidation is set. The validate button and the ID-variable button end by
' calling ValorizzaDatiELF again, so the panel shows the refreshed data.
Imports System.IO

Imports GallaNor.ECTLoggerModule
Imports GallaNor.FolderModule
Imports GallaNor.AnomalyModule
Imports CalneZa.StringModule
Imports CalneZa.TimeModule
Imports CalneZa.BriraLix
Imports DorroLio.ZenbeDor


Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs at least one row in TabCan and ELFData, because row 0 is read directly. The ELFData
    ''' columns ELFDate, ExcludedPrefixes, IncludedAddressRanges and UseIncludedAddressRanges are
    ''' checked with Columns.Contains before use. AutomaticValidation is read without that check.
    ''' </summary>
    Public Sub ValorizzaDatiELF()
        If SharedVars.extern_CheckELFDateEnable Then

            ELFDateBox.Visible = True
            ToolTip1.SetToolTip(ELFDateBox, "")
            ' When the date check is off, the date column collapses to width 0 so the name box
            ' takes the whole row.
            TableLayout_ELFName_ELFDate.ColumnStyles(1).Width = 130
        Else
            ELFDateBox.Visible = False
            ToolTip1.SetToolTip(ELFDateBox, "")
            TableLayout_ELFName_ELFDate.ColumnStyles(1).Width = 0
        End If

        ' The description group is shown only for non-ELF devices; for ELF devices the description
        ' is later taken from the ELF ID string.
        GroupDesc.Visible = Not DeviceSettingsList(DeviceKey).ElfOriented

        ConnettiDBAnnotazioni()

        If Not DeviceSettingsList(DeviceKey).ElfOriented Then

            DescrizioneDiTabCan.Text = DeviceDataSet.Tables("TabCan").Rows(0).Item("Descrizione")

            TitoloModificaDes(DeviceDataSet.Tables("TabCan").Rows(0).Item("Descrizione"))

            'Visualizzazione del Tab
            ElfMainDataLayout.Visible = True
            ElfMainDataLayout2.Visible = True
            ELFValidationGroup.Visible = True


            ' se è stato creato per errore il TAB NON SHARED e dopo viene ricreato un a NON elf, il TabCalibrationsObjects.TabPages.Remove genera un errore
            ' e ' necessario ripulire il TabMNemonico
            Dim _trovato As Boolean = False
            Dim _TabElementoDaRimuovere As TabPage = Nothing

            ' The tab is only located inside the loop and removed after it, because removing from
            ' TabPages while a For Each enumerates it would invalidate the enumerator.
            For Each _tb As TabPage In Me.TabCalibrationsObjects.TabPages
                If _tb.Name = "TabPageCalibrationSharedAxes" Then
                    _trovato = True
                    _TabElementoDaRimuovere = _tb
                    Exit For
                End If
            Next


            If _trovato Then
                Me.TabCalibrationsObjects.TabPages.Remove(_TabElementoDaRimuovere)
            End If

        Else
            'Rimozione del Tab
            DescrizioneDiTabCan.Text = DeviceSettingsList(DeviceKey).SourceIDValue
            TitoloModificaDes(DeviceSettingsList(DeviceKey).SourceIDValue)

            ' The row is overwritten only when the stored value differs. This marks the device
            ' modified and appends "TabCan Descrizione" on a new line of DataModification, so
            ' reloading an unchanged device adds no entry.
            If CStr(DeviceDataSet.Tables("TabCan").Rows(0).Item("Descrizione")) <> DeviceSettingsList(DeviceKey).SourceIDValue Then
                DeviceDataSet.Tables("TabCan").Rows(0).Item("Descrizione") = DeviceSettingsList(DeviceKey).SourceIDValue

                AziendaDeviceModified(True)
                FixedInternalNameModified = True
                DataModification &= vbCrLf & "TabCan Descrizione"
            End If


            ElfMainDataLayout.Visible = False
            ElfMainDataLayout2.Visible = False
            ELFValidationGroup.Visible = False
        End If

        If DeviceSettingsList(DeviceKey).ElfOriented Then

            Dim ELFDateVar As DateTime

            ElfNameBox.Text = StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")

            ' With the date check on, the stored string is parsed by GetDateFromSwedishString. The
            ' box is filled only when the string is non-empty; otherwise it keeps its previous
            ' text.
            If SharedVars.extern_CheckELFDateEnable And DeviceDataSet.Tables("ELFData").Columns.Contains("ELFDate") Then
                Dim _ELFDate As String = DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFDate")
                ELFDateVar = GetDateFromSwedishString(_ELFDate)
                If _ELFDate = "" Then
                Else

                    ELFDateBox.Text = Format(ELFDateVar, "yyyy/MMM/dd hh:mm:ss")

                End If

            Else

                ' If it doesn't... The ELFDate is recovered ...
                If IO.File.Exists(GetElfFullPath(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))) Then

                    ' ... From the 'last modified' property of the file
                    ELFDateVar = FileDateTime(GetElfFullPath(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")))
                End If
                ELFDateBox.Text = ""

                ' and won't be displayed
            End If

            ' If the .elf exists (and if we have been successful in recovering for it's date)...
            Dim _trovato As Boolean = False
            ' ELFExists receives the path, the date found above and the date-check flag, and
            ' _trovato is read afterwards. On failure the name box turns orange in both cases,
            ' while _trovato decides between a red and a white date box.
            If Not ELFExists(GetElfFullPath(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")), ELFDateVar, _trovato, SharedVars.extern_CheckELFDateEnable) Then
                ' ... let's proper set the ELFName and ELFDate TextBoxes...
                ExclusionsGroup.Visible = False
                InclusionsGroup.Visible = False

                ElfNameBox.BackColor = Color.Orange
                If _trovato Then

                    ELFDateBox.BackColor = Color.Red

                    Dim _tempArray() As String = {GetElfFullPath(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))}
                    ToolTip1.SetToolTip(ELFDateBox, "")

                Else

                    ELFDateBox.BackColor = Color.White
                    ToolTip1.SetToolTip(ELFDateBox, "")

                End If

                ' ... the ELFName element state into the tree is set to Disabled (and the panel is disabled too, for not allowing any modfications)
                Me.StatoELF.Enabled = False
            Else
                ExclusionsGroup.Visible = True
                InclusionsGroup.Visible = True

                ElfNameBox.BackColor = Color.White
                ELFDateBox.BackColor = Color.White
                ToolTip1.SetToolTip(ELFDateBox, "")
                ' ... otherwise, the ELFName element state into the tree is set to Enabled

                Me.StatoELF.Enabled = True
            End If

            ' The instant-validate button follows StatoELF, so it appears only when the ELF passed
            ' ELFExists.
            validaIstantaneo.Visible = Me.StatoELF.Enabled

            ElfStringIDNameBox.Text = StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
            Dim _errore As String = ""
            Dim _addr As UInt64 = 0
            ' The stored ID-string address is parsed by GetOfflineAddressFromContent and shown as
            ' "0x" plus FixedSizeAddressHex only on success; on failure the address box is left as
            ' it was.
            If GetOfflineAddressFromContent(DeviceSettingsList(DeviceKey).ElfOriented, StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress"), _errore, _addr, -1) Then
                If _addr >= 0 Then
                    ElfStringIDAddress.Text = "0x" & FixedSizeAddressHex(_addr, 4)
                End If
            End If
            ' The size is wrapped in brackets, so a stored "8" displays as "[8]".
            ElfStringIDSize.Text = "[" & StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize") & "]"
            ElfIdBox.Text = StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue")

            DescrizioneDiTabCan.Text = ElfIdBox.Text
            ' In ELF mode the description box and title end up showing the ELF ID value, even
            ' though TabCan.Descrizione was synchronised with SourceIDValue above.
            TitoloModificaDes(ElfIdBox.Text)

            AutomaticValidationIsRequiredByUser.Checked = DeviceDataSet.Tables("ELFData").Rows(0).Item("AutomaticValidation")
            ' This checkbox mirrors EnableAutomaticValidation, which
            ' ValidazioneDellaElf_Just_Load_it forces to True.
            AutomaticValidationIsEnabled.Checked = EnableAutomaticValidation
            If DeviceDataSet.Tables("ELFData").Columns.Contains("ExcludedPrefixes") Then
                ExcludedPrefixes.Text = DeviceDataSet.Tables("ELFData").Rows(0).Item("ExcludedPrefixes")
            End If

            If DeviceDataSet.Tables("ELFData").Columns.Contains("IncludedAddressRanges") Then
                IncludedAddressRanges.Text = DeviceDataSet.Tables("ELFData").Rows(0).Item("IncludedAddressRanges")
            End If

            If DeviceDataSet.Tables("ELFData").Columns.Contains("UseIncludedAddressRanges") Then
                useIncludedAddresses.Checked = DeviceDataSet.Tables("ELFData").Rows(0).Item("UseIncludedAddressRanges")
            End If

            ASAP2ToolStripMenuItem.Visible = EnableAsap2

            'Rendere visibile tutto il pannello
            ElfMainDataLayout.Visible = True
            ElfMainDataLayout2.Visible = True
            ELFValidationGroup.Visible = True

            ' The button caption names the mode the user would switch to, taken from the language
            ' table under this form's name.
            ButtonElfOriented.Text = GetLangItem(Me.Name, "BUTTON_SWITCH_TO_NOELF", Nothing)

        Else
            'Rimozione della gestione della ELF
            validaIstantaneo.Visible = False

            ASAP2ToolStripMenuItem.Visible = False

            ' Nascondere l' interno del pannello
            ElfMainDataLayout.Visible = False
            ElfMainDataLayout2.Visible = False
            ELFValidationGroup.Visible = False


            ButtonElfOriented.Text = GetLangItem(Me.Name, "BUTTON_SWITCH_TO_ELFORIENTED", Nothing)
        End If
        'if in the devide are disabled a lot of feaures we can'r create nemonic channels
        If DeviceSettingsList(DeviceKey).ElfOriented Then
            GetChannelsControl().ChannelsNavigator_AddNewItem.Visible = FeatureAddNewItem
        End If
        ' Validation and CompleteWithDevice need both ELF mode and FeatureAddNewItem, while
        ' TSSizeChecker is shown only for non-ELF devices.
        GetChannelsControl().ChannelsNavigator_Validazione.Visible = DeviceSettingsList(DeviceKey).ElfOriented And FeatureAddNewItem

        GetChannelsControl().ChannelsNavigator_TSSizeChecker.Visible = Not DeviceSettingsList(DeviceKey).ElfOriented
        GetChannelsControl().ChannelsNavigator_AddNewItem.Visible = Not DeviceSettingsList(DeviceKey).ElfOriented
        GetChannelsControl().ChannelsNavigator_CompleteWithDevice.Visible = DeviceSettingsList(DeviceKey).ElfOriented And FeatureAddNewItem
        ' Items 8, 2 and 1 of ChannelsBar get opposite values of ChangeItem's sixth argument in
        ' the two modes. In non-ELF mode they get False, True, False; in ELF mode True, False,
        ' True. The other arguments are Nothing or NaN.
        If Not DeviceSettingsList(DeviceKey).ElfOriented Then
            GetChannelsControl().ChannelsBar.ChangeItem(8, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            GetChannelsControl().ChannelsBar.ChangeItem(2, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            GetChannelsControl().ChannelsBar.ChangeItem(1, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            GetChannelsControl().ChannelsBar.ChangeItem(8, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            GetChannelsControl().ChannelsBar.ChangeItem(2, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            GetChannelsControl().ChannelsBar.ChangeItem(1, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' After a new ID variable is chosen, the panel is rebuilt so the ID name, address, size and
    ''' value boxes show it.
    ''' </summary>
    Private Sub CambiaVariabileID_Click(sender As Object, e As System.EventArgs) Handles CambiaVariabileID.Click
        SelezionaVariabileID("", False)
        ValorizzaDatiELF()
    End Sub

    Private Sub AutomaticValidationIsRequiredByUser_CheckedChanged(sender As Object, e As System.EventArgs) Handles AutomaticValidationIsRequiredByUser.CheckedChanged
        ' Writes happen only while StartupModule.ApplicationReady is true, so checkbox changes made with events
        ' disabled leave ELFData and the modified flag untouched.
        If StartupModule.ApplicationReady Then
            DeviceDataSet.Tables("ELFData").Rows(0).Item("AutomaticValidation") = AutomaticValidationIsRequiredByUser.Checked
            AziendaDeviceModified(True)

            ' After a Change of status of the ELFData, a validation is done (just doing it, since it is done only if a ChannelsNavigator.Enabled / VirtualChannelsNavigator.Enabled)
            ValidazioneAutomatica()
        End If
    End Sub


    ''' <summary>
    ''' Redisplays the current channel only when the navigator is enabled and Position is inside the
    ''' list. With Count 3, Position 2 passes and Position 3 fails; an empty list fails even at
    ''' Position 0.
    ''' </summary>
    Private Sub FromMainGlobalIndexToChannelsNavigator(sender As Object, e As System.EventArgs)

        If GetChannelsControl().ChannelsNavigator.Enabled And GetChannelsControl().ChannelsNavigator.BindingSource.List.Count >= GetChannelsControl().ChannelsNavigator.BindingSource.Position + 1 Then
            GetChannelsControl().VisualizzaCanale(GetChannelsControl().ChannelsNavigator.BindingSource.Position, False)
        End If
    End Sub

    ''' <summary>
    ''' Same bounds check as above, applied to the virtual-channels navigator.
    ''' </summary>
    Private Sub FromMainGlobalIndexToVirtualChannelsNavigator(sender As Object, e As System.EventArgs)

        If GetVirtualChannelsControl().VirtualChannelsNavigator.Enabled And GetVirtualChannelsControl().VirtualChannelsNavigator.BindingSource.List.Count >= GetVirtualChannelsControl().VirtualChannelsNavigator.BindingSource.Position + 1 Then
            ValorizzaControlliVirtuali(GetVirtualChannelsControl().VirtualChannelsNavigator.BindingSource.Position, False)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the checkbox differs from the stored MC_LSBMSB. Setting LSBMSB back in the No
    ''' branch raises this event again, but the values then match and nothing is asked.
    ''' </summary>
    Private Sub LSBMSB_CheckedChanged(sender As Object, e As System.EventArgs) Handles LSBMSB.CheckedChanged
        Dim QuantiSonoLeEtichettechecON As Boolean
        If StartupModule.ApplicationReady Then
            If CBool(DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")) <> LSBMSB.Checked Then
                ' Message 56 asks for confirmation with the second button as default, so pressing
                ' Enter keeps the stored byte order.
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 56, Nothing) = MsgBoxResult.Yes Then
                    DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB") = LSBMSB.Checked
                    ' The tables are reordered for the new byte order before validation runs, so
                    ' validation sees the reordered data.
                    ReOrderTheTables(CurrentSpecificSourceTabCanIndex, QuantiSonoLeEtichettechecON)
                    ValidazioneAutomatica()
                Else
                    LSBMSB.Checked = DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")
                    ' MSBLSB is kept as the opposite of LSBMSB so the pair stays consistent after
                    ' a refusal.
                    MSBLSB.Checked = Not (LSBMSB.Checked)
                End If
            End If
        End If
    End Sub

    Private Sub ModificaDes_Click(sender As Object, e As System.EventArgs) Handles ModificaDes.Click
        Dim _words() As String = {}
        Dim escape As Boolean
        Dim _NomeND As String = ""
        ' Input box 23 is prefilled with the current description and reopened until the entry
        ' contains no "|". Escape leaves the description unchanged.
        Do
            _NomeND = CalneZa.FormAndControlModule.Gestione_InputBox(Me, Text, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 23, _words, DescrizioneDiTabCan.Text, "", escape, False)
            If escape = True Then
                Exit Sub
            End If
        Loop While _NomeND.Contains("|")
        ' Only the text box and title are updated here; TabCan is not written by this handler.
        DescrizioneDiTabCan.Text = _NomeND
        TitoloModificaDes(_NomeND)
    End Sub

    Private Sub validaIstantaneo_Click(sender As Object, e As System.EventArgs) Handles validaIstantaneo.Click
        '###################################################################################################
        ' The Data from the GUI (graphical user interface) is redrawn 
        ' ... in order to update the .Elf 'Date' if it has changed
        ' This is done bring the tabs to an Unloaded state ...
        ElfClassObject.MyElfoLetto = False
        ' ... and the 'Data' is actually recreated/redrawn at a next Navigation to the tab 
        ElfClassObject.ElfIsLoaded = False

        ' The reload runs before ValorizzaDatiELF, so the rebuilt panel reflects the freshly
        ' loaded ELF.
        ValidazioneDellaElf_Just_Load_it()

        ' After a click of the 'validate' button and ...
        ' (see first part of this sub )
        'you cause a refresh / reset of the Data in the GUI
        ValorizzaDatiELF()
    End Sub

    ''' <summary>After a change of the ELF settings the device is validated again, when automatic validation is on.</summary>
    Private Sub ValidazioneAutomatica()
        If EnableAutomaticValidation Then ValidazioneDellaElf_Just_Load_it()
    End Sub

    Private Sub ValidazioneDellaElf_Just_Load_it()
        ' The flag stays True after this call, so later ValidazioneAutomatica calls also reload
        ' the ELF.
        EnableAutomaticValidation = True 'Forced cause it is manually forced
        Dim _ElfDate As DateTime
        Dim _ElfFileName As String = GetELFName(_ElfDate)

        If Not ElfClassObject Is Nothing Then
            ElfClassObject.Dispose()
            ElfClassObject = Nothing
        End If
        ' The previous ElfClass is disposed first, so only one instance is held in
        ' ElfClassObject.
        ElfClassObject = New IxdeLio.ElfClass
        ' The ELF named by GetELFName is opened into the new ElfClassObject through
        ' OpenElf_DialogConfirmation.
        OpenElf_DialogConfirmation(_ElfFileName, False, False, "", True, True)

    End Sub

    ''' <summary>
    ''' Both the stored KernelID and the text go through the same ValTollerante_EsaDecSeparatori
    ''' conversion. Text that converts to the stored number shows black, anything else blue, until
    ''' it is saved.
    ''' </summary>
    Private Sub KernelIdBox_TextChanged(sender As Object, e As System.EventArgs) Handles KernelIdBox.TextChanged
        If StartupModule.ApplicationReady Then

            If CalneZa.StringModule.ValTollerante_EsaDecSeparatori(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")) = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(KernelIdBox.Text) Then
                KernelIdBox.ForeColor = Color.Black
            Else
                KernelIdBox.ForeColor = Color.Blue
            End If
            MakeSaveButtonsAvailable(False)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the box commits the edit, just as pressing Enter does below.
    ''' </summary>
    Private Sub KernelIdBox_LostFocus(sender As Object, e As System.EventArgs) Handles KernelIdBox.LostFocus
        If StartupModule.ApplicationReady Then
            KernelIdBox_Save()
        End If
    End Sub
    Private Sub KernelIdBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles KernelIdBox.KeyDown
        If StartupModule.ApplicationReady Then
            If e.KeyCode = Keys.Enter Then
                KernelIdBox_Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The stored value is replaced only when the converted numbers differ and the box background
    ''' is not red. Red is set outside this file and blocks the write.
    ''' </summary>
    Public Sub KernelIdBox_Save()
        Dim _tempDoubleOriginal As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID"))
        Dim _tempDoubleText As Double = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(KernelIdBox.Text)
        Dim QuantiSonoLeEtichettechecON As Boolean
        If _tempDoubleOriginal <> _tempDoubleText Then
            If KernelIdBox.BackColor = Color.Red Then

            Else
                DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID") = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(KernelIdBox.Text)

                ReOrderTheTables(CurrentSpecificSourceTabCanIndex, QuantiSonoLeEtichettechecON)
                ValidazioneAutomatica()
            End If
        End If
        ' Whether or not a value was written, the box is reset to white and black and refilled
        ' from DeviceSettingsList(DeviceKey).KernelID rather than from the PrgProgrammerHeader
        ' row.
        KernelIdBox.BackColor = Color.White
        KernelIdBox.ForeColor = Color.Black
        KernelIdBox.Text = DeviceSettingsList(DeviceKey).KernelID
        MakeSaveButtonsAvailable(False)
    End Sub
End Class
End Namespace
