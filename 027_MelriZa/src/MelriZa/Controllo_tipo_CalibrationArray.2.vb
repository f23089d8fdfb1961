' Loads a calibration array, a table of values with one or two breakpoint axes, from device memory
' into the grid. It works as a staged routine that the caller repeats, moving Stability one level
' per call. STATIC_OFF computes absolute addresses and builds the grid columns.
' WAIT_CALIB_ARRAY_PREF_SETTINGS only advances. WAIT_NUM_COL_GRIDS downloads the raw bytes and
' switches to RUNNING. In that same call RUNNING decodes and scales every cell, keeps a raw copy
' in VETTORE_VISUALIZZATO, and sets up the toolbars and reference channels.
' FormStates(_currentIndex).selchange_proibito stays True between stages and is released only on
' the RUNNING pass or when there is no values row.
Imports TalvaLor
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

#Region "Metodi pubblici"
    ''' <summary>
    ''' Returns True once the current stage has been processed. It returns False when the window key
    ''' cannot be found, when no values row is selected, or when a download or address check fails.
    ''' On a failed download Stability is left at WAIT_NUM_COL_GRIDS, so the next call tries the
    ''' download again.
    ''' </summary>
    Public Function CALIBRATIONARRAY_CARICA_TABELLA(ownerform As Form) As Boolean
        'carica tabella da buffer a grid
        Dim j, k As Integer
        Dim s As UInt64
        Dim Ret_Val As Boolean
        Dim f, g, h, i As Double
        Dim campostampa As String = ""
        Dim x As Double
        Dim riga_bp1 As Integer
        Dim posizione As Integer
        Dim num_col As Integer
        Dim KeyCurWin As CtrlWinClass
        Dim Wk As String
        Dim gestore_scaling_tabV As ScaleConverter
        Dim vbpo_Scaling1 As ScaleConverter
        Dim vbpo_Scaling2 As ScaleConverter
        Dim varmin As Double
        Dim varmax As Double
        Dim Eflag As Boolean
        Dim tabella_array_valori_Drow As DataRow
        Dim tabella_array_BP1_Drow As DataRow
        Dim tabella_array_BP2_Drow As DataRow
        Dim bp1_prefix As String
        Dim bp2_prefix As String
        Dim Uscita As Boolean

        CALIBRATIONARRAY_CARICA_TABELLA = False

        'necessario x arrivare alla key della finestra
        Try
            ' KeyCurWin supplies the window title used for parameter loading and the per-window
            ' flags read later (first run, reset layout, chart choices). A lookup failure is only
            ' logged, and the function returns False before selchange_proibito is touched.
            KeyCurWin = App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Function
        End Try
        Wk = App.DeviceStatus.CalibrationTools.GetWindowTitle(KeyCurWin)

        ' Blocks selection-change handling while the table is rebuilt. Each early exit after this
        ' point leaves it set, except the missing-values-row exit just below and the final RUNNING
        ' branch.
        FormStates(_currentIndex).selchange_proibito = True

        ApplicationRuntime.PollingModule.LoadDeviceParameters(_currentIndex, Wk)

        If Stability = ECTConst.ArrayStabilitylevels.STATIC_OFF Then
            ' STATIC_OFF starts from an empty display buffer, which is sized again once the grid
            ' columns are built. The partial files' other names for it are pointed at it.
            VETTORE_VISUALIZZATO = New ContenutoArray(0)
            DevVar = VETTORE_VISUALIZZATO : mArrayContent = VETTORE_VISUALIZZATO : miov = VETTORE_VISUALIZZATO : _arrayContent = VETTORE_VISUALIZZATO : ContenutoArrayCorrente = VETTORE_VISUALIZZATO : m_MdgVettoreCorrente = VETTORE_VISUALIZZATO : mContenutoArray = VETTORE_VISUALIZZATO
        End If

        ' Every level ordered below RUNNING hides the vector toolbar and the 2D split panel. They
        ' are shown again only in the closing RUNNING branch, according to Parola_Ok.
        If Stability < ECTConst.ArrayStabilitylevels.RUNNING Then
            If ToolStripVettore.Visible Then
                SetToolStripVettore(False)
            End If

            If SplitGridE2D.Visible Then
                SplitGridE2D.Visible = False
            End If
        End If

        ' With no values row there is nothing to load, so the selection lock is released before
        ' returning False.
        If FormStates(_currentIndex).CalibrationArrayElementValuesDataRow Is Nothing Then
            FormStates(_currentIndex).selchange_proibito = False
            Exit Function
        End If

        ' Absolute ranges are computed only on the STATIC_OFF pass and only when the table start
        ' address is valid. They stay in these fields for the download done two stages later.
        If Stability = ECTConst.ArrayStabilitylevels.STATIC_OFF And FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK Then

            ValueLabel.Font = GetGridFont()

            CType(Grid_New, DataGridView).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            'riga Array
            With FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
                'posizione dati array valori
                FirstTimestamp = FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CULng(StringModule.ValTollerante_EsaDecSeparatori(CStr(.Item("OffsetByte")), False))

                ' The end address is inclusive. For example, a table start of 4096 with OffsetByte
                ' 32 and NByte 16 gives FirstTimestamp 4128 and LastTimestamp 4143. The ReDim
                ' below then sets upper bound 15, which is 16 elements.
                LastTimestamp = FirstTimestamp + CInt(.Item("NByte")) - 1
            End With
            ReDim Preserve Tabella_array_valori(CInt(LastTimestamp - FirstTimestamp))

            ' With VirtualBP no breakpoint memory exists, so neither breakpoint buffer is sized
            ' here.
            If Not FormStates(_currentIndex).VirtualBP Then

                'riga BP1
                With FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
                    'posizione Break Point1 valori
                    FrameStamp = FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CULng(StringModule.ValTollerante_EsaDecSeparatori(CStr(.Item("OffsetByte")), False))

                    FrameStampPrevious = FrameStamp + CInt(.Item("NByte")) - 1
                End With
                ReDim Preserve Tabella_array_bp1(CInt(FrameStampPrevious - FrameStamp))

                ' A "BreakPoint2_Count" column in the values table marks a two-axis array. Only
                ' then is the second breakpoint range sized.
                If FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then
                    'riga BP2
                    With FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
                        'posizione Break Point2 valori
                        LastRedrawStamp = FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CULng(StringModule.ValTollerante_EsaDecSeparatori(CStr(.Item("OffsetByte")), False))

                        LastUpdateStamp = LastRedrawStamp + CInt(.Item("NByte")) - 1
                    End With
                    ReDim Preserve Tabella_array_bp2(CInt(LastUpdateStamp - LastRedrawStamp))
                End If
            End If
        End If

        'costruzione gestore scaling tabella variabile
        gestore_scaling_tabV = New ScaleConverter
        vbpo_Scaling1 = New ScaleConverter
        vbpo_Scaling2 = New ScaleConverter

        gestore_scaling_tabV = FormStates(_currentIndex).CalibrationArrayElementScalingVObject
        vbpo_Scaling1 = FormStates(_currentIndex).CalibrationArrayElementScaling1Object
        vbpo_Scaling2 = FormStates(_currentIndex).CalibrationArrayElementScaling2Object

        varmin = 0#
        varmax = 0#
        Eflag = False

        VerificaScalatureArray(ownerform, KeyCurWin, gestore_scaling_tabV, vbpo_Scaling1, vbpo_Scaling2, varmin, varmax, Eflag)

        FormStates(_currentIndex).CalibrationArrayElementScalingVObject = gestore_scaling_tabV
        FormStates(_currentIndex).CalibrationArrayElementScaling1Object = vbpo_Scaling1
        FormStates(_currentIndex).CalibrationArrayElementScaling2Object = vbpo_Scaling2

        ' When the scaling check raises Eflag, the limits it returned become the edit limits of
        ' the values row.
        If Eflag Then
            FormStates(_currentIndex).CalibrationArrayElementValuesDataRow("Var_MinEdit") = varmin
            FormStates(_currentIndex).CalibrationArrayElementValuesDataRow("Var_MaxEdit") = varmax
        End If

        'recupera le righe relative all'array selezionato e ai breakpoint
        tabella_array_valori_Drow = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        tabella_array_BP1_Drow = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
        tabella_array_BP2_Drow = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
        'prefissi dati breakpoints
        bp1_prefix = FormStates(_currentIndex).CalibrationArrayElementBp1Prefix
        bp2_prefix = FormStates(_currentIndex).CalibrationArrayElementBp2Prefix

        ' Download stage. It runs only with a valid table start address and only when the grid is
        ' visible and the communication server is reachable; otherwise the function returns False
        ' without changing Stability.
        If Stability = ECTConst.ArrayStabilitylevels.WAIT_NUM_COL_GRIDS And FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
            If MelriZaCommonModule.IsGridVisible And AppContext.AppContext.Devices(0).ECTCommObj.SCO_ServerIsAccessible() Then
                ' The static table start address is fetched again before every download attempt.
                ' An invalid result aborts with the device channels marked as not working.
                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).StaticTableStartAddress = AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MelriZaCommonModule.IsGridVisible, FormStates(_currentIndex).Base.Devicename, True, True)

                If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).StaticTableStartAddress.IsOK Then
                    Dim bk As Boolean
                    Dim bl As Integer
                    Dim bm() As Byte
                    Dim br() As Byte
                    Dim bu() As Byte

                    ' Polling is suspended and any pending worker is awaited so the memory reads
                    ' do not overlap with polling traffic. The saved value bk is restored on every
                    ' exit from this block.
                    bk = AppContext.AppContext.PollingEnabled
                    AppContext.AppContext.PollingEnabled = False
                    ApplicationRuntime.PollingModule.WaitForPendingWorker()

                    ApplicationRuntime.PollingModule.OpenCalibrationMap(_currentIndex, FormStates(_currentIndex).Base.Devicename, CShort(FormStates(_currentIndex).Base.DescriptorCategory), FormStates(_currentIndex).Base.Descriptor, CShort(FormStates(_currentIndex).Base.Calibration1BasedIndex), FormStates(_currentIndex).Base.ContenutoCampoPerAperturaMappa, FormStates(_currentIndex).Base.Parola_richiesta, FormStates(_currentIndex).Base.IndirizzoAssolutoWwTabSelezionata, Wk, False)

                    ' For example, a table of 5000 bytes passes ThresholdHigh to the download as
                    ' bl, while one of 4096 bytes or fewer passes 128.
                    If FormStates(_currentIndex).Base.num_bytes_tabella > 4096 Then
                        bl = ThresholdHigh
                    Else
                        bl = 128
                    End If

                    ' The buffer has ThresholdHigh + 1 bytes. Byte 0 is skipped by the copy, so
                    ' exactly ThresholdHigh bytes (the values table's NByte, set on the STATIC_OFF
                    ' pass) land in Tabella_array_valori.
                    bm = New Byte(ThresholdHigh) {}
                    If FormStates(_currentIndex).Base.Parola_Ok And DownloadMemoryBlock(FormStates(_currentIndex).Base.Devicename, FirstTimestamp, ThresholdHigh, bl, True, bm) Then
                        Array.Copy(bm, 1, Tabella_array_valori, 0, ThresholdHigh)
                        App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False).SettaLetturaContinua()
                        ' RUNNING is set here, inside the same call, so the decoding section
                        ' further down runs immediately after a successful download.
                        Stability = ECTConst.ArrayStabilitylevels.RUNNING
                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                    Else
                        ' A failed values download leaves Stability at WAIT_NUM_COL_GRIDS and
                        ' restores polling, so a later call repeats the whole download.
                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                        AppContext.AppContext.PollingEnabled = bk
                        Exit Function
                    End If

                    ' With shared-axes tables, each breakpoint axis is read from its own address
                    ' range. A failed breakpoint read puts Stability back to WAIT_NUM_COL_GRIDS,
                    ' because the values read had already moved it to RUNNING.
                    If FormStates(_currentIndex).CalibrationSharedAxesBased Then
                        br = New Byte(ScrollOffset) {}
                        If FormStates(_currentIndex).Base.Parola_Ok And DownloadMemoryBlock(FormStates(_currentIndex).Base.Devicename, FrameStamp, ScrollOffset, bl, True, br) Then
                            Array.Copy(br, 1, Tabella_array_bp1, 0, ScrollOffset)
                            App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False).SettaLetturaContinua()
                            Stability = ECTConst.ArrayStabilitylevels.RUNNING
                            AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                        Else
                            AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                            Stability = ECTConst.ArrayStabilitylevels.WAIT_NUM_COL_GRIDS
                            AppContext.AppContext.PollingEnabled = bk
                            Exit Function
                        End If

                        If FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then
                            bu = New Byte(MarkerCount) {}
                            If FormStates(_currentIndex).Base.Parola_Ok And DownloadMemoryBlock(FormStates(_currentIndex).Base.Devicename, LastRedrawStamp, MarkerCount, bl, True, bu) Then
                                Array.Copy(bu, 1, Tabella_array_bp2, 0, MarkerCount)
                                App.DeviceStatus.CalibrationTools.FindControlByKey(CtrlWinKey, False).SettaLetturaContinua()
                                Stability = ECTConst.ArrayStabilitylevels.RUNNING
                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = True
                            Else
                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                                Stability = ECTConst.ArrayStabilitylevels.WAIT_NUM_COL_GRIDS
                                AppContext.AppContext.PollingEnabled = bk
                                Exit Function
                            End If
                        End If
                    Else
                        ' Otherwise the breakpoint buffers are filled from the values buffer. The
                        ' index arithmetic in the RUNNING section then finds the axes inside that
                        ' single block.
                        If Not FormStates(_currentIndex).VirtualBP Then
                            Array.Copy(Tabella_array_valori, 0, Tabella_array_bp1, 0, ThresholdHigh)
                            If FormStates(_currentIndex).CalibrationArrayElementValuesDataRow.Table.Columns.Contains("BreakPoint2_Count") Then
                                Array.Copy(Tabella_array_valori, 0, Tabella_array_bp2, 0, ThresholdHigh)
                            End If
                        End If
                    End If

                    AppContext.AppContext.PollingEnabled = bk
                Else
                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).DevIDVar_AllMyChannelsAreWorking = False
                    Exit Function
                End If
            Else
                Exit Function
            End If
        End If

        With tabella_array_valori_Drow
            ' STATIC_OFF pass. It reads the array layout from the data rows into the control's
            ' fields and rebuilds the empty grid.
            If Stability = ECTConst.ArrayStabilitylevels.STATIC_OFF Then

                'nome array
                GroupBoxPrincipaleArrayCalibrazione.Text = CStr(.Item("VarName" & OperatorName))
                vettore2.Text = CStr(.Item("Desc" & OperatorName)) & FormatUnitSuffix(tabella_array_valori_Drow)

                'Array
                'Offset address
                ThresholdLow = CInt(.Item("OffsetByte"))
                'byte totali per array
                ThresholdHigh = CInt(.Item("NByte"))
                'num bytes per var array
                RefreshInterval = DialogService.MessageBoxHelper.GetDataSize(tabella_array_valori_Drow)
                'tipologia dati array
                IsAutoScroll = CBool(.Item("Signed"))

                ' num_BP_2_step, the first breakpoint count, gives the number of data columns.
                ' ViewportWidth, the second breakpoint count, gives the number of data rows; a
                ' one-axis array has exactly one row.
                If .Table.Columns.Contains("BreakPoint2_Count") Then
                    'numero breakpoint
                    num_BP_2_step = CInt(tabella_array_BP1_Drow.Item(bp1_prefix & "Count"))
                    ViewportWidth = CInt(tabella_array_BP2_Drow.Item(bp2_prefix & "Count"))

                    ' The offsets, sizes, element widths and signedness of the breakpoint tables
                    ' are read only for real breakpoints. With VirtualBP these fields keep their
                    ' earlier values and are not used for decoding.
                    If Not FormStates(_currentIndex).VirtualBP Then
                        'posizione dati BP1
                        OffsetBreakpoint1 = CInt(tabella_array_BP1_Drow.Item("OffsetByte"))
                        'byte totali per BP1
                        ScrollOffset = CInt(tabella_array_BP1_Drow.Item("NByte"))
                        'num byte per 1 BP
                        SplitterDistance = DialogService.MessageBoxHelper.GetDataSize(tabella_array_BP1_Drow)
                        'tipologia dati BP1
                        IsHighlighted = CBool(tabella_array_BP1_Drow.Item("Signed"))

                        'posizione dati BP2
                        MarkerIndex = CInt(tabella_array_BP2_Drow.Item("OffsetByte"))
                        'byte totali per BP2
                        MarkerCount = CInt(tabella_array_BP2_Drow.Item("NByte"))
                        'num byte per BP
                        CursorColumn = DialogService.MessageBoxHelper.GetDataSize(tabella_array_BP2_Drow)
                        'tipologia dati BP2
                        IsCursorVisible = CBool(tabella_array_BP2_Drow.Item("Signed"))
                    End If

                Else
                    num_BP_2_step = CInt(tabella_array_BP1_Drow.Item(bp1_prefix & "Count"))
                    ViewportWidth = 1

                    If Not FormStates(_currentIndex).VirtualBP Then
                        'posizione dati BP1
                        OffsetBreakpoint1 = CInt(tabella_array_BP1_Drow.Item("OffsetByte"))
                        'byte totali per BP1
                        ScrollOffset = CInt(tabella_array_BP1_Drow.Item("NByte"))
                        'num byte per 1 BP
                        SplitterDistance = DialogService.MessageBoxHelper.GetDataSize(tabella_array_BP1_Drow)
                        'tipologia dati BP1
                        IsHighlighted = CBool(tabella_array_BP1_Drow.Item("Signed"))
                    End If

                End If

                'Svuoto la griglia prima di rimpiazzare il numero di colonne con la variabile da visualizzare
                CType(Grid_New, DataGridView).Rows.Clear()

                CType(Grid_New, DataGridView).Columns.Clear()

                ' One text column is built per first-axis breakpoint. It is named "1" to "n",
                ' because Trim removes the leading space Str puts before positive numbers.
                Dim cols_grid_array(num_BP_2_step - 1) As DataGridViewColumn
                For num_col = 1 To num_BP_2_step Step 1
                    Dim col As New DataGridViewTextBoxColumn
                    col.Name = Trim(Str(num_col))
                    col.HeaderText = ""
                    col.SortMode = DataGridViewColumnSortMode.NotSortable
                    Dim Cl As DataGridViewTextBoxColumn = col
                    Cl.DefaultCellStyle.Format = "0"
                    ' The fill weights add up to 65500, inside the DataGridView limit of 65535 for
                    ' the sum of FillWeight. For example, 16 columns get 4093.75 each.
                    Cl.FillWeight = 65500.0 / num_BP_2_step

                    cols_grid_array(num_col - 1) = Cl

                Next

                CType(Grid_New, DataGridView).Columns.AddRange(cols_grid_array)

                CType(Grid_New, DataGridView).Rows.Clear()
                If ViewportWidth > 0 Then
                    CType(Grid_New, DataGridView).Rows.Add(ViewportWidth)
                End If

                ' The display buffer, created empty on this pass, is sized here to the grid's data
                ' rows and columns.
                VETTORE_VISUALIZZATO.Dimensioni_vettore_visualizzato(ViewportWidth, num_BP_2_step, FormStates(_currentIndex).GridTotRows, FormStates(_currentIndex).GridTotCols)

                ResetDefaultValues()

                ApplyCellColors()
                ValueLabel.Text = "900000.000"
            End If

            ' RUNNING pass. It fills the axis cells and the value cells from the downloaded bytes,
            ' using the device byte order from LSBMSB.
            If Stability = ECTConst.ArrayStabilitylevels.RUNNING Then
                ' Breakpoints that are not equispaced are decoded one by one from their tables.
                ' Row index 0 holds the first axis and column index 0 the second.
                If Not CBool(.Item("EquiSpaced")) Then

                    riga_bp1 = 0
                    'loop per varie colonne breakpoint
                    For k = 0 To num_BP_2_step - 1 Step 1

                        If Not FormStates(_currentIndex).VirtualBP Then
                            ' Element k starts at byte k times the element size of the first
                            ' breakpoint row. With VirtualBP the axis simply shows 1, 2, 3 and so
                            ' on.
                            ApplicationRuntime.PollingModule.TryDecodeBytes(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).LSBMSB, DialogService.MessageBoxHelper.GetDataSize(FormStates(_currentIndex).CalibrationArrayElementBp1DataRow), k * DialogService.MessageBoxHelper.GetDataSize(FormStates(_currentIndex).CalibrationArrayElementBp1DataRow), s, Tabella_array_bp1)
                            x = vbpo_Scaling1.Bintoing_X(s, SplitterDistance, IsHighlighted)
                        Else
                            x = k + 1
                        End If

                        UpdateCalibrationCell(0, k + 1, x)
                        VETTORE_VISUALIZZATO.Vettore_visualizzato(0, 0, k + 1) = CInt(s)

                    Next k

                    ' riga_bp1 counts elements already consumed in the shared buffer. In the
                    ' non-shared layout the second axis follows the first one's num_BP_2_step
                    ' elements. Shared or virtual axes live in their own buffers, so the count
                    ' restarts at 0.
                    If FormStates(_currentIndex).CalibrationSharedAxesBased Or FormStates(_currentIndex).VirtualBP Then
                        riga_bp1 = 0
                    Else
                        riga_bp1 = riga_bp1 + num_BP_2_step
                    End If

                    'loop per varie righe breakpoint
                    If ViewportWidth > 1 Then

                        For k = 0 To ViewportWidth - 1 Step 1

                            If Not FormStates(_currentIndex).VirtualBP Then
                                ApplicationRuntime.PollingModule.TryDecodeBytes(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).LSBMSB, DialogService.MessageBoxHelper.GetDataSize(FormStates(_currentIndex).CalibrationArrayElementBp2DataRow), (riga_bp1 + k) * DialogService.MessageBoxHelper.GetDataSize(FormStates(_currentIndex).CalibrationArrayElementBp2DataRow), s, Tabella_array_bp2)
                                x = vbpo_Scaling2.Bintoing_X(s, CursorColumn, IsCursorVisible)
                            Else
                                x = k + 1
                            End If

                            UpdateCalibrationCell(k + 1, 0, x)
                            VETTORE_VISUALIZZATO.Vettore_visualizzato(0, k + 1, 0) = CInt(s)
                        Next k

                        ' After the second axis, riga_bp1 points past both axes, where the value
                        ' cells begin in the non-shared layout.
                        riga_bp1 = riga_bp1 + ViewportWidth

                    End If

                Else
                    'presupponendo che siano equispaziati e che la conversione sia lineare

                    'X input
                    riga_bp1 = 0

                    ' The equispaced axes are synthesized rather than read. The axis runs from the
                    ' scaled value of raw 0 to that of raw 255, divided into equal steps and
                    ' capped at the scaled value of raw 255 taken with the axis signedness.
                    f = vbpo_Scaling1.Bintoing_X(2, SplitterDistance, IsHighlighted) - vbpo_Scaling1.Bintoing_X(1, SplitterDistance, IsHighlighted) 'base dimensionale del singolo LSB

                    g = vbpo_Scaling1.Bintoing_X(255, SplitterDistance, IsHighlighted)

                    h = vbpo_Scaling1.Bintoing_X(255, SplitterDistance, False) - vbpo_Scaling1.Bintoing_X(0, SplitterDistance, False)
                    ' For example, if the scaling maps 0 to 0 and 255 to 25.5 and there are 4
                    ' columns, h is 25.5 and i is 8.5. The header then reads 0, 8.5, 17, 25.5.
                    i = h / (num_BP_2_step - 1)
                    x = vbpo_Scaling1.Bintoing_X(0, SplitterDistance, False)

                    For k = 0 To num_BP_2_step - 1 Step 1

                        If x > g Then
                            x = g
                        End If

                        UpdateCalibrationCell(0, k + 1, x)

                        x = x + i

                    Next k

                    If ViewportWidth > 1 Then

                        f = vbpo_Scaling2.Bintoing_X(2, CursorColumn, IsCursorVisible) - vbpo_Scaling2.Bintoing_X(1, CursorColumn, IsCursorVisible)

                        g = vbpo_Scaling2.Bintoing_X(255, CursorColumn, IsCursorVisible)

                        h = vbpo_Scaling2.Bintoing_X(255, CursorColumn, False) - vbpo_Scaling2.Bintoing_X(0, CursorColumn, False)

                        ' The second axis is built the same way over ViewportWidth rows, using the
                        ' second converter and its element size and signedness.
                        i = h / (ViewportWidth - 1)
                        x = vbpo_Scaling2.Bintoing_X(0, CursorColumn, False)

                        For k = 0 To ViewportWidth - 1 Step 1

                            If x > g Then
                                x = g
                            End If
                            UpdateCalibrationCell(k + 1, 0, x)

                            x = x + i
                        Next k

                    End If
                End If
                ' In this equispaced branch riga_bp1 is already 0. In the decoded branch, shared
                ' or virtual axes also start the values at element 0.
                If FormStates(_currentIndex).CalibrationSharedAxesBased Or FormStates(_currentIndex).VirtualBP Then
                    riga_bp1 = 0
                End If

                ' Values are stored row by row. Cell (k, j) is element riga_bp1 +
                ' (k-1)*num_BP_2_step + (j-1). For example, a non-shared table with 4 columns and
                ' 3 rows has axes in elements 0 to 6, so cell (2, 3) is element 7 + 4 + 2 = 13.
                For k = 1 To ViewportWidth Step 1
                    For j = 1 To num_BP_2_step Step 1
                        posizione = riga_bp1
                        posizione = posizione + ((k - 1) * num_BP_2_step)
                        posizione = posizione + (j - 1)
                        ApplicationRuntime.PollingModule.TryDecodeBytes(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormStates(_currentIndex).Base.Devicename).LSBMSB, DialogService.MessageBoxHelper.GetDataSize(tabella_array_valori_Drow), posizione * DialogService.MessageBoxHelper.GetDataSize(tabella_array_valori_Drow), s, Tabella_array_valori)
                        x = gestore_scaling_tabV.Bintoing_X(s, RefreshInterval, IsAutoScroll)
                        UpdateCalibrationCell(k, j, x)

                        ' The raw integer is kept beside the scaled cell text. This lets later
                        ' code compare against the device value without reversing the scaling.
                        VETTORE_VISUALIZZATO.Vettore_visualizzato(0, k, j) = CInt(s)

                    Next j

                Next k

                SetHeaderBackColor(Grid_New, 0, 0, ECTConst.COLORE_VALORI)

                ' The corner cell shows "second axis \ first axis" labels for two-axis arrays.
                ' One-axis arrays show the first-axis label in the corner and the variable label
                ' in the next header row.
                If .Table.Columns.Contains("BreakPoint2_Label") Then

                    If Not FormStates(_currentIndex).VirtualBP Then

                        campostampa = " " & Trim(CStr(tabella_array_BP2_Drow.Item(bp2_prefix & "Label"))) & " \ " & Trim(CStr(tabella_array_BP1_Drow.Item(bp1_prefix & "Label"))) & " "

                    Else
                        campostampa = " #\# "
                    End If
                    SetHeaderText(0, 0, campostampa, "")

                Else
                    If Not FormStates(_currentIndex).VirtualBP Then

                        campostampa = " " & Trim(CStr(tabella_array_BP1_Drow.Item(bp1_prefix & "Label"))) & " "

                    Else
                        campostampa = " # "
                    End If
                    SetHeaderText(0, 0, campostampa, "")

                    campostampa = " " & Trim(CStr(.Item("Var_Label"))) & " "
                    'impostazione campo variabile analitica
                    SetHeaderText(1, 0, campostampa, "")
                End If

                For k = 1 To num_BP_2_step Step 1
                    SetHeaderBackColor(Grid_New, 0, k, ECTConst.COLORE_INTESTAZIONI)
                Next k

                For k = 1 To ViewportWidth Step 1
                    SetHeaderBackColor(Grid_New, k, 0, ECTConst.COLORE_INTESTAZIONI)
                Next k

                ' After the headers are tinted, every data cell gets the values colour.
                For k = 1 To GetRowCount() Step 1
                    For j = 1 To GetColumnCount() Step 1
                        SetHeaderBackColor(Grid_New, k, j, ECTConst.COLORE_VALORI)
                    Next j
                Next k

            End If

        End With

        If Stability = ECTConst.ArrayStabilitylevels.RUNNING Then

            If KeyCurWin.CalibrationArray_First_Run Then
                SetGridTopRow(1)
            End If

            ' The bounds include index 0 and the row and column counts, so the header line, header
            ' column and all data cells are copied into Vettore_default as the values just loaded.
            For k = 0 To GetRowCount() Step 1
                For j = 0 To GetColumnCount() Step 1
                    VETTORE_VISUALIZZATO.Vettore_default(0, k, j) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, k, j)
                Next j
            Next k

            If KeyCurWin.CalibrationArray_First_Run Then
                VerificaBPUtili()
            End If

            UpdateToolbarVisibility()

            ' On a layout reset, two-axis arrays show BUTTON12 to BUTTON14 and hide BUTTON11, and
            ' one-axis arrays do the opposite. The 2D menu entries and BUTTON21 are hidden in both
            ' cases.
            If KeyCurWin.CalibrationArray_Reset_Layout Then

                If ViewportWidth > 1 Then
                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON11"), False)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON12"), True)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON13"), True)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON14"), True)
                Else

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON11"), True)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON12"), False)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON13"), False)

                    SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON14"), False)

                End If

                MenuStrip2d.Items("BUTTON15").Visible = False
                MenuStrip2d.Items("BUTTON16").Visible = False
                MenuStrip2d.Items("BUTTON17").Visible = False
                MenuStrip2d.Items("BUTTON18").Visible = False
                MenuStrip2d.Items("BUTTON19").Visible = False
                MenuStrip2d.Items("BUTTON32").Visible = False

                SetToolbarItemVisibility(ToolStripVettore.Items("BUTTON21"), False)

                IsRefreshing = False

            End If

            ' Wk is reused for the first axis's reference channel name. The window title it held
            ' is no longer needed at this point.
            Wk = CStr(FormStates(_currentIndex).CalibrationArrayElementBp1DataRow.Item(FormStates(_currentIndex).CalibrationArrayElementBp1Prefix & "ReferenceChannel"))
            Dim reference_baskup As String = ""

            If FormStates(_currentIndex).VirtualBP Then
                animation_referenceOK = False
                SetAnimationVisible(False)
                SetAnimationRequested(False)

            Else
                ' With more than one grid row, both reference channel names must pass
                ' StoElfNameValidoRigido before the animation is enabled. Otherwise only the first
                ' one is checked, and ReferenceChannel_BP2 is cleared once the database is set.
                If FormStates(_currentIndex).GridTotRows > 1 Then
                    reference_baskup = CStr(FormStates(_currentIndex).CalibrationArrayElementBp2DataRow.Item(FormStates(_currentIndex).CalibrationArrayElementBp2Prefix & "ReferenceChannel"))

                    FormStates(_currentIndex).ReferenceChannel_BP1 = New OnTheFlyChannel(AppContext.AppContext.Devices(0).ECTCommObj)
                    FormStates(_currentIndex).ReferenceChannel_BP2 = New OnTheFlyChannel(AppContext.AppContext.Devices(0).ECTCommObj)

                    If AppContext.AppContext.Devices(0).ECTCommObj.StoElfNameValidoRigido(FormStates(_currentIndex).Base.Devicename, Wk) And AppContext.AppContext.Devices(0).ECTCommObj.StoElfNameValidoRigido(FormStates(_currentIndex).Base.Devicename, reference_baskup) Then
                        animation_referenceOK = True
                        SetAnimationVisible(True)
                        SetAnimationRequested(animation_requested)

                        ' The reference channels are initialised only when setCurrentDtb succeeds.
                        ' Otherwise they stay as freshly created objects while the animation
                        ' remains enabled.
                        If FormStates(_currentIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, FormStates(_currentIndex).Base.DeviceCompleFileName_full, AppContext.AppContext.DeviceCatalog) Then
                            FormStates(_currentIndex).ReferenceChannel_BP1.InitAsChannel(Wk, FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName), FormStates(_currentIndex).Base.ElfOriented, MelriZaCommonModule.IsGridVisible)

                            FormStates(_currentIndex).ReferenceChannel_BP2.InitAsChannel(reference_baskup, FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName), FormStates(_currentIndex).Base.ElfOriented, MelriZaCommonModule.IsGridVisible)
                        End If

                    Else
                        animation_referenceOK = False
                        SetAnimationVisible(False)
                        SetAnimationRequested(False)

                    End If

                Else
                    If AppContext.AppContext.Devices(0).ECTCommObj.StoElfNameValidoRigido(FormStates(_currentIndex).Base.Devicename, Wk) Then
                        animation_referenceOK = True
                        SetAnimationVisible(True)
                        SetAnimationRequested(animation_requested)

                        FormStates(_currentIndex).ReferenceChannel_BP1 = New OnTheFlyChannel(AppContext.AppContext.Devices(0).ECTCommObj)
                        If FormStates(_currentIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, FormStates(_currentIndex).Base.DeviceCompleFileName_full, AppContext.AppContext.DeviceCatalog) Then
                            FormStates(_currentIndex).ReferenceChannel_BP1.InitAsChannel(Wk, FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(FormStates(_currentIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName), FormStates(_currentIndex).Base.ElfOriented, MelriZaCommonModule.IsGridVisible)

                            FormStates(_currentIndex).ReferenceChannel_BP2 = Nothing
                        End If
                    Else
                        animation_referenceOK = False
                        SetAnimationVisible(False)
                        SetAnimationRequested(False)

                    End If
                End If
            End If

            Uscita = True
            ' UpdateCellColors is called with Uscita set to True. Afterwards the corner entry of
            ' the colour buffer is forced to the values colour.
            UpdateCellColors(Uscita, Ret_Val)

            VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0) = ECTConst.COLORE_VALORI

        End If

        ' From here on the function reports success, whatever stage it handled.
        CALIBRATIONARRAY_CARICA_TABELLA = True

        ' This switch advances the stage for the next call. RUNNING is not changed here, so
        ' subsequent calls keep redecoding and refreshing the grid.
        Select Case Stability
            Case ECTConst.ArrayStabilitylevels.STATIC_OFF
                If FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
                    ' Leaving STATIC_OFF also clears the last found cell and the stored search
                    ' data, so no highlight from the previous array survives into the new grid.
                    Stability = ECTConst.ArrayStabilitylevels.WAIT_CALIB_ARRAY_PREF_SETTINGS

                    ripristina_colore_ex_breakpoint_attivo_in_Grid()

                    FormStates(_currentIndex).LastDato1_Grid = ""
                    FormStates(_currentIndex).LastDato2_Grid = ""
                    FormStates(_currentIndex).Lastr_trovato = 0
                    FormStates(_currentIndex).Lastc_trovato = 0
                End If

            Case ECTConst.ArrayStabilitylevels.WAIT_CALIB_ARRAY_PREF_SETTINGS
                Stability = ECTConst.ArrayStabilitylevels.WAIT_NUM_COL_GRIDS

            Case ECTConst.ArrayStabilitylevels.RUNNING

                ' The one-shot layout and first-run flags are cleared only after the RUNNING pass
                ' has used them. Column auto-sizing switches to AllCells once real values fill the
                ' grid.
                If KeyCurWin.CalibrationArray_Reset_Layout Then
                    KeyCurWin.CalibrationArray_Reset_Layout = False
                End If

                If KeyCurWin.CalibrationArray_First_Run Then
                    KeyCurWin.CalibrationArray_First_Run = False
                    CType(Grid_New, DataGridView).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                End If

                ' The toolbar and the 2D split are shown only when Parola_Ok holds. The button
                ' states then mirror the window's saved grid, chart and single-curve choices.
                SetToolStripVettore(FormStates(_currentIndex).Base.Parola_Ok)
                SplitGridE2D.Visible = FormStates(_currentIndex).Base.Parola_Ok

                If KeyCurWin.GridIsVisible Then
                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON10"))
                Else
                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON10"))
                End If

                ' Chart type 0 leaves BUTTON11, BUTTON12 and BUTTON13 all unselected; types 1 to 3
                ' select exactly one of them. Any other value leaves their states unchanged.
                Select Case KeyCurWin.TwoDChartType
                    Case 0
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                    Case 1
                        DSCM_Module.sel01(ToolStripVettore.Items("BUTTON11"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                    Case 2
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                        DSCM_Module.sel01(ToolStripVettore.Items("BUTTON12"))
                    Case 3
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
                        DSCM_Module.sel01(ToolStripVettore.Items("BUTTON13"))
                        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                End Select

                If KeyCurWin.ThreeDChartIsVisible Then
                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON14"))
                Else
                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14"))
                End If

                If KeyCurWin.TwoDChartSingleCurve Then
                    DSCM_Module.sel01(MenuStrip2d.Items("BUTTON15"))
                Else
                    DSCM_Module.desel01(MenuStrip2d.Items("BUTTON15"))
                End If

                tipo_oggetto_descrittore = CreaOggettoInModifica()

                CaricaParametriDiModificaInEditParameters()

                CaricaSettaggioDiDefaultDiGridExpandableSplitter()

                ' The selection lock taken at the start is released only here, once the array is
                ' fully loaded and the edit parameters are in place.
                FormStates(_currentIndex).selchange_proibito = False

        End Select
    End Function

#End Region

End Class
End Namespace
