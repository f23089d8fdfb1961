' Handles grid editing for a loaded calibration table. An Enter key on the grid first moves the
' current cell into the visible breakpoint area. PrepareCellEdit then gathers the selected cells'
' scaling, limits and axis values, and the calibration editor receives them, writing results back
' only when it reports a change. The selchange_proibito flag stays raised while that editor is
' open, and RefreshToolbarState returns early while it is set. RiordinaSelezione decides both
' whether PrepareCellEdit builds multi-cell axis arrays and whether BUTTON03 is enabled. The
' remaining routines read the device of the tree's selected node and pass calibration notes
' through an external RTF editor.
Imports CalneZa

Namespace CalibrationEditor2
  Partial Module CalibrationFormHelper

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'gestione grid
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'GESTIONE DELL'EVENTO SELEZIONE VARIABILI DA MODIFICARE DALLA GRIGLIA TRAMITE ENTER
    Public Sub HandleGridKeyDown(ByVal e As System.Windows.Forms.Keys, ByVal m As Integer)

      Dim o As Integer

      ' The calibration's current table index; 0 means no table is selected, so there is nothing
      ' to edit.
      o = AppState.CalibrationGlobals.Calibrations(m).indice_oggetto
      If o = 0 Then Exit Sub

      Dim BpDiCurr_row_index As Integer
      Dim BpDiCurr_col_index As Integer
      ' Row is the Bp2 index and column the Bp1 index, both 1-based; both being 0 means there is
      ' no usable current cell.
      AppState.CalibrationGlobals.CalibrationMenus(m).Grid_Filter.GetCurrentCellBPsIndexes(BpDiCurr_row_index, BpDiCurr_col_index)
      If BpDiCurr_row_index = 0 And BpDiCurr_col_index = 0 Then
        Exit Sub
      End If

      ' Outside breakpoint editing the cursor must not rest before the first visible breakpoint.
      ' For example, with first visible Bp2 = 2 and current row 1, the cell moves to row 2, and
      ' the local row is updated so the column clamp below uses the new row.
      If App.Calibration.CalibrationGridHelper.IsEditingBPs(m) = False Then
        If BpDiCurr_row_index < App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(m, o) Then
          AppState.CalibrationGlobals.CalibrationMenus(m).Grid_Filter.SetCurrentCellCoordinates(o, App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(m, o), BpDiCurr_col_index)
          BpDiCurr_row_index = App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(m, o)
        End If
        If BpDiCurr_col_index < App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(m, o) Then
          AppState.CalibrationGlobals.CalibrationMenus(m).Grid_Filter.SetCurrentCellCoordinates(o, BpDiCurr_row_index, App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(m, o))
        End If
      End If

      'viene aperta la finestra di gestione dell'editor (SICUREZZA IMMAGINE VARIABILI) SOLO SE SI
      ' é SELEZIONATO UN OGGETTO VALIDO

      If AppState.CalibrationGlobals.CalibrationMenus(m).Valore_input_diretto.Focused Or AppState.CalibrationGlobals.CalibrationMenus(m).correzione_assoluta_valore.Focused Or AppState.CalibrationGlobals.CalibrationMenus(m).correzione_percentuale_valore.Focused Then
        ' Enter pressed while one of the three value boxes has focus belongs to that box, so the
        ' grid handler does nothing and leaves focus where it is.
        Exit Sub
      End If

      ' Only Enter opens the editor; any other key that gets this far falls through to the focus
      ' reset at the end.
      Select Case e
        Case Keys.Enter
          Dim pOggetto As OggettoDescrittoreClass = Nothing 'Selected BP for editing the value without DB
          Dim pxindex As Integer
          Dim pyIndex As Integer
          Dim pScalingConverter As New GallaNor.ScaleConverter
          Dim pMin As Double
          Dim pMax As Double
          Dim pName As String = ""
          Dim pFormat As String = ""
          Dim pUnita As String = ""
          ' These locals are filled by PrepareCellEdit through ByRef and then handed on to
          ' Grid_key_filter.
          Dim pListofSelectedBps As New List(Of CalneZa.EvneZa.GridBPsIndexes)

          Dim Xmin As Double
          Dim Xmax As Double
          Dim XStrFormat As String = ""
          Dim XstrUnit As String = ""
          Dim XvarName As String = ""
          Dim ArrrayValueX() As Double = {}
          Dim YStrFormat As String = ""
          Dim ystrUnit As String = ""
          Dim YvarName As String = ""
          Dim ArrrayValueY() As Double = {}

          ' The grid selection is saved before PrepareCellEdit reads the selected cells; passing
          ' -1 for row and column makes PrepareCellEdit take the grid's current cell.
          Call SaveGridSelection(m)
          If Not PrepareCellEdit(m, o, pOggetto, -1, -1, pxindex, pyIndex, pScalingConverter, pMin, pMax, pName, pFormat, pUnita, pListofSelectedBps, Xmin, Xmax, XStrFormat, XstrUnit, XvarName, ArrrayValueX, YStrFormat, ystrUnit, YvarName, ArrrayValueY) Then
            Exit Sub
          End If

          ' Raised while the editor is open so that RefreshToolbarState returns at once on
          ' selection changes caused by the edit; it is lowered afterwards whether or not a change
          ' was accepted.
          AppState.CalibrationGlobals.Calibrations(m).selchange_proibito = True

          ' Snapshot of the table's modified state, passed to both the editor initialisation and
          ' RecuperaDatiModificati.
          Dim TableModified As Boolean = AppState.CalibrationGlobals.IsTableModified(m)

          ' Loads the editor with this calibration's buffers, communication objects, menu, data
          ' sets, selected table and first visible breakpoints; pOggetto was assigned by
          ' PrepareCellEdit, which returned True.
          CalibrationEditor.ApplicationModule.CalibrationEditor.InizializzaDati(m, AppState.CalibrationGlobals.Calibrations(m).BasicCalibrationInfo, AppState.CalibrationGlobals.Calibrations(m).StepChangedBufferInfo,
                                    AppState.CalibrationGlobals.Calibrations(m).ECTCommObj, AppState.CalibrationGlobals.Calibrations(m).CalibECTDevicesXMLClassObj,
                                    AppState.CalibrationGlobals.CalibrationMenus(m), pOggetto, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet,
                                    AppState.CalibrationGlobals.LanguageCode, AppState.CalibrationGlobals.LanguageId, CalibrationEditor.ApplicationModule.ContentArray,
                                    AppState.CalibrationGlobals.Calibrations(m).Tabella_array_0based, TableModified,
                                    AppState.CalibrationGlobals.Calibrations(m).ECTCommObj.DevIDVAR(AppState.CalibrationGlobals.Calibrations(m).BasicCalibrationInfo.Devicename).LSBMSB,
                                    App.Calibration.CalibrationGridHelper.DisplayMode, App.Calibration.CalibrationGridHelper.DefaultMode,
                                    App.Calibration.CalibrationGridHelper.GetFirstBp2Visible(m, o), App.Calibration.CalibrationGridHelper.GetFirstBp1Visible(m, o),
                                    pOggetto.Bp2Count, pOggetto.Bp1Count, AppState.CalibrationGlobals.Calibrations(m).BPModificabileNelVettoreCorrente,
                                    App.Calibration.CalibrationGridHelper.CalibrationModeFlags, AppState.CalibrationGlobals.Calibrations(m).SessionDataLocalCopy)

          ' A True result means the user confirmed an edit: the changed content is copied back
          ' into the table array and ApplyObjectChange is applied to the table; a False result
          ' skips both.
          If CalibrationEditor.ApplicationModule.CalibrationEditor.Grid_key_filter(My.Forms.MainWindow, AppState.CalibrationGlobals.Calibrations(m).BPsInFaseEditazione, 7,
                                    pxindex, pyIndex, pScalingConverter, pMin, pMax, pName, pFormat, pUnita, pListofSelectedBps,
                                    Xmin, Xmax, XStrFormat, XstrUnit, XvarName, ArrrayValueX, YStrFormat, ystrUnit, YvarName, ArrrayValueY,
                                    AppState.CalibrationGlobals.CalibrationMenus(m).correzione_assoluta_valore, AppState.CalibrationGlobals.CalibrationMenus(m).correzione_percentuale_valore,
                                    AppState.CalibrationGlobals.CalibrationMenus(m).Valore_input_diretto) Then
            CalibrationEditor.ApplicationModule.CalibrationEditor.RecuperaDatiModificati(CalibrationEditor.ApplicationModule.ContentArray, AppState.CalibrationGlobals.Calibrations(m).Tabella_array_0based,
                                    TableModified, AppState.CalibrationGlobals.Calibrations(m).StepChangedBufferInfo)
            ApplyObjectChange(m, o, True)
          End If

          AppState.CalibrationGlobals.Calibrations(m).selchange_proibito = False
      End Select

      'evento che si attiva per la gestione della descrizione della variabile 21_01_2008
      Try
        ' Focus returns to the main grid after every key that got past the early exits; any
        ' failure doing so is ignored.
        AppState.CalibrationGlobals.CalibrationMenus(m).ActiveControl = AppState.CalibrationGlobals.CalibrationMenus(m).Grid_New

      Catch
      End Try
      'evento che si attiva per la gestione della descrizione della variabile 21_01_2008

    End Sub

    ''' <summary>
    ''' Fills the ByRef outputs describing an edit of table TableNr in calibration Index. It returns
    ''' False when the edit must not start: read-only calibration, no table, a type-2 cell while
    ''' breakpoints are edited, a table dimension other than 1 or 2, or all-zero limits.
    ''' BPsInCurrentSelection receives the Bp2 (row) index and BPsInCurrentTable the Bp1 (column)
    ''' index. Axis names and arrays are filled only when RiordinaSelezione allows it.
    ''' </summary>
    Public Function PrepareCellEdit(ByVal Index As Integer, ByVal TableNr As Integer, ByRef OBJECTNode As OggettoDescrittoreClass, ByVal pSelRow As Integer, ByVal pSelCol As Integer,
                                             ByRef BPsInCurrentSelection As Integer, ByRef BPsInCurrentTable As Integer,
                                             ByRef XScale As GallaNor.ScaleConverter, ByRef Minedit As Double, ByRef Maxedit As Double, ByRef varName As String,
                                             ByRef VarFormat As String, ByRef ImpVar As String, ByRef ListofSelectedBps As List(Of CalneZa.EvneZa.GridBPsIndexes), ByRef X_min As Double, ByRef X_max As Double,
                                             ByRef XVarName As String, ByRef XImpVar As String, ByRef XFormat As String, ByRef XvetConversionOriginal() As Double, ByRef YVarName As String,
                                             ByRef YImpVar As String, ByRef YFormat As String, ByRef YvetConversionOriginal() As Double) As Boolean

      'Minimum working check
      If AppState.CalibrationGlobals.Calibrations(Index).BasicCalibrationInfo.ReadOnlyFlag Then Return False

      If TableNr = 0 Then
        Return False
      End If

      ' Assigned before the later checks, so the caller's OBJECTNode is already set even when
      ' False is returned further on.
      OBJECTNode = AppState.CalibrationGlobals.Calibrations(Index).OGGETTI_ARRAY(TableNr)

      Dim Oggetto_tabella_array_Appoggio As OggettoDescrittoreClass = Nothing

      'Modifica cambiamento bit index
      If pSelRow > -1 Then
        BPsInCurrentSelection = pSelRow
        BPsInCurrentTable = pSelCol
      Else
        Call AppState.CalibrationGlobals.CalibrationMenus(Index).Grid_Filter.GetCurrentCellBPsIndexes(BPsInCurrentSelection, BPsInCurrentTable)
      End If

      'Here we must always keep the selection so that Grid_Filter_SelectionChanged is fired
      AppState.CalibrationGlobals.CalibrationMenus(Index).Grid_Filter.GetSelectedCells(ListofSelectedBps)
      ' If the current cell lies outside the selection, the first selected cell becomes the
      ' working cell. For example, current row 4, column 1 with the selection starting at row 2,
      ' column 3 switches to row 2, column 3.
      If ListofSelectedBps.Count > 0 Then
        Dim myGridBPsIndex As EvneZa.GridBPsIndexes
        Dim FoundCurrentFromList As Boolean
        FoundCurrentFromList = False
        For Each myGridBPsIndex In ListofSelectedBps
          If myGridBPsIndex.Bp1Index_Base1 = BPsInCurrentTable And myGridBPsIndex.Bp2Index_Base1 = BPsInCurrentSelection Then
            'Keep the current selection
            FoundCurrentFromList = True
            Exit For
          End If
        Next

        If Not FoundCurrentFromList Then
          If ListofSelectedBps.Count > 0 Then
            BPsInCurrentTable = ListofSelectedBps(0).Bp1Index_Base1
            BPsInCurrentSelection = ListofSelectedBps(0).Bp2Index_Base1
          End If
        End If

      End If

      If BPsInCurrentSelection = 0 And BPsInCurrentTable = 0 Then
      End If

      'tracciamento vettore di appartenenza delle variabili
      Dim tipo_vettore_row As Integer

      'recupero valore riga
      tipo_vettore_row = App.Calibration.CalibrationGridHelper.GetDataTypeCode(Index, TableNr, BPsInCurrentSelection, BPsInCurrentTable)

      ' While breakpoints are being edited, a cell whose data type code is 2 cannot be opened for
      ' editing.
      If App.Calibration.CalibrationGridHelper.IsEditingBPs(Index) Then
        If tipo_vettore_row = 2 Then
          Return False
        End If
      End If

      'ELEMENTO DEL DATABASE

      'recuperare nome dimensione
      Select Case OBJECTNode.tipondim
        ' Only one- and two-dimensional tables proceed; any other dimension code ends the edit
        ' with False.
        Case 1, 2
        Case Else 'GESTIONE DELL'ERRORE QUA----------------------------------------------------------------------
          Return False
      End Select

      ' Scaling, edit limits, name, format and unit of the edited value all come from the
      ' descriptor row chosen by the cell's data type code; the scaling is taken as a clone.
      XScale = CType(OBJECTNode.riga(tipo_vettore_row).Scaling.Clone, GallaNor.ScaleConverter)
      Minedit = OBJECTNode.riga(tipo_vettore_row).MinEdit
      Maxedit = OBJECTNode.riga(tipo_vettore_row).MaxEdit
      varName = OBJECTNode.riga(tipo_vettore_row).VarName
      VarFormat = OBJECTNode.riga(tipo_vettore_row).Format
      ImpVar = OBJECTNode.riga(tipo_vettore_row).Unita

      Dim bValoremax As ULong
      Dim bValoremin As ULong
      Dim LimiteInferiore_var As Double
      Dim LimiteSuperiore_var As Double

      ' Derives the engineering-value limits and the raw limits from the scaling, bytes per value,
      ' bit width, sign and float flags.
      MinMaxIngCalcolato(XScale, OBJECTNode.BytesSingolaVar, OBJECTNode.lunghezza_in_bytes.QBit, OBJECTNode.Signed, OBJECTNode.FloatValue,
                          LimiteInferiore_var, LimiteSuperiore_var, bValoremin, bValoremax)

      ' All four limits being zero is treated as an unusable variable and stops the edit.
      If LimiteInferiore_var = 0.0# And LimiteSuperiore_var = 0.0# And bValoremin = 0 And bValoremax = 0 Then
        Return False
      End If

      'modifica R923
      Dim AllowThreadRegistration As Boolean = False

      ' After RiordinaSelezione, item 0 and the last item of the list are used as the selection's
      ' start and end corners; it also sets AllowThreadRegistration, which gates the axis arrays
      ' below.
      CalibrationEditor.ApplicationModule.CalibrationEditor.RiordinaSelezione(ListofSelectedBps, AllowThreadRegistration)

      If ListofSelectedBps.Count > 0 Then
        Oggetto_tabella_array_Appoggio = OBJECTNode

        Dim aByteData As Byte
        Dim aWordData As ULong

        'recupera dato iniziale della tabella
        Dim Bp2iniziale As Integer = ListofSelectedBps(0).Bp2Index_Base1
        Dim Bp1iniziale As Integer = ListofSelectedBps(0).Bp1Index_Base1

        'recupera dato finale della tabella
        Dim Bp2finale As Integer = ListofSelectedBps(ListofSelectedBps.Count - 1).Bp2Index_Base1
        Dim Bp1finale As Integer = ListofSelectedBps(ListofSelectedBps.Count - 1).Bp1Index_Base1

        Dim nbyte As Integer = 2

        ' The scaling for X_min and X_max is taken from descriptor row 3 for tables with a shared
        ' axis, otherwise from row 2.
        If OBJECTNode.AsseCondiviso Then
          nbyte = 3
        Else
          nbyte = 2
        End If

        Dim myconv_temp As New GallaNor.ScaleConverter

        'modifica R929
        myconv_temp = CType(Oggetto_tabella_array_Appoggio.riga(nbyte).Scaling.Clone, GallaNor.ScaleConverter)

        'inserito il fattore di conversione byte/float
        If Oggetto_tabella_array_Appoggio.BytesSingolaVar = 1 Then
          ' One-byte values are converted from a byte; wider values keep only the low 32 bits of
          ' the displayed cell before conversion.
          aByteData = CByte(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, Bp2iniziale, Bp1iniziale))

          X_min = myconv_temp.Bintoing_X(aByteData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
        Else
          aWordData = CULng(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, Bp2iniziale, Bp1iniziale) And &HFFFFFFFFL)

          X_min = myconv_temp.Bintoing_X(aWordData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
        End If

        'inserito il fattore di conversione byte/float
        If Oggetto_tabella_array_Appoggio.BytesSingolaVar = 1 Then
          ' The same conversion is applied to the last selected cell, so X_min and X_max are the
          ' engineering values at the two corners of the selection.
          aByteData = CByte(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, Bp2finale, Bp1finale))

          X_max = myconv_temp.Bintoing_X(aByteData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
        Else
          aWordData = CULng(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, Bp2finale, Bp1finale) And &HFFFFFFFFL)

          X_max = myconv_temp.Bintoing_X(aWordData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
        End If

        'modifica R923
        'calcolo dei valori soprattutto per la gestione degli edit box multipli
        'dà la possibilità di editare le tabelle che non hanno variabili sugli assi
        If AllowThreadRegistration Then

          ' Tables with a shared axis or virtual breakpoints get placeholder names and the "#0"
          ' format, and their axis arrays hold positions 1..n. For example, Bp1 from 3 to 5 gives
          ' an array of 3 elements holding 1, 2, 3.
          If OBJECTNode.AsseCondiviso Or OBJECTNode.BpVirtuali Then

            XFormat = "#0"
            XVarName = "#"
            XImpVar = "#"
            ReDim XvetConversionOriginal(Math.Abs(Bp1finale - Bp1iniziale))

            For BpIndex As Integer = Bp1iniziale To Bp1finale
              XvetConversionOriginal(BpIndex - Bp1iniziale) = BpIndex - Bp1iniziale + 1
            Next

            ' The Y axis array is built only for two-dimensional tables; for one-dimensional ones
            ' the Y outputs keep whatever the caller passed.
            If OBJECTNode.tipondim = 2 Then
              YFormat = "#0"
              YVarName = "#"
              YImpVar = "#"
              ReDim YvetConversionOriginal(Math.Abs(Bp2finale - Bp2iniziale))
              For BpIndex As Integer = Bp2iniziale To Bp2finale
                YvetConversionOriginal(BpIndex - Bp2iniziale) = BpIndex - Bp2iniziale + 1
              Next
            End If

          Else
            'ricavando direttamente il formato dell'asse e le unita di misura
            Dim ParamXIndex As Integer = App.Calibration.CalibrationGridHelper.GetDataTypeCode(Index, TableNr, 0, Bp1iniziale)
            'modifica R929
            Dim myconv_temp_XVar As New GallaNor.ScaleConverter
            ' Row 0 of the content array holds the Bp1 axis values, and the data type code of that
            ' header cell selects the axis scaling, format, name and unit.
            myconv_temp_XVar = CType(Oggetto_tabella_array_Appoggio.riga(ParamXIndex).Scaling.Clone, GallaNor.ScaleConverter)


            XFormat = Oggetto_tabella_array_Appoggio.riga(ParamXIndex).Format
            XVarName = OBJECTNode.riga(ParamXIndex).VarName
            XImpVar = OBJECTNode.riga(ParamXIndex).Unita

            'ROW AXES
            ReDim XvetConversionOriginal(Math.Abs(Bp1finale - Bp1iniziale))

            Dim XCount As Double

            For XIndex As Integer = Bp1iniziale To Bp1finale

              ' Equispaced or shared-axes arrays take each axis value from the grid header text
              ' via Val. If reading the header throws, XCount keeps the previous column's value,
              ' or 0 for the first.
              If Oggetto_tabella_array_Appoggio.Equispaziato Or Oggetto_tabella_array_Appoggio.ArrayConAssiCondivisi Then
                Try
                  XCount = Val(AppState.CalibrationGlobals.CalibrationMenus(Index).Grid_Filter.GetBp1HeaderText(XIndex))
                Catch ex As Exception
                  SuperDebugPrint(ex.Message)
                End Try
                'modifica R929

              Else

                ' Otherwise the breakpoint value is read from row 0 of the content array and
                ' converted the same way as the cell values.
                If Oggetto_tabella_array_Appoggio.BytesSingolaVar = 1 Then
                  aByteData = CByte(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, 0, XIndex))
                  XCount = myconv_temp_XVar.Bintoing_X(aByteData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
                Else
                  aWordData = CULng(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, 0, XIndex) And &HFFFFFFFFL)
                  XCount = myconv_temp_XVar.Bintoing_X(aWordData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
                End If
              End If

              ' Stored relative to the first selected column, so the array index starts at 0.
              XvetConversionOriginal(XIndex - Bp1iniziale) = XCount

            Next


            'ColumnAxes
            If OBJECTNode.tipondim = 2 Then

              ' Column 0 holds the Bp2 axis values; the same header-or-data choice is made for
              ' each row.
              Dim ParamYIndex As Integer = App.Calibration.CalibrationGridHelper.GetDataTypeCode(Index, TableNr, Bp2iniziale, 0)
              Dim myconv_temp_YVar As New GallaNor.ScaleConverter
              myconv_temp_YVar = CType(Oggetto_tabella_array_Appoggio.riga(ParamYIndex).Scaling.Clone, GallaNor.ScaleConverter)
              YFormat = Oggetto_tabella_array_Appoggio.riga(ParamYIndex).Format
              YVarName = OBJECTNode.riga(ParamYIndex).VarName
              YImpVar = OBJECTNode.riga(ParamYIndex).Unita

              ReDim YvetConversionOriginal(Math.Abs(Bp2finale - Bp2iniziale))

              Dim YCount As Double

              For YIndex As Integer = Bp2iniziale To Bp2finale



                If Oggetto_tabella_array_Appoggio.Equispaziato Or Oggetto_tabella_array_Appoggio.ArrayConAssiCondivisi Then
                  Try
                    YCount = Val(AppState.CalibrationGlobals.CalibrationMenus(Index).Grid_Filter.GetBp2HeaderText(YIndex))
                  Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                  End Try
                Else

                  If Oggetto_tabella_array_Appoggio.BytesSingolaVar = 1 Then
                    aByteData = CByte(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, YIndex, 0))
                    YCount = myconv_temp_YVar.Bintoing_X(aByteData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
                  Else
                    aWordData = CULng(CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(Index, YIndex, 0) And &HFFFFFFFFL)
                    YCount = myconv_temp_YVar.Bintoing_X(aWordData, Oggetto_tabella_array_Appoggio.BytesSingolaVar, Oggetto_tabella_array_Appoggio.Signed)
                  End If

                End If
                If Oggetto_tabella_array_Appoggio.AsseCondiviso Then
                  'modifica R929
                  YvetConversionOriginal(YIndex - Bp2iniziale) = Bp2iniziale
                Else
                  YvetConversionOriginal(YIndex - Bp2iniziale) = YCount
                End If
              Next
            End If
          End If

        End If
        Oggetto_tabella_array_Appoggio = Nothing
      End If

      ' True is also returned for an empty selection, in which case X_min, X_max and the axis
      ' outputs are left as the caller passed them.
      Return True 'valore di ritorno utile solo in caso di monovariabile

    End Function

    ''' <summary>
    ''' Refreshes the current cell's edit state, the BUTTON03 toolbar item and the selection and
    ''' status info after a selection change. It returns early when no table is selected, while
    ''' HandleGridKeyDown has the editor open, or when the vector flag is not set.
    ''' </summary>
    Public Sub RefreshToolbarState(ByVal IndexToRefresh As Integer, ByVal CalibC As DalmeTra.CalibC)

      Dim o As Integer

      o = AppState.CalibrationGlobals.Calibrations(IndexToRefresh).indice_oggetto
      If o = 0 Then Exit Sub

      If AppState.CalibrationGlobals.Calibrations(IndexToRefresh).selchange_proibito Then Exit Sub

      If Not App.Calibration.CalibrationGridHelper.IsVectorFlagSet(IndexToRefresh) Then Exit Sub

      If AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).Grid_Filter.IsCurrentCellInEditMode() Then
        ' Only while the current cell is in edit mode, it is set read-only and back again, which
        ' leaves it writable, and the vector toolbar is re-enabled.
        AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).Grid_Filter.CurrentCell_ReadOnly = True
        AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).Grid_Filter.CurrentCell_ReadOnly = False
        AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).ToolStripVettore.Enabled = True
      End If

      ' BUTTON03 is updated only when breakpoints are not being edited.
      If Not AppState.CalibrationGlobals.Calibrations(IndexToRefresh).BPsInFaseEditazione Then
        'Options dataorganizzation depending on type of data selected
        Dim AllowThreadRegistration As Boolean = False
        ' A single selected cell never enables BUTTON03; multi-cell selections are judged by
        ' RiordinaSelezione, the same test that lets PrepareCellEdit build axis arrays.
        If Not AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).Grid_Filter.GetOnlyOneSelected() Then
          Dim ListofSelectedBps As New List(Of CalneZa.EvneZa.GridBPsIndexes)
          AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).Grid_Filter.GetSelectedCells(ListofSelectedBps)
          CalibrationEditor.ApplicationModule.CalibrationEditor.RiordinaSelezione(ListofSelectedBps, AllowThreadRegistration)
        Else
          AllowThreadRegistration = False
        End If

        ' The button is visible unless the calibration is read-only, and enabled only when the
        ' selection passed the test above.
        AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).ToolStripVettore.Items("BUTTON03"), (Not AppState.CalibrationGlobals.Calibrations(IndexToRefresh).BasicCalibrationInfo.ReadOnlyFlag))
        AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(IndexToRefresh).ToolStripVettore.Items("BUTTON03"), AllowThreadRegistration)
      End If

      ' These refreshes run on every call that gets past the early exits, whether or not
      ' breakpoints are being edited.
      App.Calibration.CalibrationGridHelper.RefreshCurrentSelection(IndexToRefresh)
      App.Calibration.CalibrationGridHelper.RefreshStatusInfo(IndexToRefresh)

    End Sub

    ''' <summary>
    ''' Get the Selected device from the calibration Editor Tree
    ''' </summary>
    ''' <param name="CalibC"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSelectedNodeIndex(CalibC As DalmeTra.CalibC) As Integer

      ' -1 stays the result when no node is selected or the key cast throws, because the catch
      ' leaves this default in place.
      GetSelectedNodeIndex = -1

      Try
        If CalibC.ElencoGruppiEOggettiTreeDEV.SelectedNode IsNot Nothing Then
          Dim myDataKey As DescriptorReader.DescriptorLookup.GridRowKey
          myDataKey = DirectCast(CalibC.ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, DescriptorReader.DescriptorLookup.GridRowKey)
          GetSelectedNodeIndex = myDataKey.DeviceID
        End If

      Catch ex As Exception
        SuperDebugPrint(ex.Message)
      End Try

    End Function


    ''' <summary>
    ''' Lets the user edit a loaded calibration's notes in an external RTF editor and stores them
    ''' only if the text changed. It does nothing when the calibration is not loaded or the editor
    ''' executable is missing from the installation's Bin folder.
    ''' </summary>
    Public Sub EditNotesInRtfEditor(ByVal IndexFrom1 As Integer)

      If AppState.CalibrationGlobals.Calibrations(IndexFrom1).CalibrazioneCaricata = False Then
        Exit Sub
      End If

      Dim StrContent As String = AppState.CalibrationGlobals.Calibrations(IndexFrom1).Notes

      If System.IO.File.Exists(GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe") Then

        ' The main window is disabled while the external editor runs and re-enabled afterwards,
        ' including when file handling fails, since those failures are caught.
        My.Forms.MainWindow.Enabled = False
        Dim myTempFile As String = ""

        Try
          ' The new temp file is renamed to an .RTF extension. If renaming throws, myTempFile
          ' still holds the original temp name; it stays empty only when creating the file failed.
          myTempFile = System.IO.Path.GetTempFileName
          System.IO.File.Move(myTempFile, System.IO.Path.GetDirectoryName(myTempFile) & "\" & System.IO.Path.GetFileNameWithoutExtension(myTempFile) & ".RTF")
          myTempFile = System.IO.Path.GetDirectoryName(myTempFile) & "\" & System.IO.Path.GetFileNameWithoutExtension(myTempFile) & ".RTF"
        Catch ex As Exception
          SuperDebugPrint(ex.Message)
        End Try

        If myTempFile <> "" Then
          Try
            System.IO.File.WriteAllText(myTempFile, StrContent)
            ' The notes are written to the file, the editor runs on it in slave mode, and the file
            ' is then read back and deleted.
            ExecProcess(GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & myTempFile & """", True)
            Dim myNewContent As String = System.IO.File.ReadAllText(myTempFile)
            System.IO.File.Delete(myTempFile)

            ' Only an actual text change updates Notes and flags the table modified, so closing
            ' the editor without edits leaves the modified state untouched.
            If myNewContent <> StrContent Then
              AppState.CalibrationGlobals.Calibrations(IndexFrom1).Notes = myNewContent
              AppState.CalibrationGlobals.SetTableModified(IndexFrom1, True)
            End If

          Catch ex As Exception
            SuperDebugPrint(ex.Message)
          End Try
        End If

        My.Forms.MainWindow.Enabled = True

      End If

    End Sub

  End Module
End Namespace
