' Loads calibration object m into the filter grid of menu e as a one-breakpoint vector with two
' rows: row 0 holds the breakpoints and row 1 holds the data values. Both rows are read byte by
' byte from the calibration's 0-based byte table, starting at the object's start byte. Each byte
' is converted for display by ConvertRawValue and also stored raw in the VectorView displayed and
' default arrays. After the grid is filled, the method sets layout panels, toolbar buttons and the
' animation source state. The optional flag o lets a caller skip the final pre-confirm reset and
' toolbar-state update.
Imports AppState
Imports CalneZa

Namespace App.Calibration
  Partial Module CalibrationGridHelper

    ''' <summary>
    ''' e indexes both CalibrationMenus and Calibrations, m indexes that calibration's
    ''' OGGETTI_ARRAY, and o = True skips the last two calls.
    ''' </summary>
    Public Sub LoadObjectGrid(ByVal e As Integer, ByVal m As Integer, Optional ByVal o As Boolean = False)


      Dim cellValue As String

      Dim n As Integer
      Dim x As Integer

      Dim value As Double

      Dim Tipo_vet As Byte

      Dim risultato As Boolean

      Dim myOggetto As OggettoDescrittoreClass
      Dim toolbarItem As ToolStripItem


      ' The flag is True exactly when RowCount is 1, otherwise False.
      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.ProtonicReversal = IIf(CalibrationGlobals.RowCount = 1, True, False)
      HideFilterGrid(e)
      SetBp3dPanel(e, False, "", "")
      CalibrationGlobals.CalibrationMenus(e).LayOutVettore.RowStyles(0).Height = 0
      CalibrationGlobals.CalibrationMenus(e).LayOutVettore.Refresh()

      LoadObjectDescriptor(e, m)
      ClearAnimationChannelTitles(e)


      myOggetto = CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m)

      'rispetto a metodo standard, da inserire questo comando
      SetBreakpointCount(e, 1, myOggetto.Bp1Count, myOggetto.riga(2).Format)


      PlaceholderHookA(e, True)
      PlaceholderHookB(e, True)
      ResetFilterHeaderHeight(e)

      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

      ' Column 0 of each row is a label, not data, so the value loops below write from column 1.
      cellValue = " " & Trim(myOggetto.riga(3).VarName) & " "
      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetCelltext(0, 0, cellValue, "")

      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

      cellValue = " " & Trim(myOggetto.riga(2).VarName) & " "
      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetCelltext(1, 0, cellValue, "")

      'definisce visibilita colonne
      CalibrationEditor.ApplicationModule.VectorView.Dimensioni_vettore_visualizzato(1, myOggetto.Bp1Count, CalibrationGlobals.Calibrations(e).GridTotRows, CalibrationGlobals.Calibrations(e).GridTotCols)


      ' The vectors are reset before the loops refill columns 1 to Bp1Count of rows 0 and 1.
      ResetVectors(e)

      ColorTableHeaders(e, m)

      ' BUTTON04 is shown only when the calibration is not read-only, then refreshed so the change
      ' appears.
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON04"), Not CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
      toolbarItem = CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON04")
      ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolbarItem)


      CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente = True

      SetBp3dPanel(e, False, "", "")


      CalibrationGlobals.CalibrationMenus(e).LayOutVettore.RowStyles(0).Height = 0
      CalibrationGlobals.CalibrationMenus(e).LayOutVettore.Refresh()

      'evitare che si muova......
      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.Top = TwipsToPixelsY(CalibrationGlobals.CalibrationMenus(e), CalibrationGlobals.Calibrations(e).GPaneltop)

      '0based
      For n = 0 To myOggetto.Bp1Count - 1
        Try
          ' The byte index advances by one per element. For example, with QByte = 100 and Bp1Count
          ' = 4, row 0 reads bytes 100 to 103. Any failure, such as an index outside the table, is
          ' logged and the element becomes 0, so the loop never stops early.
          Tipo_vet = CalibrationGlobals.Calibrations(e).Tabella_array_0based(CType(myOggetto.byte_inizio.QByte + n, Integer))
        Catch ex As Exception
          SuperDebugPrint(ex.Message)
          Tipo_vet = 0
        End Try

        value = ConvertRawValue(Tipo_vet, myOggetto.riga(3), myOggetto.BytesSingolaVar, myOggetto.Signed)

        ' Displayed and default arrays get the same raw byte, so right after loading they match
        ' for every element.
        CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(e, 0, n + 1) = Tipo_vet
        CalibrationEditor.ApplicationModule.VectorView.Vettore_default(e, 0, n + 1) = Tipo_vet

        SetCellDisplayValue(e, 0, n + 1, value, m, 3)
      Next

      ' Row 1 starts right after row 0's bytes; with the example above it reads bytes 104 to 107.
      x = myOggetto.Bp1Count

      For n = 0 To myOggetto.Bp1Count - 1

        Try
          ' The same failure rule as row 0 applies: log the error and use 0.
          Tipo_vet = CalibrationGlobals.Calibrations(e).Tabella_array_0based(CType(myOggetto.byte_inizio.QByte + n + x, Integer))
        Catch ex As Exception
          SuperDebugPrint(ex.Message)
          Tipo_vet = 0
        End Try

        value = ConvertRawValue(Tipo_vet, myOggetto.riga(2), myOggetto.BytesSingolaVar, myOggetto.Signed)

        CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(e, 1, n + 1) = Tipo_vet
        CalibrationEditor.ApplicationModule.VectorView.Vettore_default(e, 1, n + 1) = Tipo_vet

        SetCellDisplayValue(e, 1, n + 1, value, m, 2)

      Next n

      ' These loops start at 1 so the label cells in column 0, coloured earlier, keep their
      ' colour. Row 0 gets the header colour and row 1 the values colour.
      For n = 1 To myOggetto.Bp1Count
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(0, n, ECTConst.COLORE_INTESTAZIONI)
      Next

      For n = 1 To myOggetto.Bp1Count
        CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFilteredCellBackColor(1, n, ECTConst.COLORE_VALORI)
      Next

      'evita altra lettura dello stesso vettore in caso di rinfresco pagina
      myOggetto.GiaLetto = True

      'evita errori
      myOggetto = Nothing

      ' This closes the PlaceholderHookB(e, True) call made before the cells were filled.
      PlaceholderHookB(e, False)


      ' The layout mode is switched only when the vector flag is not already set.
      If IsVectorFlagSet(e) = False Then SetLayoutMode(e, True)

      UpdateChartVisibility(e, m)

      ' Panel 1 (the grid) of both splitters is shown and panel 2 is collapsed.
      CalibrationGlobals.CalibrationMenus(e).SplitGridE3d.Panel1Collapsed = False
      CalibrationGlobals.CalibrationMenus(e).SplitGridE3d.Panel2Collapsed = True
      CalibrationGlobals.CalibrationMenus(e).SplitGridE2D.Panel1Collapsed = False
      CalibrationGlobals.CalibrationMenus(e).SplitGridE2D.Panel2Collapsed = True
      UpdateGroupBoxText(e, m)

      CalibrationGlobals.CalibrationMenus(e).InfoAssiCondivisi.Text = "" 'pulisci string

      CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp1(1)


      CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(e, m, True, False)

      ' Resetting the index to 0 ensures this freshly loaded vector starts with no remembered
      ' modified object.
      CalibrationGlobals.Calibrations(e).MEMO_indice_oggetto_modificato = 0
      UpdateToolbarAvailability(e, m)

      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON11"), False)
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON12"), False)
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON13"), False)
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON14"), False)
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON21"), False)
      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON03"), Not CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)

      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON03"), False) 'devo prima aprire all'edit


      'force this invisible if user enters form in this index
      CalibrationGlobals.CalibrationMenus(e).Grid_layout.RowStyles(0).Height = 0
      ' Both the first row height and the first column width are zeroed, so that row and column
      ' take no space.
      CalibrationGlobals.CalibrationMenus(e).Grid_layout.ColumnStyles(0).Width = 0

      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON26"), False)

      CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON40"), False)


      'sorgenti animazione
      cellValue = CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(3).StatTabOFactoryName
      ' TabelType 0 always enables animation. TabelType 1 enables it only if channel 1's base name
      ' and the object's row-3 name pass StoElfNameValidoRigido. Any other TabelType disables it.
      ' VB's Or/And do not short-circuit, so the name check runs even when TabelType is 0.
      If CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or (CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.TabelType = 1 And CalibrationGlobals.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), cellValue)) Then

        CalibrationGlobals.Calibrations(e).extern_animation_referenceOK = True
        SetAnimationActive(e, True)
        SetAnimationRequested(e, True)
        CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(e)
      Else

        CalibrationGlobals.Calibrations(e).extern_animation_referenceOK = False
        SetAnimationActive(e, False)
        SetAnimationRequested(e, False)
        CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(e)

      End If

      ' The last found breakpoint indexes and both animation channels' variable sources are
      ' cleared, so nothing found for a previous object carries over.
      CalibrationGlobals.Calibrations(e).LastBp2_trovato = 0
      CalibrationGlobals.Calibrations(e).LastBp1_trovato = 0
      CalibrationGlobals.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
      CalibrationGlobals.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

      'grafico in utilizzo
      UpdateChartVisibility(e, m)

      ' risultato is still False here, its default, because nothing above assigns it.
      ApplyComparisonHighlight(e, True, risultato, False)

      ' The last X data of both grid channels is blanked, the same way the found-breakpoint
      ' indexes were reset above.
      CalibrationGlobals.Calibrations(e).LastDatoX_Grid(1) = ""
      CalibrationGlobals.Calibrations(e).LastDatoX_Grid(2) = ""


      ' Only entry (0, 0) of the colour array is set here; the per-cell grid colours were applied
      ' in the loops above.
      CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(e, 0, 0) = ECTConst.COLORE_VALORI

      ' When o is True, the pre-confirm memo and toolbar state are left as they were.
      If Not o Then
        ResetPreConfirmMemo(e)
        UpdateToolbarState(e, m)
      End If

    End Sub

  End Module
End Namespace
