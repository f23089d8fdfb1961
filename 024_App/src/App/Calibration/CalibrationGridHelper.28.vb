' Loads a two-axis calibration table into the editor grid for one calibration slot, then sets up
' the toolbar, layout and animation state around it. LoadTableView resets the grid panels and
' loads the descriptors of the table and of its two shared axis objects. It leaves early if either
' axis index is negative. It fills row 0 from the axis object at Bp1SharedAxes_Index, column 0
' from the one at Bp2SharedAxes_Index, and the body from Tabella_array_0based. Each raw value goes
' into both the displayed and default arrays, and each converted value goes into the grid.
Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' OggettoIndex selects the calibration slot in every shared array and menu, and Ind selects
    ''' the table's entry in OGGETTI_ARRAY. Setting asyncCall to True skips only the closing
    ''' ResetPreConfirmMemo and UpdateToolbarState calls.
    ''' </summary>
    Public Sub LoadTableView(ByVal OggettoIndex As Integer, ByVal Ind As Integer, Optional ByVal asyncCall As Boolean = False)

        Dim Testo As String = ""

        Dim i As Integer
        Dim j As Integer
        Dim pos As Integer
        ' Holds the raw value of the current cell. All three fill loops reuse it, and it is set to
        ' 0 whenever a read fails.
        Dim xxx As ULong
        Dim valore As Double
        Dim kkk As Integer
        Dim jjj As Integer
        Dim SonoEditabile As Boolean
        Dim LetturaAzgg As Boolean

        'VALORE FISSO PER USARE FUNZIONE DI LETTURA AZGG
        LetturaAzgg = True
        ' ProtonicReversal is set from ColumnCount before any descriptor is loaded. Later it
        ' decides which row name comes first in the corner cell text.
        AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.ColumnCount = 1)

        HideFilterGrid(OggettoIndex)

        SetBp3dPanel(OggettoIndex, False, "", "")

        ' These panel resets and this row height run even when the method exits early below.
        AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).LayOutVettore.RowStyles.Item(0).Height = 25
        AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).LayOutVettore.Refresh()
        ' The table descriptor must load first. The Bp2 axis descriptor is only attempted when the
        ' Bp1 axis descriptor loaded, but a failed axis load does not stop the method; only the
        ' index check below does.
        If LoadObjectDescriptor(OggettoIndex, Ind) = True Then

            If AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp1SharedAxes_Index > -1 Then
                If LoadObjectDescriptor(OggettoIndex, AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp1SharedAxes_Index) = True Then
                    If AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp2SharedAxes_Index > -1 Then
                        Call LoadObjectDescriptor(OggettoIndex, AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp2SharedAxes_Index)
                    End If
                End If
            End If

            ' A table without both shared axes ends here: after the panel resets above, but before
            ' any grid data or toolbar change.
            If AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp1SharedAxes_Index < 0 OrElse AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp2SharedAxes_Index < 0 Then
                Exit Sub
            End If

            ' LastOggetto supplies the column headers in row 0, and LastOggetto_asse_DX supplies
            ' the row headers in column 0.
            Dim LastOggetto As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp1SharedAxes_Index)
            Dim LastOggetto_asse_DX As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).Bp2SharedAxes_Index)

            Dim tempo As CalneZa.OggettoDescrittoreClass


            tempo = AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind)

            ' The grid holds Bp2Count rows by Bp1Count columns of data, plus one header row and
            ' one header column.
            Call SetBreakpointCount(OggettoIndex, tempo.Bp2Count, tempo.Bp1Count, tempo.riga(2).Format)

            'DISEGNO COMUNQUE LA GRIGLIA PER DARE L'IMPRESSIONE ALLO UTENTE
            Call PlaceholderHookB(OggettoIndex, True)

            Call ResetFilterHeaderHeight(OggettoIndex)

            ' Sizes the displayed content array from the table's breakpoint counts and the slot's
            ' total grid size. The loops below index it with row 0 and column 0 as headers, so
            ' this must run before them.
            CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(tempo.Bp2Count, tempo.Bp1Count, AppState.CalibrationGlobals.Calibrations(OggettoIndex).GridTotRows, AppState.CalibrationGlobals.Calibrations(OggettoIndex).GridTotCols)


            Call ResetVectors(OggettoIndex)

            Call ColorTableHeaders(OggettoIndex, Ind)

            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON04"), False)
            ToolbarHelpers.ToolbarItemHelper.HideItem(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON04"))

            'True (default)=> Lettura
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).BPModificabileNelVettoreCorrente = False


            ' pos stays 0 throughout this method, so it adds nothing to the offsets computed
            ' below.
            pos = 0

            ' The axis object's own Bp1Count bounds this loop, not the table's. Values are
            ' converted with the axis object's riga(3) and shown in display mode 3.
            For j = 0 To LastOggetto.Bp1Count - 1

                ' A failed read leaves a raw value of 0; conversion and storage below run
                ' either way. The byte offset is QByte +
                ' j*BytesSingolaVar. For example, with QByte=100 and BytesSingolaVar=2, j=3 reads
                ' at 106.
                If ReadPackedValue(OggettoIndex, LastOggetto, LastOggetto.byte_inizio.QByte + j * LastOggetto.BytesSingolaVar, AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), xxx, LetturaAzgg) Then

                Else
                    xxx = 0
                End If
                valore = ConvertRawValue(xxx, LastOggetto.riga(3), LastOggetto.BytesSingolaVar, LastOggetto.Signed)

                ' The low 32 bits of the raw value are kept as an Integer. Displayed and default
                ' copies start equal, so a
                ' freshly loaded table shows no edits.
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(OggettoIndex, 0, j + 1) = BitConverter.ToInt32(BitConverter.GetBytes(xxx), 0)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(OggettoIndex, 0, j + 1) = BitConverter.ToInt32(BitConverter.GetBytes(xxx), 0)

                SetCellDisplayValue(OggettoIndex, 0, j + 1, valore, Ind, 3)

            Next

            pos = 0

            ' Row headers use the same read pattern as the column loop, but with the Bp2 axis
            ' object; its Bp1Count gives the number of entries. Values go to column 0 from row 1
            ' onward, in display mode 4.
            For j = 0 To LastOggetto_asse_DX.Bp1Count - 1

                If ReadPackedValue(OggettoIndex, LastOggetto_asse_DX, LastOggetto_asse_DX.byte_inizio.QByte + j * LastOggetto_asse_DX.BytesSingolaVar, AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), xxx, LetturaAzgg) Then

                Else
                    xxx = 0
                End If
                valore = ConvertRawValue(xxx, LastOggetto_asse_DX.riga(3), LastOggetto_asse_DX.BytesSingolaVar, LastOggetto_asse_DX.Signed)

                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(OggettoIndex, j + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(xxx), 0)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(OggettoIndex, j + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(xxx), 0)

                SetCellDisplayValue(OggettoIndex, j + 1, 0, valore, Ind, 4)

            Next

            pos = 0

            ' Body cells are read row by row from Tabella_array_0based rather than with
            ' ReadPackedValue. The index moves by one element per cell, not by BytesSingolaVar.
            For kkk = 1 To tempo.Bp2Count
                For jjj = 1 To tempo.Bp1Count


                    ' The index is QByte + (kkk-1)*Bp1Count + (jjj-1). For example, with QByte=10
                    ' and Bp1Count=4, row kkk=2 and column jjj=3 read element 10+4+2=16.
                    i = tempo.byte_inizio.QByte + pos

                    i = i + (kkk - 1) * tempo.Bp1Count
                    i = i + (jjj - 1)

                    'PATCH PROTEZIONE
                    Try
                        ' Any exception, such as an index past the end of the array, is printed
                        ' and the cell falls back to 0, so the rest of the table still loads.
                        xxx = AppState.CalibrationGlobals.Calibrations(OggettoIndex).Tabella_array_0based(i)
                    Catch ex As Exception
                        Call CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        xxx = 0
                    End Try

                    ' Body values are converted with the table's riga(2), while the headers used
                    ' each axis object's riga(3).
                    valore = ConvertRawValue(xxx, tempo.riga(2), tempo.BytesSingolaVar, tempo.Signed)

                    ' Body cells store CInt(xxx), a checked conversion, whereas the header loops
                    ' reinterpret the low 32 bits through BitConverter.
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(OggettoIndex, kkk, jjj) = CInt(xxx)
                    CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(OggettoIndex, kkk, jjj) = CInt(xxx)

                    SetCellDisplayValue(OggettoIndex, kkk, jjj, valore, Ind, 2)


                Next
            Next


            ' The corner cell gets the value colour and a label naming both axis rows.
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, CalneZa.ECTConst.COLORE_VALORI)

            ' With ProtonicReversal the label reads riga(3) \ riga(4); otherwise the two names
            ' swap. Each name is trimmed and padded by one space.
            If AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.ProtonicReversal Then
                Testo = " " & Trim(tempo.riga(3).VarName) & " \ " & Trim(tempo.riga(4).VarName) & " "
            Else
                Testo = " " & Trim(tempo.riga(4).VarName) & " \ " & Trim(tempo.riga(3).VarName) & " "
            End If
            Call AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetCelltext(0, 0, Testo, "")

            Dim LoopIntestazione As Integer


            ' Header cells are row 0 for columns 1 to Bp1Count and column 0 for rows 1 to
            ' Bp2Count, matching the fill loops above.
            For LoopIntestazione = 1 To tempo.Bp1Count

                AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetFilteredCellBackColor(0, LoopIntestazione, CalneZa.ECTConst.COLORE_INTESTAZIONI)

            Next

            For LoopIntestazione = 1 To tempo.Bp2Count
                AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetFilteredCellBackColor(LoopIntestazione, 0, CalneZa.ECTConst.COLORE_INTESTAZIONI)
            Next


            ' Colours every body cell, using the same row and column bounds as the body fill loop.
            For b1 As Integer = 1 To tempo.Bp2Count
                For b2 As Integer = 1 To tempo.Bp1Count
                    AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetFilteredCellBackColor(b1, b2, CalneZa.ECTConst.COLORE_VALORI)
                Next
            Next

            ' GiaLetto marks the descriptor as read. Setting tempo to Nothing afterwards only
            ' clears the local variable.
            tempo.GiaLetto = True

            tempo = Nothing

            ' Pairs with the PlaceholderHookB True call made before filling, so the two calls must
            ' bracket all grid writes.
            PlaceholderHookB(OggettoIndex, False)

            ' The layout mode is switched only when the vector flag is not already set for this
            ' slot.
            If IsVectorFlagSet(OggettoIndex) = False Then
                SetLayoutMode(OggettoIndex, True)
            End If

            UpdateGroupBoxText(OggettoIndex, Ind)

            ' Pairs each of the table's axis row names with the display identifier of its shared
            ' axis object, picked by LanguageId + 1 and separated by " ; ".
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).InfoAssiCondivisi.Text = Trim(AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).riga(3).VarName) & "=" & LastOggetto.DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1) & " ; " & Trim(AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).riga(4).VarName) & "=" & LastOggetto_asse_DX.DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)

            ' Scrolls the grid back to the first breakpoint row for the newly loaded table.
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_Filter.SetFirstDisplayedBp2(1)

            CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(OggettoIndex, Ind, True, False)

            ' Clears the modified-object marker, so a fresh table starts with no pending edit.
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).MEMO_indice_oggetto_modificato = 0

            Call UpdateToolbarAvailability(OggettoIndex, Ind)


            'NASCONDO PULSANTE INCOLLA COLONNA
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON11"), False)

            'BARRA BOTTONI DATABASE
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON12"), True)
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON13"), True)
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON14"), True)

            'MOSTRAMENTO  RE_Init del database blank
            'VISIBILE SOLO SE CARICATA UNA TABELLA EDITABILE
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON21"), False)

            'BOTTONE LETTURA
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON03"), Not AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.ReadOnlyFlag)
            ' BUTTON03 is shown unless the calibration is read-only, but it starts disabled either
            ' way.
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON03"), False)

            ' Collapses the first row and first column of Grid_layout to zero size.
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_layout.RowStyles.Item(0).Height = 0
            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).Grid_layout.ColumnStyles.Item(0).Width = 0


            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON26"), False)

            AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(OggettoIndex).ToolStripVettore.Items("BUTTON40"), False)


            Dim stato1 As String
            Dim stato2 As String

            stato1 = LastOggetto.riga(3).StatTabOFactoryName
            stato2 = LastOggetto_asse_DX.riga(3).StatTabOFactoryName

            ' Animation is allowed for table type 0, or for type 1 when both axis factory names
            ' pass StoElfNameValidoRigido against channel 1's base. Because Or and And do not
            ' short-circuit, both checks run even when TabelType is 0.
            If AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.TabelType = 0 Or _
                (AppState.CalibrationGlobals.Calibrations(OggettoIndex).BasicCalibrationInfo.TabelType = 1 And _
                 AppState.CalibrationGlobals.Calibrations(OggettoIndex).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(OggettoIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), stato1) And _
                 AppState.CalibrationGlobals.Calibrations(OggettoIndex).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(OggettoIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), stato2)) _
                Then


                'CASO TABELLE DI TARATURA AD UNO E MATRICI DA MODIFICAT
                'ASS.TO ALLA PUNTA DELLA TAB.3D ASSOLUTA 3D
                AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).riga(3) = LastOggetto.riga(3)
                ' Assigns each axis object's riga(3) to the table's riga(3) and riga(4), so later
                ' uses of the table's axis rows see the shared axis definitions.
                AppState.CalibrationGlobals.Calibrations(OggettoIndex).OGGETTI_ARRAY(Ind).riga(4) = LastOggetto_asse_DX.riga(3)

                ' The reference flag, the two animation switches and the toolbar button are set
                ' together, so they always agree.
                AppState.CalibrationGlobals.Calibrations(OggettoIndex).extern_animation_referenceOK = True

                Call SetAnimationActive(OggettoIndex, True)
                Call SetAnimationRequested(OggettoIndex, True)

                Call CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(OggettoIndex)


            Else

                ' Without a valid reference, animation is turned off and the toolbar button is
                ' refreshed to match.
                AppState.CalibrationGlobals.Calibrations(OggettoIndex).extern_animation_referenceOK = False
                Call SetAnimationActive(OggettoIndex, False)
                Call SetAnimationRequested(OggettoIndex, False)

                Call CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(OggettoIndex)

            End If

            ' UpdateChartVisibility runs again after the resets below, so the second call sees the
            ' cleared breakpoint positions and re-initialised channel sources.
            Call UpdateChartVisibility(OggettoIndex, Ind)

            ' The last found breakpoint positions go back to 0 for the new table.
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).LastBp2_trovato = 0
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).LastBp1_trovato = 0

            ' Both animation channels have their variable sources re-initialised before the second
            ' chart visibility update.
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

            Call UpdateChartVisibility(OggettoIndex, Ind)

            Call ApplyComparisonHighlight(OggettoIndex, True, SonoEditabile, False)

            ' The last X values recorded for both channels are cleared, so no value from the
            ' previous table carries over.
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).LastDatoX_Grid(1) = ""
            AppState.CalibrationGlobals.Calibrations(OggettoIndex).LastDatoX_Grid(2) = ""

            '--------------------------------------------------------------------------------
            'IMPOSTAZIONE COLORE SEGNALE TABELLA MODIFICATA
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(OggettoIndex, 0, 0) = CalneZa.ECTConst.COLORE_VALORI

            '--------------------------------------------------------------------------------

            If asyncCall = False Then


                'SE CAMBIO TABELLA MODIFICABILE CAMBIO ANCHE MODALITA DI MODIFICA
                Call ResetPreConfirmMemo(OggettoIndex)
                ' Runs only for synchronous calls; with asyncCall True these toolbar and
                ' pre-confirm updates are skipped entirely.
                Call UpdateToolbarState(OggettoIndex, Ind)

            End If

        End If

    End Sub

End Module
End Namespace
