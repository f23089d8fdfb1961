' Loads vector m into the calibration editor in slot index, then sets up the toolbar, animation
' and view state around it. Row 0 of Grid_Filter gets the breakpoints described by riga(3), and
' row 1 gets the values described by riga(2). Each cell is written through WriteRangeCell, and raw
' bytes read from MemoryBytes are also copied into the displayed and default vectors of
' VectorDisplayService. The breakpoints are either read from memory or generated as equally spaced
' values, and that choice also decides where in memory the value bytes begin. The grid is filled
' before the charts, animation buttons and toolbar are refreshed.
Imports System.Data.SqlClient
Imports DevComponents.DotNetBar
Imports CalneZa



Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports System.Math
Imports System.ComponentModel

Namespace Calibration
Partial Module CalibrationLoader


    ''' <summary>
    ''' index selects the editor, grid state and memory slot; m selects the entry of
    ''' CalibrationParams to show. UnRefreshButtonEnable defaults to False, which makes the method
    ''' end with ClearMemoData and UpdateToolbarButtons; passing True skips both.
    ''' </summary>
    Public Sub LoadVectorView(ByVal index As Integer, ByVal m As Integer, Optional ByVal UnRefreshButtonEnable As Boolean = False)

        'Show Point by Point
        AppContext.AppState.CalibEditors(index).Grid_Filter.ProtonicReversal = (AppContext.AppState.ProtonicReversalMode = 1)

        'Nasconde i Grafici comuni fra ASSI e TABELLA
        HideDataViews(index)

        'azzera i secondi nel vettore visualizzato 
        SetBp3dLabelAndText(index, False, "", "")

        'Nasconde la parte di GRID relativa alla misura attiva
        AppContext.AppState.CalibEditors(index).LayOutVettore.RowStyles(0).Height = 0
        ' Collapsing row 0 of LayOutVettore to zero height hides it, and Refresh repaints the
        ' layout before the grid is filled.
        AppContext.AppState.CalibEditors(index).LayOutVettore.Refresh()

        'Set objects visible or non protected 
        SetVectorObjectsVisibility(index, m)

        ClearAnimationChannelTitles(index)


        Dim i As Integer
        Dim word As String
        Dim indice_byte As Byte
        Dim Byte_0_255 As Double
        Dim k As Integer
        Dim x_old As Double
        Dim x_new As Double
        Dim VAR_UNDER_ANALYSIS As Boolean

        ' Everything up to End With reads the descriptor at (index, m): Bp1Count columns, riga(3)
        ' for the breakpoint row and riga(2) for the value row.
        With AppContext.AppState.CalibrationParams(index, m)
            'Set Bin values on Grid (riga1, riga2) e calcola bins

            UpdateBpCountWithoutEvents(index, 1, .Bp1Count, .riga(2).Format)


            'Inizializzo il tipo di dati (il DataType del MemoryX e' una sooprassiemme)
            ReservedFlagHandlerOne(index, True)
            ReservedFlagHandlerTwo(index, True)

            ResetGridHeaderHeight(index)

            'Intestazione griglia------------------------------------------------------------------
            AppContext.AppState.CalibEditors(index).Grid_Filter.SetFilteredCellBackColor( _
                                            0, _
                                            0, _
                                            ECTConst.COLORE_VALORI)
            ' Column 0 of row 0 is labelled with the breakpoint variable name (riga(3)), padded
            ' with one space on each side.
            word = " " + Trim(.riga(3).VarName) + " "
            AppContext.AppState.CalibEditors(index).Grid_Filter.SetCelltext(0, 0, word, "")


            AppContext.AppState.CalibEditors(index).Grid_Filter.SetFilteredCellBackColor( _
                                            1, _
                                            0, _
                                            ECTConst.COLORE_VALORI)
            ' Column 0 of row 1 is labelled with the value variable name (riga(2)), padded the
            ' same way.
            word = " " + Trim(.riga(2).VarName) + " "
            AppContext.AppState.CalibEditors(index).Grid_Filter.SetCelltext(1, 0, word, "")
            '----------------------------------------------------------------------------------------


            AppConstants.VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(index, 1, .Bp1Count, AppContext.AppState.GridStates(index).GridTotRows, AppContext.AppState.GridStates(index).GridTotCols)
            ' Cells are reset after the displayed vector is sized to Bp1Count, so no values from a
            ' previously loaded vector remain.
            ResetCellValues(index)


            ApplyHeaderColors(index, m)

            ' The mode decides both how row 0 is filled and the offset k used later to read the
            ' values. Dim starts k at 0, so a mode outside 0 to 3 leaves row 0 unwritten and reads
            ' values from QByte.
            Select Case .RangeCorrectionModeForEquiSpacedBP

                ' Breakpoints stored in memory: they are editable here, and BUTTON04 is shown
                ' unless the grid is read-only.
                Case 0
                    'usato nell'eliminazione, perche' si copia il rigido
                    AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"), Not AppContext.AppState.GridStates(index).Base.ReadOnlyFlag)
                    ToolStripHelper.ToolbarItemHelper.RefreshItem(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"))

                    AppContext.AppState.GridStates(index).BPModificabileNelVettoreCorrente = True

                    'Set Bin values on Grid (riga1, riga2)
                    For i = 0 To .Bp1Count - 1
                        'grida valore e codice

                        Try
                            ' Breakpoint i is one byte at QByte + i, so consecutive addresses are
                            ' read whatever BytesSingolaVar is. A failed read is logged and
                            ' treated as raw 0, so loading carries on.
                            indice_byte = AppContext.AppState.MemoryBytes(index, .byte_inizio.QByte + i)
                        Catch ex As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                            indice_byte = 0
                        End Try

                        ' The raw byte is converted with the riga(3) descriptor and the vector's
                        ' own byte size and sign.
                        Byte_0_255 = ConvertRawToValue(indice_byte, .riga(3), .BytesSingolaVar, .Signed)

                        'copia il vettore corrente su quello di default
                        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(index, 0, i + 1, indice_byte)
                        ' The same raw byte goes into both the displayed and the default vector,
                        ' at row 0, column i + 1 (column 0 holds the header).
                        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(index, 0, i + 1, indice_byte)

                        WriteRangeCell(index, 0, i + 1, Byte_0_255, m, 3)
                    Next

                    ' The value bytes sit right after the Bp1Count breakpoint bytes, so the value
                    ' loop below reads from QByte + Bp1Count.
                    k = .Bp1Count


                ' Generated breakpoints, first at min + step. The step is the span from raw 0 to
                ' raw 255, taken as one unsigned byte, divided by Bp1Count. For example, if those
                ' ends convert to 0 and 255 and Bp1Count is 5, the step is 51 and the row reads
                ' 51, 102, 153, 204, 255.
                Case 1

                    AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"), False)
                    ToolStripHelper.ToolbarItemHelper.RefreshItem(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"))

                    ' Generated breakpoints cannot be edited, and BUTTON04 is hidden.
                    AppContext.AppState.GridStates(index).BPModificabileNelVettoreCorrente = False

                    'Set Bin values on Grid (riga1, riga2)
                    x_old = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                    ' x_old is the value at raw 255 using the real byte size and sign; the loop
                    ' caps every breakpoint at it.
                    x_new = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False) - EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False)
                    x_new = x_new / .Bp1Count
                    Byte_0_255 = EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False) + x_new

                    For i = 0 To .Bp1Count - 1
                        'grida valore e codice
                        If Byte_0_255 > x_old Then Byte_0_255 = x_old
                        WriteRangeCell(index, 0, i + 1, Byte_0_255, m, 3)
                        Byte_0_255 = Byte_0_255 + x_new
                    Next

                    ' No breakpoint bytes are stored, so the values start directly at QByte.
                    k = 0


                ' Same as mode 1, but starting at the raw 0 value itself. With the example ends 0
                ' and 255 and five breakpoints, the row reads 0, 51, 102, 153, 204, so raw 255 is
                ' never reached.
                Case 2

                    AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"), False)
                    ToolStripHelper.ToolbarItemHelper.RefreshItem(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"))

                    AppContext.AppState.GridStates(index).BPModificabileNelVettoreCorrente = False

                    'Set Bin values on Grid (riga1, riga2)
                    x_old = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                    x_new = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False) - EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False)
                    x_new = x_new / .Bp1Count
                    Byte_0_255 = EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False)


                    For i = 0 To .Bp1Count - 1
                        'grida valore e codice
                        If Byte_0_255 > x_old Then Byte_0_255 = x_old
                        WriteRangeCell(index, 0, i + 1, Byte_0_255, m, 3)
                        Byte_0_255 = Byte_0_255 + x_new
                    Next

                    k = 0


                ' The step divides by Bp1Count - 1, so the first point lands on raw 0 and the last
                ' on raw 255. With the example ends and five breakpoints, the step is 63.75 and
                ' the row reads 0, 63.75, 127.5, 191.25, 255.
                Case 3

                    AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"), False)
                    ToolStripHelper.ToolbarItemHelper.RefreshItem(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON04"))

                    AppContext.AppState.GridStates(index).BPModificabileNelVettoreCorrente = False

                    'Set Bin values on Grid (riga1, riga2)
                    x_old = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, .BytesSingolaVar, .Signed)
                    x_new = EvneZa.Bintoing_X(255, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False) - EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False)
                    x_new = x_new / (.Bp1Count - 1)
                    Byte_0_255 = EvneZa.Bintoing_X(0, .riga(3).ParaDes1, .riga(3).ParaDes2, .riga(3).ParaDes3, .riga(3).ParaDes4, 1, False)

                    For i = 0 To .Bp1Count - 1
                        'grida valore e codice
                        If Byte_0_255 > x_old Then Byte_0_255 = x_old
                        WriteRangeCell(index, 0, i + 1, Byte_0_255, m, 3)
                        Byte_0_255 = Byte_0_255 + x_new
                    Next

                    k = 0
            End Select


            'Set Bin values on Grid (riga1, riga2)
            For i = 0 To .Bp1Count - 1
                'grida valore e codice
                Try
                    ' Value i is read one byte at QByte + k + i, where k is the breakpoint offset
                    ' set by the mode above. Failures become raw 0, as in the breakpoint loop.
                    indice_byte = AppContext.AppState.MemoryBytes(index, .byte_inizio.QByte + i + k)
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    indice_byte = 0
                End Try
                ' Values are converted with the riga(2) descriptor, and their raw bytes go into
                ' row 1 of the displayed and default vectors.
                Byte_0_255 = ConvertRawToValue(indice_byte, .riga(2), .BytesSingolaVar, .Signed)

                'copia il vettore corrente su quello di default
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(index, 1, i + 1, indice_byte)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(index, 1, i + 1, indice_byte)

                WriteRangeCell(index, 1, i + 1, Byte_0_255, m, 2)
            Next


            ' Grid columns 1 to Bp1Count are coloured: the breakpoint row with the header colour,
            ' the value row with the value colour.
            For i = 1 To .Bp1Count
                AppContext.AppState.CalibEditors(index).Grid_Filter.SetFilteredCellBackColor( _
                                                    0, _
                                                    i, _
                                                    ECTConst.COLORE_INTESTAZIONI)

            Next
            For i = 1 To .Bp1Count
                AppContext.AppState.CalibEditors(index).Grid_Filter.SetFilteredCellBackColor( _
                                                    1, _
                                                    i, _
                                                    ECTConst.COLORE_VALORI)
            Next

            ' GiaLetto is set only after both rows have been filled.
            .GiaLetto = True
        End With

        'Save current Bin values in Temp variables
        SetBpEditPhase(index, False)

        ' The array view is switched on only when IsVectorFlagSet reports False for this slot.
        If Not IsVectorFlagSet(index) Then SetArrayCalibrationView(index, True)

        'Write label AXES and SYSTEM ASSIGNED 
        SetGroupBoxText(index, m)


        AppContext.AppState.CalibEditors(index).InfoAssiCondivisi.Text = ""


        'aggiorna la sede dell'ultimo BP1 toccato, sui grafici.
        AppContext.AppState.CalibEditors(index).Grid_Filter.SetFirstDisplayedBp1(1)

        ' The charts are refreshed only after both grid rows and the vector stores have been
        ' filled.
        CalibrationViewService.CalibrationTreeBuilder.RefreshVectorCharts(index, m, True, False)


        'azzera il MEMO_indice_oggetto_modificato, utilizzato dagli altri oggetti per decidere se ricaricare i dati
        AppContext.AppState.GridStates(index).MEMO_indice_oggetto_modificato = 0


        '<<#--------------------------------------------------------------
        '<<#Caricamento tabella

        'il default tasto di render oggetti. Il modo piu' veloce.
        UpdateToolbarVisibility(index, m)



        'tastini sulla toolbar--------------------------------------------
        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON11"), True)
        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON12"), False)
        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON13"), False)
        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON14"), False)
        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON21"), False)

        AppContext.AppState.CalibEditors(index).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON03"), Not AppContext.AppState.GridStates(index).Base.ReadOnlyFlag)
        AppContext.AppState.CalibEditors(index).SetToolbarItemEnable(AppContext.AppState.CalibEditors(index).ToolStripVettore.Items("BUTTON03"), False)


        ' The reference name comes from the breakpoint descriptor riga(3) and is compared with the
        ' base name of animation channel 1.
        Dim db_riferimento As String = AppContext.AppState.CalibrationParams(index, m).riga(3).StatTabOFactoryName


        ' VB Or and And evaluate both sides, so StoElfNameValidoRigido is called, and
        ' servernodeslist(0) must exist, even when TabelType is 0. Animation is enabled for
        ' TabelType 0, or for TabelType 1 when that check passes.
        If AppContext.AppState.GridStates(index).Base.TabelType = 0 _
            Or _
            (AppContext.AppState.GridStates(index).Base.TabelType = 1 _
            And _
            AppContext.AppState.CalibEditors(index).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido( _
                        AppContext.AppState.GridStates(index).CanaliAnimazioni(1).DbMisBasePuro_get(), _
                        db_riferimento) _
            ) Then

            ' AnimationEnabled, BUTTON20 visibility and state are set together, then the command
            ' buttons are refreshed to match.
            AnimationEnabled(index) = True
            SetButton20Visibility(index, True)


            ApplyButton20State(index, True)
            ControlHelpers.CalibrationGridCommands.RefreshCommandButtons(index)

        Else
            ' For any other table type, or a failed check, animation and BUTTON20 are turned off
            ' as a group.
            AnimationEnabled(index) = False
            SetButton20Visibility(index, False)

            ApplyButton20State(index, False)
            ControlHelpers.CalibrationGridCommands.RefreshCommandButtons(index)
        End If

        'azzera l'ultimo BP trovato
        'necessario per non racchiudere il cursore per sbaglio
        AppContext.AppState.GridStates(index).LastBp2_trovato = 0
        AppContext.AppState.GridStates(index).LastBp1_trovato = 0


        'segno che non ho ancora letto i valori MIN MAX del Canale sotto analisi
        'sono le varibili per la lettura dei limiti minmax della memoria
        AppContext.AppState.GridStates(index).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        AppContext.AppState.GridStates(index).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

        'Messa in visualizzazione dei vari elementi secondo ReadOnly delle variabili
        ApplyViewVisibility(index, m)

        ' VAR_UNDER_ANALYSIS is never assigned in this method, so ApplyComparisonColors receives
        ' its default value, False.
        ApplyComparisonColors(index, True, VAR_UNDER_ANALYSIS, False)

        'Pulisce la parte in cui metto il VAR in analisi
        AppContext.AppState.GridStates(index).LastDatoX_Grid(1) = ""
        ' Both channel slots of LastDatoX_Grid are emptied so no earlier analysed value is shown
        ' for the new vector.
        AppContext.AppState.GridStates(index).LastDatoX_Grid(2) = ""

        'azzera il colore di sfondo
        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(index, 0, 0, ECTConst.COLORE_VALORI)

        ' This final step runs only for the default False; a caller passing True keeps the current
        ' memo data and toolbar buttons.
        If Not UnRefreshButtonEnable Then

            'render records

            'lo stesso che sopra
            ClearMemoData(index)

            UpdateToolbarButtons(index, m)

        End If

    End Sub





End Module


End Namespace
