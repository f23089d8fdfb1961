Imports GallaNor
Imports CalneZa
Imports App.Calibration
Imports AppState

Namespace CalibrationEditor2
Partial Module CalibrationFormHelper


    Public Sub DispatchButtonCommand(ByVal e As Integer, ByVal m As String)
        If CalibrationGridHelper.IsInitialized Then Exit Sub ' non processiamo richieste parallele...
        CalibrationGridHelper.IsInitialized = True
        Dim objectIndex As Integer
        objectIndex = CalibrationGlobals.Calibrations(e).indice_oggetto
        If objectIndex = 0 Then
            CalibrationGridHelper.IsInitialized = False
            Exit Sub
        End If

        Select Case m
            Case "BUTTON01"
                '---------------------------------------------------------------
                'offset $
                '---------------------------------------------------------------
                Dim objectDescriptor As OggettoDescrittoreClass = Nothing
                Dim scaleConverter As New ScaleConverter

                Dim rowIndex As Integer
                Dim columnIndex As Integer
                Dim minimumValue As Double
                Dim maximumValue As Double
                Dim valueFormat As String = ""
                Dim valueUnit As String = ""
                Dim valueDescription As String = ""
                Dim bpIndexes As New List(Of EvneZa.GridBPsIndexes)
                Dim bpMinimum As Double
                Dim bpMaximum As Double
                Dim bp1Format As String = ""
                Dim bp1Unit As String = ""
                Dim bp1Description As String = ""
                Dim bp1Values() As Double = {}
                Dim bp2Format As String = ""
                Dim bp2Unit As String = ""
                Dim bp2Description As String = ""
                Dim bp2Values() As Double = {}

                SaveGridSelection(e)
                If PrepareCellEdit(e, objectIndex, objectDescriptor, -1, -1, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values) Then
                    CalibrationGlobals.Calibrations(e).selchange_proibito = True
                    Dim tableModified As Boolean
                    tableModified = CalibrationGlobals.IsTableModified(e)
                    CalibrationEditor.ApplicationModule.CalibrationEditor.InizializzaDati(e, CalibrationGlobals.Calibrations(e).BasicCalibrationInfo, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo, CalibrationGlobals.Calibrations(e).ECTCommObj, CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj, CalibrationGlobals.CalibrationMenus(e), objectDescriptor, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, CalibrationGlobals.LanguageId, CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridHelper.DisplayMode, CalibrationGridHelper.DefaultMode, CalibrationGridHelper.GetFirstBp2Visible(e, objectIndex), CalibrationGridHelper.GetFirstBp1Visible(e, objectIndex), objectDescriptor.Bp2Count, objectDescriptor.Bp1Count, CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente, CalibrationGridHelper.CalibrationModeFlags, CalibrationGlobals.Calibrations(e).SessionDataLocalCopy)
                    If CalibrationEditor.ApplicationModule.CalibrationEditor.Grid_key_filter(My.Forms.MainWindow, CalibrationGlobals.Calibrations(e).BPsInFaseEditazione, 5, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values, CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore, CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore, CalibrationGlobals.CalibrationMenus(e).Valore_input_diretto) Then
                        CalibrationEditor.ApplicationModule.CalibrationEditor.RecuperaDatiModificati(CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo)
                        ApplyObjectChange(e, objectIndex, True)
                    End If
                    CalibrationGlobals.Calibrations(e).selchange_proibito = False
                End If
            Case "BUTTON02"
                '---------------------------------------------------------------
                'gain 
                '---------------------------------------------------------------
                Dim objectDescriptor As OggettoDescrittoreClass = Nothing
                Dim scaleConverter As New ScaleConverter

                Dim rowIndex As Integer
                Dim columnIndex As Integer
                Dim minimumValue As Double
                Dim maximumValue As Double
                Dim valueFormat As String = ""
                Dim valueUnit As String = ""
                Dim valueDescription As String = ""
                Dim bpIndexes As New List(Of EvneZa.GridBPsIndexes)
                Dim bpMinimum As Double
                Dim bpMaximum As Double
                Dim bp1Format As String = ""
                Dim bp1Unit As String = ""
                Dim bp1Description As String = ""
                Dim bp1Values() As Double = {}
                Dim bp2Format As String = ""
                Dim bp2Unit As String = ""
                Dim bp2Description As String = ""
                Dim bp2Values() As Double = {}

                SaveGridSelection(e)
                If PrepareCellEdit(e, objectIndex, objectDescriptor, -1, -1, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values) Then
                    CalibrationGlobals.Calibrations(e).selchange_proibito = True
                    Dim tableModified As Boolean
                    tableModified = CalibrationGlobals.IsTableModified(e)
                    CalibrationEditor.ApplicationModule.CalibrationEditor.InizializzaDati(e, CalibrationGlobals.Calibrations(e).BasicCalibrationInfo, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo, CalibrationGlobals.Calibrations(e).ECTCommObj, CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj, CalibrationGlobals.CalibrationMenus(e), objectDescriptor, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, CalibrationGlobals.LanguageId, CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridHelper.DisplayMode, CalibrationGridHelper.DefaultMode, CalibrationGridHelper.GetFirstBp2Visible(e, objectIndex), CalibrationGridHelper.GetFirstBp1Visible(e, objectIndex), objectDescriptor.Bp2Count, objectDescriptor.Bp1Count, CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente, CalibrationGridHelper.CalibrationModeFlags, CalibrationGlobals.Calibrations(e).SessionDataLocalCopy)
                    If CalibrationEditor.ApplicationModule.CalibrationEditor.Grid_key_filter(My.Forms.MainWindow, CalibrationGlobals.Calibrations(e).BPsInFaseEditazione, 6, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values, CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore, CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore, CalibrationGlobals.CalibrationMenus(e).Valore_input_diretto) Then
                        CalibrationEditor.ApplicationModule.CalibrationEditor.RecuperaDatiModificati(CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo)
                        ApplyObjectChange(e, objectIndex, True)
                    End If
                    CalibrationGlobals.Calibrations(e).selchange_proibito = False
                End If

            Case "BUTTON03", "BUTTON303", "correzione_assoluta_valore", "correzione_percentuale_valore", "Valore_input_diretto"

                'BUTTON303 ZERO ADC STEP CAIL4-20
                '---------------------------------------------------------------
                'zero P.ADC int
                'zero S.ADC ext
                '---------------------------------------------------------------
                Dim objectDescriptor As OggettoDescrittoreClass = Nothing
                Dim scaleConverter As New ScaleConverter

                Dim rowIndex As Integer
                Dim columnIndex As Integer
                Dim minimumValue As Double
                Dim maximumValue As Double
                Dim valueFormat As String = ""
                Dim valueUnit As String = ""
                Dim valueDescription As String = ""
                Dim bpIndexes As New List(Of EvneZa.GridBPsIndexes)
                Dim bpMinimum As Double
                Dim bpMaximum As Double
                Dim bp1Format As String = ""
                Dim bp1Unit As String = ""
                Dim bp1Description As String = ""
                Dim bp1Values() As Double = {}
                Dim bp2Format As String = ""
                Dim bp2Unit As String = ""
                Dim bp2Description As String = ""
                Dim bp2Values() As Double = {}

                SaveGridSelection(e)
                If PrepareCellEdit(e, objectIndex, objectDescriptor, -1, -1, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values) Then
                    CalibrationGlobals.Calibrations(e).selchange_proibito = True
                    Dim tableModified As Boolean
                    tableModified = CalibrationGlobals.IsTableModified(e)
                    CalibrationEditor.ApplicationModule.CalibrationEditor.InizializzaDati(e, CalibrationGlobals.Calibrations(e).BasicCalibrationInfo, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo, CalibrationGlobals.Calibrations(e).ECTCommObj, CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj, CalibrationGlobals.CalibrationMenus(e), objectDescriptor, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, CalibrationGlobals.LanguageId, CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB, CalibrationGridHelper.DisplayMode, CalibrationGridHelper.DefaultMode, CalibrationGridHelper.GetFirstBp2Visible(e, objectIndex), CalibrationGridHelper.GetFirstBp1Visible(e, objectIndex), objectDescriptor.Bp2Count, objectDescriptor.Bp1Count, CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente, CalibrationGridHelper.CalibrationModeFlags, CalibrationGlobals.Calibrations(e).SessionDataLocalCopy)
                    Dim Posizione_parametro_ As Integer
                    If m = "BUTTON303" Then
                        Posizione_parametro_ = 8
                    ElseIf Not m.StartsWith("BUTTON") Then
                        ' A value box of the tool bar: its offset (2), percent (3) or value (4).
                        Posizione_parametro_ = Array.IndexOf({"correzione_assoluta_valore", "correzione_percentuale_valore", "Valore_input_diretto"}, m) + 2
                    Else
                        Posizione_parametro_ = 1
                    End If
                    If CalibrationEditor.ApplicationModule.CalibrationEditor.Grid_key_filter(My.Forms.MainWindow, CalibrationGlobals.Calibrations(e).BPsInFaseEditazione, Posizione_parametro_, rowIndex, columnIndex, scaleConverter, minimumValue, maximumValue, valueFormat, valueUnit, valueDescription, bpIndexes, bpMinimum, bpMaximum, bp1Format, bp1Unit, bp1Description, bp1Values, bp2Format, bp2Unit, bp2Description, bp2Values, CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore, CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore, CalibrationGlobals.CalibrationMenus(e).Valore_input_diretto) Then
                        CalibrationEditor.ApplicationModule.CalibrationEditor.RecuperaDatiModificati(CalibrationEditor.ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(e).Tabella_array_0based, tableModified, CalibrationGlobals.Calibrations(e).StepChangedBufferInfo)
                        ApplyObjectChange(e, objectIndex, True)
                    End If
                    CalibrationGlobals.Calibrations(e).selchange_proibito = False
                End If


            Case "BUTTON04"
                '------------------------------------------------------
                '    PULSAEPROGRAM
                '------------------------------------------------------
                CalibrationGridHelper.UpdateToolbarForItem(e)

            Case "BUTTON08"
                '------------------------------------------------------
                '     APPLY
                '-----------------------------------------------------
                If CalibrationGlobals.CalibrationMenus(e).GetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items(m)) Then
                    objectIndex = CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato
                    If objectIndex > 0 Then
                        SaveGridSelection(e)
                        CalibrationGridHelper.LoadCalibrationObject(My.Forms.MainWindow, e, objectIndex, False)
                        ApplyObjectChange(e, objectIndex, False)
                    End If
                End If
            Case "BUTTON09"
                '------------------------------------------------------
                '     ESCI
                '-----------------------------------------------------
                If CalibrationGlobals.CalibrationMenus(e).GetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items(m)) Then
                    CalibrationGridHelper.ReloadObjectData(e)
                End If

            Case "BUTTON23"
                TrySelectTreeObject(e)
            Case "BUTTON24"
                '------------------------------------------------------
                '     RESET CALCOLI
                '-----------------------------------------------------
                If CalibrationGlobals.CalibrationMenus(e).GetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items(m)) Then
                    CalibrationGridHelper.RestoreConfirmedValues(e)
                End If

            Case "BUTTON11"
                '------------------------------------------------------
                '     Sensor Config
                '-----------------------------------------------------
                UpdateTwoDChartToolbar(e)
            Case "BUTTON12"
                '------------------------------------------------------
                '     DEVICE'CONTROL
                '-----------------------------------------------------
                UpdateChartStripToolbar(e)
            Case "BUTTON13"
                '------------------------------------------------------
                '     GESTIONE FUNZIONI PANNELLO
                '-----------------------------------------------------
                RefreshCalibrationToolbar(e)
            Case "BUTTON14"

                '------------------------------------------------------
                '     GESTIONE ZERO DEL SENSORE 
                '-----------------------------------------------------
                ApplyThreeDView(e)
            Case "BUTTON10"
                ToggleGridView(e)

            Case "BUTTON07"
                CalibrationGridEditor.BreakpointGridEditor.DeleteBreakpoint(e)
                CalibrationGridHelper.UpdateToolbarState(e, CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato)
            Case "BUTTON05"
                'zoom x
                'zoom x
                CalibrationGridEditor.BreakpointGridEditor.InterpolateBreakpointValues(e, False)
                CalibrationGridHelper.UpdateToolbarState(e, CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato)

            Case "BUTTON06"
                'zoom x
                CalibrationGridEditor.BreakpointGridEditor.InterpolateBreakpointValues(e, True)
                CalibrationGridHelper.UpdateToolbarState(e, CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato)

            Case "BUTTON21"
                CalibrationGridHelper.ExportTable(e)

            Case "BUTTON20"
                ToggleAnimation(e)
            Case "BUTTON201"
                ToggleButton201State(e)
            Case "BUTTON26"
                'Config COP FILE
                BuildBpGrids(e, objectIndex)
            Case "BUTTON40"
                'Gestione Pressure Profiles
                RefreshBpHeaders(e, objectIndex)
        End Select
        CalibrationGridHelper.IsInitialized = False
    End Sub

    Sub ToggleButton201State(ByVal e As Integer)
        CalibrationGridHelper.DynamicEditPointEnabled = Not CalibrationGridHelper.DynamicEditPointEnabled
        Dim n As ToolStripItem
        If CalibrationGridHelper.DynamicEditPointEnabled = False Then
            n = CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON201")
            ToolbarHelpers.ToolbarItemHelper.SetItemUnpressed(n)
        Else
            n = CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON201")
            ToolbarHelpers.ToolbarItemHelper.SetItemPressed(n)
        End If
    End Sub

End Module
End Namespace
