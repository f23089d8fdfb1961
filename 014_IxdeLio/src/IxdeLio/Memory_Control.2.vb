' Loads the memory-map record selected in the navigator into the editor controls and sets which
' controls are visible or enabled from its calibration type and mode. It also assigns localized
' tooltips and rebuilds a one-row learn grid from the record's columns. The load runs between
' SetMemoryInitializing(True) and a restore of the earlier flag value. It then hands off to the
' address checks, the calibration-flag check and the transmission-panel highlight, and finally to
' the file-name and S19 checks. The row position is kept in Current_Memory_Pos, which is shared
' with the rest of the class.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports IxdeLio.frmDeviceEditor
Imports DorroLio.CyriTia
Imports DorroLio.ObsaRex
Imports GallaNor.Password
Imports System.ComponentModel.Container
Imports CalneZa.CommonModuleAC
Imports CalneZa.FormAndControlModule
Imports DorroLio.TelteBex
Imports DorroLio.ZenbeDor
Imports System.Linq

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits UserControl


#Region " Local Declarations , Functions and Procedures"

    ''' <summary>
    ''' Reads the DataRow at the binding source's current position and copies its columns into the
    ''' controls. If ConnectionAvailableAndUserAbletoDoProgramming returns False, the method leaves
    ''' before the initializing flag or any control is touched.
    ''' </summary>
    Public Sub LeggiValoriRecordMemoryMap()
        If (Not ConnectionAvailableAndUserAbletoDoProgramming()) Then Exit Sub
        ' The earlier flag value is kept and handed back to SetMemoryInitializing on both the
        ' error path and the normal path. Nested calls therefore restore the caller's state
        ' instead of forcing the flag off.
        Dim PreviousMemoryInitializing As Boolean = SetMemoryInitializing(True)
        ' Used only as the form key when GetLangItem looks up the learn grid's column headers.
        Dim FormName As String = "frmDeviceEditor"
        ' Hidden up front and shown again further down only when CalibrationType is 1. If an
        ' exception occurs before that point, the group stays hidden.
        MainCalibrationParametersGroup.Visible = False
        Try
            ' A BindingSource reports position -1 when its list is empty or nothing is current. In
            ' that case the whole load is skipped, but the checks after the Try still run.
            Current_Memory_Pos = MemoryMapNavigator.BindingSource.Position

            If Current_Memory_Pos >= 0 Then
                ' The list item is cast to DataRowView, so the binding source must be bound to a
                ' DataTable or DataView. Any other item type throws InvalidCastException, which
                ' the Catch handles.
                Dim MemoryDataRowView As System.Data.DataRowView = CType(MemoryMapNavigator.BindingSource.List(MemoryMapNavigator.BindingSource.Position), System.Data.DataRowView)
                Dim MemoryMapDataRow As DataRow = MemoryDataRowView.Row

                ' Check categorized
                If Not VerifyIfMemoryMapIsCategorized(MemoryMapDataRow) Or Not VerifyIfByteArrayIsProperty(MemoryMapDataRow) Or Not VerifyIfDefaultFromCPT0ActiveScale(MemoryMapDataRow) Then
                    ' Reached when any of the three checks in the condition returns False. VB's Or
                    ' does not short-circuit, so all three checks have already run before the
                    ' byte-array size check and the description update here.
                    VerifyIfByteArrayIdMatchByteArraySizeAfterRead(True)
                    SetDescDifferentOnlyFirstByte()
                End If

                ' The description column is picked by language number. For language 2, Str(2)
                ' gives " 2" with a leading space, Trim removes the space, and the column read is
                ' "DescL2".
                MemoryItemDescription.Text = CStr(MemoryMapDataRow("DescL" & Trim(Str(SharedVars.extern_Selected_Language))))

                ' The Tag holds the name of the column the description came from, beside the text
                ' that was loaded.
                MemoryItemDescription.Tag = "DescL" & Trim(Str(SharedVars.extern_Selected_Language))

                ' Object values go into Text through implicit conversion. A DBNull in one of these
                ' columns throws InvalidCastException and jumps to the Catch, so the later fields
                ' keep their old contents.
                SRecordStartAddress.Text = MemoryMapDataRow("SRecordStartAddress")
                ToolTipControlli.SetToolTip(SRecordStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                SRecordMaxSize.Text = MemoryMapDataRow("SRecordMaxSize")
                ToolTipControlli.SetToolTip(SRecordMaxSize, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "SIZE"))

                SRecordFill.Text = MemoryMapDataRow("SRecordFill")
                ToolTipControlli.SetToolTip(SRecordFill, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "FILLER"))
                ' SRecordAutoGen is read only when the table has that column. Otherwise the
                ' checkbox keeps whatever state it had before.
                If MemoryMapDataRow.Table.Columns.Contains("SRecordAutoGen") Then AutomaticallyCreateS19CopyOfHdrCptFile.Checked = MemoryMapDataRow("SRecordAutoGen")
                ToolTipControlli.SetToolTip(AutomaticallyCreateS19CopyOfHdrCptFile, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CHECK_AUTO_SRecord"))

                IDBox.Text = MemoryMapDataRow("ID")
                BinaryBox.Checked = MemoryMapDataRow("Binary_Format")
                ToolTipControlli.SetToolTip(BinaryBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "BINARYFORMAT"))
                ' Hidden at this point; the Select Case below sets its final visibility from the
                ' calibration type.
                BinaryBox.Visible = False
                ' CalibrationType is used directly as the combo index, so the combo's item order
                ' must match the stored numbers. A value outside the item range throws and goes to
                ' the Catch.
                ModeComboBox.SelectedIndex = CInt(MemoryMapDataRow("CalibrationType"))

                ' Type 1 shows every calibration control, including the main parameters tab. Types
                ' 2 and 3 show the same controls except that tab. Any other value, including 0,
                ' hides the calibration controls but still shows the transmission group.
                Select Case Convert.ToByte(MemoryMapDataRow("CalibrationType"))
                    Case 1
                        CalibrationEditingTab.Visible = True
                        MMainCalibrationParametersTab.Visible = True
                        BinaryBox.Visible = True
                        ReadableByApplicationCheck.Visible = True
                        EditableBox.Visible = True
                        MMTransmissionGB.Visible = True
                    Case 2, 3
                        CalibrationEditingTab.Visible = True
                        MMainCalibrationParametersTab.Visible = False
                        BinaryBox.Visible = True
                        ReadableByApplicationCheck.Visible = True
                        EditableBox.Visible = True
                        MMTransmissionGB.Visible = True
                    Case Else
                        CalibrationEditingTab.Visible = False
                        MMainCalibrationParametersTab.Visible = False
                        BinaryBox.Visible = False
                        ReadableByApplicationCheck.Visible = False
                        EditableBox.Visible = False
                        MMTransmissionGB.Visible = True ' Non e' chiaro dal punto di vista strategico come deve agire questa parte 
                End Select

                ' Mode index 3 shows the reset address box and its label. The same test is
                ' repeated after the box's text is loaded further down.
                If ModeComboBox.SelectedIndex = 3 Then
                    XA_ResetECUAddress.Visible = True
                    LabelReset.Visible = True
                Else
                    XA_ResetECUAddress.Visible = False
                    LabelReset.Visible = False
                End If

                ' Both checkboxes are enabled only for a mode index above 0. At index 0 the Select
                ' Case has already hidden them.
                ReadableByApplicationCheck.Enabled = (ModeComboBox.SelectedIndex > 0)
                EditableBox.Enabled = (ModeComboBox.SelectedIndex > 0)

                Dim Tempid As String
                ' The ID is read again with an explicit CStr, and IDBox is rewritten only if its
                ' text differs from that string.
                Tempid = CStr(MemoryMapDataRow("ID"))
                If Tempid <> IDBox.Text Then
                    IDBox.Text = Tempid
                End If

                ' Shown under the same condition as Case 1 above, undoing the hide at the start of
                ' the method.
                MainCalibrationParametersGroup.Visible = CInt(MemoryMapDataRow("CalibrationType")) = 1

                XA_FlashStartAddress.Text = MemoryMapDataRow("XA_FlashStartAddress")
                ToolTipControlli.SetToolTip(XA_FlashStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS_K1") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                ReadableByApplicationCheck.Checked = MemoryMapDataRow("ReadableByApplication")
                ToolTipControlli.SetToolTip(ReadableByApplicationCheck, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "READABLEBYAPP"))
                ' The address group follows the ReadableByApplication flag just loaded. Unchecked
                ' means the group is hidden.
                MMAddressGB.Visible = ReadableByApplicationCheck.Checked

                XA_AMMStartAddress.Text = MemoryMapDataRow("XA_AMMStartAddress")
                ' In mode 2 the start-address tooltip adds the VALUE text in front of the ADDRESS
                ' and XA_TOOLTIP texts.
                If ModeComboBox.SelectedIndex = 2 Then
                    ToolTipControlli.SetToolTip(XA_AMMStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
                Else
                    ToolTipControlli.SetToolTip(XA_AMMStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
                End If

                XAV_SizeBox.Text = MemoryMapDataRow("XAV_SizeValue")
                ToolTipControlli.SetToolTip(XAV_SizeBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                ' The stop address is loaded only when no size value is present; otherwise it is
                ' blanked. For example, XAV_SizeValue "100" leaves XA_AMMStopAddress empty, so at
                ' most one of the two is filled.
                If XAV_SizeBox.Text = "" Then
                    XA_AMMStopAddress.Text = MemoryMapDataRow("XA_AMMStopAddress")
                Else
                    XA_AMMStopAddress.Text = ""
                End If
                ToolTipControlli.SetToolTip(XA_AMMStopAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))


                XAV_PageSizeValue.Text = MemoryMapDataRow("XAV_PageSizeValue")
                ToolTipControlli.SetToolTip(XAV_PageSizeValue, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "PAGESIZE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE_E"))

                ' The delay is read from the row with an empty suffix. The permanent-write copy
                ' below passes "_PermanentWrite", matching the names of the other permanent-write
                ' columns.
                ByteUpdateDelay.Text = DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(MemoryMapDataRow, "")
                ToolTipControlli.SetToolTip(ByteUpdateDelay, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CALIBRATIONPAUSE"))


                ' This block repeats the start/size/stop/page/delay logic above, using the
                ' _PermanentWrite columns and the same mode-2 tooltip rule.
                XA_AMMStartAddress_PermanentWrite.Text = MemoryMapDataRow("XA_AMMStartAddress_PermanentWrite")
                If ModeComboBox.SelectedIndex = 2 Then
                    ToolTipControlli.SetToolTip(XA_AMMStartAddress_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
                Else
                    ToolTipControlli.SetToolTip(XA_AMMStartAddress_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
                End If

                XAV_SizeBox_PermanentWrite.Text = MemoryMapDataRow("XAV_SizeValue_PermanentWrite")
                ToolTipControlli.SetToolTip(XAV_SizeBox_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                ' Same either-or rule as for the normal area: a non-empty permanent-write size
                ' blanks the permanent-write stop address.
                If XAV_SizeBox_PermanentWrite.Text = "" Then
                    XA_AMMStopAddress_PermanentWrite.Text = MemoryMapDataRow("XA_AMMStopAddress_PermanentWrite")
                Else
                    XA_AMMStopAddress_PermanentWrite.Text = ""
                End If
                ToolTipControlli.SetToolTip(XA_AMMStopAddress_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                XAV_PageSizeValue_PermanentWrite.Text = MemoryMapDataRow("XAV_PageSizeValue_PermanentWrite")
                ToolTipControlli.SetToolTip(XAV_PageSizeValue_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "PAGESIZE") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE_E"))

                ByteUpdateDelay_PermanentWrite.Text = DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(MemoryMapDataRow, "_PermanentWrite")
                ToolTipControlli.SetToolTip(ByteUpdateDelay_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CALIBRATIONPAUSE"))

                EditableBox.Checked = MemoryMapDataRow("Editable")
                ToolTipControlli.SetToolTip(EditableBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EDITABLE"))

                ReadOnlyBox.Checked = MemoryMapDataRow("ReadOnly")
                ToolTipControlli.SetToolTip(ReadOnlyBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "READONLY"))

                LearnEnable.Checked = MemoryMapDataRow("LearnEnable")

                ' The learn group appears only when the row's LearnEnable is True and
                ' VersioneEnabledLearn is also True. Either one being False hides it.
                learnGB.Visible = CBool(MemoryMapDataRow("LearnEnable")) And VersioneEnabledLearn

                ' The learn checkbox and grid can be edited only in mode index 1, whatever the
                ' LearnEnable value is.
                LearnEnable.Enabled = (ModeComboBox.SelectedIndex = 1)

                LearnDataGrid.Enabled = (ModeComboBox.SelectedIndex = 1)

                ' FileAddressType is used directly as the byte-order combo index, so its values
                ' must stay within the combo's item range.
                ByteOrderComboBox.SelectedIndex = CInt(MemoryMapDataRow("FileAddressType"))

                'DISCHETTO DEVE ESSERE SETTATO COME DEFAULT SE NON C'E' NIENTE. NON E' VERO, ACCADEVA IN PASSATO PERCHE' DATABASE ERA RICOSTRUITO NON TOCCARE
                For cont As Integer = 0 To ToDeviceViaComboBox.Items.Count - 1
                    ' Looks for the stored ToDeviceVia value in CostantDeviceVia and selects that
                    ' position. If nothing matches, the previous selection stays. The loop reads
                    ' one CostantDeviceVia entry per combo item, so the array needs at least that
                    ' many entries.
                    If CostantDeviceVia(cont) = CInt(MemoryMapDataRow("ToDeviceVia")) Then
                        ToDeviceViaComboBox.SelectedIndex = cont
                        Exit For
                    End If
                Next

                ' These flags are stored as integers. Only 1 checks a box; 0 or any other number
                ' unchecks it.
                SendStartAddressAndSize.Checked = CInt(MemoryMapDataRow("SendStartAddressAndSize")) = 1
                SendSizeAfterACK.Checked = CInt(MemoryMapDataRow("SendSizeAfterACK")) = 1
                SendStartAddressAndSizeAfterACK.Checked = CInt(MemoryMapDataRow("SendStartAddressAndSizeAfterACK")) = 1
                PacketPacketuSecInterval.Text = CStr(MemoryMapDataRow("PacketPacketuSecInterval"))

                TimeOutToCheckSum.Text = CStr(MemoryMapDataRow("TimeOutToCheckSum"))
                mSecPauseAfterACK.Text = CStr(MemoryMapDataRow("mSecPauseAfterACK"))
                ManualOffOn.Checked = CBool(MemoryMapDataRow("ManualOffOn"))
                AllowRetry.Checked = CBool(MemoryMapDataRow("AllowRetry"))
                MaxSize.Text = CStr(MemoryMapDataRow("MaxSize"))
                TestIdDevice.Checked = CBool(MemoryMapDataRow("TestIdDevice"))
                TogetherWith.Text = CStr(MemoryMapDataRow("TogetherWith"))
                MaxShutDownTime.Text = CStr(MemoryMapDataRow("MaxShutDownTime"))

                XA_ShutDownTimeAddressBox.Text = MemoryMapDataRow("XA_ShutDownTimeAddress")
                ToolTipControlli.SetToolTip(XA_ShutDownTimeAddressBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
                G1ScalingShutDownTime.Text = MemoryMapDataRow("G1ScalingShutDownTime")
                O1ScalingShutDownTime.Text = MemoryMapDataRow("O1ScalingShutDownTime")
                G2ScalingShutDownTime.Text = MemoryMapDataRow("G2ScalingShutDownTime")
                O2ScalingShutDownTime.Text = MemoryMapDataRow("O2ScalingShutDownTime")
                FlashCodeStart.Text = MemoryMapDataRow("FlashCodeStart")
                FlashCodeSize.Text = MemoryMapDataRow("FlashCodeSize")

                ' XA_ResetECUAddress is optional in the table. When the column is absent, the box
                ' is cleared rather than keeping the previous record's address.
                If MemoryMapDataRow.Table.Columns.Contains("XA_ResetECUAddress") Then XA_ResetECUAddress.Text = MemoryMapDataRow("XA_ResetECUAddress") Else XA_ResetECUAddress.Text = ""
                ' Repeats the mode-3 visibility test from earlier, now that the reset address text
                ' is in place.
                If ModeComboBox.SelectedIndex = 3 Then
                    XA_ResetECUAddress.Visible = True
                    LabelReset.Visible = True
                Else
                    XA_ResetECUAddress.Visible = False
                    LabelReset.Visible = False
                End If

                ToolTipControlli.SetToolTip(XA_ResetECUAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS") & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))

                MaxDownloadBuffer.Text = MemoryMapDataRow("MaxDownloadBuffer")

                Comparison.Checked = CBool(MemoryMapDataRow("Comparison"))

                OutputMode.Text = MemoryMapDataRow("OutputMode")

                'External Application Path
                ExternalApplicationFileName.Text = CStr(MemoryMapDataRow("ExtApp_FileName"))
                ' As with the description, each Tag holds the column name its text was read from.
                ExternalApplicationFileName.Tag = "ExtApp_FileName"
                ExternalApplicationParameters.Text = CStr(MemoryMapDataRow("ExtApp_Parameters"))
                ExternalApplicationParameters.Tag = "ExtApp_Parameters"

                ' Learn Management START
                LearnDataGrid.Rows.Clear()
                ' Rows and columns are both cleared and rebuilt for each record. The grid then has
                ' exactly the columns listed below, with headers in the current language.
                LearnDataGrid.Columns.Clear()

                ' Each grid column is named after a memory-map table column. The fill loop below
                ' matches on these names, so renaming one breaks its value lookup.
                LearnDataGrid.Columns.Add("XA_LearnStartAddress", GetLangItem(FormName, "LEARN_BEGADD", Nothing))
                LearnDataGrid.Columns.Add("XA_LearnStopAddress", GetLangItem(FormName, "LEARN_ENDADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_LearnSizeValue", GetLangItem(FormName, "LEARN_SIZEV", Nothing))
                LearnDataGrid.Columns.Add("OffsetTInjLim", GetLangItem(FormName, "LEARN_OTINJLIM", Nothing))
                LearnDataGrid.Columns.Add("OffsetTInjLearn", GetLangItem(FormName, "LEARN_OTINJLEARN", Nothing))
                LearnDataGrid.Columns.Add("NumBrkX", GetLangItem(FormName, "LEARN_NBRKX", Nothing))
                LearnDataGrid.Columns.Add("NumBrkY", GetLangItem(FormName, "LEARN_NBRKY", Nothing))
                LearnDataGrid.Columns.Add("NumBrkT", GetLangItem(FormName, "LEARN_NBRKT", Nothing))
                LearnDataGrid.Columns.Add("NumBrkXBoost", GetLangItem(FormName, "LEARN_NBRKXBOOST", Nothing))
                LearnDataGrid.Columns.Add("NumBrkYBoost", GetLangItem(FormName, "LEARN_NBRKYBOOST", Nothing))

                LearnDataGrid.Columns.Add("XA_ResetAddress", GetLangItem(FormName, "LEARN_RESADD", Nothing))
                LearnDataGrid.Columns.Add("XA_EnableAddress", GetLangItem(FormName, "LEARN_ENAADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapValue", GetLangItem(FormName, "LEARN_OTIMAPV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapBValue", GetLangItem(FormName, "LEARN_OTIMAPBV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapCValue", GetLangItem(FormName, "LEARN_OTIMAPCV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMap3DValue", GetLangItem(FormName, "LEARN_OTIMAP3DV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetActiveTinjMapByteValue", GetLangItem(FormName, "LEARN_OATIMBV", Nothing))

                LearnDataGrid.Columns.Add("XAV_OffsetTypeMapValue", GetLangItem(FormName, "LEARN_OTYPEMAPV", Nothing))

                LearnDataGrid.Columns.Add("XA_StartBoostAddress", GetLangItem(FormName, "LEARN_BOOSTBEGADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetBoostMapValue", GetLangItem(FormName, "LEARN_BOOSTMAPOFFSET", Nothing))

                LearnDataGrid.Columns.Add("XA_DefaultStatusAddress", GetLangItem(FormName, "LEARN_DEFAULTSTATUS", Nothing))

                LearnDataGrid.Columns.Add("XA_ResetFuelLearnAddress", GetLangItem(FormName, "LEARN_RESETFUELLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetBoostLearnAddress", GetLangItem(FormName, "LEARN_RESETBOOSTLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetKnockLearnAddress", GetLangItem(FormName, "LEARN_RESETKNOCKLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ThrottlePositionLearnAddress", GetLangItem(FormName, "LEARN_RESETTHROTTLEPOSITIONLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetAllAddress", GetLangItem(FormName, "LEARN_RESETALL", Nothing))
                LearnDataGrid.Columns.Add("XA_UpdateFuelLearnAddress", GetLangItem(FormName, "LEARN_UPDATEFUELLEARN", Nothing))
                LearnDataGrid.Columns.Add("FuelLearnValueSize", GetLangItem(FormName, "LEARN_FUELLEARNVALUESIZE", Nothing))
                LearnDataGrid.Columns.Add("TInjValueSize", GetLangItem(FormName, "LEARN_TINJVALUESIZE", Nothing))

                ' A single row holds all the learn values of the current record.
                LearnDataGrid.Rows.Add()

                ' A cell is filled only when the table has a column with the same name and its
                ' value is not DBNull. For example, if XA_ResetAllAddress is missing or null, that
                ' cell stays empty.
                For Each ColumnOfLearnDataGrid As DataGridViewColumn In LearnDataGrid.Columns
                    If MemoryMapDataRow.Table.Columns.Contains(ColumnOfLearnDataGrid.Name) Then
                        If Not IsDBNull(MemoryMapDataRow(ColumnOfLearnDataGrid.Name)) Then LearnDataGrid.Rows(0).Cells(ColumnOfLearnDataGrid.Name).Value = CStr(MemoryMapDataRow(ColumnOfLearnDataGrid.Name))
                    End If
                Next
                ' Learn Management END
                VerificheInizialiAIndirizzi()

                ' The three follow-up calls run only after every control has been filled. An
                ' exception anywhere above skips all three.
                CalibrationFlagsCheckBasedOnCalibrationType(MemoryMapDataRow)

                EvidenziaPannelloCorrispondenteATipoTrasmissione()

            End If

        Catch ex As Exception
            ' The error is logged and the follow-up checks are skipped. Fields loaded before the
            ' failure keep their new values and the rest keep the previous record's.
            SuperDebugPrint(ex.Message)
            ' The flag is restored before exiting, so a failed load does not leave it set. This
            ' early exit also skips the file-name and S19 checks below.
            SetMemoryInitializing(PreviousMemoryInitializing)
            Exit Sub
        End Try
        ' These run even when no record is selected.
        VerificaNomeFileEParametri()
        ' Runs after VerificaNomeFileEParametri and before the flag is restored, so it still sees
        ' the initializing state set at the start.
        VerificaSeProporreCreazioneAutomaticaS19()
        ' Restores the caller's value on the normal path, mirroring the restore in the Catch.
        SetMemoryInitializing(PreviousMemoryInitializing)
    End Sub

#End Region


End Class
End Namespace
