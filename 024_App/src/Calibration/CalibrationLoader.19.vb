' Builds the grid for a one-dimensional calibration vector chosen by tab and object index. It
' writes a header row of 1-based breakpoint numbers and a value row converted from raw bytes. The
' raw bytes go into both the displayed and default arrays, so the two start equal. It then colors
' the cells, sets which vector toolbar buttons are shown, collapses the variant panel and clears
' search and filter state. Memo data and toolbar buttons are refreshed only outside change mode.
Imports CalneZa
Imports CalneZa.ECTConst
Imports CalneZa.eType
Imports AppContext.AppState
Imports AppConstants.VectorDisplayHost.VectorDisplayService

Namespace Calibration
Partial Module CalibrationLoader

#Region " GRID "

    '-------------------------------------------------------------
    Public Sub InitializeGridView(ByVal nTab As Integer, ByVal nOgg As Integer, Optional ByVal isChangeMode As Boolean = False)
        Dim sMsg As String
        Dim temp As Byte
        Dim numero As Double
        Dim v0 As Integer
        Dim v1 As ULong
        Dim v2 As Integer
        Dim bOnly_Bp1 As Boolean

        '******************************************************

        CalibEditors(nTab).Grid_Filter.ProtonicReversal = (ProtonicReversalMode = 1)
        '03/10/06
        HideDataViews(nTab)
        ' Turns the 3D breakpoint label off and gives it empty texts before the vector grid is
        ' built.
        SetBp3dLabelAndText(nTab, False, "", "")

        '01/12/2011 nella grid dei vettori non ho il filtro ma ho la riga identificativa; la allungo affinche'
        '           la grid vettori abbia le stesse dimensioni di quella dei valori
        '****************************************
        CalibEditors(nTab).LayOutVettore.RowStyles(0).Height = 25
        CalibEditors(nTab).LayOutVettore.Refresh()
        '****************************************

        '----
        If VALIDITA_VAR_IN_FORMULA(nTab, nOgg) Then
            'ossia non ho problema di esecuzione
        End If
        '----

        Dim oggetto As OggettoDescrittoreClass = CalibrationParams(nTab, nOgg)
        Dim s As String

        ' Inside this block the members are read from the same descriptor as oggetto, so .Bp1Count
        ' and oggetto.Bp1Count give the same count.
        With CalibrationParams(nTab, nOgg)

            '======================================================================
            UpdateBpCountWithoutEvents(nTab, 1, .Bp1Count, .riga(2).Format)
            '======================================================================
            ReservedFlagHandlerOne(nTab, True)
            ReservedFlagHandlerTwo(nTab, True)
            ResetGridHeaderHeight(nTab)


            CalibEditors(nTab).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)


            ' Chr(35) is "#", so cell (0,0) reads " #" and labels the index row.
            sMsg = " " & Chr(35)

            CalibEditors(nTab).Grid_Filter.SetCelltext(0, 0, sMsg, "")

            '-------------------------------------------------------------
            'RIGA VARIABILE
            CalibEditors(nTab).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)
            ' The trimmed variable name, padded with one space on each side, labels the value row
            ' in column 0.
            sMsg = " " & Trim(.riga(2).VarName) & " "

            CalibEditors(nTab).Grid_Filter.SetCelltext(1, 0, sMsg, "")

            ' The grid is sized from Bp1Count here, before any of columns 1..Bp1Count is written
            ' by the loops below.
            dimensioni_vettore_visualizzato(nTab, 1, .Bp1Count, GridStates(nTab).GridTotRows, GridStates(nTab).GridTotCols) 'ridefinisce le colonne da usare per la GRID
            '-------------------------------------------------------------

            '-------------------------------------------------------------
            ResetCellValues(nTab)
            '-------------------------------------------------------------

            ApplyHeaderColors(nTab, nOgg)
            CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON04"), False)
            ToolStripHelper.ToolbarItemHelper.UpdateItemState(CalibEditors(nTab).ToolStripVettore.Items("BUTTON04"))
            ' Breakpoints of this vector cannot be edited, which matches hiding BUTTON04 just
            ' above.
            GridStates(nTab).BPModificabileNelVettoreCorrente = False

            v2 = 0

            '-------------------------------------------------------------
            For v0 = 0 To oggetto.Bp1Count - 1
                ' Column 0 holds the labels, so data columns are 1-based; with Bp1Count = 4, v0
                ' runs 0..3 and writes indexes 1..4 into columns 1..4.
                v1 = v0 + 1
                numero = v1
                '----------------------------------
                vettore_visualizzato(nTab, 0, v0 + 1) = v1
                vettore_default(nTab, 0, v0 + 1) = v1
                WriteRangeCell(nTab, 0, v0 + 1, numero, nOgg, 3)
                '----------------------------------
            Next v0

            v2 = 0
            For v0 = 0 To .Bp1Count - 1
                '---------------------------------------
                Try
                    ' Reads one raw byte per element at QByte + v0, since v2 stays 0; with QByte =
                    ' 10, the third element (v0 = 2) reads index 12.
                    temp = VETT_valore_visualizzato(nTab, .byte_inizio.QByte + v0 + v2)
                Catch ex As Exception
                    ' A failed read is logged and the element gets raw value 0, so the remaining
                    ' cells are still filled.
                    SuperDebugPrint(ex.Message)
                    temp = 0
                End Try
                '----------------------------------------------
                numero = ConvertRawToValue(temp, .riga(2), .BytesSingolaVar, .Signed)

                '---------------------------------------
                vettore_visualizzato(nTab, 1, v0 + 1) = temp
                ' The default copy gets the same raw byte as the displayed one, so both arrays
                ' start equal.
                vettore_default(nTab, 1, v0 + 1) = temp

                WriteRangeCell(nTab, 1, v0 + 1, numero, nOgg, 2)
                '---------------------------------------

            Next v0


            ' Both coloring loops start at column 1, leaving label column 0 with the colors set
            ' earlier.
            For v0 = 1 To .Bp1Count
                CalibEditors(nTab).Grid_Filter.SetFilteredCellBackColor(0, v0, COLORE_INTESTAZIONI)
            Next v0

            For v0 = 1 To .Bp1Count
                CalibEditors(nTab).Grid_Filter.SetFilteredCellBackColor(1, v0, COLORE_VALORI)
            Next v0

            ' Marks the descriptor as already read.
            .GiaLetto = True
        End With


        SetBpEditPhase(nTab, False)


        If IsVectorFlagSet(nTab) = False Then
            ' The array calibration view is switched on only when the vector flag is not set.
            SetArrayCalibrationView(nTab, True)
        End If

        '04/11/06
        SetGroupBoxText(nTab, nOgg)

        '13/12/06 'FIX-RESET
        CalibEditors(nTab).Grid_Filter.SetFirstDisplayedBp1(1)
        ' Loads the conversion data for this object into the tree view.
        CalibrationViewService.CalibrationTreeBuilder.LoadConversion(nTab, nOgg, True, False)

        '25/03/2020
        GridStates(nTab).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarVisibility(nTab, nOgg)
        '--------------------------

        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON11"), True)
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON12"), False)
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON13"), False)
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON14"), False)
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is shown only when the grid is not read-only, and the next line leaves it
        ' disabled either way.
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON03"), Not GridStates(nTab).Base.ReadOnlyFlag)
        CalibEditors(nTab).SetToolbarItemEnable(CalibEditors(nTab).ToolStripVettore.Items("BUTTON03"), False)

        '--------------------------

        'Se nn c 'e' oggetto descrizione some_variant allora tolgo il pannello dalla view per guadagnare spazio
        CalibEditors(nTab).Grid_layout.RowStyles(0).Height = 0
        ' Zero row height and zero column width collapse the variant panel to free space for the
        ' grid.
        CalibEditors(nTab).Grid_layout.ColumnStyles(0).Width = 0
        '--------------------------
        CalibEditors(nTab).SetToolbarItemVisibility(CalibEditors(nTab).ToolStripVettore.Items("BUTTON26"), False)

        'visualizzazione variante
        '-----------------------------
        s = oggetto.riga(3).StatTabOFactoryName
        '-----------------------------

        '------------
        '11/10/2011
        '------------
        AnimationEnabled(nTab) = False
        SetButton20Visibility(nTab, False)
        ApplyButton20State(nTab, False)
        ' Clears the filter parameters, so a filter from a previously shown object is not applied
        ' to this vector.
        CalibrationGrid.CalibrationGridCommands.ResetFilterParameters(nTab)

        ApplyViewVisibility(nTab, nOgg)
        '------------
        '------------

        '20100318
        '------------------------------------------
        GridStates(nTab).LastBp2_trovato = 0
        GridStates(nTab).LastBp1_trovato = 0
        ' Visibility is applied again after the last found Bp1 and Bp2 positions are reset to 0.
        ApplyViewVisibility(nTab, nOgg)
        '-------------------------------------------
        ApplyComparisonColors(nTab, True, bOnly_Bp1, False)
        ' Clears the last X data remembered for both grids.
        GridStates(nTab).LastDatoX_Grid(1) = ""
        GridStates(nTab).LastDatoX_Grid(2) = ""
        vettore_colori(nTab, 0, 0) = COLORE_VALORI

        ' In change mode the memo data and toolbar buttons are left as they were.
        If isChangeMode = False Then
            '23/12/2011
            ClearMemoData(nTab)
            UpdateToolbarButtons(nTab, nOgg)
        End If

    End Sub


    '--------------------------------------------------------------
#End Region

End Module
End Namespace
