' Turns a control's raw device value into display text and a scaled engineering value, loads a
' device's calibration formulas and reads their values online, lays out this window's updatable
' controls in write order, clears the window's state, and gathers calibration edit data. Every
' method picks its controls from AppState.ElencoObjDB by matching windowindex to WindowIndex.
' RebuildWindowControls and RefreshLayout share _orderIndexes and _controllableCount and rebuild
' both each time they run. RefreshLayout reads the "VScrollBarO" scroll bar that
' RebuildWindowControls adds to Screen in scrolled mode.
Imports AppContext
Imports TalvaLor, DorroLio
Imports CalneZa

Namespace DeviceWindows
    Partial Friend Class CalibrationLayout

        ''' <summary>
        ''' Picks the representation from CustomConversionANDType: 512 and 1280 give "0x" plus the
        ''' hex text, 768 gives binary, 1024 gives a string, and any other code runs the gain/offset
        ''' formula. Besides returning the text, it writes Dato_ING_Scaled on b, except in the 1024
        ''' branch, which leaves it unchanged.
        ''' </summary>
        Public Function FormatHexValue(ByRef b As CtrlWinClass) As String
            FormatHexValue = ""
            Dim MioDatoSTRING As String
            MioDatoSTRING = ""
            Dim MyCustomConversion As Integer = b.CustomConversionANDType
            ' A value that is not representable and has no custom conversion (0 or 256) is forced
            ' to the hex case 512. VB `And`/`Or` evaluate both sides here.
            If Not b.Rappresentabile And (MyCustomConversion = 0 Or MyCustomConversion = 256) Then
                MyCustomConversion = 512
            End If
            Select Case MyCustomConversion
                Case 512, 1280 ' case 512 prevedere anche bin signed, case 1280 (unsigned)
                    MioDatoSTRING = "0x" & b.DatoHex_Interpretato
                    ' If the hex text does not parse, the scaled value becomes 0, but the returned
                    ' string still shows the hex text set just above.
                    Try
                        b.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & b.DatoHex_Interpretato)
                    Catch ex As Exception
                        Call CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        b.Dato_ING_Scaled = 0
                    End Try
                Case 768 ' aggiunto caso BIN
                    MioDatoSTRING = CalneZa.StringModule.BIN_FROM_HEX(b.DatoHex_Interpretato)
                    Try
                        b.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & b.DatoHex_Interpretato)
                    Catch ex As Exception
                        Call CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        b.Dato_ING_Scaled = 0
                    End Try
                Case 1024
                    ' The string length comes from the variable's CustomSize for
                    ' AppState.MainVariable.
                    MioDatoSTRING = CalneZa.StringModule.STRING_FROM_HEX(b.DatoHex_Interpretato, b.VarAddressAndSize.VarSource.CustomSize(AppState.MainVariable))
                Case Else
                    ' Floats use the device float value, scaled by IngOrigToScaledIng_X_Single
                    ' with the same four custom gains and offsets.
                    If b.DtbELFVarType = CalneZa.EvneZa.DatabaseELFVarType.DTB_ELF_FLOAT Then
                        Dim MioDatoFloat As Single = CType(b.ValoreFloatDaDevice, Single)
                        MioDatoFloat = CalneZa.EvneZa.IngOrigToScaledIng_X_Single(MioDatoFloat, b.CustomG1, b.CustomO1, b.CustomG2, b.CustomO2)
                        b.Dato_ING_Scaled = MioDatoFloat
                        MioDatoSTRING = CalneZa.StringModule.NUM_to_STRINGA_formato(b.Dato_ING_Scaled, b.CustomFormat)
                    Else
                        Dim MioDatoDouble As Double = b.ValoreBinarioDaDevice_positivo
                        Dim MazZ As Double = 0
                        ' Two's complement for signed types: MazZ = 256^size. For example, with
                        ' size 2, MazZ = 65536 and a raw 65535 (≥ 32768) becomes 65535 − 65536 =
                        ' −1.
                        If CalneZa.EvneZa.IsSigned(b.CustomConversionANDType) Then
                            MazZ = ControlValidation.BitMaskHelper.Power(256, CShort(b.VarAddressAndSize.VarSource.CustomSize(AppState.MainVariable)))
                            If MioDatoDouble >= MazZ / 2 Then MioDatoDouble -= MazZ
                        End If
                        ' Rational scaling (x·G1 + O1) / (x·G2 + O2). With G2 = 0 and O2 = 1 it is
                        ' linear: x = 10, G1 = 2, O1 = 1 gives 21. A zero denominator yields 0
                        ' rather than dividing.
                        Dim den As Double = MioDatoDouble * b.CustomG2 + b.CustomO2
                        If den <> 0 Then
                            MioDatoDouble = (MioDatoDouble * b.CustomG1 + b.CustomO1) / den
                        Else
                            MioDatoDouble = 0
                        End If
                        b.Dato_ING_Scaled = MioDatoDouble
                        MioDatoSTRING = CalneZa.StringModule.NUM_to_STRINGA_formato(b.Dato_ING_Scaled, b.CustomFormat)
                    End If
            End Select
            FormatHexValue = MioDatoSTRING
        End Function

        ''' <summary>
        ''' Returns False if the device XML cannot be read. It returns True if the XML has no
        ''' CalibrationFormulas table. Otherwise it fills formulaValues from the dataset, then
        ''' returns True only if the online read of those formulas succeeds. Exceptions are not
        ''' caught; they propagate after the Finally blocks dispose the dataset and limits object.
        ''' </summary>
        Public Function LoadCalibrationFormulas(ByVal frm As Form, ByRef formulaValues As Dictionary(Of String, CalibrationValueStructureAndContent), ByVal objectName As String) As Boolean
            Dim result As Boolean = False
            Dim readResult As Boolean
            Dim deviceIndex As Integer = AppState.DatiDisp(Me.WindowIndex).Base.IndiceDevice_full
            Dim ds As New DataSet()
            Try
            If AppContext2.AppContext.SharedData.MyReadXML_device_MACRO(AppContext2.AppContext.MainForm, AppContext2.AppContext.RemoteDevice, ds, deviceIndex, readResult, 0, False, False, 0, 0, True, False, False, False) Then
                If Not ds.Tables.Contains("CalibrationFormulas") Then
                    result = True
                Else
                    CalneZa.EvneZa.RicavaVariabiliFormule(ds, formulaValues, Trim(objectName))
                    Dim devicePath As String = AppContext2.AppContext.SharedData.GetDevice_PathAndCompleteName(deviceIndex)
                    Dim limits As New ECTLimitsClass(AppContext2.AppContext.Devices(0).ECTCommObj, AppContext2.AppContext.SharedData, AppContext2.AppContext.RemoteDevice, AppContext2.AppContext.DebugOptions, AppContext2.AppContext.LimitSettings, AppState.UserSettings)
                    Try
                    ' Passes the MDI main form caption, the configured delay, the calling form and
                    ' the trimmed object name. The read fills formulaValues in place.
                    If limits.leggi_valori_formula_on_line(CType(AppContext2.AppContext.frmMDIMain, Form).Text, CalibrationWriter.DelayHelper.GetDelay(), frm, AppContext2.AppContext.RemoteDevice, devicePath, Trim(objectName), 1, formulaValues) Then
                        result = True
                    End If
                    Finally
                        ' Disposed in Finally so the limits object is released even when the
                        ' online read throws.
                        limits.Dispose()
                    End Try
                End If
            End If
            Finally
                ds.Dispose()
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Restacks controls that already exist without recreating them. They are ordered by sorted
        ''' write order, the sequence starts at the scroll bar position and wraps around, and each
        ''' control is placed directly below the previous one.
        ''' </summary>
        Public Sub RefreshLayout(Optional ByVal Force As Boolean = False)
            Call Common.WindowManager.AssignWriteOrder(Me.WindowIndex) ' used to assign valid "ordineScrittura" in the case of old IDE application

            ' Rebuilt from scratch each call so controls added or removed since the last layout
            ' are reflected.
            _orderIndexes.Clear()
            Me._controllableCount = 0
            For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                If MyctrlTemp.windowindex = Me.WindowIndex Then
                    If MyctrlTemp.CtrlAggiornabile Then
                        Me._orderIndexes.Add(MyctrlTemp.OrdineScritturaPerLogStoreEChart)
                        Me._controllableCount += 1
                    End If
                End If
            Next
            _orderIndexes.Sort()
            Dim posLeftCol1 As Integer = 5
            Dim posLeftCol2 As Integer = 5
            Dim MioNomeCampoVisibileInCollezione_Ok As Boolean
            ' Example: with sorted orders [10,20,30,40,50] and scroll value 3, Indx 0..4 map to
            ' positions 2,3,4,0,1, so the controls stack as 30,40,50,10,20. A scroll value of 0 is
            ' treated as 1.
            For Indx As Integer = 0 To _orderIndexes.Count - 1 ' non posso mettere For Each sennò perdo l'ordinamento
                Dim vscrOffset As Integer = CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value
                If vscrOffset = 0 Then vscrOffset = 1
                Dim indxVScroll As Integer = Indx + vscrOffset - 1 ' -1 perchè offset = 1 vuol dire partire dal primo
                If indxVScroll >= _orderIndexes.Count Then
                    indxVScroll -= _orderIndexes.Count
                End If
                Dim PosCurs As Integer = _orderIndexes(indxVScroll)
                ' No Exit For here, so every control sharing the current write order is stacked in
                ' turn.
                For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                    If MyctrlTemp.windowindex = Me.WindowIndex Then
                        If MyctrlTemp.CtrlAggiornabile Then
                            If MyctrlTemp.OrdineScritturaPerLogStoreEChart = PosCurs Then
                                Dim temp As New System.Windows.Forms.Control
                                Call TryGetControl(MyctrlTemp.MyKeyInCollection, MioNomeCampoVisibileInCollezione_Ok, temp)
                                ' Only controls found in the key collection are moved. Top starts
                                ' at 5 and grows by each control's height, and Top is assigned
                                ' only when it differs.
                                If MioNomeCampoVisibileInCollezione_Ok Then
                                    If temp.Top <> posLeftCol2 Then
                                        temp.Top = posLeftCol2
                                    End If
                                    posLeftCol2 += temp.Size.Height
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End Sub

        Public Sub RebuildWindowControls(ByVal ClearGui As Boolean _
            , ByVal tutte_variabili_condivise As Boolean)
            ' Saved here and restored at the end, so a rebuild leaves the gauge dirty flag as the
            ' caller had it.
            Dim OldStateOfDirtyFlag As Boolean = Gauges.GaugeSettings.IsDirty
            Gauges.GaugeSettings.IsDirty = False ' 30/04/14 this to handle dirty flag accordingly to call made by user or automatically

            Dim OldStateOfLimitTimerCycleOn As Boolean
            OldStateOfLimitTimerCycleOn = AppContext2.AppContext.frmMDIMain.GetgestioneLimitRefresh().Enabled
            ' The limit refresh timer is stopped during the rebuild and set back to its previous
            ' Enabled state at the end.
            AppContext2.AppContext.frmMDIMain.GetgestioneLimitRefresh().Enabled = False

            ' Scrolled mode shows controls in rotated write order driven by the scroll bar. Normal
            ' mode arranges each updatable control directly.
            If Me.GetDisplayMode() = Common.WindowManager.Compact.Scrolled Then

#Region "VisualizzaVariabileTutteGrigio"

                ' The scroll bar is found by name, so it is created only once per Screen.
                Dim check_Scroll_V As Boolean = False
                Dim temp As Control
                For Each temp In Me.Screen.Controls
                    If temp.Name = "VScrollBarO" Then
                        check_Scroll_V = True
                        Exit For
                    End If
                Next

                If Not check_Scroll_V Then ' se NON c'è la VScroll
                    Dim sbar As New VScrollBar
                    sbar.Name = "VScrollBarO"
                    sbar.Dock = System.Windows.Forms.DockStyle.Right
                    ' Starts with range 1..1. The real maximum is set below once the controls are
                    ' counted.
                    sbar.LargeChange = 1
                    sbar.Value = 1
                    sbar.Minimum = 1
                    sbar.Maximum = 1
                    sbar.Enabled = True
                    sbar.Visible = True
                    Me.Screen.Controls.Add(sbar)
                    ' The ValueChanged handler is attached only when the bar is created, so
                    ' repeated rebuilds do not add duplicate handlers.
                    AddHandler CType(Screen.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
                    CType(Screen.Controls("VScrollBarO"), VScrollBar).Refresh()
                    Me.Screen.Refresh()

                    Dim bar As DevComponents.DotNetBar.Bar
                    ' The tab container's bar for this window is recalculated so it accounts for
                    ' the newly docked scroll bar.
                    Dim componentBase As MelriZa.UserControlTabContainer = Common.WindowManager.GetTabContainer(Appearance.AppearanceSettings.GetCurrentDisplay())
                    If componentBase IsNot Nothing Then
                        bar = componentBase.GetBarFromWindowIndex(Me.WindowIndex)
                        If bar IsNot Nothing Then
                            bar.RecalcLayout()
                            bar.Refresh()
                        End If
                    End If

                End If

                ' ricalcola sempre
                Call Common.WindowManager.AssignWriteOrder(Me.WindowIndex) ' used to assign valid "ordineScrittura" in the case of old IDE application
                _orderIndexes.Clear()

                Me._controllableCount = 0
                For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                    If MyctrlTemp.windowindex = Me.WindowIndex Then
                        If MyctrlTemp.CtrlAggiornabile Then
                            Me._orderIndexes.Add(MyctrlTemp.OrdineScritturaPerLogStoreEChart)
                            Me._controllableCount += 1
                        End If
                    End If
                Next

                _orderIndexes.Sort()

                ' reimposto il valore se ho eliminato qualcosa
                If Me._controllableCount > 0 Then
                    ' Lowers Value first when controls were removed. For example, Value 8 with 5
                    ' controls becomes 5. This happens before Maximum shrinks, so Value never
                    ' exceeds Maximum.
                    If CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value > Me._controllableCount Then
                        CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value = Me._controllableCount
                        Me.Screen.Controls("VScrollBarO").Refresh()
                    End If
                End If

                ' The scroll range is 1..count, one step per control, or 1..1 when the window has
                ' no updatable controls.
                If Me._controllableCount > 0 Then
                    If CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Maximum <> Me._controllableCount Then
                        CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Minimum = 1
                        CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Maximum = Me._controllableCount
                        Me.Screen.Controls("VScrollBarO").Refresh()
                    End If
                Else
                    If CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Maximum <> 1 Then
                        CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Minimum = 1
                        CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Maximum = 1
                        Me.Screen.Controls("VScrollBarO").Refresh()
                    End If
                End If
                If CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value < 0 Then
                    CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value = 1
                    Me.Screen.Controls("VScrollBarO").Refresh()
                End If

                ' Same rotation as RefreshLayout. Each matched control is passed to
                ' ArrangeControl, and Exit For stops at the first control with the current write
                ' order.
                For Indx As Integer = 0 To _orderIndexes.Count - 1 ' non posso mettere For Each sennò perdo l'ordinamento
                    Dim vscrOffset As Integer = CType(Me.Screen.Controls("VScrollBarO"), VScrollBar).Value
                    If vscrOffset = 0 Then vscrOffset = 1
                    Dim indxVScroll As Integer = Indx + vscrOffset - 1 ' -1 perchè offset = 1 vuol dire partire dal primo
                    If indxVScroll >= _orderIndexes.Count Then
                        indxVScroll -= _orderIndexes.Count
                    End If
                    Dim PosCurs As Integer = _orderIndexes(indxVScroll)
                    For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                        If MyctrlTemp.windowindex = Me.WindowIndex Then
                            If MyctrlTemp.CtrlAggiornabile Then
                                If MyctrlTemp.OrdineScritturaPerLogStoreEChart = PosCurs Then
                                    Call ArrangeControl(tutte_variabili_condivise, MyctrlTemp, -1, False _
                                        , True, True _
                                        )
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Next

                ' The bar is disabled when no control can be scrolled.
                Me.Screen.Controls("VScrollBarO").Enabled = (Me._controllableCount > 0)
                Me.Screen.Controls("VScrollBarO").Refresh()
#End Region
            ElseIf Me.GetDisplayMode() = Common.WindowManager.Compact.Normal Then

                Dim MioNomeCampoVisibileInCollezione_Ok As Boolean
                For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                    If MyctrlTemp.windowindex = Me.WindowIndex Then
                        If MyctrlTemp.CtrlAggiornabile Then

                            ' ClearGui makes every found control visible again before it is
                            ' arranged.
                            If ClearGui Then
                                ' return all controls visible
                                Dim temp2 As New System.Windows.Forms.Control
                                Call TryGetControl(MyctrlTemp.MyKeyInCollection, MioNomeCampoVisibileInCollezione_Ok, temp2)
                                If MioNomeCampoVisibileInCollezione_Ok Then temp2.Visible = True
                            End If

                            Call ArrangeControl(tutte_variabili_condivise, MyctrlTemp, -1, False _
                                , True, True _
                                )
                        End If
                    End If
                Next
            End If

            Gauges.GaugeSettings.IsDirty = OldStateOfDirtyFlag
            AppContext2.AppContext.frmMDIMain.GetgestioneLimitRefresh().Enabled = OldStateOfLimitTimerCycleOn


            ' The "info" status strip, if present, then SessionStrip, then the action button are
            ' brought to front in that order. Controls arranged above therefore cannot cover them,
            ' and the action button ends up topmost.
            Dim found As Boolean = False
            For Each tempCtrl As Control In Me.Screen.Controls
                If tempCtrl.Name = "info" Then ' uso ancora info statusstrip
                    found = True
                    Exit For
                End If
            Next
            If found Then CType(Me.Screen.Controls("info"), System.Windows.Forms.StatusStrip).BringToFront()

            Me.Screen.SessionStrip.BringToFront()
            Me._actionButton.BringToFront()

            ' The return values of both selection calls are ignored.
            If Me.SelectOutsideControls(True, False) Then

            End If
            If Me.SelectStackedControls(True) Then

            End If

        End Sub

        ''' <summary>
        ''' Stops the strip chart's MSMQ listening and thread, zeroes the window's object count and
        ''' operation counters, and empties undo/redo. It also releases resources for each control
        ''' of this window and clears ControlsByKey. Child controls are removed from Screen only
        ''' when the flag is True.
        ''' </summary>
        Public Sub ClearWindow(ByVal anch_eliminazione_difinestry As Boolean _
                )

            If Me.StripChart IsNot Nothing Then
                ' StripChart is set to Nothing only if both MSMQ calls succeed; after an exception
                ' it keeps its reference.
                Try
                    Me.StripChart.UnregisterMSMQListen()
                    Me.StripChart.CloseMSMQ_and_ThreadThatCallsMSMQReading()
                    Me.StripChart = Nothing
                Catch ex As Exception
                    Call CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If

            AppState.DatiDisp(Me.WindowIndex).QuantitaOggettiFinestra = 0
            Me._undoHistory.Clear()

            Me._redoHistory.Clear()
            AppState.DatiDisp(Me.WindowIndex).OperationCounter = 0
            AppState.DatiDisp(Me.WindowIndex).OperationIndex = 0

            For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                If MyctrlTemp.windowindex = Me.WindowIndex Then
                    Call Common.WindowManager.ReleaseControlResources(MyctrlTemp)
                End If
            Next

            If anch_eliminazione_difinestry Then
                Me.Screen.Controls.Clear()
            End If

            Me.ControlsByKey.Clear()
            Call AppState.DatiDisp(Me.WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        End Sub

        ''' <summary>
        ''' The list holds the window's own calibration entry first when its GUID is not blank. It
        ''' then holds each updatable type-6 control's entry with a non-blank GUID, in ElencoObjDB
        ''' order. The list can be empty.
        ''' </summary>
        Public Function GetCalibrationEditData() As List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
            Dim temp As New List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

            ' The GUID is a character array, turned into a String and trimmed so that all-space
            ' GUIDs count as blank.
            If New String(AppState.DatiDisp(Me.WindowIndex).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                temp.Add(AppState.DatiDisp(Me.WindowIndex).CalibrazionePassaggio)
            End If

            For Each MyctrlTemp As CtrlWinClass In AppState.ElencoObjDB
                ' Both conditions are always evaluated because VB `And` does not short-circuit.
                If MyctrlTemp.windowindex = Me.WindowIndex And MyctrlTemp.CtrlAggiornabile Then

                    Select Case MyctrlTemp.tipo
                        Case 6
                            If New String(MyctrlTemp.CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                                temp.Add(MyctrlTemp.CalibrazionePassaggio)
                            End If
                    End Select
                End If
            Next

            Return temp
        End Function


    End Class
End Namespace
