' Keeps calibration window controls in step with the channel database and sizes their visual parts
' to their text. SyncControlWithDatabase looks up a control's channel row, by FactoryName on
' ELF-oriented devices and by TabAdr otherwise. It copies the row into the control's Dtb* fields
' and sets CondizioneRispettoADatabase to 0 (no difference found), 1 (differs from the Custom
' values) or 2 (row missing or ambiguous). ApplyFont and ResizeTitles push the control font onto
' the hosted widgets and grow them through the Fit* helpers, which share MeasureText.
' RefreshWindowControls runs RefreshTitleFromAddress over this window's controls and rebuilds the
' selection once at the end if a selected control's title changed.
Option Strict Off
Option Explicit On
Imports DevComponents.DotNetBar.Controls

Imports CalneZa.PublicEnums
Imports CalneZa.EvneZa
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.MathModule
Imports CalneZa.StringModule
Imports CalneZa.FontModule

Imports System.Drawing

Imports System.Data
Imports CalneZa
Imports TalvaLor, DorroLio
Imports MelriZa
Imports AppContext

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' ctrl is ByRef and is updated in place. The state ends as 0 when no comparison runs or
    ''' nothing differs, 1 when exactly one row is found and its values differ, and 2 when zero or
    ''' several rows match.
    ''' </summary>
    Public Sub SyncControlWithDatabase(ByRef ctrl As CtrlWinClass)

        ' Starting at 0 means every early exit below leaves the control reported as matching: no
        ' database, an excluded type, or an address type that does not fit the device mode.
        ctrl.CondizioneRispettoADatabase = 0
        ' An empty or "*" database reference (after Trim) means the control is not bound to a
        ' channel.
        If Trim(ctrl.DbMisCompleto_get()) = "" Or Trim(ctrl.DbMisCompleto_get()) = "*" Then
            Exit Sub
        End If

        ' These types never take database data, so they leave with state 0 and AlignToDB
        ' untouched.
        Select Case ctrl.tipo
            Case 1, 103, 104, 105, 110
                Exit Sub
        End Select

        ' The Channels and CalibrationScalings tables read below come from
        ' update_controllo_da_vettore_DbDeviceDiverso of this same FormStates entry, after this
        ' call selects the database named by the control.
        AppState.FormStates(WindowIndex).setCurrentDtb(AppContext2.AppContext.MainForm, AppContext2.AppContext.RemoteDeviceManager, ctrl.DbMisCompleto_get(), AppContext2.AppContext.DeviceCatalog)

        ' The ELF flag is read from the device variable on device 0 only, whatever the control's
        ' own device.
        Dim bIsElfOriented As Boolean = AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented

        ' The lookup runs only when the address type matches the device mode: ELF_ADDRESS on an
        ' ELF-oriented device, STATIC_ADDRESS otherwise. Any other pairing keeps state 0 and goes
        ' straight to the AlignToDB check.
        If (bIsElfOriented And ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ELF_ADDRESS) Or (Not bIsElfOriented And ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.STATIC_ADDRESS) Then
            Dim dvwChn As DataView = Nothing
            Dim CompleteDatatable As DataTable
            CompleteDatatable = AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")
            ' Optional columns are probed once, so the filters and reads below touch them only
            ' when present. All three flags are False when the Channels table is missing.
            Dim ELFVarTypeExists As Boolean = CompleteDatatable IsNot Nothing AndAlso CompleteDatatable.Columns.Contains("ELFVarType")
            Dim ValidatedExists As Boolean = CompleteDatatable IsNot Nothing AndAlso CompleteDatatable.Columns.Contains("Validated")
            Dim OpenExists As Boolean = CompleteDatatable IsNot Nothing AndAlso CompleteDatatable.Columns.Contains("Open")
            ' An empty array makes a missing Channels table fall through to Case 0, marking the
            ' channel as not found.
            Dim result() As DataRowView = New DataRowView() {}

            If CompleteDatatable IsNot Nothing Then
                ' FindRows further down searches on the Sort column, so each branch sets both
                ' RowFilter and Sort on this view before searching.
                dvwChn = AppState.FormStates(ctrl.windowindex).CurrentChannelBaseView(bIsElfOriented)
                '
                ' Filter Row
                '
                If bIsElfOriented Then
                    Dim Filter As String
                    Filter = ""
                    ' Type 6 controls accept only rows with an odd Type and every other control
                    ' only even ones. For example, a row with Type 3 is found only for a type 6
                    ' control, and Type 4 only for the others.
                    If ctrl.tipo = 6 Then
                        Filter = "(FactoryName = '" & ctrl.VarAddressAndSize.VarSource.FactoryName & "') AND (Type % 2 = 1)"
                    Else
                        Filter = "(FactoryName = '" & ctrl.VarAddressAndSize.VarSource.FactoryName & "') AND ((Type % 2 = 0))"
                    End If
                    ' When a Validated column exists, only validated rows are candidates.
                    If ValidatedExists Then
                        Filter = Filter & " AND (Validated=true)"
                    End If
                    If OpenExists Then
                        ' Rows with Open = False are hidden only when the device is encrypted and
                        ' the column exists.
                        If AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            Filter = Filter & " AND (Open = True)"
                        End If
                    End If
                    dvwChn.RowFilter = Filter
                    dvwChn.Sort = "FactoryName"
                Else
                    Dim Filter2 As String
                    ' Str puts a leading space before non-negative numbers, e.g. Str(12) gives "
                    ' 12", which the filter expression still reads as the number 12.
                    Filter2 = "TabAdr = " & Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)
                    If OpenExists Then
                        If AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            Filter2 = Filter2 & " AND (Open = True)"
                        End If
                    End If
                    dvwChn.RowFilter = Filter2
                    dvwChn.Sort = "TabAdr"
                End If
                If bIsElfOriented Then
                    ' The search key is the control's FactoryName, matched against the sorted
                    ' column. The found rows then pass through RiduciRigheInBaseACase2, with the
                    ' same key and ELF flag, before their count is tested.
                    result = dvwChn.FindRows(New Object() {ctrl.VarAddressAndSize.VarSource.FactoryName})
                    RiduciRigheInBaseACase2(result, "FactoryName", ctrl.VarAddressAndSize.VarSource.FactoryName, AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                Else
                    ' The static lookup uses only the table index and reduces nothing, so
                    ' duplicate TabAdr rows reach Case Else.
                    result = dvwChn.FindRows(New Object() {Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)})
                End If

            End If

            Select Case result.Length
                ' Exactly one row: its values become the Dtb* fields and are then compared with
                ' the Custom* fields to choose state 0 or 1.
                Case 1

                    ' The row's FactoryName replaces the control's, so the stored name takes the
                    ' database spelling. DataTable comparisons ignore case by default, so the two
                    ' can differ in case.
                    ctrl.VarAddressAndSize.VarSource.FactoryName = result(0)("FactoryName")
                    ' Trim(Str(0)) gives "0", so the columns read are VarNameL0, DescL0, VarNameL1
                    ' and DescL1, filling language slots 0 and 1.
                    ctrl.DtbTitle(0) = result(0)("VarNameL" & Trim(Str(0)))
                    ctrl.DtbDescription(0) = result(0)("DescL" & Trim(Str(0)))
                    ctrl.DtbTitle(1) = result(0)("VarNameL" & Trim(Str(1)))
                    ctrl.DtbDescription(1) = result(0)("DescL" & Trim(Str(1)))

                    ' All four values start at 0 and are filled ByRef. Note the argument order no,
                    ' of, nc, oc, which maps to G1, O1, G2, O2 below.
                    Dim forceno As Double = 0
                    Dim forcenc As Double = 0
                    Dim forceof As Double = 0
                    Dim forceoc As Double = 0


                    ' The scaling row is reached through the channel row's Channel_ScalingID in
                    ' the CalibrationScalings table.
                    EvneZa.GetScalingParameters(result(0), AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", forceno, forceof, forcenc, forceoc)

                    ctrl.DtbG1 = forceno
                    ctrl.DtbO1 = forceof
                    ctrl.DtbG2 = forcenc
                    ctrl.DtbO2 = forceoc

                    'Patch 30/10/2009
                    If Not IsDBNull(result(0)("MinGraph")) Then
                        ' A null MinGraph keeps the limit already on the control. Val reads only
                        ' the leading numeric part, so non-numeric text gives 0.
                        ctrl.DtbLimMinimumIng = Val(result(0)("MinGraph"))
                    Else
                        'rimane nel controllo (trasf.detta)
                    End If
                    If Not IsDBNull(result(0)("MaxGraph")) Then
                        ' Same rule for the upper limit: null keeps the control's value.
                        ctrl.DtbLimMaximumIng = Val(result(0)("MaxGraph"))
                    Else
                        'rimane nel controllo (trasf.detta)
                    End If
                    ctrl.DtbAuxiliaryText = Trim(result(0)("Unit"))
                    ctrl.DtbConversionANDType = result(0)("Type")
                    ' Type 1 is stored as 0, so a row with Type 1 and one with Type 0 give the
                    ' same DtbConversionANDType, and the same signedness in the comparison below.
                    If ctrl.DtbConversionANDType = 1 Then ctrl.DtbConversionANDType = 0
                    ' Without an ELFVarType column the variable type defaults to 0.
                    If ELFVarTypeExists Then
                        ctrl.DtbELFVarType = result(0)("ELFVarType")
                    Else
                        ctrl.DtbELFVarType = 0
                    End If
                    ctrl.DtbFormat = result(0)("Format")
                    ctrl.DtbChannelIndex = result(0)("TabAdr")
                    ctrl.DtbNByte = result(0)("NByte")
                    ' On an ELF-oriented device, the database NByte becomes the designed size of
                    ' the main variable.
                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                        ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.MainVariable) = ctrl.DtbNByte
                    End If
                    ctrl.DtbDatoDefaultInBinario_positivo = result(0)("Default")
                    ' A missing WriteDefaultValueIfDisabled column counts as False and is stored
                    ' as 0.
                    ctrl.DtbSpedDefaultSeDisab = BoolToInt01(BoolFieldIfExists(result(0), "WriteDefaultValueIfDisabled", False))
                    Select Case ctrl.tipo
                        ' Types 11 and 13 take the database data but skip the comparison, so their
                        ' state stays 0.
                        Case 11, 13
                        Case 6
                            If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                                ctrl.VarAddressAndSize.VarSource.CustomSize(AppState.MainVariable) = ctrl.DtbNByte
                            Else
                                '
                                ' No action
                                '
                            End If
                            ' Gains and offsets differ only beyond 0.0001, e.g. DtbG1 1.00005
                            ' against CustomG1 1.0 passes, 1.0002 flags. The unit text is compared
                            ' ignoring case and outer spaces, along with signedness. Type 6 also
                            ' compares the default value and the write-default-if-disabled flag;
                            ' any difference gives state 1.
                            If Math.Abs(ctrl.DtbG1 - ctrl.CustomG1) > 0.0001 Or Math.Abs(ctrl.DtbG2 - ctrl.CustomG2) > 0.0001 Or Math.Abs(ctrl.DtbO1 - ctrl.CustomO1) > 0.0001 Or Math.Abs(ctrl.DtbO2 - ctrl.CustomO2) > 0.0001 Or Trim(UCase(ctrl.DtbAuxiliaryText)) <> Trim(UCase(ctrl.CustomAuxiliaryText)) Or IsSigned(ctrl.DtbConversionANDType) <> IsSigned(ctrl.CustomConversionANDType) Or ctrl.DtbDatoDefaultInBinario_positivo <> ctrl.CustomDatoDefaultInBinario_positivo Or ctrl.DtbSpedDefaultSeDisab <> ctrl.CustomSpedDefaultSeDisab Then ctrl.CondizioneRispettoADatabase = 1
                        Case Else
                            If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                                ctrl.VarAddressAndSize.VarSource.CustomSize(AppState.MainVariable) = ctrl.DtbNByte
                            Else
                                '
                                ' No action
                                '
                            End If
                            ' The other types use the same test without the two default fields.
                            If Math.Abs(ctrl.DtbG1 - ctrl.CustomG1) > 0.0001 Or Math.Abs(ctrl.DtbG2 - ctrl.CustomG2) > 0.0001 Or Math.Abs(ctrl.DtbO1 - ctrl.CustomO1) > 0.0001 Or Math.Abs(ctrl.DtbO2 - ctrl.CustomO2) > 0.0001 Or Trim(UCase(ctrl.DtbAuxiliaryText)) <> Trim(UCase(ctrl.CustomAuxiliaryText)) Or IsSigned(ctrl.DtbConversionANDType) <> IsSigned(ctrl.CustomConversionANDType) Then ctrl.CondizioneRispettoADatabase = 1
                    End Select

                ' No row passed the filter and key, so the channel is reported as not found.
                Case 0

                    '
                    ' Canale non trovato
                    '
                    ctrl.CondizioneRispettoADatabase = 2

                ' Several rows: the first one in sort order fills the same fields, but the state
                ' is always 2, whatever the values.
                Case Else

                    ctrl.VarAddressAndSize.VarSource.FactoryName = result(0)("FactoryName")
                    ctrl.DtbTitle(0) = result(0)("VarNameL" & Trim(Str(0)))
                    ctrl.DtbDescription(0) = result(0)("DescL" & Trim(Str(0)))
                    ctrl.DtbTitle(1) = result(0)("VarNameL" & Trim(Str(1)))
                    ctrl.DtbDescription(1) = result(0)("DescL" & Trim(Str(1)))

                    Dim forceno As Double = 0
                    Dim forcenc As Double = 0
                    Dim forceof As Double = 0
                    Dim forceoc As Double = 0

                    EvneZa.GetScalingParameters(result(0), AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", forceno, forceof, forcenc, forceoc)
                    ctrl.DtbG1 = forceno
                    ctrl.DtbO1 = forceof
                    ctrl.DtbG2 = forcenc
                    ctrl.DtbO2 = forceoc

                    'Pat 30/10/2009
                    If Not IsDBNull(result(0)("MinGraph")) Then
                        ctrl.DtbLimMinimumIng = Val(result(0)("MinGraph"))
                    Else
                        'rimane nel controllo (trasf.detta)
                    End If
                    If Not IsDBNull(result(0)("MaxGraph")) Then
                        ctrl.DtbLimMaximumIng = Val(result(0)("MaxGraph"))
                    Else
                        'rimane nel controllo (trasf.detta)
                    End If
                    ctrl.DtbAuxiliaryText = Trim(result(0)("Unit"))
                    ctrl.DtbConversionANDType = result(0)("Type")
                    If ctrl.DtbConversionANDType = 1 Then ctrl.DtbConversionANDType = 0
                    If ELFVarTypeExists Then
                        ctrl.DtbELFVarType = result(0)("ELFVarType")
                    Else
                        ctrl.DtbELFVarType = 0
                    End If
                    ctrl.DtbFormat = result(0)("Format")
                    ctrl.DtbChannelIndex = result(0)("TabAdr")
                    ctrl.DtbNByte = result(0)("NByte")

                    ' On an ELF-oriented device the address type is set to ELF_ADDRESS and the
                    ' designed size comes from NByte. Static devices keep their address type.
                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.ELF_ADDRESS
                        ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.MainVariable) = ctrl.DtbNByte
                    Else
                        '
                        ' Do not reset Address type
                        '
                    End If

                    ctrl.DtbDatoDefaultInBinario_positivo = result(0)("Default")
                    ctrl.DtbSpedDefaultSeDisab = BoolToInt01(BoolFieldIfExists(result(0), "WriteDefaultValueIfDisabled", False))

                    ' No Custom comparison is done here because the state is forced to 2 anyway.
                    ' Only the custom size is updated, and not for types 11 and 13.
                    Select Case ctrl.tipo
                        Case 11, 13
                        Case Else

                            If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                                ctrl.VarAddressAndSize.VarSource.CustomSize(AppState.MainVariable) = ctrl.DtbNByte
                            Else
                                '
                                ' No action
                                '
                            End If
                    End Select

                    ' An ambiguous match is reported with the same code as a missing channel.
                    ctrl.CondizioneRispettoADatabase = 2

            End Select

        End If

        ' AlignToDB is cleared only for state 2. States 0 and 1 keep it, and so do the early exits
        ' above.
        If ctrl.AlignToDB And ctrl.CondizioneRispettoADatabase = 2 Then
            ctrl.AlignToDB = False
        End If

    End Sub

    ''' <summary>
    ''' Each Get* call sets Itm ByRef to tell whether the widget for MyKeyInCollection exists, and
    ''' nothing is done when it does not. Types 3, 5, 7, 8, 9, 10, 12 and any unlisted type change
    ''' no font.
    ''' </summary>
    Public Sub ApplyFont(ByVal ctrl As CtrlWinClass)
        Dim Itm As Boolean

        Select Case ctrl.tipo

            ' Measure-family controls pass the font to the title, value and auxiliary text through
            ' the widget's own methods.
            Case 1, 2, 11, 103, 110
                Dim measureCtrl As Controllo_tipo_misura = GetMeasure(ctrl.MyKeyInCollection, Itm)
                If Itm Then
                    measureCtrl.MyTitleFont(ctrl.Fonte)
                    measureCtrl.MyValueFont(ctrl.Fonte)
                    measureCtrl.MyAuxiliaryTextFont(ctrl.Fonte)
                End If
            Case 13
                Dim memoryDumpCtrl As Controllo_tipo_memorydump = GetMemoryDump(ctrl.MyKeyInCollection, Itm)
                If Itm Then
                    ' The font is reassigned only when it differs from ctrl.Fonte, and the value
                    ' assigned comes from FontCopy rather than ctrl.Fonte itself.
                    If Not memoryDumpCtrl.MyMemoryDumpTitle.Font.Equals(ctrl.Fonte) Then memoryDumpCtrl.MyMemoryDumpTitle.Font = FontCopy(ctrl.Fonte)
                End If
            Case 6
                Dim potCtrl As Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, Itm)
                If Itm Then
                    ' The potentiometer's title, value and side grid are each checked and updated
                    ' on their own.
                    If Not potCtrl.MyPotTitle.Font.Equals(ctrl.Fonte) Then potCtrl.MyPotTitle.Font = FontCopy(ctrl.Fonte)
                    If Not potCtrl.MyPotValue.Font.Equals(ctrl.Fonte) Then potCtrl.MyPotValue.Font = FontCopy(ctrl.Fonte)
                    If Not potCtrl.MySideGrid.Font.Equals(ctrl.Fonte) Then potCtrl.MySideGrid.Font = FontCopy(ctrl.Fonte)
                End If
            Case 4
                Dim ledCtrl As Controllo_tipo_led = GetLed(ctrl.MyKeyInCollection, Itm)
                If Itm Then
                    ' LED controls carry only a title font.
                    If Not ledCtrl.MyTitle.Font.Equals(ctrl.Fonte) Then ledCtrl.MyTitle.Font = FontCopy(ctrl.Fonte)
                End If
            Case 5
            Case 3
            Case 7
            Case 8
            Case 9
            Case 10
            Case 12
        End Select
    End Sub

    ''' <summary>
    ''' Grows titles and values to fit their text in the control font; Itm is not consulted here.
    ''' Types 4, 5, 3, 7, 8, 9, 10 and 12 keep their size.
    ''' </summary>
    Public Sub ResizeTitles(ByVal ctrl As CtrlWinClass)
        Dim Itm As Boolean

        Select Case ctrl.tipo

            Case 4, 5
                '
                ' doesn't have to change
                '
            Case 6
                Dim PotCtrlForResize As Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, Itm)
                With PotCtrlForResize
                    ' The title is fitted before the value, and each through its own helper.
                    FitSizedText(ctrl, .MyPotTitle)
                End With
                FitPotentiometerValue(ctrl, PotCtrlForResize)
            Case 2, 11, 103
                Dim MsrCtrlForResizeWidth As Controllo_tipo_misura = GetMeasure(ctrl.MyKeyInCollection, Itm)
                With MsrCtrlForResizeWidth
                    FitTextBox(ctrl, .MyTitle)
                End With
                ' The value fit sizes the whole measure widget from its value text, after the
                ' title box has been fitted.
                FitMeasureValue(ctrl, MsrCtrlForResizeWidth)
                ' The auxiliary (unit) box is fitted only when UMisEn is nonzero.
                If ctrl.UMisEn <> 0 Then
                    With MsrCtrlForResizeWidth
                        FitTextBox(ctrl, .MyAuxiliaryText)
                    End With
                End If
            ' Types 1 and 110 fit only the title, not the value or unit.
            Case 1, 110
                Dim MsrCtrlForResizeWidth As Controllo_tipo_misura = GetMeasure(ctrl.MyKeyInCollection, Itm)
                With MsrCtrlForResizeWidth
                    FitTextBox(ctrl, .MyTitle)
                End With

            Case 13
                ' Memory dump controls fit only their title panel.
                Dim CtrlForResizeWidth As Controllo_tipo_memorydump = GetMemoryDump(ctrl.MyKeyInCollection, Itm)
                With CtrlForResizeWidth
                    FitSizedText(ctrl, .MyMemoryDumpTitle)
                End With

            Case 3
                '
                ' No need to resize
                '
            Case 7
                '
                ' No need to resize
                '
            Case 8
                '
                ' No need to resize
                '
            Case 9
                '
                ' No need to resize
                '
            Case 10
                '
                ' No need to resize
                '
            Case 12
                '
                ' No need to resize
                '
        End Select
    End Sub
    ''' <summary>
    ''' Cleans the text with PULISCI_STRINGA and measures it in the control's font. The size comes
    ''' back through the ByRef width and height.
    ''' </summary>
    Private Sub MeasureText(ByVal ctrl As CtrlWinClass, ByVal TxtSt As String, ByRef textWidth As Integer, ByRef textHeight As Integer)
        Dim TxtStr As String
        TxtStr = TxtSt
        TxtStr = PULISCI_STRINGA(TxtStr)
        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
    End Sub

    ''' <summary>
    ''' The width only grows, but the height is set to exactly the text height, so it can also
    ''' shrink. For example, text 80 wide in a 60-wide panel sets 80, while in a 100-wide panel the
    ''' width stays 100.
    ''' </summary>
    Private Sub FitSizedText(ByVal ctrl As CtrlWinClass, ByRef target As DumpControls.Panels.MemoryDumpPanel)
        Dim TxtStr As String
        TxtStr = target.Text
        TxtStr = PULISCI_STRINGA(TxtStr)

        Dim textWidth As Integer
        Dim textHeight As Integer

        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
        If textWidth > target.Width Then target.Width = textWidth
        If textHeight <> target.Height Then target.Height = textHeight

    End Sub

    ''' <summary>
    ''' Same sizing rule as FitSizedText, applied to a Label.
    ''' </summary>
    Private Sub FitLabel(ByVal ctrl As CtrlWinClass, ByRef target As Label)
        Dim TxtStr As String
        TxtStr = target.Text
        TxtStr = PULISCI_STRINGA(TxtStr)

        Dim textWidth As Integer
        Dim textHeight As Integer

        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
        If textWidth > target.Width Then target.Width = textWidth
        If textHeight <> target.Height Then target.Height = textHeight

    End Sub
    ''' <summary>
    ''' Both width and height only grow here, so a smaller font never shrinks the box.
    ''' </summary>
    Private Sub FitTextBox(ByVal ctrl As CtrlWinClass, ByRef target As TextBox)
        Dim TxtStr As String
        TxtStr = target.Text
        TxtStr = PULISCI_STRINGA(TxtStr)

        Dim textWidth As Integer
        Dim textHeight As Integer

        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
        If textWidth > target.Width Then target.Width = textWidth
        If textHeight > target.Height Then target.Height = textHeight

    End Sub
    ''' <summary>
    ''' The trailing space adds one space width of margin to the measured value, e.g. "12.5" is
    ''' measured as "12.5 ". Both sizes only grow.
    ''' </summary>
    Private Sub FitMeasureValue(ByVal ctrl As CtrlWinClass, ByRef target As Controllo_tipo_misura)
        Dim TxtStr As String
        TxtStr = target.MyValueText & " "
        TxtStr = PULISCI_STRINGA(TxtStr)

        Dim textWidth As Integer
        Dim textHeight As Integer

        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
        If textWidth > target.Width Then target.Width = textWidth
        If textHeight > target.Height Then target.Height = textHeight

    End Sub

    ''' <summary>
    ''' Same rule as FitMeasureValue, applied to a potentiometer control.
    ''' </summary>
    Private Sub FitPotentiometerValue(ByVal ctrl As CtrlWinClass, ByRef target As Controllo_tipo_potenziometro)
        Dim TxtStr As String
        TxtStr = target.MyValueText & " "
        TxtStr = PULISCI_STRINGA(TxtStr)

        Dim textWidth As Integer
        Dim textHeight As Integer

        MeasureText(ctrl.Fonte, TxtStr, textWidth, textHeight)
        If textWidth > target.Width Then target.Width = textWidth
        If textHeight > target.Height Then target.Height = textHeight

    End Sub

    ''' <summary>
    ''' Only types 11 and 13 with a database reference are handled, and only on non-ELF devices or
    ''' for static addresses. With checkAddress False the address is always recomputed; with True,
    ''' only when it is not OK and the variable is not flagged Illeggibile. refreshGrid is only ever
    ''' set to True.
    ''' </summary>
    Public Sub RefreshTitleFromAddress(ByRef ctrl As CtrlWinClass, ByVal checkAddress As Boolean, ByRef refreshGrid As Boolean)
        Dim MyStringNew As String
        If Trim(ctrl.DbMisCompleto_get()) = "" Then
            '
            ' Do nothing
            '
        Else
            Select Case ctrl.tipo
                Case 11, 13

                    If (Not AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented) Or ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.STATIC_ADDRESS Then
                        If Not checkAddress Or ((Not ctrl.VarAddressAndSize.AddressIsOk(AppState.MainVariable)) And (Not ctrl.VarAddressAndSize.VarSource.Illeggibile)) Then
                            ' The title is built from the address recomputed here, so the
                            ' recomputation has to come before the Select on the address type.
                            ctrl.VarAddressAndSize.RicalcolaIndirizzoASize(AppContext2.AppContext.Devices(0).ECTCommObj, ctrl.DbMisBasePuro_get(), AppState.MainVariable)
                            Select Case ctrl.VarAddressAndSize.VarSource.Type
                                Case ECTConst.AddressType.STATIC_ADDRESS
                                    ' For address 4096 and table index 7 the title becomes
                                    ' "0x1000(*7)".
                                    MyStringNew = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(AppState.MainVariable).ReadOnlyAddressValue) & "(*" & Trim(Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
                                    If (ctrl.CustomTitle <> MyStringNew) Then
                                        ctrl.CustomTitle = MyStringNew
                                        ' The three stored text widths are reset to 0 before
                                        ' ArrangeControl lays out the control with the new title.
                                        ctrl.LarghezzaTesto1 = 0
                                        ctrl.LarghezzaTesto2 = 0
                                        ctrl.LarghezzaTestoV = 0
                                        ArrangeControl(False, ctrl, -1, False, True, True)
                                        ' Only a selected control's change asks for the grid
                                        ' refresh. Unselected ones just re-lay out.
                                        If ctrl.Selected Then
                                            refreshGrid = True
                                        Else
                                            '
                                            ' No action
                                            '
                                        End If

                                    Else
                                        '
                                        ' No action
                                        '
                                    End If
                                Case ECTConst.AddressType.ABSOLUTE_ADDRESS
                                    ' Absolute addresses show only the hex value, e.g. "0x1000".
                                    MyStringNew = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(AppState.MainVariable).ReadOnlyAddressValue)
                                    If ctrl.CustomTitle <> MyStringNew Then
                                        ctrl.CustomTitle = MyStringNew
                                        ctrl.LarghezzaTesto1 = 0
                                        ctrl.LarghezzaTesto2 = 0
                                        ctrl.LarghezzaTestoV = 0
                                        ArrangeControl(False, ctrl, -1, False, True, True)
                                        If ctrl.Selected Then
                                            refreshGrid = True
                                        End If
                                    Else
                                        '
                                        ' No action
                                        '
                                    End If
                                Case ECTConst.AddressType.ELF_ADDRESS
                                    ' ELF titles append the trimmed FactoryName, e.g.
                                    ' "0x1000(name)".
                                    MyStringNew = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(AppState.MainVariable).ReadOnlyAddressValue) & "(" & Trim(ctrl.VarAddressAndSize.VarSource.FactoryName) & ")"
                                    If ctrl.CustomTitle <> MyStringNew Then
                                        ctrl.CustomTitle = MyStringNew
                                        ctrl.LarghezzaTesto1 = 0
                                        ctrl.LarghezzaTesto2 = 0
                                        ctrl.LarghezzaTestoV = 0
                                        ArrangeControl(False, ctrl, -1, False, True, True)
                                        If ctrl.Selected Then
                                            refreshGrid = True
                                        Else
                                            '
                                            ' No action
                                            '
                                        End If

                                    Else
                                        '
                                        ' No action
                                        '
                                    End If
                            End Select

                        Else
                            '
                            ' No action
                            '
                        End If


                    Else
                        '
                        ' No action
                        '
                    End If


            End Select
        End If
    End Sub

    ''' <summary>
    ''' Walks the shared AppState.SWtmKJTMXC collection and handles only controls of this window. An
    ''' empty MisurasystemReferenceParameter selects all of them; otherwise only controls whose
    ''' DbMisBasePuro equals it.
    ''' </summary>
    Public Sub RefreshWindowControls(ByVal MisurasystemReferenceParameter As String, Optional ByVal checkAddress As Boolean = False)
        Dim mychn As CtrlWinClass
        Dim refreshGrid As Boolean

        refreshGrid = False

        For Each mychn In AppState.SWtmKJTMXC
            If mychn.windowindex = WindowIndex Then
                If MisurasystemReferenceParameter = "" Or MisurasystemReferenceParameter = mychn.DbMisBasePuro_get() Then
                    RefreshTitleFromAddress(mychn, checkAddress, refreshGrid)
                Else
                    '
                    ' Nothing to do
                    '
                End If
            Else
                '
                ' Nothing to do
                '
            End If
        Next mychn
        ' The flag gathers changes across the whole loop, so PendingUpdates is cleared and the
        ' selection rebuilt at most once per call.
        If refreshGrid Then
            PendingUpdates.Clear()
            RebuildSelection(3, False)
        End If
    End Sub
    ''' <summary>
    ''' Writes the text into the given cell. An index outside the Rows or Cells collection raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub SetGridCellValue(ByVal grid As System.Windows.Forms.DataGridView, ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal cellValue As String)
        grid.Rows(rowIndex).Cells(columnIndex).Value = cellValue
    End Sub
End Class
End Namespace
