' Provides the grid operations of the calibration table editors. ExportSelection copies the
' selected table's axes and values either into a chosen target table or onto the clipboard as
' tab-separated text. It blocks selection changes on both tables while it runs and restores
' priority and selection afterwards. UpdateToolbarButtons and WriteRangeCell keep toolbar state,
' corner colour and cell text in line with the data. ReadObjectBytes pulls an object's raw bytes
' from the device buffer, and AreMemberValuesEqual compares two tables cell by cell. All share the
' per-table arrays GridStates, CalibrationParams, CalibEditors, vettore_colori and
' vettore_default, indexed by table handle.
Imports System.Math
Imports System.Windows.Forms
Imports CalneZa.StringModule
Imports CalneZa.MathModule
Imports CalneZa.MessaggiModule
Imports CalneZa.ECTConst
Imports CalneZa.EvneZa
Imports CalneZa.GridEDClass
Imports System.Drawing

Imports AppConstants.VectorDisplayHost.VectorDisplayService
Imports AppContext.AppState
Imports MainApp.AppShell.MainWindowHolder
Imports CalibrationCleanup2
Imports CalibrationGrid
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader
#Region "copipaste"

    ''' <summary>
    ''' Sets the module-wide copy flags from the source object and, when a target exists, from the
    ''' target too, before the export dialog is shown. ExportMode 0 copies grid cells into table
    ''' TargetForExport; any other mode builds clipboard text. With no target (TargetForExport = -1)
    ''' and mode 0, nothing is copied, but the selection is still restored.
    ''' </summary>
    Public Sub ExportSelection(ByVal Indice As Integer)

        Dim Appoggio As String
        Dim porig As OggettoDescrittoreClass
        ' Assigned only when a target exists; every later use of pdest sits behind the same j > -1
        ' test.
        Dim pdest As OggettoDescrittoreClass = Nothing ' per cancellare warning

        Dim index As Integer = Indice

        Dim j As Integer
        '-------------------------
        'dichiarazione variabili
        '-------------------------
        Dim V0X As Integer  'ultimi valori di campo vettore nella tabella selezionata
        Dim W0X As Integer
        Dim V0Y As Integer
        Dim W0Y As Integer
        Dim V1X, W1X, V1Y, W1Y As Integer
        '-------------------------
        'fine dichiarazione variabili
        '-------------------------

        Dim indice_originale, indice_destinazione As Integer

        Dim i As Integer

        ' Objects are indexed from 1 (see MarkAllObjectsRead), and the currently selected object
        ' of the source table is the one exported.
        indice_originale = GridStates(index).indice_oggetto
        porig = CalibrationParams(index, indice_originale)
        V0X = porig.Bp2Count + 1
        V0Y = porig.Bp1Count + 1
        ' Grid selection-change handling is suppressed on the source until the last line of this
        ' method clears it again.
        GridStates(index).selchange_proibito = True

        ' Row copy needs a source that is not equispaced, has no array with shared axes and no
        ' virtual breakpoints. Column copy also needs a 2D source that is not itself a shared
        ' axis.
        IsLittleEndian =
                 (Not porig.Equispaziato And Not porig.ArrayConAssiCondivisi And Not porig.BpVirtuali)

        IsExpandedView = (porig.tipondim = 2 And Not porig.Equispaziato And Not porig.ArrayConAssiCondivisi And Not porig.AsseCondiviso And Not porig.BpVirtuali)

        RowCopyAllowed = IsLittleEndian
        ColumnCopyAllowed = IsExpandedView

        ' Copying the value block is allowed unless the source is a shared axis. ReadOnlyMode is
        ' used below as that "copy values" switch.
        IsFilterActive = Not porig.AsseCondiviso
        ReadOnlyMode = IsFilterActive

        ' Stays False when there is no target, so the dialog sees an incompatible transfer.
        IsInitialized = False
        j = GridStates(index).TargetForExport

        If j > -1 Then

            ' rendo prioritaria la variabile target
            CalibrationGridCommands.SetTabellaPrioritario(j)

            indice_destinazione = GridStates(j).indice_oggetto

            pdest = CalibrationParams(j, indice_destinazione)
            W0X = pdest.Bp2Count + 1
            W0Y = pdest.Bp1Count + 1
            GridStates(j).selchange_proibito = True

            ' Each compatibility flag ANDs the source condition with the same test on the target.
            ' A false result withdraws the matching copy permission computed from the source
            ' alone.
            IsEditingCell = (IsLittleEndian And
                  Not pdest.Equispaziato And
                  Not pdest.ArrayConAssiCondivisi And
                  Not porig.BpVirtuali)

            If IsEditingCell = False Then
                RowCopyAllowed = False
            End If

            HasPendingChanges = IsExpandedView And pdest.tipondim = 2 And
                  Not pdest.Equispaziato And
                    Not pdest.ArrayConAssiCondivisi And
                    Not porig.BpVirtuali

            If HasPendingChanges = False Then
                ColumnCopyAllowed = False
            End If

            IsRefreshing = IsFilterActive And Not pdest.AsseCondiviso

            If IsRefreshing = False Then
                ReadOnlyMode = False
            End If

            ' richiesto il controllo sui flag di Visibilita e di compatibilita (vettore degli assi)
            IsInitialized = (GridStates(j).Vettoreflag And (IsEditingCell Or HasPendingChanges Or IsRefreshing)) _
                         And (porig.AsseCondiviso = pdest.AsseCondiviso)
        End If

        ' Rows 3 and 4 of the source descriptor supply the names that the export dialog shows.
        LastDeviceName = porig.riga(3).VarName
        LastObjectName = porig.riga(4).VarName


        If frmExport.ShowDialog(frmMDI) = DialogResult.Cancel Then
        Else
            If ExportMode = 0 Then
                'trasferimento
                If j > -1 Then

                    ' A shared-axis source keeps its breakpoints in grid column 1, so only that
                    ' line is copied.
                    If porig.AsseCondiviso = True Then

                        If RowCopyAllowed Then
                            ' Copying runs from the last index backwards and aligns the ends of
                            ' the two axes. V1Y = V0Y - (W0Y - i) is clamped to 2. With V0Y = 4
                            ' and W0Y = 6, target indices 6,5,4,3,2 take source 4,3,2,2,2, so a
                            ' longer target repeats the source's first breakpoint.
                            For i = W0Y To 2 Step -1
                                V1Y = V0Y - (W0Y - i)
                                If V1Y < 2 Then V1Y = 2
                                CalibEditors(j).Grid_Filter.SetCelltext(1, i - 1, CalibEditors(index).Grid_Filter.GetCelltext(1, V1Y - 1), "")
                            Next
                        End If
                    Else

                        If porig.ArrayConAssiCondivisi = True Then

                            If ReadOnlyMode Then
                                ' Values only (ReadOnlyMode) over both axes, with the same end
                                ' alignment and clamping on each axis independently.
                                For W1X = W0X To 2 Step -1
                                    V1X = V0X - (W0X - W1X)
                                    If V1X < 2 Then V1X = 2
                                    For W1Y = W0Y To 2 Step -1
                                        V1Y = V0Y - (W0Y - W1Y)
                                        If V1Y < 2 Then V1Y = 2
                                        CalibEditors(j).Grid_Filter.SetCelltext(W1X - 1, W1Y - 1, CalibEditors(index).Grid_Filter.GetCelltext(V1X - 1, V1Y - 1), "")
                                    Next
                                Next
                            End If

                        Else

                            'se l'array non è virtuale
                            If Not pdest.Equispaziato And Not pdest.BpVirtuali Then


                                'se la tabella è 1D e si esporta asse x
                                'se la tabella è 2D e si vuole estrarre tutto o solo la prima colonna
                                If (porig.tipondim = 1 And RowCopyAllowed) Or _
                                    (porig.tipondim = 2 And RowCopyAllowed) Then

                                    ' Bp1 axis headers live at first index 0, second index
                                    ' 1..Bp1Count.
                                    For W1Y = W0Y To 2 Step -1
                                        V1Y = V0Y - (W0Y - W1Y)
                                        If V1Y < 2 Then V1Y = 2
                                        CalibEditors(j).Grid_Filter.SetCelltext(0, W1Y - 1, CalibEditors(index).Grid_Filter.GetCelltext(0, V1Y - 1), "")
                                    Next


                                End If


                                'se la tabella è 2D e si vuole estrarre tutto o solo la prima colonna
                                If porig.tipondim = 2 And ColumnCopyAllowed Then

                                    ' Bp2 axis headers live at second index 0, first index
                                    ' 1..Bp2Count.
                                    For W1X = W0X To 2 Step -1
                                        V1X = V0X - (W0X - W1X)
                                        If V1X < 2 Then V1X = 2
                                        CalibEditors(j).Grid_Filter.SetCelltext(W1X - 1, 0, CalibEditors(index).Grid_Filter.GetCelltext(V1X - 1, 0), "")
                                    Next
                                End If

                            End If


                            ' Value block copy, aligned by the ends exactly like the axis copies
                            ' above, so data stay matched to their breakpoints.
                            If ReadOnlyMode Then
                                For W1X = W0X To 2 Step -1
                                    V1X = V0X - (W0X - W1X)
                                    If V1X < 2 Then V1X = 2
                                    For W1Y = W0Y To 2 Step -1
                                        V1Y = V0Y - (W0Y - W1Y)
                                        If V1Y < 2 Then V1Y = 2
                                        CalibEditors(j).Grid_Filter.SetCelltext(W1X - 1, W1Y - 1, CalibEditors(index).Grid_Filter.GetCelltext(V1X - 1, V1Y - 1), "")
                                    Next
                                Next
                            End If
                        End If


                    End If

                End If

            Else

                ' Clipboard text is built here. Cells are separated by Chr(9) and rows end with
                ' Chr(13)+Chr(10).
                Appoggio = ""

                If porig.AsseCondiviso Then
                    If RowCopyAllowed Then
                        ' Shared-axis export writes one line of column-1 values, each followed by
                        ' a tab, with no line ending.
                        For i = 2 To V0Y
                            Appoggio = Appoggio + CalibEditors(index).Grid_Filter.GetCelltext(1, i - 1)
                            Appoggio = Appoggio + Chr(9)
                        Next
                    End If
                Else
                    If porig.ArrayConAssiCondivisi Then
                        If ReadOnlyMode Then
                            For W1X = 2 To V0X

                                For W1Y = 2 To V0Y
                                    Appoggio = Appoggio + CalibEditors(index).Grid_Filter.GetCelltext(W1X - 1, W1Y - 1)
                                    If W1Y < V0Y Then Appoggio = Appoggio + Chr(9)
                                Next
                                Appoggio = Appoggio + Chr(13) + Chr(10)
                            Next
                        End If
                    Else
                        ' bt1 exports the Bp1 header line and bt2 prefixes each row with its Bp2
                        ' header. For a 2D table with two breakpoints per axis and values allowed,
                        ' the text is tab,x1,tab,x2,CRLF then y1,tab,z11,tab,z12,CRLF then
                        ' y2,tab,z21,tab,z22,CRLF.
                        Dim bt1 As Boolean = ((porig.tipondim = 1 And RowCopyAllowed) Or
                                                  (porig.tipondim = 2 And RowCopyAllowed))
                        Dim bt2 As Boolean = ((porig.tipondim = 2 And ColumnCopyAllowed))
                        If bt1 Then
                            ' An extra leading tab leaves the corner cell empty, so the Bp1
                            ' headers line up above the value columns when there is also a Bp2
                            ' header column.
                            If bt2 Then Appoggio = Appoggio + Chr(9)
                            For i = 2 To V0Y
                                Appoggio = Appoggio + CalibEditors(index).Grid_Filter.GetCelltext(0, i - 1)
                                If i < V0Y Then Appoggio = Appoggio + Chr(9)
                            Next
                            Appoggio = Appoggio + Chr(13) + Chr(10)
                        End If
                        For i = 2 To V0X
                            If bt2 Then
                                Appoggio = Appoggio + CalibEditors(index).Grid_Filter.GetCelltext(i - 1, 0)
                                Appoggio = Appoggio + Chr(9)
                            End If

                            If ReadOnlyMode Then
                                For W1Y = 2 To V0Y
                                    Appoggio = Appoggio + CalibEditors(index).Grid_Filter.GetCelltext(i - 1, W1Y - 1)
                                    If W1Y < V0Y Then Appoggio = Appoggio + Chr(9)
                                Next
                            End If

                            Appoggio = Appoggio + Chr(13) + Chr(10)
                        Next
                    End If
                End If

                ' Every "." in the text, numeric or not, becomes the configured decimal separator
                ' before it goes to the clipboard.
                SostituisciStringa(Appoggio, ".", SeparatoreDecimali)

                Clipboard.SetText(Appoggio, TextDataFormat.Text)

            End If
        End If

        If j > -1 Then
            ' Cleanup and the priority restore run for the target even if the dialog was
            ' cancelled, because selchange_proibito was set on it unconditionally.
            NormalizeGridCells(j)
            ' rendo prioritaria la variabile target
            CalibrationGridCommands.SetTabellaPrioritario(j, indice_destinazione, True)
        End If
        ' bisogna rendere prioritaria la variabile originale
        ' dando per implicito che questa abbia selezionato qualcosa
        SetSelectionSilently(index)
        ' Pairs with the flag set at the start. If this line is skipped, the source table stays
        ' blocked from selection changes.
        GridStates(index).selchange_proibito = False

    End Sub

    ''' <summary>
    ''' Refreshes the vector toolbar of one table. nominimo is passed only to IsVectorSynchronized,
    ''' which decides between the "values" and "modified" states.
    ''' </summary>
    Public Sub UpdateToolbarButtons(ByVal handle_tabella As Integer, ByVal nominimo As Integer)

        Dim ColoriDati, Optmodificabile As Boolean


        ColoriDati = False
        ' ConfigFlags by table type sets whether BUTTON08 and BUTTON09 are shown at all. Their
        ' enabled state is set below.
        Optmodificabile = ConfigFlags(GridStates(handle_tabella).Base.TabelType)

        CalibEditors(handle_tabella).SetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON08"), Optmodificabile)
        CalibEditors(handle_tabella).SetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON09"), Optmodificabile)

        'Aggiornamento controlli buttons-Modifica + check

        If IsVectorSynchronized(handle_tabella, nominimo) = True Then

            ' When synchronized, the corner cell colour becomes COLORE_VALORI and both edit
            ' buttons are disabled. ColoriDati records a colour change so that the grid is
            ' repainted only when needed.
            If Not vettore_colori(handle_tabella, 0, 0) = ECTConst.COLORE_VALORI Then
                vettore_colori(handle_tabella, 0, 0) = ECTConst.COLORE_VALORI
                ColoriDati = True
            End If
            CalibEditors(handle_tabella).SetToolbarItemEnable(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON08"), False)
            CalibEditors(handle_tabella).SetToolbarItemEnable(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON09"), False)
        Else
            If Not vettore_colori(handle_tabella, 0, 0) = ECTConst.COLORE_MODIFICHE_G Then
                vettore_colori(handle_tabella, 0, 0) = ECTConst.COLORE_MODIFICHE_G
                ColoriDati = True
            End If
            ' When not synchronized, the corner becomes COLORE_MODIFICHE_G and the buttons are
            ' enabled only if the table type allows editing.
            CalibEditors(handle_tabella).SetToolbarItemEnable(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON08"), ConfigFlags(GridStates(handle_tabella).Base.TabelType))
            CalibEditors(handle_tabella).SetToolbarItemEnable(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON09"), ConfigFlags(GridStates(handle_tabella).Base.TabelType))

        End If

        ' The separator is shown if any of BUTTON08, 09, 23 or 24 is visible. BUTTON24 is read
        ' here before its visibility is updated below, so the value from the previous refresh
        ' counts.
        CalibEditors(handle_tabella).ToolStripVettore.Items("SEPARATOREMODIFICHE").Visible = CalibEditors(handle_tabella).GetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON08")) Or CalibEditors(handle_tabella).GetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON09")) Or CalibEditors(handle_tabella).GetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON23")) Or CalibEditors(handle_tabella).GetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON24"))

        ' BUTTON24 is both visible and enabled only when the editor holds valid pre-confirmation
        ' data and the table type allows editing.
        CalibEditors(handle_tabella).SetToolbarItemVisibility(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON24"), CalibEditors(handle_tabella).MemoDatiPrimaDellaConfermaValidi And ConfigFlags(GridStates(handle_tabella).Base.TabelType))

        CalibEditors(handle_tabella).SetToolbarItemEnable(CalibEditors(handle_tabella).ToolStripVettore.Items("BUTTON24"), CalibEditors(handle_tabella).MemoDatiPrimaDellaConfermaValidi And ConfigFlags(GridStates(handle_tabella).Base.TabelType))

        'Bisogna colorare la cella
        If ColoriDati Then CalibEditors(handle_tabella).Grid_Filter.SetFilteredCellBackColor(0, 0, vettore_colori(handle_tabella, 0, 0))

        'rinfresca controlli caratteristiche (label formula e 
        '   valori nel frame size)
        HookRunner.RinfrescaInfoLabel(handle_tabella)

    End Sub

    ''' <summary>
    ''' Sets GiaLetto on objects 1 to num_oggetti of the table. MarkAllObjectsUnread below clears
    ''' the same range.
    ''' </summary>
    Public Sub MarkAllObjectsRead(ByVal handle_tabella As Integer)
        Dim i As Integer
        For i = 1 To GridStates(handle_tabella).num_oggetti
            CalibrationParams(handle_tabella, i).GiaLetto = True
        Next i
    End Sub

    Public Sub MarkAllObjectsUnread(ByVal Handle As Integer)
        Dim i As Integer

        For i = 1 To GridStates(Handle).num_oggetti
            CalibrationParams(Handle, i).GiaLetto = False
        Next i

    End Sub

    ''' <summary>
    ''' Writes a formatted value into grid cell (righe, colonne) using the format of descriptor row
    ''' nriga, then refreshes that cell's tooltip. Breakpoint cells of objects with tipoBP 2 also
    ''' get a range text of the form "[previous , current]".
    ''' </summary>
    Public Sub WriteRangeCell(ByVal handle_tabella As Integer, ByVal righe As Integer, ByVal colonne As Integer, ByVal valore As Double, ByVal indice_oggetto As Integer, ByVal nriga As Integer)
        Dim valCalcIng, vc1, vc2 As Double
        Dim valoreUS As ULong
        Dim valoreDS As ULong
        Dim l1X, l1Y As Double
        Dim min1, max1 As Double
        Dim min2, max2 As Double
        Dim a, b As Double
        Dim indformat As Byte
        Dim f$, g$, h$, t$

        Dim FlagColoreT1 As Byte
        Dim ConvCAL, ConvAPP As Boolean

        With CalibrationParams(handle_tabella, indice_oggetto)


            Select Case .tipoBP
                'caso bp singoli, ripresa valore dall' array e formattazione con
                'eventuale maschera denominata format nella riga

                Case 2

                    ' First index 0 is the Bp1 header line. The lower bound of the range is the
                    ' preceding breakpoint, or the computed engineering minimum vc1 for the first
                    ' visible breakpoint.
                    If righe = 0 Then
                        ' inserimento prima riga e prima colonna
                        If colonne = GetFirstBp1Visible(handle_tabella, indice_oggetto) Then
                            min1 = .riga(nriga).ParaDes1
                            max1 = .riga(nriga).ParaDes2
                            min2 = .riga(nriga).ParaDes3
                            max2 = .riga(nriga).ParaDes4
                            indformat = .BytesSingolaVar
                            FlagColoreT1 = .lunghezza_in_bytes.QBit
                            ConvCAL = .Signed
                            ConvAPP = .FloatValue
                            valoreUS = 0
                            valoreDS = 0
                            ' The four ParaDes bounds, byte size, bit count, Signed and FloatValue
                            ' go to MinMaxIngCalcolato. Its first output is taken as the lowest
                            ' representable engineering value.
                            MinMaxIngCalcolato(min1, max1, min2, max2,
                                indformat, FlagColoreT1, ConvCAL, ConvAPP,
                                vc1, vc2, valoreUS, valoreDS)
                            valCalcIng = vc1
                        Else
                            ' The neighbour at colonne - 1 is read as a displayed value so that
                            ' the range starts where the previous breakpoint ends.
                            LeggiVariabileDisplay(handle_tabella, indice_oggetto, righe, colonne - 1, nriga, a, b, valoreUS, valoreDS)
                            valCalcIng = a
                        End If
                        h$ = Trim(FORMATTA_VALORE(valCalcIng, .riga(nriga).Format))

                        f$ = Trim(FORMATTA_VALORE(valore, .riga(nriga).Format))
                        t$ = ""
                        ' Index 1 opens the range with "[" and later ones with "]". With
                        ' breakpoints 10 and 20 the second cell shows "20" with range text "]10 ,
                        ' 20]".
                        If colonne = 1 Then t$ = "[" Else t$ = "]"

                        CalibEditors(handle_tabella).Grid_Filter.SetCelltext(righe, colonne, f$, (t$ + h$ + " , " + f$ + "]"))

                    ElseIf colonne = 0 Then

                        ' Same construction for the Bp2 header column (second index 0), using
                        ' righe - 1 as the previous breakpoint and GetFirstBp2Visible as the
                        ' first.
                        If righe = GetFirstBp2Visible(handle_tabella, indice_oggetto) Then
                            min1 = .riga(nriga).ParaDes1
                            max1 = .riga(nriga).ParaDes2
                            min2 = .riga(nriga).ParaDes3
                            max2 = .riga(nriga).ParaDes4
                            indformat = .BytesSingolaVar
                            FlagColoreT1 = .lunghezza_in_bytes.QBit
                            ConvCAL = .Signed
                            ConvAPP = .FloatValue
                            valoreDS = 0
                            valoreUS = 0
                            MinMaxIngCalcolato(min1, max1, min2, max2,
                                indformat, FlagColoreT1, ConvCAL, ConvAPP,
                                l1X, l1Y, valoreUS, valoreDS)
                            valCalcIng = l1X
                        Else
                            LeggiVariabileDisplay(handle_tabella, indice_oggetto, righe - 1, colonne, nriga, a, b, valoreUS, valoreDS)
                            valCalcIng = a
                        End If
                        g$ = Trim(FORMATTA_VALORE(valCalcIng, .riga(nriga).Format))
                        f$ = Trim(FORMATTA_VALORE(valore, .riga(nriga).Format))
                        t$ = ""
                        If righe = 1 Then t$ = "[" Else t$ = "]"
                        CalibEditors(handle_tabella).Grid_Filter.SetCelltext(righe, colonne, f$, (t$ + g$ + " , " + f$ + "]"))
                    Else
                        ' Value cells of range tables get the formatted value and no range text.
                        CalibEditors(handle_tabella).Grid_Filter.SetCelltext(righe, colonne, FORMATTA_VALORE(valore, .riga(nriga).Format), "")


                    End If


                Case Else

                    Dim stringaSenzaPercento As String = .riga(nriga).Format
                    Dim bpVirtuali As Boolean = .BpVirtuali
                    ' With virtual breakpoints, every row except nriga 2 is formatted with "0"
                    ' instead of its own format.
                    If bpVirtuali Then
                        If Not nriga = 2 Then
                            stringaSenzaPercento = "0"
                        End If
                    End If

                    CalibEditors(handle_tabella).Grid_Filter.SetCelltext(righe, colonne, FORMATTA_VALORE(valore, stringaSenzaPercento), "")

            End Select
        End With

        UpdateCellTooltip(handle_tabella, righe, colonne, nriga)

    End Sub

    ''' <summary>
    ''' Returns the number following the first ")-" in st, or the number at the start of st when
    ''' that marker is absent. For "(3)-12.5" it returns 12.5. Val reads only a leading numeric
    ''' part, always with "." as decimal point, and yields 0 if there is none.
    ''' </summary>
    Public Function ParseValueAfterSeparator(ByVal st As String) As Double

        Dim inizio As Integer

        If InStr(st, ")-") > 0 Then
            inizio = InStr(st, ")-") + 2
            ParseValueAfterSeparator = Val(Mid(st, inizio, Len(st) - inizio + 1))
        Else
            ParseValueAfterSeparator = Val(st)
        End If
    End Function

    ''' <summary>
    ''' Fills valore with the object's raw bytes read from the table's device buffer at indirizzo.
    ''' Returns True only if every read succeeds. A failed read exits early, returns False and may
    ''' leave valore partly filled. valore must hold at least BytesSingolaVar bytes.
    ''' </summary>
    Public Function ReadObjectBytes(ByVal handle_tabella As Integer, ByRef oggetto As OggettoDescrittoreClass, ByRef valore() As Byte, ByVal indirizzo As Long) As Boolean


        Dim valoreSBF As Boolean = False
        Dim indice, IndexDS, OffsetUS, OffsetDS, num_bytes As Integer
        Dim soffritto As Byte
        Dim b1, b2 As Byte
        Dim Conta_byte As Integer

        Dim valore1 As Boolean


        num_bytes = oggetto.BytesSingolaVar


        ' For tipo 9 the object is a bit field. A second byte is read only when start bit plus bit
        ' length exceeds 8; for example, start 6 and length 4 gives 10 and needs two bytes.
        If oggetto.tipo = 9 Then

            valore1 = TryReadBufferByte(handle_tabella, indirizzo, b1)

            If Not valore1 Then
                Exit Function
            End If


            If (oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit) > 8 Then

                valore1 = TryReadBufferByte(handle_tabella, indirizzo + 1, b2)

                If Not valore1 Then
                    Exit Function

                End If

            Else
                b2 = 0
            End If

            ' The field's bits, from the start bit to start + length - 1, are extracted from b1/b2
            ' using the device's LSBMSB order and stored in valore(0) as a single byte.
            valore(0) = CByte(valore_dei_bit_integer(b1, b2, oggetto.byte_inizio.QBit, oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit - 1,
                                               CalibEditors(handle_tabella).servernodeslist(0).ECTCommObj.DevIDVAR(GridStates(handle_tabella).Base.Devicename).LSBMSB))
            'valore dei bit integer letto in base al tipo di centralina on line, assumendo che centraline miste off line e on line non devono essere consentite. non sara' concepibile addressing differnete in NET e LSB sulla stessa centralina anche se varia il tipo. 
        Else

            ' A one-byte object reads one byte straight into valore(0). Wider objects choose the
            ' fill direction from the device's LSBMSB flag.
            Select Case LimitaIntegerA(4, num_bytes)

                Case 1
                    Conta_byte = 1
                    OffsetDS = 0
                    OffsetUS = 0

                Case Else

                    ' With LSBMSB set, buffer byte k goes to valore(k). Otherwise the index runs
                    ' downward, so for two bytes at A, valore(1) = buffer A and valore(0) = buffer
                    ' A+1. Both loops use BytesSingolaVar, not the limited count.
                    If (CalibEditors(handle_tabella).servernodeslist(0).ECTCommObj.DevIDVAR(GridStates(handle_tabella).Base.Devicename).LSBMSB = True) Then
                        OffsetDS = 0
                        OffsetUS = oggetto.BytesSingolaVar - 1
                        Conta_byte = 1
                    Else
                        OffsetDS = oggetto.BytesSingolaVar - 1
                        OffsetUS = 0
                        Conta_byte = -1
                    End If

            End Select


            ' Cleared first so that bytes beyond the object's size are zero.
            Array.Clear(valore, 0, valore.Length)

            indice = -1
            For IndexDS = OffsetDS To OffsetUS Step Conta_byte
                indice = indice + 1

                valore1 = TryReadBufferByte(handle_tabella, indirizzo + indice, soffritto)


                If Not valore1 Then
                    Exit Function
                End If
                valore(IndexDS) = soffritto
            Next IndexDS

        End If

        valoreSBF = True

        ReadObjectBytes = valoreSBF


    End Function

    ''' <summary>
    ''' Compares one cell of two tables according to the first table's memberCompareMode. Mode 0
    ''' treats every cell as equal, mode 1 compares the raw default values, and any other mode
    ''' compares the physical values as formatted text.
    ''' </summary>
    Public Function AreMemberValuesEqual(ByVal handle_tabella1 As Integer, ByVal handle_tabella2 As Integer, ByVal riga As Integer, ByVal colonna As Integer) As Boolean
        Dim chiave2, chiave1 As Integer
        Dim p1, p2 As Double
        Dim ind_obj1, ind_obj2 As Integer
        Dim s1 As String = "", s2 As String = ""

        AreMemberValuesEqual = False

        If GridStates(handle_tabella1).memberCompareMode = 0 Then
            Return True

            ' +++++++++++++++++++++++ CONFRONTO IN VALORI +++++++++++++++++ 
        ElseIf GridStates(handle_tabella1).memberCompareMode = 1 Then
            AreMemberValuesEqual = (vettore_default(handle_tabella1, riga, colonna) = vettore_default(handle_tabella2, riga, colonna))
            Exit Function
        Else
            ' +++++++++++++++++++++++ CONFRONTO IN VALORI FISICI ++++++++++++++++
            ' elabora la prima
            ind_obj1 = GridStates(handle_tabella1).indice_ultimo_oggetto_selezionato
            ' Each table uses its own last selected object and its own descriptor row from
            ' ResolveValueSlot, so tables with different scalings can still match.
            chiave1 = ResolveValueSlot(handle_tabella1, ind_obj1, riga, colonna)
            With CalibrationParams(handle_tabella1, ind_obj1)
                p1 = CalneZa.EvneZa.Bintoing_X(vettore_default(handle_tabella1, riga, colonna), .riga(chiave1).ParaDes1, .riga(chiave1).ParaDes2,
                                                   .riga(chiave1).ParaDes3, .riga(chiave1).ParaDes4, .BytesSingolaVar, .Signed)

                s1 = FORMATTA_VALORE(p1, .riga(chiave1).Format)
            End With

            ' elabora la seconda
            ind_obj2 = GridStates(handle_tabella2).indice_ultimo_oggetto_selezionato
            chiave2 = ResolveValueSlot(handle_tabella2, ind_obj2, riga, colonna)
            With CalibrationParams(handle_tabella2, ind_obj2)
                p2 = CalneZa.EvneZa.Bintoing_X(vettore_default(handle_tabella2, riga, colonna), .riga(chiave2).ParaDes1, .riga(chiave2).ParaDes2,
                                                   .riga(chiave2).ParaDes3, .riga(chiave2).ParaDes4, .BytesSingolaVar, .Signed)
                s2 = FORMATTA_VALORE(p2, .riga(chiave2).Format)
            End With

            ' Comparing the formatted strings after TOGLI_ZERI_INIZIALI_E_FINALI makes the
            ' comparison work at display precision, not on the underlying doubles.
            AreMemberValuesEqual = StrComp(TOGLI_ZERI_INIZIALI_E_FINALI(s1), TOGLI_ZERI_INIZIALI_E_FINALI(s2)) = 0

            Exit Function
        End If

    End Function

    ''' <summary>
    ''' indice_formato is passed in the byte-size position of Bintoing_X, the same slot
    ''' AreMemberValuesEqual fills with BytesSingolaVar.
    ''' </summary>
    Public Function ConvertRawToValue(ByVal p As ULong, ByVal r As RigaClass, ByVal indice_formato As Integer, ByVal signed As Boolean) As Double

        Return CalneZa.EvneZa.Bintoing_X(p, r.ParaDes1, r.ParaDes2, r.ParaDes3, r.ParaDes4, indice_formato, signed)

    End Function

    ''' <summary>
    ''' Paints cell (f1, f2) white on black in the filtered grid. The evidenziato argument is not
    ''' read or changed.
    ''' </summary>
    Public Sub HighlightFilteredCell(ByVal handle_tabella As Integer, ByVal f1 As Integer, ByVal f2 As Integer, ByRef evidenziato As Boolean)
        CalibEditors(handle_tabella).Grid_Filter.SetFilteredCellForeColor(f1, f2, Color.White)
        CalibEditors(handle_tabella).Grid_Filter.SetFilteredCellBackColor(f1, f2, Color.Black)
        CalibEditors(handle_tabella).Grid_Filter.SetFilteredCellForeColor(f1, f2, Color.White)
    End Sub

    Public Sub SetGridEnabled(ByVal handle_tabella As Integer, ByVal flag As Boolean)
        'sistema il flag di controllo tastiera
        CalibEditors(handle_tabella).Grid_Filter.SetEnabled(flag)
    End Sub

    Public Function IsGridEnabled(ByVal handle_tabella As Integer) As Boolean
        'restituisce il flag di controllo tastiera
        IsGridEnabled = CalibEditors(handle_tabella).Grid_Filter.GetEnabled()
    End Function

#End Region

End Module
End Namespace
