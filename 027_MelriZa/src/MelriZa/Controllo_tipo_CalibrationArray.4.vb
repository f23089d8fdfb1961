' Shows a calibration array in a grid whose row 0 and column 0 hold breakpoint headers and whose
' inner cells hold values, each indexed in the VETTORE_VISUALIZZATO arrays by the same (row,
' column). Grid rows and columns are shifted down by one from those indices. Cell colors come from
' comparing each displayed binary value with its default. Displayed numbers come from converting
' binary through a scaling object picked by the cell's position. Memory reads from the ECU are
' split into fixed-size chunks and joined into a 1-based buffer, and toolbar and menu clicks
' update button selection around a dispatch call.
#Region " IMPORTS "

Imports CalneZa.CommonModuleAC
Imports TalvaLor.ECTBaseInterface
Imports GallaNor
Imports CalneZa
Imports TalvaLor
Imports MelriZaCommon
Imports AppContext
Imports MenuChecks
Imports DialogService

#End Region

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

#Region " COSTRUTTORE "

#End Region

#Region " ATTRIBUTI PUBBLICI "

#End Region

#Region " ATTRIBUTI PRIVATI "


#End Region

#Region " PROPRIETA' PUBBLICHE "

#End Region

#Region " PROPRIETA' PRIVATE "

#End Region

#Region " FUNZIONI/SUBROUTINE PUBBLICI "




#End Region

