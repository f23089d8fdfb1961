' Adds new display controls to an editor window, with the numeric tipo code choosing which kind is
' built. Kind 1 is a plain text control. Kinds 2, 4, 5 and 6 bind one control per channel picked
' in the frmDeviceChannel dialog. Kinds 103 to 105 bind calibration entries, and kinds 11 and 13
' build a single raw-address control. The dialog and this code exchange their inputs and results
' only through MelriZaCommonModule.CurrentConfig and MelriZaCommonModule.ColumnDefinitions. Each
' control goes through the same order: new id and key, undo snapshot, configuration, registration
' in ControlCache, BuildControl, layout, redo snapshot, selection and renumbering. After that a
' shared tail refreshes the window.
Imports TalvaLor
Imports GallaNor
Imports CalneZa
Imports CalneZa.ECTConst
Imports App.DeviceStatus
Imports App.KnobControl
Imports ApplicationRuntime
Imports Calibration
Imports CalibrationMessaging
Imports ClientHelpers
Imports MelriZaCommon

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Controls are placed from the current drag-start cell, which is kept in grid units. A tipo
    ''' value not listed in the Select Case creates nothing but still runs the refresh tail. The
    ''' dialog-driven kinds leave through Exit Sub when the dialog returns no usable selection,
    ''' which skips the tail entirely, including setting Modified.
    ''' </summary>
    Public Sub RebuildControls(ByVal tipo As Short, ByVal Windowindex As Integer, ByVal TemplateType As Integer)
        ' Other editors are disabled and the selection is cleared first. This way only the
        ' controls created below end up with Selected set to True.
        DisableOtherEditors(Nothing, Nothing, False)
        DeselectAll()
        RefreshSelection(3, False)

        ' Both coordinates are aligned before any control is placed, so the first control starts
        ' on an aligned cell. X and Y go through different CalibrationTools helpers, and the
        ' stacking code below keeps that same pairing.
        _dragStartX = CalibrationTools.SnapToNearestEightMultiple(_dragStartX)
        _dragStartY = CalibrationTools.SnapToNearestEightValue(_dragStartY)
        Dim fnt As Font, KeyInCollection As String

        ' ybase keeps the starting row. When a column of stacked channel controls fills the panel,
        ' Y returns to this row.
        Dim ybase As Integer = _dragStartY
        ' gn has two uses. In kind 1 it holds the new control id. In the stacking loops it holds
        ' the widest control width seen in the current column, which is how far X moves when a new
        ' column starts.
        Dim gn As Integer : Dim hw As Integer = 0 : Dim bsize As Integer = 0
        Dim CtrlDefaultDescriptor As String = "", CtrlDefaultDescriptorCategory As String = "", CtrlDefaultDbMisCompleto As String = "", CtrlDefaultDeviceCompleFileName_full As String = ""
        ' Of the four values filled here, only CtrlDefaultDescriptor is read later, when it is
        ' passed to RememberDevice before each dialog.
        GetMeasureDatabaseNames(CtrlDefaultDescriptor, CtrlDefaultDescriptorCategory, CtrlDefaultDbMisCompleto, CtrlDefaultDeviceCompleFileName_full)
        ' This flag becomes True when any AggiungiAllaGrigliadefgrid call returns True. At the end
        ' it decides whether the log columns are rebuilt.
        Dim AddresBaseCompleteListChanged As Boolean = False
        ' CorForm2 receives the found flag from TryGetControl in the stacking loops.
        Dim CorForm2 As Boolean = False
        Dim found As Boolean = False
        Dim loadedFromDb As Boolean = False

        Select Case tipo
            ' The text control needs no dialog and no device. It is placed at the drag-start cell
            ' with the default font and the font colours.
            Case 1
                gn = CalibrationTools.NextControlId(FormIndex) : KeyInCollection = CalibrationTools.BuildTimestampedId(FormIndex, gn)
                Dim cCt As CtrlWinClass = New CtrlWinClass With {.MyKeyInCollection = KeyInCollection, .windowindex = FormIndex, .ID = gn, .OrdineScritturaPerLogStoreEChart = gn, .tipo = tipo, .CustomTitleForeColor = MelriZaCommonModule.FontForeColor, .CustomTitleBackColor = MelriZaCommonModule.FontBackColor, .CustomValueForecolor = MelriZaCommonModule.DefaultValueTextColor, .CustomValueBackcolor = MelriZaCommonModule.DefaultValueBackColor}
                fnt = New Font(MelriZaCommonModule.FontDefaultNew.Name, MelriZaCommonModule.FontDefaultNew.Size)
                ' Pixel position is grid cell times GridStep. For example, _dragStartX 16 with
                ' GridStep 5 gives posx 80. CtrlAggiornabile stays False until the control is
                ' fully configured.
                cCt.Fonte = fnt : cCt.posx = _dragStartX * AppContext.GridStep : cCt.posy = _dragStartY * AppContext.GridStep : cCt.CtrlAggiornabile = False
                ' The undo snapshot is taken before the title and sampling type are set. The redo
                ' snapshot further down captures the finished control.
                PushUndoState(cCt)

                ' SamplingType -1 is used for this kind and for the curve and map kinds. The
                ' channel-bound kinds use 0.
                cCt.CustomTitle = "TEXT" : cCt.SamplingType = CType(-1, SamplingTypes)
                ' Every branch registers the control in ControlCache under its ID before calling
                ' BuildControl and LayoutDisplayControl.
                cCt.CtrlAggiornabile = True : MelriZaCommonModule.ControlCache(FormIndex).Add(cCt.ID, cCt) : BuildControl(cCt)

                Dim acc As Boolean = True : Dim lingr As Integer = -1 : Dim addallgrid As Boolean = False
                ' Each call gets fresh local values for the layout flags and grid index. Nothing
                ' left from an earlier control carries over.
                LayoutDisplayControl(acc, cCt, lingr, addallgrid, True, True)
                ' The redo snapshot comes after layout. RenumberControlsOrder then renumbers the
                ' whole window, so the new control gets its place in the order.
                PushRedoState(cCt) : cCt.Selected = True : CalibrationTools.RenumberControlsOrder(FormIndex)

            ' Kinds 2, 4 and 5 share one flow and differ only in the control size set inside the
            ' loop and the gauge scale computed for kind 5.
            Case 2, 4, 5
                ' The dialog is set up to list device channels from the Channels table.
                ' Calibrations are hidden and non-writable channels are allowed.
                MelriZaCommonModule.CurrentConfig.SourceText = CalibrationLoader.StoredText
                MelriZaCommonModule.CurrentConfig.SourceCount = CalibrationLoader.StoredCount
                MelriZaCommonModule.CurrentConfig.SearchText = ""
                MelriZaCommonModule.CurrentConfig.SelectedIndex = 0
                ClientUtilityModule.RememberDevice(CtrlDefaultDescriptor)
                MelriZaCommonModule.CurrentConfig.ShowDevices = True
                MelriZaCommonModule.CurrentConfig.ShowCalibrations = False
                MelriZaCommonModule.CurrentConfig.TableName = "Channels"
                MelriZaCommonModule.CurrentConfig.WritableOnly = False
                MelriZaCommonModule.CurrentConfig.MultiDimensional = False
                ' ColumnDefinitions is replaced with a one-element array and its single entry is
                ' reset. If the dialog is cancelled, that entry keeps an empty Name and the check
                ' below fails.
                MelriZaCommonModule.ColumnDefinitions = New MelriZaCommonModule.ColumnDefinition(0) {}
                MelriZaCommonModule.ColumnDefinitions(0).Reset()

                ' The flag is saved, forced True for the dialog and restored afterwards.
                ' DeviceChannelWindowIndex carries the window index into frmDeviceChannel.
                Dim CS As Boolean = AppContext.Q8pic4HomeDevice : AppContext.Q8pic4HomeDevice = True : MelriZaCommonModule.DeviceChannelWindowIndex = FormIndex : frmDeviceChannel.ShowDialog(frmMDI) : AppContext.Q8pic4HomeDevice = CS
                ' Both a device and at least one named column must come back from the dialog.
                ' Otherwise Exit Sub skips the refresh tail.
                If MelriZaCommonModule.CurrentConfig.ChFormDevice <> "" And MelriZaCommonModule.ColumnDefinitions(0).Name <> "" Then
                    Dim fm As String = ""

                    ' If setCurrentDtb returns False, no control is created, but the refresh tail
                    ' still runs because this If has no Else.
                    If MelriZaCommonModule.FormStates(FormIndex).setCurrentDtb(AppContext.MainForm, AppContext.RemoteDeviceManager, MelriZaCommonModule.CurrentConfig.ChFormDevice, AppContext.DeviceCatalog) = True Then
                        CalibrationTools.LoadColorSettings(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
                        Dim pre As Boolean = False
                        ' fm starts empty and is tested after this call. While it stays empty, the
                        ' address type below is not set and DbMisBasePuro_set receives an empty
                        ' value.
                        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.DeviceCatalog, AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, pre, True, True, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, MelriZaCommonModule.CurrentConfig.ChFormDevice, fm)
                        ' From here on gn holds the widest control in the current column and
                        ' starts at 0.
                        gn = 0
                        Dim newid As Integer, KeyInCollectio1 As String
                        ' One control is created for each entry the dialog left in
                        ' ColumnDefinitions, from index 0 up to UBound.
                        For i As Integer = 0 To UBound(MelriZaCommonModule.ColumnDefinitions)
                            newid = CalibrationTools.NextControlId(FormIndex) : KeyInCollectio1 = CalibrationTools.BuildTimestampedId(FormIndex, newid)
                            ' AlignToDB is True only when CacheAligBaseTo equals 1. Id and key
                            ' come from the same NextControlId and BuildTimestampedId pair that
                            ' every kind uses.
                            Dim cCt As CtrlWinClass = New CtrlWinClass With {.AlignToDB = (MelriZaCommonModule.CacheAligBaseTo = 1), .MyKeyInCollection = KeyInCollectio1, .windowindex = FormIndex, .ID = newid, .OrdineScritturaPerLogStoreEChart = newid, .tipo = tipo}
                            Select Case tipo
                                ' Kind 4 gets size 27 and kind 5 gets size 300. Kind 2 keeps the
                                ' size that CtrlWinClass starts with.
                                Case 4 : cCt.LedOrGaugeOrCustomControlSize = 27
                                Case 5 : cCt.LedOrGaugeOrCustomControlSize = 300
                            End Select
                            cCt.CustomTitleForeColor = MelriZaCommonModule.MeasureTextColor : cCt.CustomTitleBackColor = MelriZaCommonModule.MeasureBackColor : cCt.CustomValueForecolor = MelriZaCommonModule.ValueTextColor : cCt.CustomValueBackcolor = MelriZaCommonModule.ValueBackColor
                            fnt = New Font(MelriZaCommonModule.FontDefaultNew.Name, MelriZaCommonModule.FontDefaultNew.Size) : cCt.Fonte = fnt : cCt.posx = _dragStartX * AppContext.GridStep : cCt.posy = _dragStartY * AppContext.GridStep : cCt.CtrlAggiornabile = False
                            cCt.CustomTitlePosition = 1 : cCt.CustomAuxiliaryTextPosition = 1
                            PushUndoState(cCt)
                            Dim cDevice As String = "", cEntity As String = "", cVariable As String = ""
                            ' The device name picked in the dialog is split into device, entity
                            ' and variable parts, and these are stored on the control with
                            ' DbMis_set.
                            AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.CurrentConfig.ChFormDevice, cDevice, cEntity, cVariable) : cCt.DbMis_set(cDevice, cEntity, cVariable)
                            ' The column definition's Alignment value becomes both DtbChannelIndex
                            ' and StaticTableIndex, and its Name becomes FactoryName. So both
                            ' fields must be filled by the dialog for each selected channel.
                            cCt.DtbChannelIndex = MelriZaCommonModule.ColumnDefinitions(i).Alignment : cCt.VarAddressAndSize.VarSource.StaticTableIndex = MelriZaCommonModule.ColumnDefinitions(i).Alignment : cCt.VarAddressAndSize.VarSource.FactoryName = MelriZaCommonModule.ColumnDefinitions(i).Name : cCt.DbMisBasePuro_set(fm)
                            If fm <> "" Then
                                ' An ElfOriented device gets address type 3. Any other device gets
                                ' type 2.
                                If AppContext.Devices(0).ECTCommObj.DevIDVAR(fm).ElfOriented Then cCt.VarAddressAndSize.VarSource.Type = CType(3, AddressType) Else cCt.VarAddressAndSize.VarSource.Type = CType(2, AddressType)
                            End If

                            ' The colours just set from the measure and value defaults may be
                            ' replaced by settings read from the device dataset loaded by
                            ' setCurrentDtb.
                            CalibrationTools.ApplyMeasureColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                            CalibrationTools.ApplyValueColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                            ' The channel is loaded from the database before its real address is
                            ' resolved, so the address lookup sees the loaded channel data.
                            LoadChannelFromDatabase(cCt) : AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, cCt)
                            ' SamplingType 0 and CtrlAggiornabile True are set only after the
                            ' database load, just before the control is registered and built.
                            CalibrationTools.LoadControlFromDatabase(cCt, False, loadedFromDb) : cCt.SamplingType = CType(0, SamplingTypes) : cCt.CtrlAggiornabile = True : MelriZaCommonModule.ControlCache(FormIndex).Add(cCt.ID, cCt) : BuildControl(cCt)
                            Select Case tipo
                                Case 5
                                    ' The gauge scale is computed only for kind 5, after
                                    ' BuildControl, so it works on a control that has already been
                                    ' built.
                                    ApplicationRuntime.PollingModule.ComputeGaugeScale(FormIndex, cCt)
                            End Select

                            Dim acc2 As Boolean = True : Dim lingr As Integer = -1 : Dim addallgrid As Boolean = False
                            LayoutDisplayControl(acc2, cCt, lingr, addallgrid, True, True)
                            ' The built control is looked up by its key so its real size drives
                            ' the stacking. Dimmi starts as a new Control, so a failed lookup
                            ' leaves that blank control's size in place.
                            Dim Dimmi As New Control : TryGetControl(cCt.MyKeyInCollection, CorForm2, Dimmi)
                            ' For example, widths 40, 55 and 30 in one column leave gn at 55, so
                            ' the next column starts 55 units further right before snapping.
                            If Dimmi.Width > gn Then gn = Dimmi.Width
                            ' The next control goes one unit below this one, and the result is
                            ' aligned with the same Y helper used at the start.
                            _dragStartY = _dragStartY + Dimmi.Height + 1
                            _dragStartY = CalibrationTools.SnapToNearestEightValue(_dragStartY)
                            ' The height of the control just placed stands in for the next one. If
                            ' the next row would run past the panel height less the status bar,
                            ' stacking moves to a new column.
                            If (_dragStartY + Dimmi.Height) > ContentPanel.Height - ChartPane.GetStatusBarHeight() - 0 Then
                                ' The new column starts back at row ybase, X moves right by the
                                ' widest width gn, and gn is reset for the new column.
                                _dragStartY = ybase : _dragStartX += gn : _dragStartX = CalibrationTools.SnapToNearestEightMultiple(_dragStartX) : gn = 0
                            End If
                            ' Each new control is left selected, so the whole batch is selected
                            ' after the loop.
                            PushRedoState(cCt) : cCt.Selected = True : CalibrationTools.RenumberControlsOrder(FormIndex)
                            If LogService.AggiungiAllaGrigliadefgrid(cCt, False, False) Then AddresBaseCompleteListChanged = True
                        Next i
                    End If
                Else
                    ' With no device or no channel chosen, Exit Sub skips the tail, and the window
                    ' is neither refreshed nor marked modified.
                    Exit Sub
                End If

            ' Kind 6 follows the kind 2, 4, 5 flow for writable channels. It has no
            ' LoadColorSettings call and uses different title positions and slider settings. It
            ' recalculates the knob range and leaves a gap of 3 instead of 1 between stacked
            ' controls.
            Case 6
                MelriZaCommonModule.CurrentConfig.SourceText = CalibrationLoader.StoredText
                MelriZaCommonModule.CurrentConfig.SourceCount = CalibrationLoader.StoredCount
                MelriZaCommonModule.CurrentConfig.SearchText = ""
                MelriZaCommonModule.CurrentConfig.SelectedIndex = 0
                ClientUtilityModule.RememberDevice(CtrlDefaultDescriptor)
                MelriZaCommonModule.CurrentConfig.ShowDevices = True
                MelriZaCommonModule.CurrentConfig.ShowCalibrations = False
                MelriZaCommonModule.CurrentConfig.TableName = "Channels"
                ' WritableOnly True limits the dialog to channels that can be written.
                MelriZaCommonModule.CurrentConfig.WritableOnly = True
                MelriZaCommonModule.CurrentConfig.MultiDimensional = False
                MelriZaCommonModule.ColumnDefinitions = New MelriZaCommonModule.ColumnDefinition(0) {}
                MelriZaCommonModule.ColumnDefinitions(0).Reset()

                ' The dialog is shown the same way as for the display kinds. Its result is read
                ' back from CurrentConfig.ChFormDevice and the first column definition.
                Dim CS As Boolean = AppContext.Q8pic4HomeDevice : AppContext.Q8pic4HomeDevice = True : MelriZaCommonModule.DeviceChannelWindowIndex = FormIndex : frmDeviceChannel.ShowDialog(frmMDI) : AppContext.Q8pic4HomeDevice = CS
                If MelriZaCommonModule.CurrentConfig.ChFormDevice <> "" And MelriZaCommonModule.ColumnDefinitions(0).Name <> "" Then
                    Dim fm As String = ""

                    If MelriZaCommonModule.FormStates(FormIndex).setCurrentDtb(AppContext.MainForm, AppContext.RemoteDeviceManager, MelriZaCommonModule.CurrentConfig.ChFormDevice, AppContext.DeviceCatalog) = True Then
                        Dim pre As Boolean = False
                        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.DeviceCatalog, AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, pre, True, True, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, MelriZaCommonModule.CurrentConfig.ChFormDevice, fm)
                        gn = 0
                        Dim newid As Integer, KeyInCollectio1 As String
                        For i As Integer = 0 To UBound(MelriZaCommonModule.ColumnDefinitions)
                            newid = CalibrationTools.NextControlId(FormIndex) : KeyInCollectio1 = CalibrationTools.BuildTimestampedId(FormIndex, newid)
                            ' The first colours come from the font defaults. The two Apply calls
                            ' below may then replace them with settings from the device dataset.
                            Dim cCt As CtrlWinClass = New CtrlWinClass With {.AlignToDB = (MelriZaCommonModule.CacheAligBaseTo = 1), .MyKeyInCollection = KeyInCollectio1, .windowindex = FormIndex, .ID = newid, .OrdineScritturaPerLogStoreEChart = newid, .tipo = tipo, .CustomTitleForeColor = MelriZaCommonModule.FontForeColor, .CustomTitleBackColor = MelriZaCommonModule.FontBackColor, .CustomValueForecolor = MelriZaCommonModule.DefaultValueTextColor, .CustomValueBackcolor = MelriZaCommonModule.DefaultValueBackColor}
                            fnt = New Font(MelriZaCommonModule.FontDefaultNew.Name, MelriZaCommonModule.FontDefaultNew.Size) : cCt.Fonte = fnt : cCt.posx = _dragStartX * AppContext.GridStep : cCt.posy = _dragStartY * AppContext.GridStep : cCt.CtrlAggiornabile = False
                            cCt.CustomTitlePosition = 0 : cCt.CustomAuxiliaryTextPosition = 0
                            ' Each knob control is given PotSliderID 7 and PotSliderOrientation 1
                            ' before the undo snapshot, so undo keeps these values.
                            cCt.PotSliderID = 7 : cCt.PotSliderOrientation = 1
                            PushUndoState(cCt)
                            Dim cDevice As String = "", cEntity As String = "", cVariable As String = ""
                            AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.CurrentConfig.ChFormDevice, cDevice, cEntity, cVariable) : cCt.DbMis_set(cDevice, cEntity, cVariable)
                            cCt.DtbChannelIndex = MelriZaCommonModule.ColumnDefinitions(i).Alignment : cCt.VarAddressAndSize.VarSource.StaticTableIndex = MelriZaCommonModule.ColumnDefinitions(i).Alignment : cCt.VarAddressAndSize.VarSource.FactoryName = MelriZaCommonModule.ColumnDefinitions(i).Name : cCt.DbMisBasePuro_set(fm)
                            If fm <> "" Then
                                If AppContext.Devices(0).ECTCommObj.DevIDVAR(fm).ElfOriented Then cCt.VarAddressAndSize.VarSource.Type = CType(3, AddressType) Else cCt.VarAddressAndSize.VarSource.Type = CType(2, AddressType)
                            End If

                            CalibrationTools.ApplyMeasureColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                            CalibrationTools.ApplyValueColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                            LoadChannelFromDatabase(cCt) : AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, cCt)
                            CalibrationTools.LoadControlFromDatabase(cCt, False, loadedFromDb) : cCt.SamplingType = CType(0, SamplingTypes) : cCt.CtrlAggiornabile = True : MelriZaCommonModule.ControlCache(FormIndex).Add(cCt.ID, cCt) : BuildControl(cCt)
                            ' The knob range is recalculated after the control is registered and
                            ' built and before layout. This matches where kind 5 computes its
                            ' gauge scale.
                            KnobController.RecalculateKnobRange(FormIndex, cCt)

                            Dim acc2 As Boolean = True : Dim lingr As Integer = -1 : Dim addallgrid As Boolean = False
                            LayoutDisplayControl(acc2, cCt, lingr, addallgrid, True, True)
                            Dim Dimmi As New Control : TryGetControl(cCt.MyKeyInCollection, CorForm2, Dimmi)
                            If Dimmi.Width > gn Then gn = Dimmi.Width
                            ' Knob controls are stacked with a gap of 3 units, where the display
                            ' kinds use 1.
                            _dragStartY = _dragStartY + Dimmi.Height + 3
                            _dragStartY = CalibrationTools.SnapToNearestEightValue(_dragStartY)
                            If (_dragStartY + Dimmi.Height) > ContentPanel.Height - ChartPane.GetStatusBarHeight() - 0 Then
                                _dragStartY = ybase : _dragStartX += gn : _dragStartX = CalibrationTools.SnapToNearestEightMultiple(_dragStartX) : gn = 0
                            End If
                            PushRedoState(cCt) : cCt.Selected = True : CalibrationTools.RenumberControlsOrder(FormIndex)
                            If LogService.AggiungiAllaGrigliadefgrid(cCt, False, False) Then AddresBaseCompleteListChanged = True
                        Next i
                    End If
                Else
                    Exit Sub
                End If

            ' Calibration kinds: 103 for single values, 104 for curves and 105 for maps. New
            ' controls are stacked down column 0, below whatever the window already holds, and
            ' they never wrap into a new column.
            Case 103 To 105
                ' update_controllo_da_vettore_DbDeviceDiverso_Azzeramento is called on the form
                ' state before placement starts.
                MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
                Dim lastTop As Integer = -1
                _dragStartX = 0
                _dragStartY = 0
                ' The start row is set just below the existing control with the greatest Top. For
                ' example, controls at Top 0 with height 40 and Top 48 with height 16 give 48+16+1
                ' = 65 before snapping. Since lastTop only increases, the order of iteration does
                ' not change the result.
                For Each existingCtrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    Dim existing As New Control
                    TryGetControl(existingCtrl.MyKeyInCollection, found, existing)
                    If found Then
                        If existing.Top > lastTop Then
                            _dragStartY = existing.Top + existing.Height + 1
                            _dragStartY = CalibrationTools.SnapToNearestEightValue(_dragStartY)
                            lastTop = existing.Top
                        End If
                    End If
                Next

                MelriZaCommonModule.CurrentConfig.SourceText = CalibrationLoader.StoredText
                MelriZaCommonModule.CurrentConfig.SourceCount = CalibrationLoader.StoredCount
                MelriZaCommonModule.CurrentConfig.SearchText = ""
                MelriZaCommonModule.CurrentConfig.SelectedIndex = 0
                ClientUtilityModule.RememberDevice(CtrlDefaultDescriptor)
                MelriZaCommonModule.CurrentConfig.ShowDevices = True
                MelriZaCommonModule.CurrentConfig.ShowCalibrations = True
                ' The dialog starts at the form's current descriptor, category and calibration.
                ' The stored 1-based index is turned into a 0-based one, so 3 becomes 2. The
                ' values are written back with +1 after the dialog.
                MelriZaCommonModule.CurrentConfig.Descriptor = MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor
                MelriZaCommonModule.CurrentConfig.CalibrationIndex = MelriZaCommonModule.FormStates(FormIndex).Base.Calibration1BasedIndex - 1
                MelriZaCommonModule.CurrentConfig.DescriptorCategory = MelriZaCommonModule.FormStates(FormIndex).Base.DescriptorCategory
                ' Each kind selects its own calibration table. Curves and maps are marked
                ' multidimensional and single values are not.
                Select Case tipo
                    Case 103
                        MelriZaCommonModule.CurrentConfig.TableName = "CalibrationValues"
                        MelriZaCommonModule.CurrentConfig.MultiDimensional = False
                    Case 104
                        MelriZaCommonModule.CurrentConfig.TableName = "CalibrationCurves"
                        MelriZaCommonModule.CurrentConfig.MultiDimensional = True
                    Case 105
                        MelriZaCommonModule.CurrentConfig.TableName = "CalibrationMaps"
                        MelriZaCommonModule.CurrentConfig.MultiDimensional = True
                End Select
                MelriZaCommonModule.CurrentConfig.WritableOnly = False
                MelriZaCommonModule.ColumnDefinitions = New MelriZaCommonModule.ColumnDefinition(0) {}
                MelriZaCommonModule.ColumnDefinitions(0).Reset()

                Dim CS As Boolean = AppContext.Q8pic4HomeDevice : AppContext.Q8pic4HomeDevice = True : MelriZaCommonModule.DeviceChannelWindowIndex = FormIndex : frmDeviceChannel.ShowDialog(frmMDI) : AppContext.Q8pic4HomeDevice = CS

                ' Only the device is checked here, because isElf needs fm from the properties
                ' lookup before the column selection can be judged.
                If MelriZaCommonModule.CurrentConfig.ChFormDevice <> "" Then

                    Dim fm As String = ""
                    Dim pre As Boolean = False
                    DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.DeviceCatalog, AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, pre, True, True, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, MelriZaCommonModule.CurrentConfig.ChFormDevice, fm)
                    ' isElf decides what counts as a valid selection and how addresses are set. An
                    ' ElfOriented device needs a column Name, and any other device needs a
                    ' Position of 0 or more.
                    Dim isElf As Boolean = AppContext.Devices(0).ECTCommObj.DevIDVAR(fm).ElfOriented
                    ' If neither condition holds, Exit Sub skips the tail. Once this test passes,
                    ' RefreshLayoutForMode runs even if setCurrentDtb then returns False.
                    If MelriZaCommonModule.CurrentConfig.ChFormDevice <> "" And ((MelriZaCommonModule.ColumnDefinitions(0).Name <> "" And isElf) Or (MelriZaCommonModule.ColumnDefinitions(0).Position >= 0 And Not isElf)) Then
                        If MelriZaCommonModule.FormStates(FormIndex).setCurrentDtb(AppContext.MainForm, AppContext.RemoteDeviceManager, MelriZaCommonModule.CurrentConfig.ChFormDevice, AppContext.DeviceCatalog) = True Then
                            CalibrationTools.LoadColorSettings(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
                            ' dtbbase is the dataset table that matches the kind.
                            ' TryLoadCalibration reads each control's calibration from it.
                            Dim dtbbase As DataTable
                            Select Case tipo
                                Case 103 : dtbbase = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                                Case 104 : dtbbase = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                                Case 105 : dtbbase = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                                Case Else : Exit Sub
                            End Select
                            ' The form state records the list type and the device, descriptor,
                            ' category and 1-based calibration index from the dialog, so the next
                            ' call of this kind starts from them.
                            MelriZaCommonModule.FormStates(FormIndex).CalibrationListType = tipo
                            MelriZaCommonModule.FormStates(FormIndex).Base.DeviceCompleFileName_full = MelriZaCommonModule.CurrentConfig.ChFormDevice
                            MelriZaCommonModule.FormStates(FormIndex).Base.DeviceShortName_base = MelriZaCommonModule.CurrentConfig.DeviceShortName
                            ' Devicename is only updated when the properties lookup produced a
                            ' non-empty fm.
                            If fm <> "" Then MelriZaCommonModule.FormStates(FormIndex).Base.Devicename = AppContext.Devices(0).ECTCommObj.DevIDVAR(fm).GetDeviceKeyWithOrWithoutMultiDeviceId()
                            MelriZaCommonModule.FormStates(FormIndex).Base.Descriptor = MelriZaCommonModule.CurrentConfig.Descriptor
                            MelriZaCommonModule.FormStates(FormIndex).Base.Calibration1BasedIndex = MelriZaCommonModule.CurrentConfig.CalibrationIndex + 1
                            MelriZaCommonModule.FormStates(FormIndex).Base.DescriptorCategory = MelriZaCommonModule.CurrentConfig.DescriptorCategory
                            gn = 0
                            Dim newid As Integer
                            For i As Integer = 0 To UBound(MelriZaCommonModule.ColumnDefinitions)
                                newid = CalibrationTools.NextControlId(FormIndex) : KeyInCollection = CalibrationTools.BuildTimestampedId(FormIndex, newid)
                                ' Calibration controls are built from a plain instance with their
                                ' fields set one by one. No font or colours are set here, unlike
                                ' the other kinds.
                                Dim cCt As CtrlWinClass = New CtrlWinClass
                                Dim cDevice As String = "", cEntity As String = "", cVariable As String = ""
                                AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.CurrentConfig.ChFormDevice, cDevice, cEntity, cVariable)
                                cCt.DbMis_set(cDevice, cEntity, cVariable)
                                ' For an ElfOriented device, the address is type 3, taken from the
                                ' column Name and Position. For other devices it is type 1, and
                                ' the column's Offset value is also stored as both CustomSize and
                                ' VariableDesignedSize under the IsGridVisible index.
                                If isElf Then
                                    cCt.VarAddressAndSize.VarSource.Type = CType(3, AddressType)
                                    cCt.VarAddressAndSize.VarSource.FactoryName = MelriZaCommonModule.ColumnDefinitions(i).Name
                                    cCt.VarAddressAndSize.VarSource.CalibrationOffset = CLng(MelriZaCommonModule.ColumnDefinitions(i).Position)
                                Else
                                    cCt.VarAddressAndSize.VarSource.Type = CType(1, AddressType)
                                    cCt.VarAddressAndSize.VarSource.FactoryName = MelriZaCommonModule.ColumnDefinitions(i).Name
                                    cCt.VarAddressAndSize.VarSource.CalibrationOffset = CLng(MelriZaCommonModule.ColumnDefinitions(i).Position)
                                    cCt.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = MelriZaCommonModule.ColumnDefinitions(i).Offset
                                    cCt.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = MelriZaCommonModule.ColumnDefinitions(i).Offset
                                End If
                                cCt.MyKeyInCollection = KeyInCollection
                                cCt.windowindex = FormIndex
                                cCt.ID = newid
                                cCt.OrdineScritturaPerLogStoreEChart = newid
                                cCt.tipo = tipo
                                cCt.posx = _dragStartX * AppContext.GridStep
                                cCt.posy = _dragStartY * AppContext.GridStep
                                cCt.CtrlAggiornabile = False
                                ' The calibration is loaded before the undo snapshot, so the
                                ' snapshot already holds the loaded data. Other kinds take the
                                ' snapshot before loading anything from a database.
                                TryLoadCalibration(AppContext.MainForm, cCt, dtbbase, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, fm)
                                PushUndoState(cCt)
                                AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, cCt)
                                ' Single values are sampled with type 0. Curves and maps show
                                ' their grid and use type -1, the same as the text control.
                                Select Case tipo
                                    Case 103
                                        cCt.SamplingType = CType(0, SamplingTypes)
                                    Case 104, 105
                                        cCt.GridIsVisible = True
                                        cCt.SamplingType = CType(-1, SamplingTypes)
                                End Select
                                cCt.CtrlAggiornabile = True
                                ' Both CalibrationArray flags are set before BuildControl, so the
                                ' first build of the control starts with them on.
                                cCt.CalibrationArray_First_Run = True
                                cCt.CalibrationArray_Reset_Layout = True
                                MelriZaCommonModule.ControlCache(FormIndex).Add(cCt.ID, cCt) : BuildControl(cCt)
                                Dim acc3 As Boolean = True : Dim lingr As Integer = -1 : Dim addallgrid As Boolean = False
                                LayoutDisplayControl(acc3, cCt, lingr, addallgrid, True, True)
                                Dim Dimmi As New Control : TryGetControl(cCt.MyKeyInCollection, CorForm2, Dimmi)
                                If Dimmi.Width > gn Then gn = Dimmi.Width
                                ' Calibration controls only stack downward with a gap of 1 unit.
                                ' There is no panel-height check here, so the column is never
                                ' wrapped.
                                _dragStartY = _dragStartY + Dimmi.Height + 1
                                _dragStartY = CalibrationTools.SnapToNearestEightValue(_dragStartY)
                                PushRedoState(cCt) : cCt.Selected = True : CalibrationTools.RenumberControlsOrder(FormIndex)
                                If LogService.AggiungiAllaGrigliadefgrid(cCt, False, False) Then AddresBaseCompleteListChanged = True
                                ' When the window holds exactly one object, a calibration entry is
                                ' built and its CalibrazionePassaggio is sent to the main menu
                                ' with the argument 1000.
                                If MelriZaCommonModule.FormStates(FormIndex).QuantitaOggettiFinestra = 1 Then
                                    CalibrationTools.BuildCalibrationEntry(FormIndex)
                                    CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(FormIndex).CalibrazionePassaggio, 1000, Nothing)
                                End If
                            Next i
                        End If
                        ' Any calibration kind that passes the selection check redraws the layout
                        ' in this mode. The other kinds do not make this call.
                        RefreshLayoutForMode(True)
                    Else
                        Exit Sub
                    End If
                End If

            ' Kinds 11 and 13 create one control bound to a device address. The dialog hides the
            ' device list, and only ChFormDevice is checked afterwards, not the column
            ' definitions.
            Case 11, 13
                MelriZaCommonModule.CurrentConfig.SourceText = CalibrationLoader.StoredText
                MelriZaCommonModule.CurrentConfig.SourceCount = CalibrationLoader.StoredCount
                MelriZaCommonModule.CurrentConfig.SearchText = ""
                MelriZaCommonModule.CurrentConfig.SelectedIndex = 0
                ClientUtilityModule.RememberDevice(CtrlDefaultDescriptor)
                MelriZaCommonModule.CurrentConfig.ShowDevices = False
                MelriZaCommonModule.CurrentConfig.ShowCalibrations = False
                MelriZaCommonModule.CurrentConfig.TableName = "Channels"
                MelriZaCommonModule.CurrentConfig.WritableOnly = False
                MelriZaCommonModule.CurrentConfig.MultiDimensional = False
                MelriZaCommonModule.ColumnDefinitions = New MelriZaCommonModule.ColumnDefinition(0) {}
                MelriZaCommonModule.ColumnDefinitions(0).Reset()

                Dim CS As Boolean = AppContext.Q8pic4HomeDevice : AppContext.Q8pic4HomeDevice = True : MelriZaCommonModule.DeviceChannelWindowIndex = FormIndex : frmDeviceChannel.ShowDialog(frmMDI) : AppContext.Q8pic4HomeDevice = CS
                If MelriZaCommonModule.CurrentConfig.ChFormDevice <> "" Then
                    ' Only one control is created per call for these kinds, and it is not stacked.
                    Dim newid As Integer = CalibrationTools.NextControlId(FormIndex) : KeyInCollection = CalibrationTools.BuildTimestampedId(FormIndex, newid)
                    Dim cCt As CtrlWinClass = New CtrlWinClass With {.MyKeyInCollection = KeyInCollection, .windowindex = FormIndex, .ID = newid, .OrdineScritturaPerLogStoreEChart = newid, .tipo = tipo, .CustomTitleForeColor = MelriZaCommonModule.FontForeColor, .CustomTitleBackColor = MelriZaCommonModule.FontBackColor, .CustomValueForecolor = MelriZaCommonModule.DefaultValueTextColor, .CustomValueBackcolor = MelriZaCommonModule.DefaultValueBackColor}
                    Dim fnt1 As Font = New Font(MelriZaCommonModule.FontDefaultNew.Name, MelriZaCommonModule.FontDefaultNew.Size)
                    cCt.Fonte = fnt1
                    cCt.posx = _dragStartX * AppContext.GridStep
                    cCt.posy = _dragStartY * AppContext.GridStep
                    cCt.CtrlAggiornabile = False

                    ' Kind 11 gets title and auxiliary position 1, format "##0", empty auxiliary
                    ' text and CustomConversionANDType 512. Kind 13 gets positions 0 and the size
                    ' settings further down.
                    If tipo = 11 Then  'title
                        cCt.CustomTitlePosition = 1
                        cCt.CustomAuxiliaryTextPosition = 1
                        cCt.CustomFormat = "##0"
                        cCt.CustomAuxiliaryText = ""
                        cCt.CustomConversionANDType = 512
                    End If
                    If tipo = 13 Then
                        cCt.CustomTitlePosition = 0
                        cCt.CustomAuxiliaryTextPosition = 0
                    End If

                    Dim cDevice As String = "", cEntity As String = "", cVariable As String = ""
                    AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.CurrentConfig.ChFormDevice, cDevice, cEntity, cVariable)
                    cCt.DbMis_set(cDevice, cEntity, cVariable)
                    Dim fm As String = ""

                    ' The device database is selected from the name assembled by DbMis_set, not
                    ' directly from ChFormDevice. If it fails, nothing is registered but the tail
                    ' still runs.
                    If MelriZaCommonModule.FormStates(FormIndex).setCurrentDtb(AppContext.MainForm, AppContext.RemoteDeviceManager, cCt.DbMisCompleto_get(), AppContext.DeviceCatalog) = True Then
                        ' Here the undo snapshot is taken only after the device database is
                        ' accepted, so a rejected device leaves no undo entry.
                        PushUndoState(cCt)
                        Dim pre As Boolean = False
                        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.DeviceCatalog, AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, pre, True, True, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, cCt.DbMisCompleto_get(), fm)
                        cCt.DbMisBasePuro_set(fm)
                        CalibrationTools.ApplyMeasureColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                        CalibrationTools.ApplyValueColors(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, cCt)
                        ' The title is set to "0x0" and the address to type 1.
                        ' CalcolaIndirizzoASize then works out address and size from an empty
                        ' name, a zero address and the control's StaticTableIndex.
                        cCt.CustomTitle = "0x0"
                        cCt.VarAddressAndSize.VarSource.Type = CType(1, AddressType)
                        cCt.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.Devices(0).ECTCommObj, fm, MelriZaCommonModule.IsGridVisible, cCt.VarAddressAndSize.VarSource.Type, cCt.VarAddressAndSize.VarSource.StaticTableIndex, "", 0UL, 0)

                        ' Every control of these kinds gets a new ScaleConverter, replacing
                        ' whatever scaling the instance started with.
                        cCt.CustomScaling = New ScaleConverter
                        ' Kind 13 uses a size of 1 under the IsGridVisible index and sets
                        ' EsponenteBase2NByteMemDumpRiga to 4.
                        If tipo = 13 Then
                            cCt.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = 1
                            cCt.EsponenteBase2NByteMemDumpRiga = 4
                        End If
                        cCt.SamplingType = CType(0, SamplingTypes)
                        cCt.CtrlAggiornabile = True : MelriZaCommonModule.ControlCache(FormIndex).Add(cCt.ID, cCt) : BuildControl(cCt)
                        Dim acc1 As Boolean = True : Dim lingr As Integer = -1 : Dim addallgrid As Boolean = False
                        LayoutDisplayControl(acc1, cCt, lingr, addallgrid, True, True)
                        PushRedoState(cCt) : cCt.Selected = True : CalibrationTools.RenumberControlsOrder(FormIndex)
                        If LogService.AggiungiAllaGrigliadefgrid(cCt, False, False) Then AddresBaseCompleteListChanged = True
                    End If
                Else
                    Exit Sub
                End If

        End Select
        ' The tail runs for every kind unless an Exit Sub was taken. It resets the editor state,
        ' updates communication and knob links, rebuilds categories and marks the window modified.
        ResetState(False)
        CalibrationTools.UpdateCommunicationEnabled(FormIndex)
        KnobController.HandleKnobLinkState()
        AggiornaCategorie()
        Modified = True
        CalibrationTools.RefreshUpdatableState()
        ' The full layout refresh happens only when ResolveKind reports LoadStatus.None.
        If ResolveKind() = CalibrationTools.LoadStatus.None Then RefreshLayout(False, False)

        ' Kinds that may add several controls use RefreshSelection 3, the same value used at the
        ' start. Kinds 1, 11, 13 and any unlisted value use 2.
        Select Case tipo
            Case 2, 4, 5, 6, 103 To 105
                RefreshSelection(3, False)
            Case Else : RefreshSelection(2, False)
        End Select

        ' Log columns are rebuilt only when a new control was added to the grid and logging is
        ' enabled for this form. The IsFlagged state of the window's item controller is passed in.
        If AddresBaseCompleteListChanged Then
            If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then LogService.RebuildLogColumns(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)
        End If
        ' Outside and stacked controls are updated last, after the new controls are in the cache
        ' and laid out.
        UpdateOutsideControls(True, False)
        UpdateStackedControls(True)
    End Sub

End Class
End Namespace
