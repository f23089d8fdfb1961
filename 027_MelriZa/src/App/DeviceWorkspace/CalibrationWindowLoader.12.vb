' Reloads the device list and then refreshes every loaded calibration window against its device
' database, with a wait dialog and wait cursor shown throughout. The work runs in order: each
' window's database is re-read, each updatable control's device names are re-resolved, and then
' each window is refreshed according to its mode. In normal mode, each display-type control is
' matched to a row of its device's Channels table, and the control's stored values are compared
' with that row to set a match state. In calibration mode, any previous calibration session is
' ended, the window's devices are verified, the array and chart controls are re-armed, and the
' calibration data is sent. The method then waits for acknowledgement, runs the learn-database and
' file-selection steps, writes debug snapshots when enabled, and restores the cursor and button.
Imports System.IO
Imports Nevron.Chart.WinForm
Imports System.Runtime.InteropServices
Imports TalvaLor, DorroLio
Imports CalneZa
Imports MelriZa
Imports AppData
Imports AppConfig
Imports Dialogs
Imports Messaging
Imports SharedState
Imports Communication
Imports DebugTools
Imports WindowManagement
Imports CommSettings
Imports PotentiometerCalibration

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader
    '------------------------------
    Public Sub RefreshAllDevices()


        ' Busy state and the wait dialog are set up before anything else, so both stay up across
        ' all three window loops below.
        GlobalState.SetBusy(True)
        WaitDialog.ShowWait()


        Dim i As Integer
        ' Each progress label, bar and icon in the wait dialog is reset, so progress from an
        ' earlier refresh is cleared.
        For i = 0 To UBound(WaitDialog.ProgressLabels) '4.12.041
            WaitDialog.ProgressLabels(i).Reset()
        Next

        For i = 0 To UBound(WaitDialog.ProgressBars)
            WaitDialog.ProgressBars(i).Reset()
        Next

        For i = 0 To UBound(WaitDialog.ProgressIcons)
            WaitDialog.ProgressIcons(i).Reset()
        Next

        ' The device list is reloaded first because every later name lookup
        ' (GetBaseAndCompletoFromUnknown, GetDevice_MainIndex, GetDevice_Index) reads from this
        ' table.
        MainForm.DeviceTable.LoadDeviceList(MainForm.Form1, MainForm.MAIN_RemoteDeviceManagementInterface, CommandSender.CODICEAPERTO(), False, True, False)

        ' The button stays disabled and the wait cursor stays active until the end of the method,
        ' where the saved cursor in cr is put back.
        MainForm.Button327.Enabled = False
        Dim cr As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' First pass: each loaded window that names a device database gets that database reloaded
        ' into its own Dataset. The normal and calibration branches further down read from that
        ' Dataset.
        For i = 0 To UBound(ApplicationState.FormStates)

            If ApplicationState.FormStates(i).Loaded Then
                Dim name_symbolic As String
                ' An empty DatabaseName means the window has no device, so it is skipped here.
                name_symbolic = ApplicationState.FormStates(i).update_controllo_da_vettore_DbDeviceDiverso.DatabaseName
                If name_symbolic <> "" Then
                    Dim path_and_basename As String = ""
                    Dim path_and_complete_name As String = ""
                    Dim only_complete_name As String = ""
                    Dim xml_read_flag As Boolean
                    ' The name is uppercased before it is resolved, and the three outputs receive
                    ' the base, complete and file-only names.
                    MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(UCase(ApplicationState.FormStates(i).update_controllo_da_vettore_DbDeviceDiverso.DatabaseName), path_and_basename, path_and_complete_name, only_complete_name)
                    ' The window's device data is reset before setCurrentDtb points it at the
                    ' complete path. The XML is then read into that same Dataset, so no old tables
                    ' mix with the newly read ones.
                    ApplicationState.FormStates(i).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
                    ApplicationState.FormStates(i).setCurrentDtb(MainForm.Form1, MainForm.MAIN_RemoteDeviceManagementInterface,
                                                         path_and_complete_name, MainForm.DeviceTable)
                    ' The device index passed here comes from the complete path that was resolved
                    ' just above.
                    MainForm.DeviceTable.MyReadXML_device_MACRO(MainForm.Form1, MainForm.MAIN_RemoteDeviceManagementInterface,
                                                                ApplicationState.FormStates(i).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                                MainForm.DeviceTable.GetDevice_MainIndex(path_and_complete_name), xml_read_flag, 0,
                                                                False, False, 0, 0, True, False, False, False)
                End If
            End If
        Next

        ' Second pass: each updatable control with a database name gets its stored base, path and
        ' file names re-resolved against the reloaded device list.
        For Each ctrl As CtrlWinClass In ApplicationState.CtrlCollection

            If ctrl.CtrlAggiornabile Then
                If ctrl.DbMisCompleto_get.ToUpper <> "" Then
                    Dim DEV_base_name As String = ""
                    Dim DEV_path As String = ""
                    Dim DEV_filename As String = ""
                    ' The second and third outputs, which hold the complete and file-only names in
                    ' the call above, are received here as DEV_path and DEV_filename, and
                    ' DbMis_set stores them in that order.
                    MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(ctrl.DbMisCompleto_get.ToUpper, DEV_base_name, DEV_path, DEV_filename)
                    ctrl.DbMis_set(DEV_base_name, DEV_path, DEV_filename)
                End If
            End If
        Next
        ' DEV_ioctrl is declared outside the window loop. It keeps the last resolved device base
        ' name, and controls that share the previous control's device reuse that value.
        Dim DEV_ioctrl As String = ""

        ' Third pass: each loaded window that contains objects is refreshed according to its
        ' communication submode.
        For i = 0 To UBound(ApplicationState.FormStates)

            ' namedev starts empty in each window, so the first control with a database name in
            ' each window always rebuilds the channel views.
            Dim namedev As String = ""
            If ApplicationState.FormStates(i).Loaded Then
                ' Windows with no objects are skipped completely, including the FinalizeRefresh
                ' call at the end of the loop.
                If ApplicationState.FormStates(i).QuantitaOggettiFinestra > 0 Then
                    Dim CalibrationModality As DisplayFormStateClass.DISPLAYFORMMODE
                    CalibrationModality = ApplicationState.FormStates(i).Sottomodalita_comunicazione


                    ' Only the two normal submodes and the calibration submode do any work here.
                    ' Any other submode goes straight to FinalizeRefresh.
                    Select Case CalibrationModality
                        Case DisplayFormStateClass.DISPLAYFORMMODE.NORMAL, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_NORMALE
                            '******************************************************************************
                            '*
                            '*   NORMAL
                            '*
                            '******************************************************************************
                            Dim elf_oriented As Boolean
                            ' These flags and the tables and views below are declared outside the
                            ' control loop. Consecutive controls on the same device therefore
                            ' reuse the views that were built for the first of them.
                            Dim has_maxgraph As Boolean
                            Dim has_mingraph As Boolean
                            Dim has_elfvartype As Boolean
                            ' start_time is used only to measure the elapsed ticks that are
                            ' printed after the control loop.
                            Dim start_time As Long = Environment.TickCount
                            Dim dt_channels As DataTable = Nothing
                            Dim dt_even As DataTable = Nothing
                            Dim dt_odd As DataTable = Nothing
                            Dim dv_all As DataView = Nothing
                            Dim dv_even As DataView = Nothing
                            Dim dv_odd As DataView = Nothing

                            ' A control is processed only if it belongs to window i and is both
                            ' enabled for communication and updatable.
                            For Each dc As CtrlWinClass In ApplicationState.CtrlCollection
                                Dim has_validated As Boolean
                                If dc.windowindex = i Then
                                    If dc.AbilitatoAllaComunicazione Then
                                        If dc.CtrlAggiornabile Then
                                            Select Case dc.tipo
                                                ' Only these six control types are refreshed in
                                                ' normal mode. Any other type in the window is left
                                                ' untouched.
                                                Case eTypeCtrl.TYPE_DISPLAY, eTypeCtrl.TYPE_BAR, eTypeCtrl.TYPE_GAUGE, eTypeCtrl.TYPE_POTENTIOMETER, eTypeCtrl.TYPE_LED, eTypeCtrl.TYPE_LABEL
                                                    ' Both the match state and the byte count are reset
                                                    ' first. A control that never reaches a successful
                                                    ' lookup therefore stays at 0, and later steps raise
                                                    ' the state to 1 (differs from the database) or 2
                                                    ' (no single matching row).
                                                    dc.CondizioneRispettoADatabase = 0
                                                    dc.DtbNByte = 0
                                                    If dc.tipo = eTypeCtrl.TYPE_POTENTIOMETER Then
                                                        Dim pot_ok As Boolean
                                                        ' The potentiometer object is fetched by the
                                                        ' control's key. When pot_ok is False it is neither
                                                        ' reinitialised nor marked, but the control is still
                                                        ' refreshed.
                                                        Dim pot As Controllo_tipo_potenziometro = ApplicationState.WindowHandlers(dc.windowindex).GetPotentiometer(dc.MyKeyInCollection, pot_ok)
                                                        If pot_ok Then
                                                            pot.Inizializza()
                                                            pot.tabellaCollegatacaricataCorrettamente = False
                                                        End If
                                                    End If
                                                    ' A control with a blank database name only gets the
                                                    ' resets above. Its address recalculation and
                                                    ' resizing further down are skipped as well.
                                                    If Trim(dc.DbMisCompleto_get) <> "" Then
                                                        ' The views are rebuilt only when the device differs
                                                        ' from the previous control's device. For example,
                                                        ' controls on devices A, A, B, A build views three
                                                        ' times, and the second A reuses the first one's
                                                        ' views.
                                                        If UCase(dc.DbMisCompleto_get) <> namedev Then
                                                            DEV_ioctrl = dc.DbMisBasePuro_get
                                                            ' A DevIDVAR entry is created the first time a
                                                            ' device base name is seen, and its static table
                                                            ' start address is initialised.
                                                            If Not MainForm.CommChannels(0).ECTCommObj.DevIDVAR.ContainsKey(DEV_ioctrl) Then
                                                                Dim new_map As New DeviceMapClass
                                                                MainForm.CommChannels(0).ECTCommObj.DevIDVAR.Add(DEV_ioctrl, new_map)
                                                                MainForm.CommChannels(0).ECTCommObj.DevIDVAR(DEV_ioctrl).StaticTableStartAddress.Initialize()
                                                            End If
                                                            ' dv_all is cleared before setCurrentDtb. If that
                                                            ' call fails, dv_all stays Nothing, and because
                                                            ' namedev is still updated below, every following
                                                            ' control on the same device skips the lookup.
                                                            dv_all = Nothing
                                                            If ApplicationState.FormStates(dc.windowindex).setCurrentDtb(MainForm.Form1, MainForm.MAIN_RemoteDeviceManagementInterface, dc.DbMisCompleto_get, MainForm.DeviceTable) Then
                                                                MainForm.CommChannels(0).ECTCommObj.DevIDVAR(DEV_ioctrl).SourceName = ""
                                                                ' The device's main properties are loaded into the
                                                                ' communication object under DEV_ioctrl, using this
                                                                ' window's Dataset and encryption flag. The
                                                                ' ElfOriented value read next depends on this call.
                                                                DeviceProperties.GetMainDevicePropertiesByDeviceIndex(MainForm.DeviceTable, MainForm.CommChannels(0).ECTCommObj, CommModes.CurrentMode, ApplicationState.IsOnline, False, True, True,
                                                                                                                      ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                                                                                      ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted,
                                                                                                                      DEV_ioctrl, MainForm.DeviceTable.GetDevice_Index(dc.DbMisCompleto_get))
                                                                elf_oriented = MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented
                                                                dt_channels = ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")
                                                                ' These optional columns are checked once per
                                                                ' device. The row fields that are read later depend
                                                                ' on whether each column exists.
                                                                has_maxgraph = dt_channels.Columns.Contains("MaxGraph")
                                                                has_mingraph = dt_channels.Columns.Contains("MinGraph")
                                                                has_validated = dt_channels.Columns.Contains("Validated")
                                                                has_elfvartype = dt_channels.Columns.Contains("ELFVarType")
                                                                ' Channels are split by the parity of Type:
                                                                ' potentiometers are looked up in the odd view, all
                                                                ' other types in the even view. For example, Type 3
                                                                ' falls in the odd view and Type 4 in the even view.
                                                                ' ELF devices also require Validated = True and key
                                                                ' on FactoryName, while static-table devices key on
                                                                ' TabAdr.
                                                                If elf_oriented Then
                                                                    ' Each view gets its own copy of Channels, filled
                                                                    ' through CopyTables with the filter. The RowFilter
                                                                    ' and Sort changes below therefore act on these
                                                                    ' copies and not on the Dataset's own table.
                                                                    dt_even = dt_channels.Copy()
                                                                    DataSetUtilitiesModule.CopyTables(dt_channels, dt_even, "(Validated = True) AND ((Type % 2 = 0))")
                                                                    dv_even = New DataView(dt_even, "", "FactoryName", DataViewRowState.CurrentRows)
                                                                    dt_odd = dt_channels.Copy()
                                                                    DataSetUtilitiesModule.CopyTables(dt_channels, dt_odd, "(Validated = True) AND (Type % 2 = 1)")
                                                                    dv_odd = New DataView(dt_odd, "", "FactoryName", DataViewRowState.CurrentRows)
                                                                    ' dv_all is used below only as a sign that the views
                                                                    ' for the current device were built.
                                                                    dt_channels = dt_channels.Copy()
                                                                    dv_all = New DataView(dt_channels, "", "FactoryName", DataViewRowState.CurrentRows)
                                                                Else
                                                                    dt_even = dt_channels.Copy()
                                                                    DataSetUtilitiesModule.CopyTables(dt_channels, dt_even, "((Type % 2 = 0))")
                                                                    dv_even = New DataView(dt_even, "", "TabAdr", DataViewRowState.CurrentRows)
                                                                    dt_odd = dt_channels.Copy()
                                                                    DataSetUtilitiesModule.CopyTables(dt_channels, dt_odd, "(Type % 2 = 1)")
                                                                    dv_odd = New DataView(dt_odd, "", "TabAdr", DataViewRowState.CurrentRows)
                                                                    dt_channels = dt_channels.Copy()
                                                                    dv_all = New DataView(dt_channels, "", "TabAdr", DataViewRowState.CurrentRows)
                                                                End If
                                                            End If
                                                            ' namedev is updated whether or not setCurrentDtb
                                                            ' succeeded.
                                                            namedev = UCase(dc.DbMisCompleto_get)
                                                        End If
                                                        ' When the device matches the previous control's
                                                        ' device, DEV_ioctrl still holds the base name from
                                                        ' that earlier control.
                                                        dc.DbMisBasePuro_set(DEV_ioctrl)
                                                        ' In Visual Basic, And binds tighter than Or, so
                                                        ' this reads as "ELF device with an ELF address, or
                                                        ' static device with a static-table address". A
                                                        ' control whose address type doesn't fit its device
                                                        ' keeps match state 0.
                                                        If dv_all IsNot Nothing AndAlso (elf_oriented And dc.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ADDRESS_ELF Or Not elf_oriented And dc.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ADDRESS_STATIC_TABLE) Then
                                                            Dim rows_found() As DataRowView
                                                            If elf_oriented Then
                                                                Dim filter_elf As String = ""
                                                                If dc.tipo = eTypeCtrl.TYPE_POTENTIOMETER Then
                                                                    ' Single quotes are doubled so the name parses as a
                                                                    ' filter literal. For example, A'B becomes 'A''B'.
                                                                    filter_elf = "(FactoryName = '" & Replace(dc.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "')"
                                                                    ' RowFilter narrows the view and Sort sets the key.
                                                                    ' FindRows searches on the Sort key, so Sort must
                                                                    ' name the same column as the value being searched
                                                                    ' for.
                                                                    dv_odd.RowFilter = filter_elf
                                                                    dv_odd.Sort = "FactoryName"
                                                                    rows_found = dv_odd.FindRows(New Object() {dc.VarAddressAndSize.VarSource.FactoryName})
                                                                Else
                                                                    filter_elf = "(FactoryName = '" & Replace(dc.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "')"
                                                                    dv_even.RowFilter = filter_elf
                                                                    dv_even.Sort = "FactoryName"
                                                                    rows_found = dv_even.FindRows(New Object() {dc.VarAddressAndSize.VarSource.FactoryName})
                                                                End If
                                                                ' On the ELF path only, rows_found is passed through
                                                                ' this call with the FactoryName column and value
                                                                ' before the row count is tested.
                                                                CommonModuleAC.RiduciRigheInBaseACase2(rows_found, "FactoryName", dc.VarAddressAndSize.VarSource.FactoryName, False)
                                                            Else
                                                                Dim filter_tab As String = ""
                                                                If dc.tipo = eTypeCtrl.TYPE_POTENTIOMETER Then
                                                                    ' On static-table devices the match is on the
                                                                    ' numeric TabAdr, using the control's static table
                                                                    ' index.
                                                                    filter_tab = "(TabAdr = " & CStr(dc.VarAddressAndSize.VarSource.StaticTableIndex) & ")"
                                                                    dv_odd.RowFilter = filter_tab
                                                                    dv_odd.Sort = "TabAdr"
                                                                    rows_found = dv_odd.FindRows(New Object() {dc.VarAddressAndSize.VarSource.StaticTableIndex})
                                                                Else
                                                                    filter_tab = "(TabAdr = " & CStr(dc.VarAddressAndSize.VarSource.StaticTableIndex) & ")"
                                                                    dv_even.RowFilter = filter_tab
                                                                    dv_even.Sort = "TabAdr"
                                                                    rows_found = dv_even.FindRows(New Object() {dc.VarAddressAndSize.VarSource.StaticTableIndex})
                                                                End If
                                                            End If
                                                            ' Exactly one matching row: every database field is
                                                            ' loaded, and the control is then compared with its
                                                            ' own custom values.
                                                            If rows_found.Length = 1 Then
                                                                ' Str(0) gives " 0" with a leading space, and Trim
                                                                ' removes it, so the column read is VarNameL0. The
                                                                ' same pattern gives VarNameL1 for the second
                                                                ' language.
                                                                dc.DtbTitle(0) = CStr(rows_found(0)("VarNameL" & Trim(Str(0))))
                                                                dc.DtbTitle(1) = CStr(rows_found(0)("VarNameL" & Trim(Str(1))))
                                                                dc.DtbDescription(0) = CStr(rows_found(0)("DescL" & Trim(Str(0))))
                                                                dc.DtbDescription(1) = CStr(rows_found(0)("DescL" & Trim(Str(1))))
                                                                dc.DtbChannelIndex = CInt(rows_found(0)("TabAdr"))
                                                                dc.DtbNByte = CInt(rows_found(0)("NByte"))
                                                                ' On ELF devices the address is re-tagged as ELF,
                                                                ' and the designed size is set to the row's byte
                                                                ' count for the current online state.
                                                                If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented Then
                                                                    dc.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ADDRESS_ELF
                                                                    dc.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationState.IsOnline) = dc.DtbNByte
                                                                End If
                                                                dc.DtbFormat = CStr(rows_found(0)("Format"))
                                                                dc.DtbAuxiliaryText = CStr(rows_found(0)("Unit"))
                                                                Dim g1 As Double = 0
                                                                Dim g2 As Double = 0
                                                                Dim o1 As Double = 0
                                                                Dim o2 As Double = 0
                                                                ' The scaling outputs come back in the order g1, o1,
                                                                ' g2, o2, which is not the order they are assigned
                                                                ' below.
                                                                EvneZa.GetScalingParameters(rows_found(0), ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", g1, o1, g2, o2)
                                                                dc.DtbG1 = g1
                                                                dc.DtbG2 = g2
                                                                dc.DtbO1 = o1
                                                                dc.DtbO2 = o2
                                                                ' The graph limits change only when the column
                                                                ' exists and the value is not null. Otherwise the
                                                                ' control keeps its previous limits.
                                                                If has_maxgraph Then If Not IsDBNull(rows_found(0)("MaxGraph")) Then dc.DtbLimMaximumIng = CDbl(rows_found(0)("MaxGraph"))
                                                                If has_mingraph Then If Not IsDBNull(rows_found(0)("MinGraph")) Then dc.DtbLimMinimumIng = CDbl(rows_found(0)("MinGraph"))
                                                                ' If the WriteDefaultValueIfDisabled column is
                                                                ' missing, BoolFieldIfExists falls back to False,
                                                                ' which is stored as 0.
                                                                dc.DtbDatoDefaultInBinario_positivo = CULng(rows_found(0)("Default"))
                                                                dc.DtbSpedDefaultSeDisab = MathModule.BoolToInt01(DataSetUtilitiesModule.BoolFieldIfExists(rows_found(0), "WriteDefaultValueIfDisabled", False))
                                                                ' Type is normalised: 1 becomes 0, and any type that
                                                                ' IsSigned accepts becomes 256. For example, Type 1
                                                                ' ends as 0 and is then tested by IsSigned as 0.
                                                                dc.DtbConversionANDType = CInt(rows_found(0)("Type"))
                                                                If dc.DtbConversionANDType = 1 Then dc.DtbConversionANDType = 0
                                                                If EvneZa.IsSigned(dc.DtbConversionANDType) Then dc.DtbConversionANDType = 256
                                                                If has_elfvartype Then
                                                                    dc.DtbELFVarType = CByte(rows_found(0)("ELFVarType"))
                                                                Else
                                                                    dc.DtbELFVarType = 0
                                                                End If
                                                                ' LED and label controls are never compared, so
                                                                ' their match state stays 0 after a single-row
                                                                ' match.
                                                                Select Case dc.tipo
                                                                    Case eTypeCtrl.TYPE_LED, eTypeCtrl.TYPE_LABEL
                                                                    Case eTypeCtrl.TYPE_POTENTIOMETER
                                                                        If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented Then dc.VarAddressAndSize.VarSource.CustomSize(ApplicationState.IsOnline) = dc.DtbNByte
                                                                        ' Gains and offsets count as different only beyond
                                                                        ' 0.0001. For example, a database G1 of 1.0 against
                                                                        ' a custom G1 of 1.00005 differs by 0.00005 and does
                                                                        ' not count. The unit text is compared after
                                                                        ' trimming and uppercasing.
                                                                        If Math.Abs(dc.DtbG1 - dc.CustomG1) > 0.0001 Or Math.Abs(dc.DtbG2 - dc.CustomG2) > 0.0001 Or Math.Abs(dc.DtbO1 - dc.CustomO1) > 0.0001 Or Math.Abs(dc.DtbO2 - dc.CustomO2) > 0.0001 Or
                                                                           Trim(UCase(dc.DtbAuxiliaryText)) <> Trim(UCase(dc.CustomAuxiliaryText)) Or
                                                                           Not (EvneZa.IsSigned(dc.DtbConversionANDType) = EvneZa.IsSigned(dc.CustomConversionANDType)) Or
                                                                           Not (dc.DtbDatoDefaultInBinario_positivo = dc.CustomDatoDefaultInBinario_positivo) Or
                                                                           Not (dc.DtbSpedDefaultSeDisab = dc.CustomSpedDefaultSeDisab) Then dc.CondizioneRispettoADatabase = 1
                                                                    Case Else
                                                                        If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented Then dc.VarAddressAndSize.VarSource.CustomSize(ApplicationState.IsOnline) = dc.DtbNByte
                                                                        ' For types other than potentiometers the comparison
                                                                        ' is the same, except that the default value and the
                                                                        ' send-default-if-disabled flag are left out.
                                                                        If Math.Abs(dc.DtbG1 - dc.CustomG1) > 0.0001 Or Math.Abs(dc.DtbG2 - dc.CustomG2) > 0.0001 Or Math.Abs(dc.DtbO1 - dc.CustomO1) > 0.0001 Or Math.Abs(dc.DtbO2 - dc.CustomO2) > 0.0001 Or
                                                                           Trim(UCase(dc.DtbAuxiliaryText)) <> Trim(UCase(dc.CustomAuxiliaryText)) Or
                                                                           Not (EvneZa.IsSigned(dc.DtbConversionANDType) = EvneZa.IsSigned(dc.CustomConversionANDType)) Then dc.CondizioneRispettoADatabase = 1
                                                                End Select
                                                                ' ResolveCalibrationType runs after every database
                                                                ' field has been set, so it sees the values that
                                                                ' were just loaded.
                                                                If dc.tipo = eTypeCtrl.TYPE_POTENTIOMETER Then TableDisplayModule.ResolveCalibrationType(dc.windowindex, ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, dc)
                                                            Else
                                                                ' No matching row: the text fields are cleared and
                                                                ' the control is marked 2. Its numeric fields keep
                                                                ' their previous values.
                                                                If rows_found.Length = 0 Then
                                                                    dc.DtbTitle(0) = ""
                                                                    dc.DtbTitle(1) = ""
                                                                    dc.DtbDescription(0) = ""
                                                                    dc.DtbDescription(1) = ""
                                                                    dc.DtbFormat = ""
                                                                    dc.DtbAuxiliaryText = ""
                                                                    dc.CondizioneRispettoADatabase = 2
                                                                Else
                                                                    dc.VarAddressAndSize.VarSource.FactoryName = CStr(rows_found(0)("FactoryName"))
                                                                    dc.DtbTitle(0) = CStr(rows_found(0)("VarNameL" & Trim(Str(0))))
                                                                    dc.DtbDescription(0) = CStr(rows_found(0)("DescL" & Trim(Str(0))))
                                                                    dc.DtbTitle(1) = CStr(rows_found(0)("VarNameL" & Trim(Str(1))))
                                                                    dc.DtbDescription(1) = CStr(rows_found(0)("DescL" & Trim(Str(1))))
                                                                    Dim g1 As Double = 0
                                                                    Dim g2 As Double = 0
                                                                    Dim o1 As Double = 0
                                                                    Dim o2 As Double = 0
                                                                    EvneZa.GetScalingParameters(rows_found(0), ApplicationState.FormStates(dc.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", g1, o1, g2, o2)
                                                                    dc.DtbG1 = g1
                                                                    dc.DtbO1 = o1
                                                                    dc.DtbG2 = g2
                                                                    dc.DtbO2 = o2
                                                                    ' On this path the graph limits are read with Val
                                                                    ' instead of CDbl.
                                                                    If has_mingraph Then If Not IsDBNull(rows_found(0)("MinGraph")) Then dc.DtbLimMinimumIng = Val(rows_found(0)("MinGraph"))
                                                                    If has_maxgraph Then If Not IsDBNull(rows_found(0)("MaxGraph")) Then dc.DtbLimMaximumIng = Val(rows_found(0)("MaxGraph"))
                                                                    dc.DtbAuxiliaryText = Trim(CStr(rows_found(0)("Unit")))
                                                                    dc.DtbConversionANDType = CInt(rows_found(0)("Type"))
                                                                    If dc.DtbConversionANDType = 1 Then dc.DtbConversionANDType = 0
                                                                    If has_elfvartype Then
                                                                        dc.DtbELFVarType = CByte(rows_found(0)("ELFVarType"))
                                                                    Else
                                                                        dc.DtbELFVarType = 0
                                                                    End If
                                                                    dc.DtbFormat = CStr(rows_found(0)("Format"))
                                                                    dc.DtbChannelIndex = CInt(rows_found(0)("TabAdr"))
                                                                    dc.DtbNByte = CInt(rows_found(0)("NByte"))
                                                                    If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented Then
                                                                        dc.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ADDRESS_ELF
                                                                        dc.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationState.IsOnline) = dc.DtbNByte
                                                                    End If
                                                                    Select Case dc.tipo
                                                                        Case eTypeCtrl.TYPE_LED, eTypeCtrl.TYPE_LABEL
                                                                        Case Else
                                                                            If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(dc.DbMisBasePuro_get).ElfOriented Then dc.VarAddressAndSize.VarSource.CustomSize(ApplicationState.IsOnline) = dc.DtbNByte
                                                                    End Select
                                                                    dc.CondizioneRispettoADatabase = 2
                                                                End If
                                                            End If
                                                        End If
                                                        ' The address and size are recalculated for every
                                                        ' control that has a database name, whether or not a
                                                        ' row was found.
                                                        dc.VarAddressAndSize.RicalcolaIndirizzoASize(MainForm.CommChannels(0).ECTCommObj, dc.DbMisBasePuro_get, ApplicationState.IsOnline)
                                                        ' The control's texts and layout are then redrawn
                                                        ' from the values it now holds.
                                                        ApplicationState.WindowHandlers(dc.windowindex).DtbVis_txt_setAndSizeObjects(True, dc, -1, False, False, True)
                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            Next
                            ' TickCount difference in milliseconds between the start of the
                            ' window's control loop and this point.
                            CommonModuleAC.SuperDebugPrint("tempo di refresh :" & CStr(Environment.TickCount - start_time))
                            ' SetState is called with the same arguments both before and after the
                            ' caption, redraw and clearing steps.
                            ApplicationState.WindowHandlers(i).SetState(3, False)
                            RefreshStatusBarItems(i)
                            ApplicationState.WindowHandlers(i).UpdateCaption("", False)
                            ApplicationState.WindowHandlers(i).RedrawControls()
                            ' Selection and the window's copied controls are cleared, so neither
                            ' keeps referring to controls that were just rebuilt.
                            GlobalState.SelectedControl = Nothing
                            ApplicationState.WindowHandlers(i).CopiedControls.Clear()
                            ApplicationState.WindowHandlers(i).SetState(3, False)

                        ' Calibration mode: end any old session, verify the window's devices,
                        ' re-arm the array and chart controls, then send the calibration data.
                        Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                            '****************************************************************************************
                            '*
                            '*   CALIBRATION
                            '*
                            '
                            '*  1- avvio:   cancello tutti i valori in area C
                            '*              rileggo tutti valori da arrayclass ( vedi sotto )
                            '*              e li invio ai controlli grafici.
                            '*
                            '*      a-  visualizzo Controlli Grafici di area visible
                            '*
                            '*      b-  Inizializzo CalibrationArray (lo swappiamo o rieseguiamo la lettura)
                            '*              vedi la sendgr
                            '*
                            '*      C-  viene spedita la sincronizzazione per il
                            '*      cronometraggio dei messaggi in ingresso nell'interrupt
                            '*
                            '*      D-  viene avviato il timer di cronometraggio
                            '*      per aggiornare solo i controlli di C diversi da grafici
                            '*      con sottomodalita basics
                            '****************************************************************************************
                            'aggiunto 4.12.043
                            If New String(ApplicationState.FormStates(i).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                                'se esiste una passaggio vecchio termino lo stato e azzero l'handle

                                CommandSender.Attesa_ACK_inviocomando(ApplicationState.FormStates(i).CalibrazionePassaggio, 1150, Nothing)
                                ' The old session is acknowledged and then reinitialised before a
                                ' new calibration is started below.
                                ApplicationState.FormStates(i).CalibrazionePassaggio.Initialize()
                            End If

                            ' ok_calibration is cleared only on the device verification failure
                            ' path, and it decides whether calibration data is sent.
                            Dim ok_calibration As Boolean = True
                            ' DeviceParametersOk is cleared at the start of every calibration
                            ' refresh.
                            ApplicationState.FormStates(i).Base.DeviceParametersOk = False
                            WaitDialog.SetCurrentWindow(i, MainForm.GetWindowName(i))

                            Dim tst As New List(Of String)
                            ' VerifyDevices collects messages in tst. Even when it returns True,
                            ' tst may contain messages, and those are shown after the control
                            ' loop.
                            If ApplicationState.WindowHandlers(i).VerifyDevices(tst) Then
                                For Each cntrl As CtrlWinClass In ApplicationState.CtrlCollection
                                    If cntrl.windowindex = i Then

                                        If cntrl.CtrlAggiornabile Then
                                            Select Case cntrl.tipo

                                                ' Calibration array controls are laid out first.
                                                ' Their array is then reset to stability 0 and
                                                ' re-read from the device under the control's
                                                ' display title.
                                                Case eTypeCtrl.TYPE_TAB_VAR_COLLECTION, eTypeCtrl.TYPE_TAB_ELF_COLLECTION
                                                    Dim cls As WindowHandler = ApplicationState.WindowHandlers(cntrl.windowindex)
                                                    cls.DtbVis_txt_setAndSizeObjects(True, cntrl, -1, False, True, True)
                                                    Dim ok As Boolean
                                                    Dim arr As Controllo_tipo_CalibrationArray = ApplicationState.WindowHandlers(cntrl.windowindex).GetCalibrationArray(cntrl.MyKeyInCollection, ok)
                                                    If ok Then

                                                        Dim filtro_in_stringhe_vere As Boolean = False
                                                        ' First-run is set and layout reset is cleared
                                                        ' before refreshdacentralina runs.
                                                        cntrl.CalibrationArray_First_Run = True
                                                        cntrl.CalibrationArray_Reset_Layout = False
                                                        arr.Stability = 0
                                                        Dim DEV_base_name As String = GetDisplayTitle(cntrl)

                                                        arr.refreshdacentralina(DEV_base_name, filtro_in_stringhe_vere)
                                                        ' A partially-in-progress array gets LastReadTime
                                                        ' stamped, which starts the timing for the reads
                                                        ' that continue on their own.
                                                        If arr.Stability = ECTConst.ArrayStabilitylevels.ARRAY_PARTIALLY_IN_PROGRESS Then
                                                            'faccio partire il cronometro e lede letture partono da sole nell'interrupt
                                                            cntrl.LastReadTime = Environment.TickCount
                                                        End If

                                                    End If


                                                ' Chart controls have their text widths zeroed
                                                ' before layout, are switched to continuous reading,
                                                ' and have their last read result cleared.
                                                Case eTypeCtrl.TYPE_CHART_ELF_20, eTypeCtrl.TYPE_CHART_STATIC
                                                    cntrl.LarghezzaTesto1 = 0
                                                    cntrl.LarghezzaTesto2 = 0
                                                    cntrl.LarghezzaTestoV = 0

                                                    ApplicationState.WindowHandlers(cntrl.windowindex).DtbVis_txt_setAndSizeObjects(True, cntrl, -1, False, True, True)
                                                    cntrl.SettaLetturaContinua()
                                                    cntrl.RisultatoUltimaLettura = False '4.12.002 aggiunto per provare la scomparsa
                                                    Exit Select

                                            End Select

                                        End If


                                    End If
                                Next

                                ' Collected verification messages are joined with line breaks into
                                ' a single entry and shown in one box.
                                If tst.Count > 0 Then
                                    Dim tst1 As String = String.Join(vbCrLf, tst.ToArray)
                                    Dim tst22() As String = {tst1}
                                    MessageBoxHelper.notFoundDeviceMessages(MainForm.Form1, MainForm.MAIN_msg_font_name, MainForm.MAIN_msg_font_size, ApplicationState.LanguageIndex, MsgBoxStyle.OkOnly, 51, tst22)
                                End If

                                RefreshStatusBarItems(i)
                                ' Unlike normal mode, the caption is updated here only when the
                                ' application is online.
                                If ApplicationState.IsOnline Then ApplicationState.WindowHandlers(i).UpdateCaption("", False)
                                ApplicationState.WindowHandlers(i).RedrawControls()
                                GlobalState.SelectedControl = Nothing


                                '4.12.001 per lacopy/paste
                                ApplicationState.WindowHandlers(i).CopiedControls.Clear()


                                ApplicationState.WindowHandlers(i).SetState(3, False)
                            Else
                                ' Verification failed: the message number shown depends on the
                                ' window's calibration list type. The window is then reset and no
                                ' calibration data is sent.
                                Dim tst1 As String = String.Join(vbCrLf, tst.ToArray)
                                Dim tst22() As String = {tst1}
                                Select Case ApplicationState.FormStates(i).CalibrationListType
                                    Case eTypeCtrl.TYPE_TAB_VAR_COLLECTION
                                        MessageBoxHelper.notFoundDeviceMessages(MainForm.Form1, MainForm.MAIN_msg_font_name, MainForm.MAIN_msg_font_size, ApplicationState.LanguageIndex, MsgBoxStyle.OkOnly, 52, tst22)
                                    Case eTypeCtrl.TYPE_TAB_ELF_COLLECTION
                                        MessageBoxHelper.notFoundDeviceMessages(MainForm.Form1, MainForm.MAIN_msg_font_name, MainForm.MAIN_msg_font_size, ApplicationState.LanguageIndex, MsgBoxStyle.OkOnly, 53, tst22)
                                    Case Else
                                        MessageBoxHelper.notFoundDeviceMessages(MainForm.Form1, MainForm.MAIN_msg_font_name, MainForm.MAIN_msg_font_size, ApplicationState.LanguageIndex, MsgBoxStyle.OkOnly, 54, tst22)
                                End Select
                                ApplicationState.WindowHandlers(i).ResetWindow()
                                ok_calibration = False
                            End If

                            If ok_calibration Then
                                Dim dev_base As String = ""
                                Dim dev_complete As String = ""
                                Dim dev_file As String = ""
                                Dim idx_base As Integer = -1
                                Dim idx_full As Integer = -1
                                ' The window's database name is resolved, and the extension is
                                ' removed from the base name so it can be compared with the
                                ' Devices table.
                                MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(ApplicationState.FormStates(i).update_controllo_da_vettore_DbDeviceDiverso.DatabaseName, dev_base, dev_complete, dev_file)
                                dev_base = Path.GetFileNameWithoutExtension(dev_base)
                                Dim k As Integer
                                ' The scan takes the first exact, case-sensitive DeviceName match.
                                For k = 0 To MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows.Count - 1
                                    If CStr(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(k)("DeviceName")) = dev_base Then
                                        idx_base = k
                                        Exit For
                                    End If
                                Next
                                ' If no device matches, both indices are stored as -1 and the
                                ' short names and full file name keep their previous values.
                                If Not (idx_base < 0) Then
                                    Dim path_and_base As String = MainForm.DeviceTable.GetDevice_PathAndBaseName(idx_base)
                                    idx_full = MainForm.DeviceTable.GetDevice_MainIndex(path_and_base)
                                    Dim path_and_complete As String = MainForm.DeviceTable.GetDevice_PathAndCompleteName(idx_full)
                                    Dim short_name_full As String = Path.GetFileNameWithoutExtension(path_and_complete)
                                    ApplicationState.FormStates(i).Base.DeviceShortName_base = dev_base
                                    ApplicationState.FormStates(i).Base.DeviceShortName_full = short_name_full
                                    ApplicationState.FormStates(i).Base.DeviceCompleFileName_full = path_and_complete
                                End If
                                ApplicationState.FormStates(i).Base.IndiceDevice_Base = idx_base
                                ApplicationState.FormStates(i).Base.IndiceDevice_full = idx_full
                                ' The calibration data is sent before the window's calibration
                                ' refresh is started.
                                SendDeviceCalibrationData(i)
                                ApplicationState.WindowHandlers(i).StartCalibrationRefresh()
                            End If

                    End Select


                    ' Runs for every loaded window with objects, whatever its submode.
                    ApplicationState.WindowHandlers(i).FinalizeRefresh(False, True)

                End If


            End If
        Next

        ' These final steps run once, after every window has been processed.
        WaitDialog.RemoveZOrder()

        ' The wait uses the same 1150 value that is passed when the old calibration session is
        ' ended above.
        WaitDialog.WaitForAck(1150)
        FindLearnDatabase()

        SelectDatabaseFile()


        ' Log and trace snapshots are written independently, so both are written when both flags
        ' are set.
        If DebugFlags.LogEnabled Then DebugFlags.WriteSnapshot(False)
        If DebugFlags.TraceEnabled Then DebugFlags.WriteSnapshot(True)
        ' The cursor saved at the start is restored and the disabled button is re-enabled.
        System.Windows.Forms.Cursor.Current = cr
        MainForm.Button327.Enabled = True
    End Sub
    '-----------------------------

End Module
End Namespace
