' Keeps the controls of each window in step with their device channel databases.
' RenumberControlsOrder gives the updatable controls of a window unique, gap-free write orders,
' and NextControlId hands out new IDs. LoadControlFromDatabase opens a control's channel database
' and copies colours and one channel row into the control's Dtb fields, and from there into its
' Custom fields. The Set*IfChanged helpers OR each change into the caller's flag.
' LoadColorSettings fills the shared colour fields that ApplyMeasureColors and ApplyValueColors
' then read. ResetUpdateState consumes and clears the module flags FlagBits, IsLocked and
' IsRunning.
Imports TalvaLor
Imports DorroLio
Imports GallaNor
Imports CalneZa
Imports DevComponents.DotNetBar
Imports System.Drawing.Imaging
Imports MelriZa
Imports MelriZaCommon

Namespace App.DeviceStatus
Partial Module CalibrationTools

    ''' <summary>
    ''' ApplyBackground does nothing while this is Nothing, so it must be assigned before the first
    ''' call.
    ''' </summary>
    Public BackgroundControl As Control
    ''' <summary>
    ''' ResetUpdateState refreshes the calibration graphs only when this is 1 and IsLocked is True,
    ''' and it always sets it back to 0.
    ''' </summary>
    Public FlagBits As Byte
    Public IsLocked As Boolean
    ''' <summary>
    ''' Index into ItemControllers whose graphs ResetUpdateState refreshes; unlike the other flags
    ''' it is never cleared there.
    ''' </summary>
    Public Offset As Integer
    Public IsRunning As Boolean

