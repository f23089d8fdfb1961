' Fills the two-axis calibration grid for one calibration slot. The object at indice_oggetto
' points to two shared-axis objects. The method loads their descriptors, reads the X axis into row
' 0 and the Y axis into column 0, and reads the table body into rows 1..Bp2Count and columns
' 1..Bp1Count. Each raw word goes into both the displayed and the default content arrays before
' its cell is formatted. Colours, the corner label, toolbar buttons and the animation state are
' then set from the same shared Calibrations and CalibrationMenus entries indexed by Indice.
Imports CalneZa.CommonModuleAC
Imports GallaNor.ConvStr
Imports GallaNor.UnitaDiMisuraModuleAC
Imports GallaNor.ECTUtil
Imports GallaNor.MathGeneralModule
Imports CalneZa.ECTConst
Imports CalneZa.FormAndControlModule
Imports DorroLio.SqlDbReadValue
Imports DorroLio
Imports CalneZa
Imports TalvaLor
Imports AppState.CalibrationGlobals

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Builds the grid in a fixed order: descriptors, array sizing, axis values, body values,
    ''' colours and labels, toolbar and animation state. FixBackupFlag True skips the closing memo
    ''' reset and toolbar refresh.
    ''' </summary>
    Public Sub LoadSharedAxesTable(ByVal Indice As Integer, ByVal indice_oggetto As Integer, Optional ByVal FixBackupFlag As Boolean = False)


        Dim SubOggIndex As Integer
        Dim word As UInt64
        Dim fvalue As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim goon As Boolean
        Dim test_tot As String
        '----------------------------------------------------------------------------------------------

        Dim readOnlyFlag As Boolean

        ' Passed to every axis read below as the read-only flag.
        readOnlyFlag = True

        '----------------------------------------------------------------------------------------------
        With CalibrationMenus(Indice)
            ' Chooses which axis name comes first in the corner label built further down.
            .Grid_Filter.ProtonicReversal = (ColumnCount = 1)
        End With

        HideFilterGrid(Indice)

        SetBp3dPanel(Indice, False, "", "")

        CalibrationMenus(Indice).LayOutVettore.RowStyles(0).Height = 25

        CalibrationMenus(Indice).LayOutVettore.Refresh()


        'se il primo oggetto non è supportato, allora passa al successivo
        If LoadObjectDescriptor(Indice, indice_oggetto) Then
            ' Each axis descriptor is loaded only if the one before it loaded and its shared-axis
            ' index is not -1.
            If (Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp1SharedAxes_Index > -1) Then
                If LoadObjectDescriptor(Indice, Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp1SharedAxes_Index) Then
                    If (Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp2SharedAxes_Index > -1) Then
                        LoadObjectDescriptor(Indice, Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp2SharedAxes_Index)
                    End If
                End If
            End If
        End If

        Dim oggetto_X_Asse As OggettoDescrittoreClass
        Dim oggetto_Y_Asse As OggettoDescrittoreClass
        Dim oggetto_principale As OggettoDescrittoreClass
        ' The shared-axis indices are used here without a check, so the object must have both of
        ' them set to valid entries of OGGETTI_ARRAY.
        oggetto_X_Asse = Calibrations(Indice).OGGETTI_ARRAY(Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp1SharedAxes_Index)
        oggetto_Y_Asse = Calibrations(Indice).OGGETTI_ARRAY(Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).Bp2SharedAxes_Index)
        oggetto_principale = Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto)

        ' Rows come from Bp2Count and columns from Bp1Count, the same order used for the content
        ' arrays and the body loop.
        SetBreakpointCount(Indice, oggetto_principale.Bp2Count, oggetto_principale.Bp1Count, oggetto_principale.riga(2).Format)
        'il primo oggetto è un oggetto 2D (con doppio asse condiviso)  

        PlaceholderHookB(Indice, True)

        ResetFilterHeaderHeight(Indice)

        ' Sizes the displayed content for a Bp2Count by Bp1Count body, with room for the header
        ' row and column.
        CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(oggetto_principale.Bp2Count, oggetto_principale.Bp1Count, Calibrations(Indice).GridTotRows, Calibrations(Indice).GridTotCols)

        ResetVectors(Indice)

        ColorTableHeaders(Indice, indice_oggetto)


        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON04"), False)


        Call ToolbarHelpers.ToolbarItemHelper.settabletooltipstexts(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON04"))
        ' Marks breakpoints as not editable for the current table.
        Calibrations(Indice).BPModificabileNelVettoreCorrente = False
        '------------------------------------------------------

        SetBp3dPanel(Indice, False, "", "")

        ' Repeats the panel reset and row height done at the start.
        CalibrationMenus(Indice).LayOutVettore.RowStyles(0).Height = 25

        CalibrationMenus(Indice).LayOutVettore.Refresh()

        '----------------------------------------------------------------------------------------------------------
        CalibrationMenus(Indice).Grid_Filter.Top = TwipsToPixelsY(CalibrationMenus(Indice), Calibrations(Indice).GPaneltop)

        'loop su bp1 axis (tutti i punti sulle ascisse)
        j = 0 'OFFSET DI PARTENZA DA BP1 ERROR
        ' The axis objects are one-dimensional, so their length is Bp1Count. Each point sits at
        ' QByte + i * BytesSingolaVar: with QByte 100 and 2-byte values, point 3 is read at 106.
        For i = 0 To oggetto_X_Asse.Bp1Count - 1
            ' A False return shows the cell as 0, as for an unreadable table cell further
            ' down.
            If Not (ReadPackedValue(Indice, oggetto_X_Asse, oggetto_X_Asse.byte_inizio.QByte + i * oggetto_X_Asse.BytesSingolaVar, Calibrations(Indice).BasicCalibrationInfo.Devicename, Calibrations(Indice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, word, readOnlyFlag)) Then
                word = 0


            End If

            ' Converts with the main object's row 3 format, size and sign, not the axis object's.
            ' The value lands in row 0, column i + 1, leaving column 0 for the Y axis.
            fvalue = ConvertRawValue(word, oggetto_principale.riga(3), oggetto_principale.BytesSingolaVar, oggetto_principale.Signed)
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Indice, 0, i + 1) = word
            ' Displayed and default arrays start with the same raw word.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(Indice, 0, i + 1) = word


            ' The last argument names the row whose format is used for display, matching the
            ' conversion above.
            SetCellDisplayValue(Indice, 0, i + 1, fvalue, indice_oggetto, 3)

        Next i


        'loop su bp2 axis (tutti i punti sulle ordinate)
        j = 0 ': OFFSET DI PARTENZA DA BP1 ERROR 
        ' Mirrors the X loop but fills column 0, rows 1..count, using the main object's row 4
        ' format.
        For i = 0 To oggetto_Y_Asse.Bp1Count - 1
            If Not (ReadPackedValue(Indice, oggetto_Y_Asse, oggetto_Y_Asse.byte_inizio.QByte + i * oggetto_Y_Asse.BytesSingolaVar, Calibrations(Indice).BasicCalibrationInfo.Devicename, Calibrations(Indice).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, word, readOnlyFlag)) Then
                word = 0

            End If


            fvalue = ConvertRawValue(word, oggetto_principale.riga(4), oggetto_principale.BytesSingolaVar, oggetto_principale.Signed)
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Indice, i + 1, 0) = word
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(Indice, i + 1, 0) = word

            SetCellDisplayValue(Indice, i + 1, 0, fvalue, indice_oggetto, 4)

        Next i


        j = 0
        ' Body cells are indexed per element, not per byte: SubOggIndex = QByte + j + (i - 1) *
        ' Bp1Count + (k - 1). With QByte 200, Bp1Count 8, i = 2 and k = 3 this gives 200 + 0 + 8 +
        ' 2 = 210.
        For i = 1 To oggetto_principale.Bp2Count
            For k = 1 To oggetto_principale.Bp1Count
                SubOggIndex = oggetto_principale.byte_inizio.QByte + j
                SubOggIndex = SubOggIndex + (i - 1) * oggetto_principale.Bp1Count
                SubOggIndex = SubOggIndex + (k - 1)

                ' Any exception while reading the table array is printed and the cell shows 0, so
                ' one bad index does not stop the grid from loading.
                Try
                    word = Calibrations(Indice).Tabella_array_0based(SubOggIndex)

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    word = 0
                End Try

                ' Body values use the main object's row 2 format, the same format given to
                ' SetCellDisplayValue below.
                fvalue = ConvertRawValue(word, oggetto_principale.riga(2), oggetto_principale.BytesSingolaVar, oggetto_principale.Signed)
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Indice, i, k) = word
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(Indice, i, k) = word

                SetCellDisplayValue(Indice, i, k, fvalue, indice_oggetto, 2)

            Next
        Next

        Call CalibrationMenus(Indice).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)


        ' With the flag set the label reads row 3 name \ row 4 name; otherwise the order is
        ' reversed.
        If (CalibrationMenus(Indice).Grid_Filter.ProtonicReversal) Then
            test_tot = " " & Trim(oggetto_principale.riga(3).VarName) & " \ " & Trim(oggetto_principale.riga(4).VarName) & " "
        Else
            test_tot = " " & Trim(oggetto_principale.riga(4).VarName) & " \ " & Trim(oggetto_principale.riga(3).VarName) & " "
        End If

        CalibrationMenus(Indice).Grid_Filter.SetCelltext(0, 0, test_tot, "")


        ' Header cells in row 0 and column 0 get the header colour, and body cells get the value
        ' colour.
        For i = 1 To oggetto_principale.Bp1Count
            CalibrationMenus(Indice).Grid_Filter.SetFilteredCellBackColor(0, i, COLORE_INTESTAZIONI)
        Next
        For i = 1 To oggetto_principale.Bp2Count
            CalibrationMenus(Indice).Grid_Filter.SetFilteredCellBackColor(i, 0, COLORE_INTESTAZIONI)
        Next

        For i = 1 To oggetto_principale.Bp2Count
            For k = 1 To oggetto_principale.Bp1Count
                CalibrationMenus(Indice).Grid_Filter.SetFilteredCellBackColor(i, k, COLORE_VALORI)
            Next
        Next


        ' Flags the object in OGGETTI_ARRAY as read. The next line clears only the local
        ' reference, not the array entry.
        oggetto_principale.GiaLetto = True

        oggetto_principale = Nothing 'release


        ' Closes the hook opened with True before the arrays were sized.
        PlaceholderHookB(Indice, False)
        If Not (IsVectorFlagSet(Indice)) Then
            SetLayoutMode(Indice, True)
        End If

        UpdateGroupBoxText(Indice, indice_oggetto)

        ' Built before the row 3 and row 4 entries are replaced below, so it shows the main
        ' object's own variable names next to each axis object's identifier for the current
        ' language.
        CalibrationMenus(Indice).InfoAssiCondivisi.Text = Trim(CType((Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).riga(3)), RigaClass).VarName) & "=" & oggetto_X_Asse.DisplayIdentifierOggetto(LanguageId + 1) & " ; " & Trim(CType((Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).riga(4)), RigaClass).VarName) & "=" & oggetto_Y_Asse.DisplayIdentifierOggetto(LanguageId + 1)


        'integration 25 ottobre 2018
        CalibrationMenus(Indice).Grid_Filter.SetFirstDisplayedBp1(1)
        ' Scrolls back to the first Bp1 column and refreshes breakpoint visibility for this
        ' object.
        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(Indice, indice_oggetto, True, False)
        'end integration 25 ottobre 2018


        Calibrations(Indice).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarAvailability(Indice, indice_oggetto)

        ' Buttons with no use in the shared-axis view are hidden.
        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON11"), False)
        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON12"), False)
        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON13"), False)
        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON14"), False)

        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON21"), False)


        'render the toolbar for hot edit visible
        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON03"), Not Calibrations(Indice).BasicCalibrationInfo.ReadOnlyFlag)
        'render the toolbar "Update" button disabled
        CalibrationMenus(Indice).SetToolbarItemEnable(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON03"), False)


        ' Collapses the first row and column of the outer layout.
        CalibrationMenus(Indice).Grid_layout.RowStyles(0).Height = 0
        CalibrationMenus(Indice).Grid_layout.ColumnStyles(0).Width = 0

        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON26"), False)

        CalibrationMenus(Indice).SetToolbarItemVisibility(CalibrationMenus(Indice).ToolStripVettore.Items("BUTTON40"), False)

        Dim nome_tabella_X_asse As String = oggetto_X_Asse.riga(3).StatTabOFactoryName
        Dim nome_tabella_Y_asse As String = oggetto_Y_Asse.riga(3).StatTabOFactoryName

        ' Animation is allowed for a single table, or for a multiple table when both axis table
        ' names pass the name check. Or and And do not short-circuit, so both name checks run in
        ' every case.
        If (Calibrations(Indice).BasicCalibrationInfo.TabelType = tipo_vettore.Sing Or (Calibrations(Indice).BasicCalibrationInfo.TabelType = tipo_vettore.mult And Calibrations(Indice).ECTCommObj.StoElfNameValidoRigido(Calibrations(Indice).CanaliAnimazioni(1).DbMisBasePuro_get, nome_tabella_X_asse) And Calibrations(Indice).ECTCommObj.StoElfNameValidoRigido(Calibrations(Indice).CanaliAnimazioni(1).DbMisBasePuro_get, nome_tabella_Y_asse))) Then

            ' Replaces the main object's axis rows with the axis objects' own row 3, so later code
            ' sees the axis variables directly.
            Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).riga(3) = oggetto_X_Asse.riga(3)
            Calibrations(Indice).OGGETTI_ARRAY(indice_oggetto).riga(4) = oggetto_Y_Asse.riga(3)
            Calibrations(Indice).extern_animation_referenceOK = True
            SetAnimationActive(Indice, True)
            SetAnimationRequested(Indice, True)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(Indice)

        Else
            Calibrations(Indice).extern_animation_referenceOK = False
            SetAnimationActive(Indice, False)
            SetAnimationRequested(Indice, False)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(Indice)

        End If

        ' Called once here and again after the animation sources are reinitialised.
        UpdateChartVisibility(Indice, indice_oggetto)


        Calibrations(Indice).LastBp2_trovato = 0 'FORCE THE NEXT draw Choro to NOT take the "FAST BRANCH"
        Calibrations(Indice).LastBp1_trovato = 0


        ' Reinitialises both animation channel sources so no value from a previously loaded table
        ' remains.
        Calibrations(Indice).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        Calibrations(Indice).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartVisibility(Indice, indice_oggetto)

        ApplyComparisonHighlight(Indice, True, goon, False)

        ' Clears the last X data strings kept for both channels.
        Calibrations(Indice).LastDatoX_Grid(1) = ""
        Calibrations(Indice).LastDatoX_Grid(2) = ""

        ' Keeps the stored colour of the corner cell in step with the colour set on the grid.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(Indice, 0, 0) = COLORE_VALORI


        ' A backup-fix load leaves the pre-confirm memo and the toolbar state as they are.
        If Not FixBackupFlag Then

            ResetPreConfirmMemo(Indice)

            UpdateToolbarState(Indice, indice_oggetto)
        End If
    End Sub

End Module
End Namespace
