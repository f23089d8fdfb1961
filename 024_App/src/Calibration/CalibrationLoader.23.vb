' Fills the calibration grid editor for one ECU with a two-dimensional table in one of two ways:
' with axis breakpoints read from two shared-axis descriptor objects, or with axes that are just
' the point numbers 1..n. Both public routines follow the same sequence: reset the view, size the
' display vector and grid as Bp2Count rows by Bp1Count columns, write axis headers into row 0 and
' column 0, and fill the body row by row from the cached ECU value table. They then colour headers
' and body, mark the descriptor as read, and set toolbar, animation and view state. Data rows and
' columns are 1-based in both the grid and VectorDisplayService, because index 0 holds the
' headers. RawToInt32 is the shared helper that hands raw values to the display as 32-bit
' integers.
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader

#Region " GESTIONE VETTORI "

    ' Carica una tabella a due assi i cui punti di rottura provengono da oggetti con assi condivisi.
    Public Sub BuildTwoAxisTable(ByVal EcuIndex As Integer, ByVal indice_parent As Integer, Optional ByVal withsendparam As Boolean = False)


        ' Loads the table at indice_parent, whose column and row axes come from the descriptors
        ' referenced by its Bp1SharedAxes_Index and Bp2SharedAxes_Index. When withsendparam is
        ' True, the final memo clearing and toolbar button update are skipped. indice_List stays 0
        ' throughout, so it never shifts the element offsets computed below.
        Dim s As String = ""
        Dim Value As UInt64, valoreReale As Double, indice_List As Integer
        Dim indice_Elemento As Integer
        Dim leggiDaEcu As Boolean = True


        ' Grid orientation follows the global VettoreRotate setting, and only the value 1 turns
        ' reversal on. The same flag later picks the order of the two axis names in the corner
        ' cell.
        AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.ProtonicReversal = (AppContext.AppState.VettoreRotate = 1)

        HideDataViews(EcuIndex)

        SetBp3dLabelAndText(EcuIndex, False, "", "")

        AppContext.AppState.CalibEditors(EcuIndex).LayOutVettore.RowStyles.Item(0).Height = 25
        AppContext.AppState.CalibEditors(EcuIndex).LayOutVettore.Refresh()

        ' The shared-axis objects load as a chain: the parent first, then the Bp1 axis object, and
        ' the Bp2 axis object only if the Bp1 load succeeds. An index of -1 means no shared axis
        ' and stops the chain. The results only gate these loads, so the grid below is built
        ' whatever they return.
        If (VerificaLoadOggettoDaBp(EcuIndex, indice_parent)) Then

            ' CONTROLLA BP_1 E BP_2 PER OGGETTI CONDIVISI
            If (AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp1SharedAxes_Index > -1) Then
                If (VerificaLoadOggettoDaBp(EcuIndex, AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp1SharedAxes_Index)) Then
                    If (AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp2SharedAxes_Index > -1) Then
                        VerificaLoadOggettoDaBp(EcuIndex, AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp2SharedAxes_Index)
                    End If
                End If
            End If

        End If


        ' Both axis descriptors are taken from the shared-axis indices without checking them, so
        ' everything below requires both indices to address valid descriptors.
        Dim riga1 As OggettoDescrittoreClass = AppContext.AppState.CalibrationParams(EcuIndex, AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp1SharedAxes_Index)
        Dim riga2 As OggettoDescrittoreClass = AppContext.AppState.CalibrationParams(EcuIndex, AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).Bp2SharedAxes_Index)
        Dim st1 As String
        Dim st2 As String
        With AppContext.AppState.CalibrationParams(EcuIndex, indice_parent)

            ' Counts are passed as Bp2Count then Bp1Count: Bp2 gives the rows and Bp1 the columns,
            ' matching the x/y loops below. The value format comes from riga(2), the same row that
            ' later converts the body values.
            Call UpdateBpCountWithoutEvents(EcuIndex, .Bp2Count, .Bp1Count, .riga(2).Format)
            ReservedFlagHandlerTwo(EcuIndex, True)

            Call ResetGridHeaderHeight(EcuIndex)
            ' The display vector is sized to Bp2Count by Bp1Count here, before any of the
            ' set_vettore calls in the loops write into it.
            Call AppConstants.VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(EcuIndex, .Bp2Count, .Bp1Count, AppContext.AppState.GridStates(EcuIndex).GridTotRows, AppContext.AppState.GridStates(EcuIndex).GridTotCols)

            Call ResetCellValues(EcuIndex)

            Call ApplyHeaderColors(EcuIndex, indice_parent)

            Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON04"), False)
            Call ToolStripHelper.ToolbarItemHelper.RefreshToolbarItem(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON04"))

            ' Breakpoints of this table are marked as not editable in the current vector.
            AppContext.AppState.GridStates(EcuIndex).BPModificabileNelVettoreCorrente = False

            ' ASSE ORIZZONTALE

            indice_List = 0
            ' Horizontal axis: point i of the Bp1 object is read at that object's start byte plus
            ' i times its element size. For example, QByte 40 with BytesSingolaVar 2 reads point 3
            ' at offset 46. The value is converted with the object's own riga(3) and stored in row
            ' 0, column i+1. A failed read skips the point, so that header cell is left unwritten.
            For i As Integer = 0 To riga1.Bp1Count - 1

                Dim valBp1 As UInt64

                'calcola indirizzo relativo inizio misura
                If (Not ((ReadUnsignedValue(EcuIndex, riga1, riga1.byte_inizio.QByte + i * riga1.BytesSingolaVar, AppContext.AppState.GridStates(EcuIndex).Base.Devicename, AppContext.AppState.GridStates(EcuIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), valBp1, leggiDaEcu)))) Then
                    Continue For
                End If

                valoreReale = ConvertRawToValue(valBp1, riga1.riga(3), riga1.BytesSingolaVar, riga1.Signed)

                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, 0, i + 1, RawToInt32(valBp1))
                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, 0, i + 1, RawToInt32(valBp1))
                ' The last argument is 3 for horizontal-axis cells, 4 for vertical-axis cells and
                ' 2 for body cells. These match the parent rows whose names label the axes in the
                ' corner cell and whose riga(2) converts the body.
                Call WriteRangeCell(EcuIndex, 0, i + 1, valoreReale, indice_parent, 3)

            Next

            indice_List = 0
            ' Vertical axis: the point count is riga2.Bp1Count, the Bp2 object's own length, not
            ' the parent's Bp2Count. Values go to column 0, row i+1, with the same skip when a
            ' read fails.
            For i As Integer = 0 To riga2.Bp1Count - 1

                Dim valBp2 As UInt64

                'calcola indirizzo relativo inizio misura
                If (Not ((ReadUnsignedValue(EcuIndex, riga2, riga2.byte_inizio.QByte + i * riga2.BytesSingolaVar, AppContext.AppState.GridStates(EcuIndex).Base.Devicename, AppContext.AppState.GridStates(EcuIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), valBp2, leggiDaEcu)))) Then
                    Continue For
                End If

                valoreReale = ConvertRawToValue(valBp2, riga2.riga(3), riga2.BytesSingolaVar, riga2.Signed)

                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, i + 1, 0, RawToInt32(valBp2))
                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, i + 1, 0, RawToInt32(valBp2))
                Call WriteRangeCell(EcuIndex, i + 1, 0, valoreReale, indice_parent, 4)

            Next


            indice_List = 0
            ' Body offset is QByte + (x - 1) * Bp1Count + (y - 1), which is row-major with
            ' Bp1Count values per row. With QByte 100 and Bp1Count 8, cell x = 3, y = 5 reads
            ' index 100 + 16 + 4 = 120.
            For x As Integer = 1 To .Bp2Count
                For y As Integer = 1 To .Bp1Count

                    indice_Elemento = .byte_inizio.QByte + indice_List
                    indice_Elemento = indice_Elemento + ((x - 1) * .Bp1Count)
                    indice_Elemento = indice_Elemento + (y - 1)

                    'prende il valore dalla lista prestabilita in tabella
                    Try
                        ' An index outside the cached value table, or any other failure, is logged
                        ' and the cell shows 0 instead of aborting the whole load.
                        Value = AppContext.AppState.ValoriTabEcu(EcuIndex, indice_Elemento)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        Value = 0
                    End Try

                    ' Body values are converted with the parent's riga(2) and its own element size
                    ' and signedness, not with the axis objects' settings.
                    valoreReale = ConvertRawToValue(Value, .riga(2), .BytesSingolaVar, .Signed)

                    ' Raw values are passed to the display as their low 32 bits.
                    Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, x, y, RawToInt32(Value))
                    Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, x, y, RawToInt32(Value))
                    Call WriteRangeCell(EcuIndex, x, y, valoreReale, indice_parent, 2)

                Next

            Next


            AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

            ' The corner cell names both axes from the parent rows: riga(4) \ riga(3) normally,
            ' swapped to riga(3) \ riga(4) when reversal is on.
            If AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.ProtonicReversal Then
                s = " " & Trim(.riga(3).VarName) & " \ " & Trim(.riga(4).VarName) & " "
            Else
                s = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
            End If

            AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetCelltext(0, 0, s, "")


            For i As Integer = 1 To .Bp1Count
                AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
            Next

            For k As Integer = 1 To .Bp2Count
                AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(k, 0, ECTConst.COLORE_INTESTAZIONI)
            Next

            For x As Integer = 1 To .Bp2Count
                For y As Integer = 1 To .Bp1Count
                    AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(x, y, ECTConst.COLORE_VALORI)
                Next
            Next


            ' The parent is flagged as read only after all header and body cells have been written
            ' and coloured.
            .GiaLetto = True


        End With


        SetBpEditPhase(EcuIndex, False)


        If Not (IsVectorFlagSet(EcuIndex)) Then Call SetArrayCalibrationView(EcuIndex, True)

        SetGroupBoxText(EcuIndex, indice_parent)

        Dim scritto As Boolean
        ' SCRIVE LA STRINGA NEL LABEL INFOASSISCONDIVISI
        AppContext.AppState.CalibEditors(EcuIndex).InfoAssiCondivisi.Text = Trim(AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).riga(3).VarName) & "=" & riga1.DisplayIdentifierOggetto(AppContext.AppState.DisplayIdentifierIndex + 1) & " ; " & Trim(AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).riga(4).VarName) & "=" & riga2.DisplayIdentifierOggetto(AppContext.AppState.DisplayIdentifierIndex + 1)

        Call AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFirstDisplayedBp2(1)
        Call CalibrationViewService.CalibrationTreeBuilder.BPmultipla_ActivateOnePageVS(EcuIndex, indice_parent, True, False)

        ' The memo of the last modified object is reset, since a freshly loaded table has no
        ' pending edit.
        AppContext.AppState.GridStates(EcuIndex).MEMO_indice_oggetto_modificato = 0

        Call UpdateToolbarVisibility(EcuIndex, indice_parent)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON11"), False)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON12"), True)
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON13"), True)
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON14"), True)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is shown only for tables that are not read-only, but it starts disabled in
        ' either case.
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON03"), Not (AppContext.AppState.GridStates(EcuIndex).Base.ReadOnlyFlag))
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemEnable(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON03"), False)


        ' The first row and first column of Grid_layout are collapsed by giving them zero size.
        AppContext.AppState.CalibEditors(EcuIndex).Grid_layout.RowStyles.Item(0).Height = 0
        AppContext.AppState.CalibEditors(EcuIndex).Grid_layout.ColumnStyles.Item(0).Width = 0

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON26"), False)


        ' Both names come from each shared object's riga(3) and feed the mode check below.
        st1 = riga1.riga(3).StatTabOFactoryName
        st2 = riga2.riga(3).StatTabOFactoryName

        ' Single mode is chosen when TabelType is 0, or when it is 1 and StoElfNameValidoRigido
        ' accepts both axis objects' names against animation channel 1's base. Any other TabelType
        ' falls to standard mode. Or and And do not short-circuit, so both name checks run even
        ' when TabelType is 0.
        If ((AppContext.AppState.GridStates(EcuIndex).Base.TabelType = 0) Or ((AppContext.AppState.GridStates(EcuIndex).Base.TabelType = 1) And _
                                                                          (AppContext.AppState.CalibEditors(EcuIndex).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(AppContext.AppState.GridStates(EcuIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), st1) And _
                                                                           AppContext.AppState.CalibEditors(EcuIndex).servernodeslist(0).ECTCommObj.StoElfNameValidoRigido(AppContext.AppState.GridStates(EcuIndex).CanaliAnimazioni(1).DbMisBasePuro_get(), st2)))) Then

            ' MODO SINGOLO
            AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).riga(3) = riga1.riga(3)
            ' Single mode replaces the parent's axis rows with the shared objects' riga(3) rows.
            ' The corner-cell and InfoAssiCondivisi texts above were already built from the
            ' parent's previous rows.
            AppContext.AppState.CalibrationParams(EcuIndex, indice_parent).riga(4) = riga2.riga(3)

            AnimationEnabled(EcuIndex) = True
            SetButton20Visibility(EcuIndex, True)
            ApplyButton20State(EcuIndex, True)
            CalibrationGrid.CalibrationGridCommands.gestione_visibilita_menu(EcuIndex)
        Else
            ' MODO STANDARD
            AnimationEnabled(EcuIndex) = False
            SetButton20Visibility(EcuIndex, False)
            ApplyButton20State(EcuIndex, False)
            CalibrationGrid.CalibrationGridCommands.gestione_visibilita_menu(EcuIndex)
        End If

        Call ApplyViewVisibility(EcuIndex, indice_parent)

        ' The last-found breakpoint positions and both animation channel sources are reset between
        ' the two ApplyViewVisibility calls, so the second call runs on the cleared state.
        AppContext.AppState.GridStates(EcuIndex).LastBp2_trovato = 0
        AppContext.AppState.GridStates(EcuIndex).LastBp1_trovato = 0

        AppContext.AppState.GridStates(EcuIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        AppContext.AppState.GridStates(EcuIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()

        ApplyViewVisibility(EcuIndex, indice_parent)

        Call ApplyComparisonColors(EcuIndex, True, scritto, False)

        ' Cached X values of both grid channels are emptied so that no value from the previous
        ' table remains.
        AppContext.AppState.GridStates(EcuIndex).LastDatoX_Grid(1) = ""
        AppContext.AppState.GridStates(EcuIndex).LastDatoX_Grid(2) = ""


        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(EcuIndex, 0, 0, ECTConst.COLORE_VALORI)

        ' With withsendparam True, memo data and toolbar buttons are left as the caller set them.
        If Not (withsendparam) Then
            Call ClearMemoData(EcuIndex)
            Call UpdateToolbarButtons(EcuIndex, indice_parent)
        End If

    End Sub

    ' Carica una tabella i cui assi sono gli indici progressivi dei punti di rottura.
    Public Sub BuildSingleAxisTable(ByVal EcuIndex As Integer, ByVal indice_parent As Integer, Optional ByVal withsendparam As Boolean = False)

        ' Loads the table at indice_parent with no axis descriptors: both axes are numbered 1..n,
        ' so no breakpoint memory is read and only the body comes from the cached ECU values. Body
        ' indexing, colouring and toolbar handling match BuildTwoAxisTable, but animation is
        ' always disabled and InfoAssiCondivisi is not touched.
        Dim s As String = ""
        Dim Value As UInt64
        Dim valoreReale As Double
        Dim indice_List As Integer
        Dim indice_Elemento As Integer


        AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.ProtonicReversal = (AppContext.AppState.VettoreRotate = 1)

        HideDataViews(EcuIndex)

        SetBp3dLabelAndText(EcuIndex, False, "", "")

        AppContext.AppState.CalibEditors(EcuIndex).LayOutVettore.RowStyles.Item(0).Height = 25
        AppContext.AppState.CalibEditors(EcuIndex).LayOutVettore.Refresh()

        ' The load result is ignored, and the grid is built from the parent descriptor either way.
        If (VerificaLoadOggettoDaBp(EcuIndex, indice_parent)) Then
        End If


        With AppContext.AppState.CalibrationParams(EcuIndex, indice_parent)

            Call UpdateBpCountWithoutEvents(EcuIndex, .Bp2Count, .Bp1Count, .riga(2).Format)
            ReservedFlagHandlerTwo(EcuIndex, True)

            Call ResetGridHeaderHeight(EcuIndex)
            Call AppConstants.VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(EcuIndex, .Bp2Count, .Bp1Count, AppContext.AppState.GridStates(EcuIndex).GridTotRows, AppContext.AppState.GridStates(EcuIndex).GridTotCols)

            Call ResetCellValues(EcuIndex)

            Call ApplyHeaderColors(EcuIndex, indice_parent)

            Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON04"), False)
            Call ToolStripHelper.ToolbarItemHelper.RefreshToolbarItem(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON04"))

            AppContext.AppState.GridStates(EcuIndex).BPModificabileNelVettoreCorrente = False


            indice_List = 0
            ' Header values are the point numbers themselves, stored without conversion. With
            ' Bp1Count 4, row 0 holds 1, 2, 3, 4 in columns 1 to 4, and the next loop does the
            ' same for Bp2Count down column 0.
            For i As Integer = 0 To .Bp1Count - 1

                ' il valore dell'asse e' l'indice progressivo del punto
                Dim valBp1 As UInt64 = CULng(i + 1)
                valoreReale = valBp1

                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, 0, i + 1, CInt(valBp1))
                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, 0, i + 1, CInt(valBp1))
                Call WriteRangeCell(EcuIndex, 0, i + 1, valoreReale, indice_parent, 3)

            Next

            indice_List = 0
            For i As Integer = 0 To .Bp2Count - 1

                ' il valore dell'asse e' l'indice progressivo del punto
                Dim valBp2 As UInt64 = CULng(i + 1)
                valoreReale = valBp2

                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, i + 1, 0, CInt(valBp2))
                Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, i + 1, 0, CInt(valBp2))
                Call WriteRangeCell(EcuIndex, i + 1, 0, valoreReale, indice_parent, 4)

            Next


            ' Same row-major offset as the two-axis table, QByte + (x - 1) * Bp1Count + (y - 1),
            ' and a failed lookup again shows 0.
            indice_List = 0
            For x As Integer = 1 To .Bp2Count
                For y As Integer = 1 To .Bp1Count

                    indice_Elemento = .byte_inizio.QByte + indice_List
                    indice_Elemento = indice_Elemento + ((x - 1) * .Bp1Count)
                    indice_Elemento = indice_Elemento + (y - 1)

                    'prende il valore dalla lista prestabilita in tabella
                    Try
                        Value = AppContext.AppState.ValoriTabEcu(EcuIndex, indice_Elemento)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        Value = 0
                    End Try

                    valoreReale = ConvertRawToValue(Value, .riga(2), .BytesSingolaVar, .Signed)
                    ' Raw values are passed to the display as their low 32 bits.
                    Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(EcuIndex, x, y, RawToInt32(Value))
                    Call AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(EcuIndex, x, y, RawToInt32(Value))
                    Call WriteRangeCell(EcuIndex, x, y, valoreReale, indice_parent, 2)

                Next

            Next


            AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
            ' The corner cell gets a fixed label because this table has no axis variable names to
            ' show.
            s = " #\# "
            AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetCelltext(0, 0, s, "")

            For i As Integer = 1 To .Bp1Count
                AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
            Next

            For i As Integer = 1 To .Bp2Count
                AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(i, 0, ECTConst.COLORE_INTESTAZIONI)
            Next

            For x As Integer = 1 To .Bp2Count
                For y As Integer = 1 To .Bp1Count
                    AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFilteredCellBackColor(x, y, ECTConst.COLORE_VALORI)
                Next
            Next


            .GiaLetto = True


        End With


        SetBpEditPhase(EcuIndex, False)


        If Not (IsVectorFlagSet(EcuIndex)) Then Call SetArrayCalibrationView(EcuIndex, True)

        SetGroupBoxText(EcuIndex, indice_parent)

        Dim scritto As Boolean

        Call AppContext.AppState.CalibEditors(EcuIndex).Grid_Filter.SetFirstDisplayedBp2(1)
        Call CalibrationViewService.CalibrationTreeBuilder.BPmultipla_ActivateOnePageVS(EcuIndex, indice_parent, True, False)

        AppContext.AppState.GridStates(EcuIndex).MEMO_indice_oggetto_modificato = 0

        Call UpdateToolbarVisibility(EcuIndex, indice_parent)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON11"), False)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON12"), True)
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON13"), True)
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON14"), True)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON21"), False)

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON03"), Not (AppContext.AppState.GridStates(EcuIndex).Base.ReadOnlyFlag))
        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemEnable(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON03"), False)

        AppContext.AppState.CalibEditors(EcuIndex).Grid_layout.RowStyles.Item(0).Height = 0
        AppContext.AppState.CalibEditors(EcuIndex).Grid_layout.ColumnStyles.Item(0).Width = 0

        Call AppContext.AppState.CalibEditors(EcuIndex).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(EcuIndex).ToolStripVettore.Items("BUTTON26"), False)

        ' With no shared axes to check, this path always takes standard mode, with animation and
        ' BUTTON20 switched off.
        AnimationEnabled(EcuIndex) = False
        SetButton20Visibility(EcuIndex, False)
        ApplyButton20State(EcuIndex, False)
        CalibrationGrid.CalibrationGridCommands.gestione_visibilita_menu(EcuIndex)

        ApplyViewVisibility(EcuIndex, indice_parent)

        ' Last-found breakpoint positions are cleared before the second visibility pass. Unlike
        ' the two-axis loader, the animation channel sources are not reinitialised here.
        AppContext.AppState.GridStates(EcuIndex).LastBp2_trovato = 0
        AppContext.AppState.GridStates(EcuIndex).LastBp1_trovato = 0

        ApplyViewVisibility(EcuIndex, indice_parent)

        Call ApplyComparisonColors(EcuIndex, True, scritto, False)

        AppContext.AppState.GridStates(EcuIndex).LastDatoX_Grid(1) = ""
        AppContext.AppState.GridStates(EcuIndex).LastDatoX_Grid(2) = ""

        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(EcuIndex, 0, 0, ECTConst.COLORE_VALORI)

        If Not (withsendparam) Then
            Call ClearMemoData(EcuIndex)
            Call UpdateToolbarButtons(EcuIndex, indice_parent)
        End If

    End Sub

    ' Reinterpreta i 32 bit bassi del valore grezzo come Integer.
    Private Function RawToInt32(ByVal v As UInt64) As Integer
        ' Masks the value to its low 32 bits and reinterprets them as a signed Integer through a
        ' byte round-trip, so the conversion never overflows. For example, &HFFFFFFFF gives -1,
        ' and &H100000005 drops the high part and gives 5.
        Return BitConverter.ToInt32(BitConverter.GetBytes(CUInt(v And &HFFFFFFFFUL)), 0)
    End Function

#End Region

End Module
End Namespace
