' Handles a click on a button cell in the properties form's grids, choosing the action from the
' column, the grid's name and the row. Rows 0, 1 and 3 of MainSettingsGrid take the longest path.
' That path copies the active control's device and channel data into the shared CurrentConfig and
' ColumnDefinitions(0) and shows frmDeviceChannel modally. If the group or channel name changed,
' it writes the result back into the control, reloads device data and refreshes the grids. Other
' rows open a font, colour, descriptor or hue dialog, then push the grid back into the control
' through Aggiorna_ControdaModificare_Da_Interfaccia_Properties. Every dialog runs with
' AppContext.Frozen forced True and restored afterwards, and the whole method is guarded by
' _isBusy.
Imports TalvaLor
Imports CalneZa
Imports DevComponents.DotNetBar
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports DorroLio
Imports System.Drawing.Imaging
Imports System.Drawing
Imports ECT
Imports App.DeviceStatus
Imports Calibration
Imports MelriZaCommon
Imports ClientHelpers
Imports PropertiesPanel
Imports AppAccessors

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Entry point for a grid button click; grid, Riga (row) and Colonna (column) select the
    ''' action. Only the column equal to _defaultMode reacts. LedGrid, CustomSliderSettingsGrid and
    ''' any row not listed below fall through and do nothing.
    ''' </summary>
    Sub AzioneSuPulsanteGriglia_Comando(ByVal grid As DBDataGridView, ByVal Riga As Integer, ByVal Colonna As Integer)

        ' _isBusy blocks nested runs: a call that arrives while a previous one is still inside
        ' this method is dropped, not queued. The flag is cleared again only at the end of the
        ' method.
        If Not _isBusy Then
            _isBusy = True

            Select Case Colonna

                Case _defaultMode

                    Select Case grid.Name

                        Case "MainSettingsGrid"

                            ' Rows 0, 1 and 3 all open the channel dialog. Row 3 also gets its own
                            ' handling for control types that have no channel address (the Case
                            ' Else branches below).
                            Select Case Riga
                                Case 0, 1, 3

                                    Dim DevIndex As Integer

                                    ' DevIndex is taken from the active window and used throughout
                                    ' to index ItemControllers for selection counts, layout
                                    ' refresh and channel reload.
                                    DevIndex = CalibrationTools.GetActiveWindowIndex()

                                    ' Prime the shared configuration before the dialog opens. The
                                    ' group code and count are copied from CalibrationLoader, and
                                    ' PendingPath and OSTVersion are cleared; both are cleared
                                    ' again after the dialog whatever the outcome.
                                    With MelriZaCommonModule.CurrentConfig
                                        .GroupCode = CalibrationLoader.StoredText
                                        .GroupCount = CalibrationLoader.StoredCount
                                        .PendingPath = ""
                                        .OSTVersion = 0
                                        .SelectionEnabled = True
                                        ' The remembered device key is the control's base file
                                        ' name without folder or extension, upper-cased, so
                                        ' "C:\dev\pump.xml" becomes "PUMP".
                                        ClientUtilityModule.RememberDevice(UCase(IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())))

                                        ' ReDim without Preserve throws away any previous entries,
                                        ' leaving a single slot. Index 0 carries the channel name
                                        ' in Name and the table index in Alignment into the
                                        ' dialog, and is read back afterwards.
                                        ReDim MelriZaCommonModule.ColumnDefinitions(0)
                                        MelriZaCommonModule.ColumnDefinitions(0).Reset()

                                        ' With more than one item selected there is no single
                                        ' address to show, so entry 0 is blanked. Name is empty
                                        ' and Alignment -1 means no channel, and addressing is
                                        ' turned off.
                                        If MelriZaCommonModule.ItemControllers(DevIndex).CountSelected() > 1 Then

                                            MelriZaCommonModule.ColumnDefinitions(0).Name = ""
                                            MelriZaCommonModule.ColumnDefinitions(0).Alignment = -1

                                            .AddressType = False
                                            .ItCanAddressDescriptorAttribute = False
                                            .SelectedAttributeName = ""

                                        Else
                                            ' For address-bound types, entry 0 is seeded from the
                                            ' control's FactoryName and StaticTableIndex.
                                            ' SelectedAttributeName is set to a per-type label,
                                            ' and AddressType is switched on.
                                            Select Case FormController.ActiveControl.tipo
                                                Case enumDisplayObjectType.TIPO_LED_DI_STATO, enumDisplayObjectType.TIPO_CONTROLLO, enumDisplayObjectType.TIPO_MISURE, enumDisplayObjectType.TIPO_GAUGE
                                                    ' Salvataggio Channel Address and Size in definizione di disposizione (i)

                                                    MelriZaCommonModule.ColumnDefinitions(0).Name = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                                                    MelriZaCommonModule.ColumnDefinitions(0).Alignment = FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex

                                                    .AddressType = True
                                                    .ItCanAddressDescriptorAttribute = False
                                                    .SelectedAttributeName = "Channels"

                                                ' The calibration types also allow a descriptor
                                                ' attribute and pass the descriptor of the form
                                                ' state for the control's window. The three
                                                ' calibration branches differ only in the attribute
                                                ' label.
                                                Case enumDisplayObjectType.TIPO_CALIBRATION_VALUE
                                                    ' Salvataggio Calibrration Values Address and Size in definizione di disposizione (i)

                                                    MelriZaCommonModule.ColumnDefinitions(0).Name = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                                                    MelriZaCommonModule.ColumnDefinitions(0).Alignment = FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex

                                                    .AddressType = True
                                                    .ItCanAddressDescriptorAttribute = True
                                                    .SelectedDescriptor = MelriZaCommonModule.FormStates(FormController.ActiveControl.windowindex).Base.Descriptor
                                                    .SelectedAttributeName = "CalibrationValues"

                                                Case enumDisplayObjectType.TIPO_CALIBRATION_CURVE

                                                    MelriZaCommonModule.ColumnDefinitions(0).Name = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                                                    MelriZaCommonModule.ColumnDefinitions(0).Alignment = FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex

                                                    .AddressType = True
                                                    .ItCanAddressDescriptorAttribute = True
                                                    .SelectedDescriptor = MelriZaCommonModule.FormStates(FormController.ActiveControl.windowindex).Base.Descriptor
                                                    .SelectedAttributeName = "CalibrationCurves"

                                                Case enumDisplayObjectType.TIPO_CALIBRATION_MAP

                                                    MelriZaCommonModule.ColumnDefinitions(0).Name = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                                                    MelriZaCommonModule.ColumnDefinitions(0).Alignment = FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex

                                                    .AddressType = True
                                                    .ItCanAddressDescriptorAttribute = True
                                                    .SelectedDescriptor = MelriZaCommonModule.FormStates(FormController.ActiveControl.windowindex).Base.Descriptor
                                                    .SelectedAttributeName = "CalibrationMaps"

                                                ' Types without a channel address start unaddressed.
                                                ' Only row 3 then switches addressing on, seeding
                                                ' entry 0 from the text currently shown in row 3 of
                                                ' the main grid.
                                                Case Else
                                                    MelriZaCommonModule.ColumnDefinitions(0).Name = ""
                                                    MelriZaCommonModule.ColumnDefinitions(0).Alignment = -1

                                                    .AddressType = False
                                                    .ItCanAddressDescriptorAttribute = False
                                                    .SelectedAttributeName = ""

                                                    If Riga = 3 Then
                                                        .AddressType = True
                                                        .ItCanAddressDescriptorAttribute = False
                                                        .SelectedAttributeName = "Channels"

                                                        ' For ElfOriented devices the row 3 text becomes the
                                                        ' name unless it is an index or hex form. For
                                                        ' example "Speed" sets Name to "Speed", while "*12"
                                                        ' or "0x1F" leaves Name empty.
                                                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
                                                            Dim labeltext As String

                                                            labeltext = _mainGrid.Rows(3).Cells(_valueColumn).Value
                                                            If Not labeltext.StartsWith("*") And Not labeltext.StartsWith("0x") Then
                                                                MelriZaCommonModule.ColumnDefinitions(0).Name = labeltext
                                                            End If
                                                        Else
                                                            Dim labeltextAddress As String

                                                            ' For other devices only the "*index" form is
                                                            ' recognised. For example "*12" gives Name "" and
                                                            ' Alignment Val("12") = 12; text without "*" leaves
                                                            ' Alignment at -1.
                                                            labeltextAddress = _mainGrid.Rows(3).Cells(_valueColumn).Value

                                                            If labeltextAddress.StartsWith("*") Then
                                                                MelriZaCommonModule.ColumnDefinitions(0).Name = ""
                                                                MelriZaCommonModule.ColumnDefinitions(0).Alignment = Val(labeltextAddress.Replace("*", ""))
                                                            End If
                                                        End If
                                                    End If
                                            End Select
                                        End If

                                        ' Only the potentiometer allows a descriptor property to
                                        ' be addressed.
                                        .AddressableDescriptorProperty = (FormController.ActiveControl.tipo = enumDisplayObjectType.TIPO_CONTROLLO)
                                    End With

                                    ' Snapshot the group name and channel name before the dialog.
                                    ' The check after the dialog compares against these to decide
                                    ' whether anything was changed.
                                    Dim vecchio As String = MelriZaCommonModule.CurrentConfig.DeviceGroupName
                                    Dim vecchioNome As String = MelriZaCommonModule.ColumnDefinitions(0).Name
                                    ' The timer is stopped for the whole dialog and restarted
                                    ' right after it closes, so its ticks cannot run while the
                                    ' channel choice is open.
                                    DisabilitaTimer()

                                    ' Frozen is saved and forced True while the modal dialog is
                                    ' open, then restored to its saved value rather than set
                                    ' False. An already frozen state therefore stays frozen; every
                                    ' dialog in this method repeats this pattern.
                                    Dim myfroz = AppContext.AppContext.Frozen

                                    AppContext.AppContext.Frozen = True

                                    ' The active control's window index is published in shared
                                    ' state before the dialog is shown.
                                    MelriZaCommonModule.DeviceChannelWindowIndex = FormController.ActiveControl.windowindex
                                    My.Forms.frmDeviceChannel.ShowDialog(Me)
                                    AppContext.AppContext.Frozen = myfroz
                                    AbilitaTimer()


                                    ' A change counts only if the new group name is not empty and
                                    ' either the group differs case-insensitively or the channel
                                    ' name differs under StrComp. For example "pump" to "PUMP" is
                                    ' no change, while channel "speed" to "Speed" is one under the
                                    ' default binary compare.
                                    If MelriZaCommonModule.CurrentConfig.DeviceGroupName <> "" And (UCase(MelriZaCommonModule.CurrentConfig.DeviceGroupName) <> UCase(vecchio) Or StrComp(MelriZaCommonModule.ColumnDefinitions(0).Name, vecchioNome) <> 0) Then

                                        ' Mark the form as changed. The first ClickableSlots flag
                                        ' is cleared for any accepted change.
                                        _hasChanges = True

                                        FormController.ClickableSlots(0) = False

                                        Dim newgroupName As String
                                        Dim newDeviceBaseName As String
                                        Dim newDeviceDescription As String

                                        newgroupName = ""
                                        newDeviceBaseName = ""
                                        newDeviceDescription = ""
                                        ' The group, base name and description are filled through
                                        ' ByRef arguments from UnknowPath, then stored on the
                                        ' control. Later calls such as DbMisCompleto_get read from
                                        ' what was stored here.
                                        AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.CurrentConfig.UnknowPath, newgroupName, newDeviceBaseName, newDeviceDescription)

                                        FormController.ActiveControl.DbMis_set(newgroupName, newDeviceBaseName, newDeviceDescription)

                                        ' The device data is reloaded only when the group itself
                                        ' changed. A mere channel rename skips the XML read, the
                                        ' colour refresh and the text-width reset.
                                        If UCase(MelriZaCommonModule.CurrentConfig.DeviceGroupName) <> UCase(vecchio) Then
                                            Dim filemis As String = ""
                                            Dim copyclidatabaseasim As System.Data.DataSet = New System.Data.DataSet
                                            Dim refreshDevice As Boolean

                                            ' The device XML is read into a temporary DataSet.
                                            ' Only on success are the properties fetched, the
                                            ' resulting file name stored as the control's base
                                            ' name, and the measure and value colours applied from
                                            ' that data.
                                            If AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, copyclidatabaseasim, FormController.ActiveControl.DbMisCompleto_get(), False, 0, False, False, 0, 0, True, refreshDevice, False, False) Then

                                                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, False, True, True, copyclidatabaseasim, refreshDevice, FormController.ActiveControl.DbMisCompleto_get(), filemis)

                                                FormController.ActiveControl.DbMisBasePuro_set(filemis)

                                                CalibrationTools.ApplyMeasureColors(copyclidatabaseasim, FormController.ActiveControl)
                                                CalibrationTools.ApplyValueColors(copyclidatabaseasim, FormController.ActiveControl)
                                            End If

                                            ' The temporary DataSet is disposed whether or not the
                                            ' read succeeded.
                                            copyclidatabaseasim.Dispose()

                                            ' Appearance rows 3, 5, 7 and 9 show the value fore
                                            ' colour, value back colour, title fore colour and
                                            ' title back colour freshly applied to the control. A
                                            ' failed colour conversion is only printed, and the
                                            ' row is still made visible.
                                            If EnabledRow(_appearanceGrid, 3) Then
                                                Try
                                                    _appearanceGrid.Rows(3).Cells(_valueColumn).Style.BackColor = FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
                                                Catch ex As Exception
                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try
                                                _appearanceGrid.Rows(3).Visible = True
                                            End If

                                            If EnabledRow(_appearanceGrid, 5) Then
                                                Try
                                                    _appearanceGrid.Rows(5).Cells(_valueColumn).Style.BackColor = FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
                                                Catch ex As Exception
                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try
                                                _appearanceGrid.Rows(5).Visible = True
                                            End If

                                            If EnabledRow(_appearanceGrid, 7) Then
                                                Try
                                                    _appearanceGrid.Rows(7).Cells(_valueColumn).Style.BackColor = FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomTitleForeColor)
                                                Catch ex As Exception
                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try
                                                _appearanceGrid.Rows(7).Visible = True
                                            End If

                                            If EnabledRow(_appearanceGrid, 9) Then
                                                Try
                                                    _appearanceGrid.Rows(9).Cells(_valueColumn).Style.BackColor = FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomTitleBackColor)
                                                Catch ex As Exception
                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try
                                                _appearanceGrid.Rows(9).Visible = True
                                            End If


                                            ' The three text widths are zeroed whenever the device
                                            ' group changes.
                                            FormController.ActiveControl.LarghezzaTesto1 = 0
                                            FormController.ActiveControl.LarghezzaTesto2 = 0
                                            FormController.ActiveControl.LarghezzaTestoV = 0
                                        End If

                                        ' Values are written back only for a single selection;
                                        ' with several items selected the dialog's result is not
                                        ' applied to any control.
                                        If MelriZaCommonModule.ItemControllers(DevIndex).CountSelected() = 1 Then

                                            Select Case FormController.ActiveControl.tipo

                                                Case enumDisplayObjectType.TIPO_LED_DI_STATO, enumDisplayObjectType.TIPO_CONTROLLO, enumDisplayObjectType.TIPO_MISURE, enumDisplayObjectType.TIPO_GAUGE, enumDisplayObjectType.TIPO_CALIBRATION_VALUE, enumDisplayObjectType.TIPO_CALIBRATION_CURVE, enumDisplayObjectType.TIPO_CALIBRATION_MAP

                                                    ' Salvataggio Channel Address and Size in definizione di disposizione (i)
                                                    FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName = MelriZaCommonModule.ColumnDefinitions(0).Name
                                                    ' The chosen name and index are copied into the
                                                    ' control before LoadChannelFromDatabase and the
                                                    ' interface refresh, which work from the control.
                                                    ' Reversing this order would reload the old channel.
                                                    FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex = MelriZaCommonModule.ColumnDefinitions(0).Alignment

                                                    ' DtbChannelIndex is kept equal to the new
                                                    ' StaticTableIndex.
                                                    FormController.ActiveControl.DtbChannelIndex = MelriZaCommonModule.ColumnDefinitions(0).Alignment

                                                    ' Visto che non c'è LinkedDb Rigeneriamo l'AlternateDb
                                                    MelriZaCommonModule.ItemControllers(DevIndex).LoadChannelFromDatabase(FormController.ActiveControl)

                                                    Aggiorna_interfaccia_properties_da_controdamodificare(DevIndex, False)
                                                    ' The potentiometer also reloads its correction
                                                    ' settings, because its descriptor can be addressed.
                                                    If FormController.ActiveControl.tipo = enumDisplayObjectType.TIPO_CONTROLLO Then
                                                        RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(True, FormController.ActiveControl)
                                                    End If

                                                Case Else
                                                    ' For types without a channel address only row 3 is
                                                    ' applied, as a custom title. On non-Elf devices the
                                                    ' title is "*" plus the index: Str(12) gives " 12",
                                                    ' Trim makes "12", so the title is "*12", the same
                                                    ' form parsed back at the start.
                                                    If Riga = 3 Then

                                                        Dim nomeale As String

                                                        If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
                                                            nomeale = "*" & Trim(Str(MelriZaCommonModule.ColumnDefinitions(0).Alignment))
                                                        Else
                                                            nomeale = MelriZaCommonModule.ColumnDefinitions(0).Name
                                                        End If

                                                        FormController.ActiveControl.CustomTitle = nomeale

                                                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
                                                            ' On ElfOriented devices the chosen Offset also
                                                            ' becomes the control's CustomSize for the slot
                                                            ' selected by IsGridVisible.
                                                            FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = MelriZaCommonModule.ColumnDefinitions(0).Offset
                                                        End If

                                                        Aggiorna_interfaccia_properties_da_controdamodificare(DevIndex, False)
                                                    End If

                                            End Select

                                        End If

                                        ' Row 0 always shows the current device file name without
                                        ' extension, even if nothing changed.
                                        _mainGrid.Rows(0).Cells(_valueColumn).Value = IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase_get())

                                        ' When addressing was enabled, row 3 shows the custom
                                        ' title in both Value and Tag. Otherwise row 1 shows
                                        ' FactoryName, with a " [index]" suffix on non-Elf
                                        ' devices, e.g. "Temp [4]", while its Tag keeps the bare
                                        ' name.
                                        If MelriZaCommonModule.CurrentConfig.AddressType Then
                                            ' Custom address and size or custom title
                                            If Riga = 3 Then
                                                _mainGrid.Rows(3).Cells(_valueColumn).Value = FormController.ActiveControl.CustomTitle
                                                _mainGrid.Rows(3).Cells(_valueColumn).Tag = FormController.ActiveControl.CustomTitle
                                            Else

                                                Dim PostFixThing As String = ""

                                                If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
                                                    PostFixThing = " [" & Trim(Str(FormController.ActiveControl.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
                                                End If

                                                _mainGrid.Rows(1).Cells(_valueColumn).Value = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & PostFixThing
                                                _mainGrid.Rows(1).Cells(_valueColumn).Tag = FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName

                                            End If
                                        End If

                                        ' Mark the layout as modified, redraw it, then push the
                                        ' grid values back into the control.
                                        MelriZaCommonModule.ItemControllers(DevIndex).Modified = True
                                        MelriZaCommonModule.ItemControllers(DevIndex).RefreshLayout(False, False)
                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())

                                    End If

                                    ' The dialog's pending path and version are cleared whether or
                                    ' not a change was accepted, so the next call starts from
                                    ' empty values.
                                    MelriZaCommonModule.CurrentConfig.PendingPath = ""
                                    MelriZaCommonModule.CurrentConfig.OSTVersion = 0

                            End Select

                        Case "LookGrid"
                            Select Case Riga
                                ' The font cell's Tag holds the Font object and seeds the dialog.
                                ' On OK, Tag gets the new Font and Value gets its display string,
                                ' then the control is updated.
                                Case 1
                                    MyFontDialog.Font = _appearanceGrid.Rows(1).Cells(_valueColumn).Tag
                                    MyFontDialog.FontMustExist = True

                                    Dim myfroz As Boolean = AppContext.AppContext.Frozen
                                    AppContext.AppContext.Frozen = True
                                    If MyFontDialog.ShowDialog(Me) = DialogResult.OK Then
                                        ' The flag at the row's own index (1, 3, 5, 7 or 9) is
                                        ' cleared only when the user accepts the dialog.
                                        FormController.ColumnVisibility(1) = False
                                        _appearanceGrid.Rows(1).Cells(_valueColumn).Tag = MyFontDialog.Font
                                        _appearanceGrid.Rows(1).Cells(_valueColumn).Value = FontModule.StringaFonte(MyFontDialog.Font)
                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                    End If
                                    AppContext.AppContext.Frozen = myfroz

                                Case 3
                                    ' When the control is aligned to the database (AlignToDB),
                                    ' colour rows 3, 5, 7 and 9 do nothing.
                                    If Not FormController.ActiveControl.AlignToDB Then
                                        ' The colour lives in the cell's BackColor, which both
                                        ' seeds the dialog and is later read back into the
                                        ' control. Rows 5, 7 and 9 follow the same steps on their
                                        ' own row.
                                        MyColorDialog.Color = _appearanceGrid.Rows(3).Cells(_valueColumn).Style.BackColor
                                        MyColorDialog.SolidColorOnly = True

                                        Dim myfroz As Boolean = AppContext.AppContext.Frozen
                                        AppContext.AppContext.Frozen = True

                                        If MyColorDialog.ShowDialog(Me) = DialogResult.OK Then
                                            FormController.ColumnVisibility(3) = False
                                            _appearanceGrid.Rows(3).Cells(_valueColumn).Style.BackColor = MyColorDialog.Color
                                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                        End If

                                        AppContext.AppContext.Frozen = myfroz

                                    End If

                                Case 5
                                    If Not FormController.ActiveControl.AlignToDB Then
                                        MyColorDialog.Color = _appearanceGrid.Rows(5).Cells(_valueColumn).Style.BackColor
                                        MyColorDialog.SolidColorOnly = True

                                        Dim myfroz As Boolean = AppContext.AppContext.Frozen
                                        AppContext.AppContext.Frozen = True

                                        If MyColorDialog.ShowDialog(Me) = DialogResult.OK Then
                                            FormController.ColumnVisibility(5) = False
                                            _appearanceGrid.Rows(5).Cells(_valueColumn).Style.BackColor = MyColorDialog.Color
                                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                        End If
                                        AppContext.AppContext.Frozen = myfroz

                                    End If

                                Case 7
                                    If Not FormController.ActiveControl.AlignToDB Then
                                        MyColorDialog.Color = _appearanceGrid.Rows(7).Cells(_valueColumn).Style.BackColor
                                        MyColorDialog.SolidColorOnly = True

                                        Dim myfroz As Boolean = AppContext.AppContext.Frozen
                                        AppContext.AppContext.Frozen = True
                                        If MyColorDialog.ShowDialog(Me) = DialogResult.OK Then
                                            FormController.ColumnVisibility(7) = False
                                            _appearanceGrid.Rows(7).Cells(_valueColumn).Style.BackColor = MyColorDialog.Color
                                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                        End If
                                        AppContext.AppContext.Frozen = myfroz
                                    End If

                                Case 9
                                    If Not FormController.ActiveControl.AlignToDB Then
                                        MyColorDialog.Color = _appearanceGrid.Rows(9).Cells(_valueColumn).Style.BackColor
                                        MyColorDialog.SolidColorOnly = True

                                        Dim myfroz As Boolean = AppContext.AppContext.Frozen
                                        AppContext.AppContext.Frozen = True
                                        If MyColorDialog.ShowDialog(Me) = DialogResult.OK Then
                                            FormController.ColumnVisibility(9) = False
                                            _appearanceGrid.Rows(9).Cells(_valueColumn).Style.BackColor = MyColorDialog.Color
                                            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                        End If
                                        AppContext.AppContext.Frozen = myfroz

                                    End If


                            End Select

                        Case "PotGrid"

                            Select Case Riga
                                ' Row 12 works only if the control's complete device file exists
                                ' once its multi-device suffix is removed. The dialog title looks
                                ' like " (DatabaseName, FactoryName)".
                                Case 12

                                    If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(FormController.ActiveControl.DbMisCompleto_get())) Then

                                        Dim testodelform As String

                                        testodelform = " (" & System.IO.Path.GetFileNameWithoutExtension(MelriZaCommonModule.FormStates(CalibrationTools.GetActiveWindowIndex()).DatabaseName) & ", " & FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName & ")"

                                        Dim AltrofrmDescriptorType As New frmDescriptorType(testodelform, 1)

                                        Dim RelativeFileName As String

                                        RelativeFileName = FileModule.GetFileWithoutExt(FormController.ActiveControl.DbMisCompleto_get())
                                        AltrofrmDescriptorType.DeviceName = FileModule.GetFileWithoutExt(FormController.ActiveControl.DbMisBasePuro_get())
                                        AltrofrmDescriptorType.DeviceGroup.Text = RelativeFileName
                                        ' The descriptor dialog gets a fresh DataSet, loaded from
                                        ' the device XML before it opens; if the read fails the
                                        ' dialog is never shown.
                                        AltrofrmDescriptorType.MyDb = New System.Data.DataSet
                                        AltrofrmDescriptorType.Categoria = 1

                                        Dim oldfroz As Boolean = AppContext.AppContext.Frozen
                                        AppContext.AppContext.Frozen = True

                                        If AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, AltrofrmDescriptorType.MyDb, FormController.ActiveControl.DbMisCompleto_get(), False, 0, False, False, 0, 0, True, False, False, False) Then

                                            If AltrofrmDescriptorType.ShowDialog(Me) = DialogResult.OK Then

                                                ' On OK the chosen descriptor name goes into the
                                                ' grid, is pushed to the control, and the correction
                                                ' settings are reloaded to match it.
                                                _potGrid.Rows(12).Cells(_valueColumn).Value = AltrofrmDescriptorType.DescriptorName

                                                Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                                RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(True, FormController.ActiveControl)
                                            End If
                                        End If
                                        ' The DataSet and the dialog are disposed whether the read
                                        ' failed, the user cancelled or the choice was accepted.
                                        AltrofrmDescriptorType.MyDb.Dispose()
                                        AltrofrmDescriptorType.Dispose()

                                        AppContext.AppContext.Frozen = oldfroz

                                    End If

                                ' Row 1 clears the first selection flag and pushes the grid into
                                ' the control, with no dialog.
                                Case 1

                                    FormController.SelectionFlags(1) = False
                                    Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                            End Select

                        Case "LedGrid"

                        Case "CommandGrid"

                            Select Case Riga

                                ' Row 6 opens a hue picker seeded with the pressedQ image resource
                                ' and the control's current hue. On OK the hue is stored on the
                                ' control first and then shown in the cell, so the cell always
                                ' reflects the control.
                                Case 6


                                    Dim oldfroz As Boolean

                                    oldfroz = AppContext.AppContext.Frozen
                                    AppContext.AppContext.Frozen = True
                                    Dim fchrom As New GetColorHue(My.Resources.pressedQ, FormController.ActiveControl.CommandHue)
                                    Dim dr As DialogResult = fchrom.ShowDialog()

                                    If dr = DialogResult.OK Then
                                        FormController.ActiveControl.CommandHue = fchrom.Hue
                                        _commandGrid.Rows(6).Cells(_valueColumn).Value = FormController.ActiveControl.CommandHue
                                        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
                                    End If
                                    AppContext.AppContext.Frozen = oldfroz

                            End Select

                        Case "CustomSliderSettingsGrid"

                    End Select

            End Select


            ' Release the busy guard so the next click is handled.
            _isBusy = False

        End If

    End Sub


End Class

End Namespace