#Region "metodi aggiunti per FILTRO SORGENTI"

    ''' <summary>
    ''' Works in three passes over the updatable controls of one window; other controls are ignored.
    ''' Pass one gives each zero order the control's ID and records the highest order and the count.
    ''' Pass two moves each duplicate above the maximum. Pass three, only when the maximum exceeds
    ''' the count, packs orders into 1..n by sorted rank. Example: orders 0 (ID 5), 2, 2 become 5,
    ''' 2, 2, with max 5 and count 3. Pass two turns the second 2 into 6, and pass three maps the
    ''' sorted [2, 5, 6] to 1, 2, 3.
    ''' </summary>
    Public Sub RenumberControlsOrder(ByVal prmWindowIndex As Integer)
        Dim NumeroOggetti As Integer = 0
        Dim ValoreMassimo As Integer = 0

        If ControlCache.ContainsKey(prmWindowIndex) Then
            For Each ctrl In ControlCache(prmWindowIndex).Values
                If ctrl.CtrlAggiornabile Then
                    If ctrl.OrdineScritturaPerLogStoreEChart = 0 Then
                        ctrl.OrdineScritturaPerLogStoreEChart = ctrl.ID
                    End If
                    If ValoreMassimo < ctrl.OrdineScritturaPerLogStoreEChart Then
                        ValoreMassimo = ctrl.OrdineScritturaPerLogStoreEChart
                    End If
                    NumeroOggetti += 1
                End If
            Next
        End If

        If ControlCache.ContainsKey(prmWindowIndex) Then
            For Each ctrl1 In ControlCache(prmWindowIndex).Values
                If ctrl1.CtrlAggiornabile Then
                    ' ctrl1 is compared with every other updatable control. On its first clash it
                    ' takes a fresh ValoreMassimo + 1, which no control holds yet, so the new
                    ' value cannot clash again.
                    For Each ctrl2 In ControlCache(prmWindowIndex).Values
                        If ctrl2.CtrlAggiornabile Then
                            If ctrl1.ID <> ctrl2.ID Then
                                If ctrl1.OrdineScritturaPerLogStoreEChart = ctrl2.OrdineScritturaPerLogStoreEChart Then
                                    ValoreMassimo += 1
                                    ctrl1.OrdineScritturaPerLogStoreEChart = ValoreMassimo
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' When the maximum equals the count, the orders are already unique and can only be exactly
        ' 1..n, so no packing is needed.
        If ValoreMassimo > NumeroOggetti Then
            'ho dei buchi che vanno tappati
            Dim ord As New List(Of Integer)
            ord.Clear()
            If ControlCache.ContainsKey(prmWindowIndex) Then
                For Each ctrl In ControlCache(prmWindowIndex).Values
                    If ctrl.CtrlAggiornabile Then ord.Add(ctrl.OrdineScritturaPerLogStoreEChart)
                Next
            End If
            ord.Sort()
            ' Walking the sorted list in ascending order means each control gets its rank, i + 1,
            ' which never exceeds its old order.
            For i As Integer = 0 To ord.Count - 1
                If ControlCache.ContainsKey(prmWindowIndex) Then
                    For Each ctrl In ControlCache(prmWindowIndex).Values
                        If ctrl.CtrlAggiornabile Then
                            If ctrl.OrdineScritturaPerLogStoreEChart = ord(i) Then
                                ctrl.OrdineScritturaPerLogStoreEChart = i + 1
                                Exit For
                            End If
                        End If
                    Next
                End If

            Next
        End If
    End Sub


    ''' <summary>
    ''' ModificheStatoControllo is only ever ORed with True and is never reset here, so a True
    ''' passed in stays True. The method returns early for operation controls, for a blank channel
    ''' path, and when the channel database file is missing.
    ''' </summary>
    Public Sub LoadControlFromDatabase(ByRef ctrlWin As CtrlWinClass, ByVal FromExportCalibrationDb As Boolean, ByRef ModificheStatoControllo As Boolean)

        Dim ChannelDb As String = ""

        Select Case ctrlWin.tipo
            ' Operation controls are always refreshed by their window (OnControlChanged) and skip all the
            ' channel handling below.
            Case Costanti.CST_CTRL_OPERATION
                'potrebbero essere cambiati i default, tanto li devo aggiornare in ogni caso
                ItemControllers(ctrlWin.windowindex).OnControlChanged(ctrlWin)
                Exit Sub
            Case Else
        End Select

        If Trim(ctrlWin.DbMisCompleto_get) = "" Then
            'non abbiamo il canale, possiamo uscirne
            Exit Sub
        End If
        ChannelDb = ctrlWin.DbMisCompleto_get

        ' The existence check uses the path with the multi-device suffix removed, while ChannelDb
        ' itself is passed unchanged to setCurrentDtb.
        If Not System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(ChannelDb)) Then
            'se non esiste non di possiamo fare nulla
            Exit Sub
        End If

        Dim ForceSelectSourceIfAlreadyOpened As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = AppContext.AppContext.RemoteDeviceManager
        ' When setCurrentDtb returns False, nothing below runs, and the control and the flag keep
        ' their values.
        If FormStates(ctrlWin.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, ForceSelectSourceIfAlreadyOpened, ChannelDb, AppContext.AppContext.DeviceCatalog) Then

            'se sono qui il DB del canale è cambiato, devo lo cambiare solo se non sono 
            'in un grafico o se sono in edit rete, perchè se è fisso va bene e se voglio modificare le proprietà lo devo inhibire

            Dim ZeroBaseAndNOTZeroBased As Boolean = False
            ' With no devices, ZeroBaseAndNOTZeroBased stays False, so the channel row is looked
            ' up by table address rather than by FactoryName.
            Dim globalDeviceId As String = "-1"

            If (AppContext.AppContext.Devices.Count > 0) Then
                globalDeviceId = ctrlWin.DbMisBasePuro_get
                ' ElfOriented of device 0's entry for this variable selects the lookup mode: by
                ' FactoryName when True, by static table index when False.
                ZeroBaseAndNOTZeroBased = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(globalDeviceId).ElfOriented
            End If


            With FormStates(ctrlWin.windowindex).update_controllo_da_vettore_DbDeviceDiverso

                ' Charts take no colours. Each helper reloads TabCan through LoadColorSettings, so
                ' the table is read twice per call.
                If ctrlWin.tipo <> Costanti.CST_CTRL_CHART Then
                    ModificheStatoControllo = ModificheStatoControllo Or ApplyMeasureColors(.Dataset, ctrlWin)
                    ModificheStatoControllo = ModificheStatoControllo Or ApplyValueColors(.Dataset, ctrlWin)
                End If

                Dim TabellaDesc As String = ""
                ' Only text, checkbox and 2STATEC controls read a channel row; other types get
                ' only the colour update above.
                Select Case ctrlWin.tipo
                    Case Costanti.CST_CTRL_TEXT, Costanti.CST_CTRL_2STATE_CHECKBOX, Costanti.CST_CTRL_2STATEC
                        TabellaDesc = "Channels"
                        Dim dtbchans As DataTable = .Dataset.Tables(TabellaDesc)
                        Dim DtbViewChans As DataView = FormStates(ctrlWin.windowindex).CurrentChannelBaseView(ZeroBaseAndNOTZeroBased)
                        Dim fnd As DataRowView()
                        ' Checkboxes match rows with an odd Type and the others match even types;
                        ' for example, Type 3 gives 3 % 2 = 1 and matches only a checkbox.
                        ' Validated and Open filters are added only when those columns exist, and
                        ' Open only for an encrypted device.
                        If (ZeroBaseAndNOTZeroBased) Then
                            Dim FilterStr As String
                            If ctrlWin.tipo = CST_CTRL_2STATE_CHECKBOX Then
                                FilterStr = "FactoryName = '" & ctrlWin.VarAddressAndSize.VarSource.FactoryName & "' AND (Type % 2 = 1)"
                            Else
                                FilterStr = "FactoryName = '" & ctrlWin.VarAddressAndSize.VarSource.FactoryName & "' AND ((Type % 2 = 0))"
                            End If
                            'se ho il campo filtro allora estraggo la riga corretta
                            If dtbchans.Columns.Contains("Validated") Then FilterStr = FilterStr & " AND (Validated=true)"
                            If dtbchans.Columns.Contains("Open") Then
                                If (.DeviceIsEncrypted = True) Then FilterStr = FilterStr & " AND (Open = True)"
                            End If
                            DtbViewChans.RowFilter = FilterStr
                            DtbViewChans.Sort = "FactoryName"
                            ' FindRows searches on the Sort column, so Sort must be set to
                            ' FactoryName before this call.
                            fnd = DtbViewChans.FindRows(New Object() {ctrlWin.VarAddressAndSize.VarSource.FactoryName})
                            RiduciRigheInBaseACase2(fnd, "FactoryName", ctrlWin.VarAddressAndSize.VarSource.FactoryName, ZeroBaseAndNOTZeroBased)
                        Else
                            ' Str puts a leading space before a non-negative number, so index 12
                            ' gives "TabAdr = 12". This is also why the column names below use
                            ' Trim(Str(n)), which yields "VarNameL0".
                            Dim FilterStr As String = "TabAdr =" & Str(ctrlWin.VarAddressAndSize.VarSource.StaticTableIndex)
                            'se ho il campo filtro allora estraggo la riga corretta
                            If dtbchans.Columns.Contains("Open") Then
                                If (.DeviceIsEncrypted = True) Then FilterStr = FilterStr & " AND (Open = True)"
                            End If
                            DtbViewChans.RowFilter = FilterStr
                            DtbViewChans.Sort = "TabAdr"
                            fnd = DtbViewChans.FindRows(New Object() {Str(ctrlWin.VarAddressAndSize.VarSource.StaticTableIndex)})
                        End If

                        ' Only a single matching row updates the control; zero or several matches
                        ' leave every field and the flag untouched.
                        If fnd.Length = 1 Then
                            Dim tmpstring As String

                            ' Columns suffixed 0 and 1 fill the two slots of DtbTitle and
                            ' DtbDescription; ThresholdLevel later picks one slot for the custom
                            ' title and description.
                            tmpstring = CType(fnd(0).Item("VarNameL" & Trim(Str(0))), String)
                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbTitle(0), tmpstring)
                            tmpstring = CType(fnd(0).Item("VarNameL" & Trim(Str(1))), String)
                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbTitle(1), tmpstring)

                            tmpstring = CType(fnd(0).Item("DescL" & Trim(Str(0))), String)
                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbDescription(0), tmpstring)
                            tmpstring = CType(fnd(0).Item("DescL" & Trim(Str(1))), String)
                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbDescription(1), tmpstring)

                            ModificheStatoControllo = ModificheStatoControllo Or SetIntIfChanged(ctrlWin.DtbChannelIndex, CType(fnd(0).Item("TabAdr"), Integer))


                            ' MinGraph and MaxGraph are optional, and a null cell leaves the
                            ' previous limit in place.
                            If dtbchans.Columns.Contains("MinGraph") Then  '*** MODIFICA 06/05/2020 ***
                                If Not IsDBNull(fnd(0).Item("MinGraph")) Then
                                    ModificheStatoControllo = ModificheStatoControllo Or SetDoubleIfChanged(ctrlWin.DtbLimMinimum_ING_scaled, CType(fnd(0).Item("MinGraph"), Double))
                                End If
                            End If
                            If dtbchans.Columns.Contains("MaxGraph") Then  '*** MODIFICA 06/05/2020 ***
                                If Not IsDBNull(fnd(0).Item("MaxGraph")) Then
                                    ModificheStatoControllo = ModificheStatoControllo Or SetDoubleIfChanged(ctrlWin.DtbLimMaximum_ING_scaled, CType(fnd(0).Item("MaxGraph"), Double))
                                End If
                            End If

                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbFormat, CType(fnd(0).Item("Format"), String))

                            ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.DtbAuxiliaryText, CType(fnd(0).Item("Unit"), String))

                            ' The converter starts from fixed constructor values and is then
                            ' filled from the CalibrationScalings row linked through
                            ' Channel_ScalingID. The clone gives the control its own copy.
                            Dim dtbS As New ScaleConverter(0, 0, 0, 0, 1, 0, 1)
                            GetScalingParameters(fnd(0), FormStates(ctrlWin.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", dtbS)

                            ctrlWin.DtbScaling = dtbS.Clone

                            ' CType to ULong raises an OverflowException if the Default cell is
                            ' negative.
                            ModificheStatoControllo = ModificheStatoControllo Or SetULongIfChanged(ctrlWin.DtbDatoDefaultInBinario_positivo, CType(fnd(0).Item("Default"), ULong))
                            ModificheStatoControllo = ModificheStatoControllo Or SetShortIfChanged(ctrlWin.DtbPotSpedDefaultSeDisab, BoolToInt01(BoolFieldIfExists(fnd(0), "WriteDefaultValueIfDisabled", False)))
                            ' The type is assigned without marking a change. Enable-only is stored
                            ' as 0 and any signed type as CST_CONVERSION_ANDTYPE_signed, so a
                            ' changed type is flagged only through CustomConversionANDType further
                            ' down.
                            ctrlWin.DtbConversionANDType = CType(fnd(0).Item("Type"), Integer)
                            If ctrlWin.DtbConversionANDType = Costanti.CST_CONVERSION_ANDTYPE_ENABLE_ONLY Then
                                ctrlWin.DtbConversionANDType = 0 'LONG
                            End If
                            If IsSigned(ctrlWin.DtbConversionANDType) Then
                                ctrlWin.DtbConversionANDType = Costanti.CST_CONVERSION_ANDTYPE_signed
                            End If
                            ctrlWin.CorrectionTypeDaDDBReadOnly = CType(fnd(0).Item("CorrectionType"), Integer)

                            ' On the export path the method stops after the Dtb fields; the Custom
                            ' fields the user sees are copied only on a normal load.
                            If Not FromExportCalibrationDb Then
                                ' Custom-formula variables take their table index from the TabAdr
                                ' of the matched row.
                                If ctrlWin.VarAddressAndSize.VarSource.Type = AddressType.CUSTOMFORMULAS_INDEX Then
                                    ModificheStatoControllo = ModificheStatoControllo Or SetIntIfChanged(ctrlWin.VarAddressAndSize.VarSource.StaticTableIndex, ctrlWin.DtbChannelIndex)
                                End If

                                If ctrlWin.tipo <> Costanti.CST_CTRL_2STATEC Then
                                    ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomFormat, ctrlWin.DtbFormat)
                                End If
                                ' A new clone is stored so that CustomScaling and DtbScaling never
                                ' share one object. The potentiometer conversion below depends on
                                ' this updated scaling.
                                If Not ctrlWin.CustomScaling.IsEqual(ctrlWin.DtbScaling) Then
                                    ModificheStatoControllo = True
                                    ctrlWin.CustomScaling = ctrlWin.DtbScaling.Clone
                                End If

                                ' Only text and checkbox limit changes raise the flag; the other
                                ' types reaching here copy the limits silently.
                                Select Case ctrlWin.tipo
                                    Case Costanti.CST_CTRL_TEXT, Costanti.CST_CTRL_2STATE_CHECKBOX
                                        ModificheStatoControllo = ModificheStatoControllo Or SetDoubleIfChanged(ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrlWin.DtbLimMaximum_ING_scaled)
                                        ModificheStatoControllo = ModificheStatoControllo Or SetDoubleIfChanged(ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrlWin.DtbLimMinimum_ING_scaled)

                                    Case Else
                                        ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ctrlWin.DtbLimMaximum_ING_scaled
                                        ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ctrlWin.DtbLimMinimum_ING_scaled
                                End Select

                                ModificheStatoControllo = ModificheStatoControllo Or SetIntIfChanged(ctrlWin.CustomConversionANDType, ctrlWin.DtbConversionANDType)
                                ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomTitle, ctrlWin.DtbTitle(ThresholdLevel))
                                ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomDescription, ctrlWin.DtbDescription(ThresholdLevel))

                                ModificheStatoControllo = ModificheStatoControllo Or SetByteIfChanged(ctrlWin.UMisEn, 1)

                                ' This must follow the CustomScaling update and the
                                ' CustomConversionANDType update above. The binary limits use that
                                ' scaling, that signedness and a byte count taken from device 0.
                                If ctrlWin.tipo = Costanti.CST_CTRL_2STATEC Then
                                    Dim NumeroByteFiltatoPerVarPotenziometro As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(ctrlWin, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(globalDeviceId).ElfOriented)
                                    ModificheStatoControllo = ModificheStatoControllo Or SetULongIfChanged(ctrlWin.PotLimMinCustom_NOT_scaled, ctrlWin.CustomScaling.Ingtobin_X(ctrlWin.DtbLimMinimum_ING_scaled, NumeroByteFiltatoPerVarPotenziometro, IsSigned(ctrlWin.CustomConversionANDType)))
                                    ModificheStatoControllo = ModificheStatoControllo Or SetULongIfChanged(ctrlWin.PotLimMaxCustom_NOT_scaled, ctrlWin.CustomScaling.Ingtobin_X(ctrlWin.DtbLimMaximum_ING_scaled, NumeroByteFiltatoPerVarPotenziometro, IsSigned(ctrlWin.CustomConversionANDType)))
                                    ModificheStatoControllo = ModificheStatoControllo Or SetShortIfChanged(ctrlWin.CustomPotSpedDefaultSeDisab, ctrlWin.DtbPotSpedDefaultSeDisab)
                                    ModificheStatoControllo = ModificheStatoControllo Or SetULongIfChanged(ctrlWin.CustomDatoDefaultInBinario_positivo, ctrlWin.DtbDatoDefaultInBinario_positivo)
                                End If
                                ' Copies the unit text from the channel row into
                                ' CustomAuxiliaryText.
                                Select Case ctrlWin.tipo
                                    Case Costanti.CST_CTRL_ALLARME
                                        ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomAuxiliaryText, ctrlWin.DtbAuxiliaryText)
                                    Case Costanti.CST_CTRL_TEXT
                                        ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomAuxiliaryText, ctrlWin.DtbAuxiliaryText)
                                    Case Costanti.CST_CTRL_2STATEC
                                        ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomAuxiliaryText, ctrlWin.DtbAuxiliaryText)
                                    Case Costanti.CST_CTRL_2STATE_CHECKBOX
                                        ModificheStatoControllo = ModificheStatoControllo Or SetStringIfChanged(ctrlWin.CustomAuxiliaryText, ctrlWin.DtbAuxiliaryText)
                                    Case Costanti.CST_CTRL_STATO_EV, Costanti.CST_CTRL_CHART
                                End Select
                            End If
                        Else
                        End If


                End Select
            End With
        End If

    End Sub

#Region "prove Accoppiamento Move"
    ''' <summary>
    ''' A Nothing val counts as an empty string. var must not be Nothing, because Equals is called
    ''' on it, and the comparison is ordinal and case-sensitive.
    ''' </summary>
    Function SetStringIfChanged(ByRef var As String, val As String) As Boolean
        Dim bRet As Boolean = False

        If val Is Nothing Then val = ""
        If Not var.Equals(val) Then
            var = val
            bRet = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Differences up to 0.0001 are ignored and return False. A larger change is always stored, but
    ''' returns False when the new value is at or beyond the Single range. Example: from 1.0,
    ''' 1.00005 is ignored, 1.5 is stored and returns True, and Double.MaxValue is stored but
    ''' returns False. A NaN on either side fails the test and is never stored.
    ''' </summary>
    Function SetDoubleIfChanged(ByRef var As Double, val As Double) As Boolean
        Dim bRet As Boolean = False

        If Math.Abs(var - val) > 0.0001 Then
            var = val
            If var > 0.0 AndAlso var >= Single.MaxValue Then
            ElseIf var < 0.0 AndAlso var <= Single.MinValue Then
            Else
                bRet = True
            End If
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' This and the ULong, Short and Byte variants compare exactly, store val only on a difference
    ''' and report whether they did.
    ''' </summary>
    Function SetIntIfChanged(ByRef var As Integer, val As Integer) As Boolean
        Dim bRet As Boolean = False

        If var <> val Then
            var = val
            bRet = True
        End If

        Return bRet
    End Function

    Function SetULongIfChanged(ByRef var As ULong, val As ULong) As Boolean
        Dim bRet As Boolean = False

        If var <> val Then
            var = val
            bRet = True
        End If

        Return bRet
    End Function

    Function SetShortIfChanged(ByRef var As Short, val As Short) As Boolean
        Dim bRet As Boolean = False

        If var <> val Then
            var = val
            bRet = True
        End If

        Return bRet
    End Function

    Function SetByteIfChanged(ByRef var As Byte, val As Byte) As Boolean
        Dim bRet As Boolean = False

        If var <> val Then
            var = val
            bRet = True
        End If

        Return bRet
    End Function
#End Region

#End Region

    ''' <summary>
    ''' LoadColorSettings stores the measure text and back colours in MeasureTextColor and MeasureBackColor. The
    ''' result is True when either colour had to change.
    ''' </summary>
    Function ApplyMeasureColors(ByVal dtsc As System.Data.DataSet, ByRef CtrlWinStrc As CtrlWinClass) As Boolean
        Dim bRet As Boolean = False


        ' Reloads the shared colour fields on every call, so the comparisons below always use the
        ' dataset passed in.
        LoadColorSettings(dtsc)

        If CtrlWinStrc.CustomTitleForeColor <> MeasureTextColor Then
            CtrlWinStrc.CustomTitleForeColor = MeasureTextColor
            bRet = True
        End If
        If CtrlWinStrc.CustomTitleBackColor <> MeasureBackColor Then
            CtrlWinStrc.CustomTitleBackColor = MeasureBackColor
            bRet = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' The value colours come from ValueTextColor and ValueBackColor, which LoadColorSettings fills again on
    ''' every call.
    ''' </summary>
    Function ApplyValueColors(ByVal dtsc As System.Data.DataSet, ByRef CtrlWinStrc As CtrlWinClass) As Boolean
        Dim bRet As Boolean = False

        LoadColorSettings(dtsc)

        If CtrlWinStrc.CustomValueForecolor <> ValueTextColor Then
            CtrlWinStrc.CustomValueForecolor = ValueTextColor
            bRet = True
        End If
        If CtrlWinStrc.CustomValueBackcolor <> ValueBackColor Then
            CtrlWinStrc.CustomValueBackcolor = ValueBackColor
            bRet = True
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' Each colour comes from row 0 of TabCan when its column exists, otherwise from the default
    ''' constant. A present column therefore needs TabCan to have at least one row, and a DBNull
    ''' cell cannot be cast to Integer.
    ''' </summary>
    Sub LoadColorSettings(ByVal dtsc As System.Data.DataSet)

        With dtsc
            If .Tables("TabCan").Columns.Contains("ColoreTestoMisure") = True Then
                MeasureTextColor = CType(.Tables("TabCan").Rows(0).Item("ColoreTestoMisure"), Integer)
            Else
                MeasureTextColor = DEFAULT_ColoreTestoMisure
            End If

            If .Tables("TabCan").Columns.Contains("ColoreSfondoMisure") = True Then
                MeasureBackColor = CType(.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure"), Integer)
            Else
                MeasureBackColor = DEFAULT_ColoreSfondoMisure
            End If

            If .Tables("TabCan").Columns.Contains("ColoreTestoValori") = True Then
                ValueTextColor = CType(.Tables("TabCan").Rows(0).Item("ColoreTestoValori"), Integer)
            Else
                ValueTextColor = DefaultValueTextColor
            End If

            If .Tables("TabCan").Columns.Contains("ColoreSfondoValori") = True Then
                ValueBackColor = CType(.Tables("TabCan").Rows(0).Item("ColoreSfondoValori"), Integer)
            Else
                ValueBackColor = DefaultValueBackColor
            End If
        End With
    End Sub

    ''' <summary>
    ''' Scans every control of the window, updatable or not. The result is the highest ID plus one,
    ''' so IDs 3 and 7 give 8, and a missing or empty window gives 1.
    ''' </summary>
    Function NextControlId(ByVal prmWindowsIndex As Integer) As Integer
        Dim ret As Integer = 0

        If ControlCache.ContainsKey(prmWindowsIndex) Then
            For Each ctrl In ControlCache(prmWindowsIndex).Values
                If ctrl.ID > ret Then
                    ret = ctrl.ID
                End If
            Next
        End If

        ret = ret + 1

        Return ret
    End Function

    ''' <summary>
    ''' Adds each missing graph field to the table and appends its name to lstFieldsAdded, so the
    ''' caller must pass an existing list. Returns True if at least one field was added; fields that
    ''' already exist are left alone.
    ''' </summary>
    Function EnsureGraphColumns(ByVal ectdtb As DorroLio.EFITBaseNET, ByRef lstFieldsAdded As List(Of String)) As Boolean
        Dim bRet As Boolean = False


        If ectdtb.EFIDtbTableFieldExists("ControlGraphColor") = False Then
            ectdtb.EFIDtbTableAddField("ControlGraphColor", 4, 0)
            lstFieldsAdded.Add("ControlGraphColor")
            bRet = True
        End If

        If ectdtb.EFIDtbTableFieldExists("LowerBound") = False Then
            ectdtb.EFIDtbTableAddField("LowerBound", 1, 0)
            lstFieldsAdded.Add("LowerBound")
            bRet = True
        End If

        If ectdtb.EFIDtbTableFieldExists("UpperBound") = False Then
            ectdtb.EFIDtbTableAddField("UpperBound", 1, 0)
            lstFieldsAdded.Add("UpperBound")
            bRet = True
        End If

        If ectdtb.EFIDtbTableFieldExists("BitSequence") = False Then
            ectdtb.EFIDtbTableAddField("BitSequence", 10, 255)
            lstFieldsAdded.Add("BitSequence")
            bRet = True
        End If

        If ectdtb.EFIDtbTableFieldExists("BitIndex") = False Then
            ectdtb.EFIDtbTableAddField("BitIndex", 10, 255)
            lstFieldsAdded.Add("BitIndex")
            bRet = True
        End If


        Return bRet
    End Function
    ''' <summary>
    ''' The fixed back colour is assigned only when it differs. When CountMatchingPages finds any
    ''' page, the picture is removed. Otherwise BckImage is shown only if no picture is set yet, so
    ''' a later call with another image does not replace the current one.
    ''' </summary>
    Sub ApplyBackground(ByVal BckImage As System.Drawing.Image)

        If IsNothing(BackgroundControl) = False Then
            If BackgroundControl.BackColor <> Color.FromArgb(141, 171, 229) Then
                BackgroundControl.BackColor = Color.FromArgb(141, 171, 229)
            End If
            If CountMatchingPages() > 0 Then
                If IsNothing(BackgroundControl.BackgroundImage) = False Then
                    BackgroundControl.BackgroundImage = Nothing
                End If
            Else
                ' With DockedTabsMode 1 the picture is cleared and the page keyed by the current
                ' background image path is activated, if that path is set and the page is found.
                If DockedTabsMode = 1 Then
                    If IsNothing(BackgroundControl.BackgroundImage) = False Then
                        BackgroundControl.BackgroundImage = Nothing
                    End If
                    If ActiveWindowProvider.GetActivePageKey() <> "" Then
                        Dim CurrTab As UserControlTabContainer = FindPageByKey(ActiveWindowProvider.GetActivePageKey())
                        If CurrTab IsNot Nothing Then
                            CurrTab.AttivaDocumentiTabbati()
                        End If
                    End If
                Else
                    If IsNothing(BackgroundControl.BackgroundImage) Then
                        BackgroundControl.BackgroundImage = BckImage
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Visits every index of FormStates and resets chart zoom only for windows marked Loaded;
    ''' ItemControllers must have an entry at each of those indices.
    ''' </summary>
    Sub ResetLoadedWindows()

        Dim index As Short

        For index = 0 To UBound(FormStates)
            If FormStates(index).Loaded = True Then
                ItemControllers(index).ResetChartZoomStatus(False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Offset is read before the flags are cleared, so the graph refresh happens only while
    ''' IsLocked and FlagBits still hold their values. The three flags are cleared and the variable
    ''' list call is made whether or not the window was locked.
    ''' </summary>
    Sub ResetUpdateState()

        If IsLocked = True Then
            ResetLoadedWindows()

            If FlagBits = 1 Then
                ItemControllers(Offset).RefreshCalibrationGraphs()
            End If
        End If

        FlagBits = 0
        IsLocked = False
        IsRunning = False

        AppContext.AppContext.GetListaVariabiliRicampiona()
    End Sub


End Module
End Namespace