#Region " FUNZIONI/SUBROUTINE PRIVATI "

    ''' <summary>
    ''' Runs only when NeedToInitColor is True. It walks every index pair except the corner (0,0),
    ''' giving row 0 and column 0 the header color and inner cells the value color unless they
    ''' differ from default. Indice records which cells had their stored color changed, so only
    ''' those are repainted. bErrore ends True if any cell newly took a plus or minus color.
    ''' </summary>
    Private Sub UpdateCellColors(ByRef NeedToInitColor As Boolean, ByRef bErrore As Boolean)
        'attiva gestione colori griglie

        If EventsHandling Then System.Windows.Forms.Application.DoEvents()

        bErrore = False

        If NeedToInitColor = True Then


            Dim i, j As Integer
            Dim Indice(,) As Boolean
            Dim Stato As Boolean
            Dim NRighe As Integer = GetRowCount()
            Dim NColonne As Integer = GetColumnCount()

            ' Bounds run 0..NRighe and 0..NColonne inclusive, leaving room for the header row and
            ' column; for example, 3 rows and 4 columns give a 4 by 5 array.
            ReDim Indice(NRighe, NColonne)

            For i = 0 To NRighe
                For j = 0 To NColonne
                    Indice(i, j) = False
                    If (i <> 0) Or (j <> 0) Then
                        If (i = 0) Or (j = 0) Then
                            SetCellColor(i, j, CalneZa.ECTConst.COLORE_INTESTAZIONI, Indice(i, j), bErrore)
                        Else
                            SetCellColor(i, j, CalneZa.ECTConst.COLORE_VALORI, Indice(i, j), bErrore)
                        End If
                        If Indice(i, j) Then
                            Stato = True
                        End If
                    End If
                Next
            Next


            ' With a single data row, cell (1,0) is forced to the header color and flagged for
            ' repaint, even if SetCellColor gave it a plus or minus color.
            If NRighe = 1 Then
                VETTORE_VISUALIZZATO.Vettore_colori(0, 1, 0) = CalneZa.ECTConst.COLORE_INTESTAZIONI
                Indice(1, 0) = True
            End If

            For i = 0 To NRighe
                For j = 0 To NColonne
                    If (j > 0) Or (i > 0) Then
                        ' Cells not flagged in Indice keep their current back color.
                        If Indice(i, j) Then SetHeaderBackColor(Grid_New, i, j, VETTORE_VISUALIZZATO.Vettore_colori(0, i, j))
                    End If
                Next
            Next

        End If

        ' Set whether or not colors were recomputed.
        FormStates(_currentIndex).MandatoryGridRefresh = True

    End Sub

    ' ritorna massimo numero colonne
    Private Function GetColumnCount2() As Integer
        If SelectedColumnIndex < 1 Then SelectedColumnIndex = 1
        Return SelectedColumnIndex
    End Function

    ''' <summary>
    ''' Same clamp as GetColumnCount2, applied to ActiveRowIndex and stored back.
    ''' </summary>
    Private Function GetRowCount2() As Integer
        If ActiveRowIndex < 1 Then ActiveRowIndex = 1
        Return ActiveRowIndex
    End Function

    ''' <summary>
    ''' Picks converter and data row by position: row 0 uses Scaling1/Bp1 (this includes cell
    ''' (0,0)), column 0 uses Scaling2/Bp2, and any other cell uses the values objects. Displayed
    ''' and default binaries are converted with the row's data size and Signed flag.
    ''' </summary>
    Private Sub GetScaledCellValues(ByVal Riga As Integer, ByVal Colonna As Integer, ByRef Value As Double, ByRef [Default] As Double, ByRef ValueBin As ULong, ByRef DefaultBin As ULong)


        Dim VettoreBin As ULong
        Dim qwe As ULong

        Dim ElementDataRow As DataRow
        Dim ElementScalingObject As New ScaleConverter

        If Riga = 0 Then
            ElementScalingObject = CType(FormStates(_currentIndex).CalibrationArrayElementScaling1Object.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
            ' With virtual breakpoints, the column index is returned as both value and default.
            ' ValueBin and DefaultBin are then left untouched.
            If FormStates(_currentIndex).VirtualBP Then
                Value = Colonna
                [Default] = Colonna
                Exit Sub
            End If

        ElseIf Colonna = 0 Then
            ElementScalingObject = CType(FormStates(_currentIndex).CalibrationArrayElementScaling2Object.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
            ' Same virtual-breakpoint shortcut for the breakpoint column, using the row index.
            If FormStates(_currentIndex).VirtualBP Then
                Value = Riga
                [Default] = Riga
                Exit Sub
            End If

        Else
            ElementScalingObject = CType(FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        End If


        VettoreBin = CType(VETTORE_VISUALIZZATO.Vettore_visualizzato(0, Riga, Colonna), ULong)
        Value = ElementScalingObject.Bintoing_X(VettoreBin, DialogService.MessageBoxHelper.GetDataSize(ElementDataRow), CBool(ElementDataRow("Signed")))

        qwe = CType(VETTORE_VISUALIZZATO.Vettore_default(0, Riga, Colonna), ULong)
        [Default] = ElementScalingObject.Bintoing_X(qwe, DialogService.MessageBoxHelper.GetDataSize(ElementDataRow), CBool(ElementDataRow("Signed")))

        ' Raw binaries are returned next to the scaled values so callers can compare them without
        ' rounding.
        ValueBin = VettoreBin
        DefaultBin = qwe
    End Sub

    ''' <summary>
    ''' Uses the same position-based converter choice as GetScaledCellValues, but has no
    ''' virtual-breakpoint shortcut, so breakpoint cells are always converted from their stored
    ''' binary.
    ''' </summary>
    Private Sub UpdateCellDisplay(ByVal Riga As Integer, ByVal Colonna As Integer, Optional ByVal force As Boolean = False)


        Dim VettoreBinario As ULong
        Dim OutputWord As Double
        Dim ElementDataRow As DataRow
        Dim conv As New ScaleConverter

        If Riga = 0 Then
            conv = CType(FormStates(_currentIndex).CalibrationArrayElementScaling1Object.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementBp1DataRow
        ElseIf Colonna = 0 Then
            conv = CType(FormStates(_currentIndex).CalibrationArrayElementScaling2Object.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
        Else
            conv = CType(FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone, ScaleConverter)
            ElementDataRow = FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        End If

        ' Leaves the cell as it is when the selected scaling object cloned to Nothing.
        If conv Is Nothing Then Exit Sub

        VettoreBinario = CType(VETTORE_VISUALIZZATO.Vettore_visualizzato(0, Riga, Colonna), ULong)
        OutputWord = conv.Bintoing_X(VettoreBinario, DialogService.MessageBoxHelper.GetDataSize(ElementDataRow), CBool(ElementDataRow("Signed")))

        ' A hidden grid is written only when force is True.
        If IsGridVisible() Or force Then UpdateCalibrationCell(Riga, Colonna, OutputWord)


    End Sub

    ' imposta la cella attiva
    Private Sub SetCurrentCell(ByVal r As Integer, ByVal c As Integer)

        ' r and c are array indices, 1-based for data cells. Grid indices are one lower, so header
        ' positions (r or c equal to 0) never become the current cell.
        If r > 0 And c > 0 Then
            If Grid_New.Columns.Count > 0 Then
                If Grid_New.Columns(c - 1).Visible Then
                    If Grid_New.Rows(r - 1).Visible Then
                        Grid_New.CurrentCell = Grid_New.Rows(r - 1).Cells(c - 1)
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns array-style indices (grid index + 1). Both stay 0 when the grid has no current cell,
    ''' which callers can read as "no selection".
    ''' </summary>
    Private Sub GetCurrentCell(ByRef r As Integer, ByRef c As Integer)

        ' recupera indici cella  attiva

        r = 0
        c = 0

        If Grid_New.CurrentCell IsNot Nothing Then
            Try

                r = Grid_New.CurrentCell.RowIndex + 1    ' +1
                c = Grid_New.CurrentCell.ColumnIndex + 1 ' +1
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Equal current and default values store Colore. Otherwise the cell gets the plus color when
    ''' current exceeds default and the minus color when it is lower; for example, default 100 and
    ''' current 120 give PLUS. Modificato and bErrore are only ever set to True, never reset, so the
    ''' caller must start them at False.
    ''' </summary>
    Private Sub SetCellColor(ByVal r As Integer, ByVal c As Integer, ByVal Colore As Color, ByRef Modificato As Boolean, ByRef bErrore As Boolean)
        'colora sulla griglia e aggiorna matrice grafica
        'il plus o minus va sempre scritto


        If VETTORE_VISUALIZZATO.Vettore_default(0, r, c) = VETTORE_VISUALIZZATO.Vettore_visualizzato(0, r, c) Then
            'se default uguale a attuale controllo se il colore è quello da impostare
            If VETTORE_VISUALIZZATO.Vettore_colori(0, r, c) <> Colore Then
                VETTORE_VISUALIZZATO.Vettore_colori(0, r, c) = Colore
                Modificato = True
            End If
        Else

            Dim ColoreModif As Color
            If VETTORE_VISUALIZZATO.Vettore_default(0, r, c) < VETTORE_VISUALIZZATO.Vettore_visualizzato(0, r, c) Then
                ColoreModif = CalneZa.ECTConst.COLORE_MODIFICHE_PLUS
            Else
                ColoreModif = CalneZa.ECTConst.COLORE_MODIFICHE_MINUS
            End If

            If VETTORE_VISUALIZZATO.Vettore_colori(0, r, c) <> ColoreModif Then
                VETTORE_VISUALIZZATO.Vettore_colori(0, r, c) = ColoreModif
                Modificato = True
                ' Raised only when a modified color is newly applied; a cell that already showed
                ' it leaves bErrore unchanged.
                bErrore = True
            End If
        End If

        FormStates(_currentIndex).MandatoryGridRefresh = True

    End Sub


    ''' <summary>
    ''' Reads geh bytes from address add in chunks of BloccoLoc plus a final remainder. The result
    ''' is returned in buf as a 1-based array, buf(1..indice). For example, geh 10 and BloccoLoc 4
    ''' give reads of 4 at add and at add+4, then 2 at add+8, with indice 10. Returns False when
    ''' BloccoLoc is 0, when geh is not positive, or when any read fails.
    ''' </summary>
    Private Function DownloadMemoryBlock(ByVal fl As String, ByVal add As ULong, ByVal geh As Integer, ByVal BloccoLoc As Integer, ByVal isRAM As Boolean, ByRef buf As Byte()) As Boolean


        Dim trovato As Boolean
        Dim indice As Integer

        Dim Buffer_parziale(-1) As Byte
        Dim Buffer_totale() As Byte
        Dim OK As Boolean
        Dim BloccoLettura As Integer
        Dim Loop1 As Integer
        Dim EndOffset As Integer
        Dim BloccoResto As Integer
        Dim Indirizzo_limite As ULong
        Dim Residuo As Integer
        Dim RestinoOK As Boolean

        DownloadMemoryBlock = False

        Buffer_totale = New Byte(1) {}


        If BloccoLoc = 0 Then
            Exit Function
        End If

        If add >= 0 And geh > 0 Then

            BloccoLettura = BloccoLoc
            ' Remainder after whole chunks: 10 - 4*2 = 2 in the example.
            Residuo = geh - BloccoLoc * CInt(Int(CDbl(geh) / CDbl(BloccoLettura)))
            ReDim Buffer_totale(geh)

            For Loop1 = 1 To CInt(Int(CDbl(geh) / CDbl(BloccoLettura)))
                ' The device call signals success by returning 1 and fills Buffer_parziale as a
                ' base-1 array.
                OK = AppContext.AppContext.Devices(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(isRAM, fl, add, BloccoLettura, Buffer_parziale) = 1
                If OK = False Then GoTo Fine

                EndOffset = UBound(Buffer_parziale)
                ' A base-1 buffer of the requested length has an upper bound equal to that length;
                ' any other size aborts the whole read.
                If EndOffset <> BloccoLettura Then
                    OK = False
                    GoTo Fine
                Else
                    'copy parzial buffer to total buffer
                    System.Array.ConstrainedCopy(Buffer_parziale, 1, Buffer_totale, indice + 1, EndOffset)
                    indice = indice + EndOffset
                    ' preaspetto nuovo indirizzo
                    add = add + BloccoLettura
                    BloccoResto = Loop1 * BloccoLettura
                End If
            Next

            If Residuo > 0 Then
                OK = AppContext.AppContext.Devices(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(isRAM, fl, add, Residuo, Buffer_parziale) = 1
                If OK = False Then GoTo Fine

                EndOffset = UBound(Buffer_parziale)
                If EndOffset <> Residuo Then
                    OK = False
                    GoTo Fine
                Else
                    'copy parzial buffer to total buffer
                    System.Array.ConstrainedCopy(Buffer_parziale, 1, Buffer_totale, indice + 1, EndOffset)
                    indice = indice + EndOffset
                End If
            End If

            ' Element 0 of buf is unused, matching the 1-based layout.
            ReDim buf(indice)
            System.Array.ConstrainedCopy(Buffer_totale, 1, buf, 1, indice)

' Failed reads jump here past the resize of buf, so buf keeps its previous contents and the
' function returns False.
Fine:
            DownloadMemoryBlock = OK
        End If

    End Function

    Private Sub OnToolStripItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStripVettore.ItemClicked


        ' Clicks are ignored while EventsHandling is False.
        If EventsHandling = True Then
            Dim Name As String = e.ClickedItem.Name
            HandleToolStripButton(Name)
        End If
    End Sub

    Private Sub HandleToolStripButton(ByVal Name As String)
        'eccezione per dState(17) o Emulator(18) -- Basic(19) BP non schedulabile
        With FormStates(_currentIndex)
            ' No toolbar action runs unless Parola_Ok is set.
            If .Base.Parola_Ok = False Then Exit Sub


            ' These six names are never handled from the toolbar; HandleMenuButton serves them
            ' instead.
            Select Case Name
                Case "BUTTON16", _
                        "BUTTON17", _
                        "BUTTON18", _
                        "BUTTON19", _
                        "BUTTON15", _
                        "BUTTON32"
                    'btnDstate_16 
                    'btnEmulator_17 
                    'btnBasicButton_18
                    Exit Sub
            End Select

            Select Case Name
                ' These eight names are deselected before dispatch and reselected after it. Every
                ' other name toggles its selection.
                Case "BUTTON01", _
                    "BUTTON02", _
                    "BUTTON03", _
                    "BUTTON08", _
                    "BUTTON09", _
                    "BUTTON23", _
                    "BUTTON24", _
                    "BUTTON21"

                    DSCM_Module.desel01(ToolStripVettore.Items(Name))
                Case Else
                    If DSCM_Module.isSel(ToolStripVettore.Items(Name)) = True Then
                        DSCM_Module.desel01(ToolStripVettore.Items(Name))
                    Else
                        DSCM_Module.sel01(ToolStripVettore.Items(Name))
                    End If
            End Select

            ' Runs after the toggle, so the handler sees the button's new selection state.
            HandleToolbarButton(Name)

            Select Case Name
                Case "BUTTON01", _
                    "BUTTON02", _
                    "BUTTON03", _
                    "BUTTON08", _
                    "BUTTON09", _
                    "BUTTON23", _
                    "BUTTON24", _
                    "BUTTON21"

                    DSCM_Module.sel01(ToolStripVettore.Items(Name))
                Case Else
            End Select

        End With
    End Sub


    Private Sub HandleMenuButton(ByVal Name As String)

        'eccezione per dState(17) o Emulator(18) -- Basic(19) BP non schedulabile

        Select Case Name
            Case "BUTTON16", _
                    "BUTTON17", _
                    "BUTTON18", _
                    "BUTTON19", _
                    "BUTTON15", _
                    "BUTTON32"
                'btnDstate_16 
                'btnEmulator_17 
                'btnBasicButton_18
            Case Else
                Exit Sub

        End Select


        Select Case Name
            ' Five of the six are deselected before navigation and reselected after it. BUTTON15
            ' instead toggles its selection.
            Case "BUTTON16", _
                    "BUTTON17", _
                    "BUTTON18", _
                    "BUTTON19", _
                    "BUTTON32"

                DSCM_Module.desel01(MenuStrip2d.Items(Name))
            Case Else

                If DSCM_Module.isSel(MenuStrip2d.Items(Name)) = True Then
                    DSCM_Module.desel01(MenuStrip2d.Items(Name))
                Else
                    DSCM_Module.sel01(MenuStrip2d.Items(Name))
                End If
        End Select

        ' Called after the selection change, like the toolbar dispatch.
        HandleNavigationButton(Name)

        Select Case Name
            Case "BUTTON16", _
                    "BUTTON17", _
                    "BUTTON18", _
                    "BUTTON19", _
                    "BUTTON32"

                DSCM_Module.sel01(MenuStrip2d.Items(Name))
        End Select
    End Sub


#End Region


End Class
End Namespace
