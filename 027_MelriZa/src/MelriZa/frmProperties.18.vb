' Fills and refreshes the properties form's grid for the display controls selected in a window.
' The entry point, ridefinisci_properties_da_controdamodificare, locks FormController, clears the
' shared flag arrays and calls Aggiorna_interfaccia_properties_da_controdamodificare. That method
' chooses property-page containers by control type and fills them; for a multi-selection it resets
' properties that differ on the active control and marks them in the flag arrays. Afterwards the
' active control is cloned as a baseline and the previously chosen tab is reselected by name.
' VerificaIndirizzoMemAddressinFaseDiModifca recomputes a memory control's address and rebuilds
' its title, and the remaining members style the grid and close the form.
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary
Imports DevComponents.DotNetBar.Controls
Imports App.DeviceStatus
Imports AppContext
Imports PropertiesPanel
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Variabili"

    ''' <summary>
    ''' Column index of the value column, used both to read _mainGrid cells and to style that column
    ''' in SetPropGridCommonProperties.
    ''' </summary>
    Private tabValue As Byte

#End Region

    Public Sub VerificaIndirizzoMemAddressinFaseDiModifca(ByVal finestra As Integer)

        ' Works only on a single selection in the active window, and only for memory-address and
        ' memory-dump controls; any other type falls through the Select and leaves the control
        ' unchanged.
        If ItemControllers(CalibrationTools.GetActiveWindowIndex()).CountSelected() > 1 Then Exit Sub
        Select Case FormController.ActiveControl.tipo
            Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, enumDisplayObjectType.TIPO_MEMORY_DUMP

                Dim NomeBase As String
                ' The base name comes from row 3 of the value column and is passed to the address
                ' calculation below.
                NomeBase = _mainGrid.Rows(3).Cells(tabValue).Value

                ' The custom size is saved here and written back after CalcolaIndirizzoASize, so
                ' the size held before the recalculation survives it whatever the calculation
                ' leaves in that property.
                Dim var_dim As Integer = FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(IsGridVisible)
                FormController.ActiveControl.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, FormController.ActiveControl.DbMisBasePuro_get, IsGridVisible, NomeBase, 0)

                FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(IsGridVisible) = var_dim

                ' When the source Type equals 1, the designed size is also set to the saved size
                ' so the two stay equal.
                If FormController.ActiveControl.VarAddressAndSize.VarSource.Type = 1 Then
                    FormController.ActiveControl.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible) = var_dim
                End If

                ' The title is rebuilt only for a valid address. Hex gives uppercase digits with
                ' no leading zeros, and Trim strips the leading space that Str puts before a
                ' positive number. For example, address 6699 with table index 5 yields
                ' "0x1A2B(*5)".
                If FormController.ActiveControl.VarAddressAndSize.AddressIsOk(IsGridVisible) Then
                    Select Case FormController.ActiveControl.VarAddressAndSize.VarSource.Type
                        Case ECTConst.AddressType.datasheet_address_type
                            FormController.ActiveControl.CustomTitle = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue) & "(*" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
                            FormController.ActiveControl.LarghezzaTesto1 = 0
                            FormController.ActiveControl.LarghezzaTesto2 = 0
                            FormController.ActiveControl.LarghezzaTestoV = 0
                        Case ECTConst.AddressType.factory_address_type
                            ' Factory addresses append the trimmed factory name in parentheses,
                            ' e.g. "0x1A2B(name)".
                            FormController.ActiveControl.CustomTitle = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue) & "(" & Trim(FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName) & ")"
                            FormController.ActiveControl.LarghezzaTesto1 = 0
                            FormController.ActiveControl.LarghezzaTesto2 = 0
                            FormController.ActiveControl.LarghezzaTestoV = 0
                        Case ECTConst.AddressType.fixed_address_type
                            ' For a fixed address the title is replaced only when it already
                            ' starts with "0x" in any letter case, so a title typed by the user is
                            ' kept. All three branches reset the three text widths to 0.
                            If UCase(FormController.ActiveControl.CustomTitle).StartsWith("0X") Then FormController.ActiveControl.CustomTitle = "0x" & Hex(FormController.ActiveControl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue)
                            FormController.ActiveControl.LarghezzaTesto1 = 0
                            FormController.ActiveControl.LarghezzaTesto2 = 0
                            FormController.ActiveControl.LarghezzaTestoV = 0
                    End Select
                End If

        End Select

    End Sub


    Public Sub SetPropGridCommonProperties(ByVal Grid As DBDataGridView)
        ' The _defaultMode column is read-only and sized to its cells, while the tabValue column
        ' fills the remaining width; sorting is disabled on both so row order stays fixed.
        Grid.Dock = DockStyle.Fill
        Grid.Columns(_defaultMode).SortMode = DataGridViewColumnSortMode.NotSortable
        Grid.Columns(tabValue).SortMode = DataGridViewColumnSortMode.NotSortable
        Grid.Columns(_defaultMode).ReadOnly = True

        Grid.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(ZoomFactor))
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = False
        Grid.AllowUserToResizeRows = False
        Grid.AllowUserToResizeColumns = True

        Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Grid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        ' Besides setting the size mode, this call resizes the row headers once immediately.
        Grid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)

        ' Header height is twice the zoomed font size plus 3; a size of 9.5 gives CInt(19) + 3 =
        ' 22 pixels.
        Grid.ColumnHeadersHeight = CInt(GetCustomFontSize(ZoomFactor) * 2) + 3

        Grid.Columns(_defaultMode).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Grid.Columns(tabValue).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Grid.ScrollBars = ScrollBars.Both
    End Sub

    Public Sub AzzeraVettoriDubbio()
        ' UBound + 1 equals the array length, so each of the five arrays is reset to its default
        ' value over its whole length, discarding the flags left by the previous selection.
        Array.Clear(ClickableSlots, 0, UBound(ClickableSlots) + 1)
        Array.Clear(RowVisibility, 0, UBound(RowVisibility) + 1)
        Array.Clear(ColumnVisibility, 0, UBound(ColumnVisibility) + 1)
        Array.Clear(OptionFlags, 0, UBound(OptionFlags) + 1)
        Array.Clear(SelectionFlags, 0, UBound(SelectionFlags) + 1)
    End Sub
    Public Sub ridefinisci_properties_da_controdamodificare(ByVal finestra As Integer, Optional ByVal TralasciaGrafica As Boolean = False)

        ' IsLocked stays True while the grid is rebuilt and the baseline is taken, and is cleared
        ' afterwards whether or not there is an active control.
        FormController.IsLocked = True
        If Not (FormController.ActiveControl Is Nothing) Then
            ' The flag arrays must be cleared before the refresh, because the multi-selection
            ' branch only sets flags and never clears them.
            AzzeraVettoriDubbio()
            Aggiorna_interfaccia_properties_da_controdamodificare(finestra, TralasciaGrafica)
            ' The clone is taken after the grid was refilled, so it records the state just loaded;
            ' _hasChanges is then cleared to match that baseline.
            _clonedControl = New CtrlWinClass
            _clonedControl = CType(FormController.ActiveControl.Clone(), CtrlWinClass)

            _hasChanges = False
        End If
        FormController.IsLocked = False

        If SelectedDisplayName <> "" Then
            ' If the current tab is not the remembered one, every page is scanned and the one
            ' whose Name matches is selected; with no match the selection is left as it is, and
            ' with several matches the last one wins.
            If PropertyController.Prop.TabPages(PropertyController.Prop.SelectedIndex).Name <> SelectedDisplayName Then
                Dim idx As Integer = PropertyController.Prop.TabPages.Count - 1
                For i As Integer = 0 To idx
                    Dim page As TabPage = PropertyController.Prop.TabPages(i)
                    If page.Name = SelectedDisplayName Then
                        PropertyController.Prop.SelectedIndex = i
                    End If
                Next
            End If
        End If

    End Sub


    Public Sub Aggiorna_interfaccia_properties_da_controdamodificare(ByVal finestra As Integer, Optional ByVal TralasciaGrafica As Boolean = False)
        Dim IsFirstLayoutPatternAssignment As Boolean
        Dim CANVAS = False
        Dim calibration_modify = False
        Dim gauge_modify = False
        ' Three outcomes: exactly one selected control gets its type-specific pages, more than one
        ' gets the shared pages, and zero selected does nothing.
        If ItemControllers(finestra).CountSelected() = 1 Then
            Select Case FormController.ActiveControl.tipo
                Case enumDisplayObjectType.TIPO_TESTO
                    ' The nine flags choose which property containers are shown for each type;
                    ' TralasciaGrafica turns off the third and seventh only for measure and
                    ' memory-address controls.
                    ConfiguraContenitoriPropertyPage(True, False, True, False, False, False, False, False, False)
                Case enumDisplayObjectType.TIPO_MISURE
                    ConfiguraContenitoriPropertyPage(True, True, Not TralasciaGrafica, False, False, False, Not TralasciaGrafica, True, True)
                Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA
                    ConfiguraContenitoriPropertyPage(True, True, Not TralasciaGrafica, False, False, False, Not TralasciaGrafica, False, True)
                Case enumDisplayObjectType.TIPO_MEMORY_DUMP
                    ConfiguraContenitoriPropertyPage(True, False, True, False, False, False, False, False, False)
                Case enumDisplayObjectType.TIPO_LED_DI_STATO
                    ' A status LED gets the third container only when the window has commands
                    ' (numero_comandi not 0).
                    If ItemControllers(finestra).numero_comandi <> 0 Then
                        ConfiguraContenitoriPropertyPage(True, True, True, True, False, False, False, True, False)
                    Else
                        ConfiguraContenitoriPropertyPage(True, True, False, True, False, False, False, True, False)
                    End If
                Case enumDisplayObjectType.TIPO_CONTROLLO
                    ConfiguraContenitoriPropertyPage(True, True, True, False, False, True, False, True, False)
                Case enumDisplayObjectType.TIPO_GAUGE
                    ConfiguraContenitoriPropertyPage(True, True, False, False, True, False, False, True, False)
                Case enumDisplayObjectType.TIPO_CALIBRATION_VALUE
                    ConfiguraContenitoriPropertyPage(True, False, False, False, False, False, False, False, False)
            End Select

            ' The control's database file, with its multi-device suffix removed, is read only if
            ' it exists; colour settings load only when the read succeeds, and the dataset is
            ' disposed either way.
            If System.IO.File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(FormController.ActiveControl.DbMisCompleto_get)) Then


                Dim my_dataset As New DataSet
                If DeviceCatalog.MyReadXML_device_MACRO(MainForm, RemoteDeviceManager, AlterDeviceMode, my_dataset, FormController.ActiveControl.DbMisCompleto_get(), IsFirstLayoutPatternAssignment, 0, False, False, 0, 0, True, False, False, False) Then CalibrationTools.LoadColorSettings(my_dataset)
                my_dataset.Dispose()
            End If

            ' This second pass fills the pages configured above, with one routine per control
            ' type.
            Select Case FormController.ActiveControl.tipo
                Case enumDisplayObjectType.TIPO_TESTO
                    Proprieta_CTRL_TIPO_TESTO(True)
                    CANVAS = True
                Case enumDisplayObjectType.TIPO_MISURE
                    Proprieta_CTRL_TIPO_MIS()
                Case enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA
                    Proprieta_CTRL_TIPO_MEM(True)
                Case enumDisplayObjectType.TIPO_MEMORY_DUMP
                    Proprieta_CTRL_TIPO_MEMDUMP(True)
                Case enumDisplayObjectType.TIPO_LED_DI_STATO
                    Proprieta_CTRL_TIPO_LED()
                Case enumDisplayObjectType.TIPO_GAUGE
                    Proprieta_CTRL_TIPO_GAUGE()
                    gauge_modify = True
                Case enumDisplayObjectType.TIPO_CONTROLLO
                    Proprieta_CTRL_TIPO_POT()
                Case enumDisplayObjectType.TIPO_CALIBRATION_VALUE
                    Proprieta_CTRL_TIPO_CALIBRAZIONE()
            End Select

        ElseIf ItemControllers(finestra).CountSelected() > 1 Then
            ' tipoSelected is -1 until a selected control is seen, then holds that control's type,
            ' and drops to 0 once types are mixed; LED, LED stays LED, while LED, GAUGE becomes 0.
            Dim tipoSelected As Integer = -1 'inizializza
            Dim CtrlControllati As Short = 0

            ' Every control in the window's cache is visited, but only selected ones are counted
            ' and compared.
            For Each ctrl As CtrlWinClass In ControlCache(finestra).Values
                If ctrl.Selected Then
                    ' If any selected control is aligned to the database, the active control is
                    ' aligned too.
                    If ctrl.AlignToDB Then
                        FormController.ActiveControl.AlignToDB = True
                    End If
                    CtrlControllati += CType(1, Short)
                    ' The first selected control is only counted; each later one is compared with
                    ' the active control's current values.
                    If CtrlControllati = 1 Then
                        'lasciare tutto inizializzato
                    Else
                        ' A different database reference clears the active control's database
                        ' names by resolving them from an empty name, and slot 0 is marked.
                        If ctrl.DbMisCompleto_get <> FormController.ActiveControl.DbMisCompleto_get Then
                            Dim DBNewMisBase, DBNewMisEst, DBNewMisUM As String
                            DBNewMisBase = "" : DBNewMisEst = "" : DBNewMisUM = ""
                            DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown("", DBNewMisBase, DBNewMisEst, DBNewMisUM)
                            FormController.ActiveControl.DbMis_set(DBNewMisBase, DBNewMisEst, DBNewMisUM)
                            ClickableSlots(0) = True
                        End If
                        ' Each differing property is set to a neutral value (empty text, 0 or
                        ' white) and its index is marked in RowVisibility or ColumnVisibility; a
                        ' differing font is only marked, not reset.
                        If ctrl.CustomAuxiliaryText <> FormController.ActiveControl.CustomAuxiliaryText Then
                            FormController.ActiveControl.CustomAuxiliaryText = ""
                            RowVisibility(14) = True
                        End If
                        If ctrl.CustomAuxiliaryTextPosition <> FormController.ActiveControl.CustomAuxiliaryTextPosition Then
                            FormController.ActiveControl.CustomAuxiliaryTextPosition = 0
                            ColumnVisibility(13) = True
                        End If

                        If ctrl.CustomFormat <> FormController.ActiveControl.CustomFormat Then
                            FormController.ActiveControl.CustomFormat = ""
                            RowVisibility(12) = True
                        End If
                        If ctrl.CustomTitlePosition <> FormController.ActiveControl.CustomTitlePosition Then
                            FormController.ActiveControl.CustomTitlePosition = 0
                            ColumnVisibility(11) = True
                        End If
                        If ctrl.CustomTitleBackColor <> FormController.ActiveControl.CustomTitleBackColor Then
                            FormController.ActiveControl.CustomTitleBackColor = FormAndControlModule.GetIntColorFromNET(System.Drawing.Color.White)
                            ColumnVisibility(9) = True
                        End If
                        If ctrl.CustomTitleForeColor <> FormController.ActiveControl.CustomTitleForeColor Then
                            FormController.ActiveControl.CustomTitleForeColor = FormAndControlModule.GetIntColorFromNET(System.Drawing.Color.White)
                            ColumnVisibility(7) = True
                        End If
                        If ctrl.CustomValueBackcolor <> FormController.ActiveControl.CustomValueBackcolor Then
                            FormController.ActiveControl.CustomValueBackcolor = FormAndControlModule.GetIntColorFromNET(System.Drawing.Color.White)
                            ColumnVisibility(5) = True
                        End If
                        If ctrl.CustomValueForecolor <> FormController.ActiveControl.CustomValueForecolor Then
                            FormController.ActiveControl.CustomValueForecolor = FormAndControlModule.GetIntColorFromNET(System.Drawing.Color.White)
                            ColumnVisibility(3) = True
                        End If
                        If ctrl.Fonte.Equals(FormController.ActiveControl.Fonte) = False Then
                            ColumnVisibility(1) = True
                        End If
                        If ctrl.UMisEn <> FormController.ActiveControl.UMisEn Then
                            FormController.ActiveControl.UMisEn = 0
                            RowVisibility(15) = True
                        End If
                    End If
                    ' The type checks run for every selected control, including the first, so a
                    ' single text control anywhere in the selection sets CANVAS.
                    Select Case ctrl.tipo
                        Case enumDisplayObjectType.TIPO_TESTO
                            CANVAS = True
                        Case enumDisplayObjectType.TIPO_CALIBRATION_VALUE
                            calibration_modify = True
                    End Select
                    If tipoSelected = -1 Then
                        tipoSelected = ctrl.tipo
                    Else
                        If tipoSelected <> ctrl.tipo Then
                            tipoSelected = 0
                        End If
                    End If
                End If
            Next

            'si deve uscire dalle eccezioni del monosezione
            If CtrlControllati > 1 Then
                ' With two or more selected controls, OptionFlags, SelectionFlags and all of
                ' RowVisibility are set True, which covers the row marks made in the loop;
                ' ColumnVisibility and ClickableSlots keep only the per-property marks.
                Dim i As Integer
                For i = 0 To OptionFlags.Length - 1
                    OptionFlags(i) = True
                Next
                For i = 0 To SelectionFlags.Length - 1
                    SelectionFlags(i) = True
                Next
                For i = 0 To RowVisibility.Length - 1
                    RowVisibility(i) = True
                Next
            End If

            ' Starts True and is passed as the third container flag; it is cleared for calibration
            ' selections and for an all-LED selection in a window without commands.
            Dim MagnetoTherm_flags_must_be_avaliable As Boolean = True
            If gauge_modify Then
                MagnetoTherm_flags_must_be_avaliable = False
            End If
            ' Priority is fixed: any text control selects the text pages, otherwise any
            ' calibration control selects the calibration pages, otherwise the general pages are
            ' used.
            If CANVAS Then
                ConfiguraContenitoriPropertyPage(False, False, MagnetoTherm_flags_must_be_avaliable, False, False, False, False, False, False)
                Proprieta_CTRL_TIPO_TESTO(False)
            ElseIf calibration_modify Then
                MagnetoTherm_flags_must_be_avaliable = False

                ConfiguraContenitoriPropertyPage(True, False, MagnetoTherm_flags_must_be_avaliable, False, False, False, False, False, False)
                Proprieta_CTRL_TIPO_CALIBRAZIONE()
            Else

                ' Matches only when every selected control is a status LED, because mixed types
                ' set tipoSelected to 0.
                If tipoSelected = enumDisplayObjectType.TIPO_LED_DI_STATO Then
                    If ItemControllers(finestra).numero_comandi = 0 Then
                        MagnetoTherm_flags_must_be_avaliable = False
                    End If
                End If
                ConfiguraContenitoriPropertyPage(True, False, MagnetoTherm_flags_must_be_avaliable, False, False, False, False, False, False)
                Proprieta_CTRL_TIPO_DTBGENERAL(FormController.ActiveControl, MagnetoTherm_flags_must_be_avaliable)
                Dim forceVariableVisibility As Boolean
                ' Validation runs only for the general case, after the general pages are filled.
                validazione(finestra, forceVariableVisibility)
            End If

            ' Row 2 of the main grid is hidden for every multi-selection, whichever branch ran.
            If _mainGrid IsNot Nothing Then
                _mainGrid.Rows(2).Visible = False
            End If
        End If
    End Sub

    Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' Closing the form hides it through HideForm with True.
        HideForm(True)
    End Sub


    Private Sub HandleEscapeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape closes the form only when no cell edit is pending, so a cell in mid-edit
                ' isn't lost by closing.
                If Not _isCellDirty Then
                    Me.Close()
                End If
        End Select
    End Sub

End Class
End Namespace
