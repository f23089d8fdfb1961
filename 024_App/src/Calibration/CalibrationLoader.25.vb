' Recolours the cells of calibration grids according to how each displayed value differs from its
' default or reference value, and converts between stored raw cell values and display values.
' ApplyComparisonColors drives the colouring: it walks every cell of the object shown in the
' comparison window and, on undo or redo, of the form's own object, and calls UpdateCellColor per
' cell. Only cells whose stored colour actually changed are repainted in the grid.
' ResolveValueSlot picks which .riga entry holds the conversion parameters for a cell, and the
' read and write routines pass those parameters to Bintoing_X. All routines share state through
' AppContext.AppState and the colour, default and displayed vectors of VectorDisplayService,
' indexed by form, row and column.
Option Strict Off
Option Explicit On

Imports CalneZa.CommonConst
Imports CalneZa.ECTConst

Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader


    ''' <summary>
    ''' Colours the comparison window's grid against the form Form_Id, and, when IsUndoRedo is set,
    ''' also the form's own grid. Row 0 and column 0 are header cells and get the header colour as
    ''' their unchanged colour; cell (0,0) is never touched. ValoriModificati ends True only if some
    ''' cell in a pass moved away from its default and got a new plus or minus colour.
    ''' </summary>
    Public Sub ApplyComparisonColors(ByVal Form_Id As Integer, ByVal IsUndoRedo As Boolean, ByRef ValoriModificati As Boolean, ByVal Bool_Comparazione As Boolean)
        Dim cix, ciy, kbp2, kbp1, idx_confronto, max_x, max_y, indice_oggetto_selezionato_confronto, indice_oggetto_confronto, Indice_Oggetto_visualizzato_confronto As Integer
        Dim VectorEdited(,) As Boolean
        ' Reset first, because UpdateCellColor only ever sets this flag to True and never clears
        ' it.
        ValoriModificati = False
        If IsVectorFlagSet(Form_Id) = False Then Exit Sub
        Indice_Oggetto_visualizzato_confronto = AppContext.AppState.GridStates(Form_Id).indice_ultimo_oggetto_selezionato
        ' An index of 0 means no object is selected in this form, so there is nothing to colour.
        If Indice_Oggetto_visualizzato_confronto = 0 Then Exit Sub
        idx_confronto = AppContext.AppState.GridStates(Form_Id).finestra_confronto
        Dim Compare_Listype As Integer
        Dim labela_modificata As Boolean
        Dim Confronto_Ok As Boolean
        Dim ListTypeVisible As Boolean = True
        Dim GroupVisible As Boolean = True
        ' With no comparison window, ListTypeVisible stays True, so the comparison-window pass is
        ' skipped but the UpdateModifiedState call for the comparison side still runs, with -1 as
        ' its form index.
        If idx_confronto <= -1 Then
            GroupVisible = False
        ElseIf IsVectorFlagSet(idx_confronto) = False Then
            ListTypeVisible = False
            GroupVisible = False
        Else
            Compare_Listype = CInt(AppContext.AppState.GridStates(idx_confronto).indice_ultimo_oggetto_selezionato)
            ' GroupVisible stays True only if the two selected objects match under the form's
            ' compare mode: mode 2 compares FactoryName, mode 1 compares byte_inizio.QByte, and
            ' any other mode skips the check.
            Select Case AppContext.AppState.GridStates(Form_Id).CompareMode_Class
                Case 2
                    If AppContext.AppState.CalibrationParams(Form_Id, Indice_Oggetto_visualizzato_confronto).FactoryName <> AppContext.AppState.CalibrationParams(idx_confronto, Compare_Listype).FactoryName Then
                        GroupVisible = False
                    End If

                Case 1
                    If AppContext.AppState.CalibrationParams(Form_Id, Indice_Oggetto_visualizzato_confronto).byte_inizio.QByte <> AppContext.AppState.CalibrationParams(idx_confronto, Compare_Listype).byte_inizio.QByte Then
                        GroupVisible = False
                    End If

            End Select
        End If
        'verifico disponibilità oggetto di confronto
        Confronto_Ok = (ListTypeVisible And idx_confronto > -1)
        'scansiono oggetto in usoe marco le modifiche nella matrice di appoggio
        If Confronto_Ok Then
            ' When the objects do not match, -1 is passed as the secondary form and object, so
            ' UpdateCellColor never uses the cross-form difference colour.
            If Compare_Listype > 0 And GroupVisible Then
                kbp2 = Form_Id
                kbp1 = Indice_Oggetto_visualizzato_confronto
            Else
                kbp2 = -1
                kbp1 = -1
            End If
            ' Bounds come from the comparison window's object, because the comparison grid is the
            ' one being coloured here. Rows run 0..Bp2Count and columns 0..Bp1Count, both
            ' inclusive, with index 0 being the headers.
            max_y = CInt(AppContext.AppState.CalibrationParams(idx_confronto, Compare_Listype).Bp2Count)
            max_x = CInt(AppContext.AppState.CalibrationParams(idx_confronto, Compare_Listype).Bp1Count)
            ' ReDim gives a fresh array, so change marks from an earlier call do not carry over.
            ReDim VectorEdited(max_y, max_x)
            For cix = 0 To max_y
                For ciy = 0 To max_x
                    VectorEdited(cix, ciy) = False
                    ' Example with Bp2Count=2 and Bp1Count=3: cells (0,1)..(0,3) and (1,0),(2,0)
                    ' get the header colour as their unchanged colour, and (1,1)..(2,3) get the
                    ' value colour.
                    If Not (cix = 0 And ciy = 0) Then
                        If (cix = 0 Or ciy = 0) Then
                            Call UpdateCellColor(idx_confronto, kbp2, Compare_Listype, kbp1, cix, ciy, COLORE_INTESTAZIONI, VectorEdited(cix, ciy), ValoriModificati)
                        Else
                            Call UpdateCellColor(idx_confronto, kbp2, Compare_Listype, kbp1, cix, ciy, COLORE_VALORI, VectorEdited(cix, ciy), ValoriModificati)
                        End If
                        If VectorEdited(cix, ciy) Then labela_modificata = True
                    End If
                Next
            Next
            ' With a single column, cell (0,1) is forced to the header colour and marked, so the
            ' repaint loop below always repaints it.
            If max_x = 1 Then
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(idx_confronto, 0, 1, COLORE_INTESTAZIONI)
                VectorEdited(0, 1) = True
            End If

            ' Only cells whose stored colour changed in the loop above are repainted, which keeps
            ' the grid updates to the minimum.
            For cix = 0 To max_y
                For ciy = 0 To max_x
                    If ciy > 0 Or cix > 0 Then
                        If VectorEdited(cix, ciy) Then
                            AppContext.AppState.CalibEditors(idx_confronto).Grid_Filter.SetFilteredCellBackColor(cix, ciy, AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(idx_confronto, cix, ciy))
                        End If

                    End If
                Next
            Next
        End If

        'Valuto se reset del segnale Modificato per il Form d'origine X
        If IsUndoRedo Then Call CalibrationCompare.CompareLogic.UpdateModifiedState(Form_Id, idx_confronto, Indice_Oggetto_visualizzato_confronto, labela_modificata)
        'Valuto se reset del segnale Modificato per il Form d'confronto X
        If ListTypeVisible = True Then Call CalibrationCompare.CompareLogic.UpdateModifiedState(idx_confronto, Form_Id, Compare_Listype, labela_modificata)
        ' Both UpdateModifiedState calls above have already used labela_modificata as set by the
        ' comparison-window pass only. Changes found in the pass below affect only
        ' ValoriModificati and the repaint.
        If IsUndoRedo Then
            '            'scansiono oggetto in usoe marco le modifiche nella matrice di appoggio
            If Indice_Oggetto_visualizzato_confronto > 0 And GroupVisible Then
                ' This pass reverses the roles: the form itself is primary and the comparison
                ' window becomes the secondary used for the difference colour.
                indice_oggetto_selezionato_confronto = idx_confronto
                indice_oggetto_confronto = Compare_Listype
            Else
                indice_oggetto_selezionato_confronto = -1
                indice_oggetto_confronto = -1
            End If
            ' Bounds here come from the form's own displayed object, which can differ in size from
            ' the comparison object.
            max_y = CInt(AppContext.AppState.CalibrationParams(Form_Id, Indice_Oggetto_visualizzato_confronto).Bp2Count)
            max_x = CInt(AppContext.AppState.CalibrationParams(Form_Id, Indice_Oggetto_visualizzato_confronto).Bp1Count)
            ReDim VectorEdited(max_y, max_x)
            For cix = 0 To max_y
                For ciy = 0 To max_x
                    VectorEdited(cix, ciy) = False
                    If Not (cix = 0 And ciy = 0) Then
                        If (cix = 0 Or ciy = 0) Then
                            Call UpdateCellColor(Form_Id, indice_oggetto_selezionato_confronto, Indice_Oggetto_visualizzato_confronto, indice_oggetto_confronto, cix, ciy, COLORE_INTESTAZIONI, VectorEdited(cix, ciy), ValoriModificati)
                        Else
                            Call UpdateCellColor(Form_Id, indice_oggetto_selezionato_confronto, Indice_Oggetto_visualizzato_confronto, indice_oggetto_confronto, cix, ciy, COLORE_VALORI, VectorEdited(cix, ciy), ValoriModificati)
                        End If
                        If VectorEdited(cix, ciy) Then labela_modificata = True
                    End If
                Next
            Next
            If max_x = 1 Then
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(Form_Id, 0, 1, COLORE_INTESTAZIONI)
                VectorEdited(0, 1) = True
            End If

            For cix = 0 To max_y
                For ciy = 0 To max_x
                    If ciy > 0 Or cix > 0 Then
                        If VectorEdited(cix, ciy) Then
                            AppContext.AppState.CalibEditors(Form_Id).Grid_Filter.SetFilteredCellBackColor(cix, ciy, AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Form_Id, cix, ciy))
                        End If
                    End If
                Next
            Next
            ' The editor is refreshed only after its own grid was recoloured, which happens on
            ' undo or redo.
            Call CalibrationCleanup.DeviceHelper.RefreshEditor(AppContext.AppState.CalibEditors(Form_Id))
        End If


        ' CompareWithReference runs after the colouring unless the caller is already inside a
        ' comparison.
        If Bool_Comparazione = False Then Call CalibrationCompare.CompareLogic.CompareWithReference(Form_Id, Indice_Oggetto_visualizzato_confronto, True)
        ' Flags the form's grid for a forced refresh on every path that gets past the early exits.
        AppContext.AppState.GridStates(Form_Id).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Sets the stored colour of cell (r, c) of form Form_Primario and records the cell's signed
    ''' difference from its default. Colore_modificato becomes True when the stored colour changes;
    ''' MemoColoreModificato becomes True only when that change is to a plus or minus colour.
    ''' Neither flag is ever cleared here, so callers must reset them.
    ''' </summary>
    Public Sub UpdateCellColor(ByVal Form_Primario As Integer, ByVal False_Secondario As Integer, ByVal Index_Primario As Integer, ByVal Index_Secondario As Integer, ByVal r As Integer, _
    ByVal c As Integer, ByVal Colore_nomodifica As System.Drawing.Color, ByRef Colore_modificato As Boolean, ByRef MemoColoreModificato As Boolean)
        Dim PercentualeModifica, Valore_PC As Integer
        If Form_Primario = -1 Then Exit Sub
        Valore_PC = 0
        ' When a reference calibration is loaded, the default is read from the reference's slot;
        ' otherwise it is read from the form's own default vector.
        If AppContext.AppState.GridStates(Form_Primario).ReferenceCalibrationLoaded = True Then
            Valore_PC = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(AppContext.AppState.GridStates(Form_Primario).ReferenceCalibrationIndex, r, c)
        Else : Valore_PC = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(Form_Primario, r, c)
        End If
        ' The stored value is a plain difference, not a percentage. For example, displayed 103 and
        ' default 100 give 3, and displayed 97 gives -3.
        PercentualeModifica = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Primario, r, c) - Valore_PC
        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_differenza_da_reference(Form_Primario, r, c, PercentualeModifica)
        ' A value equal to its default can still be coloured if it differs from the same cell in
        ' the secondary form. That check runs only when both a secondary form (> -1) and a
        ' secondary object (> 0) are given.
        If Valore_PC = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Primario, r, c) Then
            If False_Secondario > -1 And Index_Secondario > 0 Then
                If AreMemberValuesEqual(Form_Primario, False_Secondario, r, c) = False Then
                    ' Colours are written only when they differ from the stored one, so the change
                    ' flags mark real changes only.
                    If AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Form_Primario, r, c) <> CalibrationCompare.CompareLogic.GetDifferenceColor(False_Secondario) Then
                        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(Form_Primario, r, c, CalibrationCompare.CompareLogic.GetDifferenceColor(False_Secondario))
                        Colore_modificato = True
                    End If
                Else
                    If AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Form_Primario, r, c) <> Colore_nomodifica Then
                        AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(Form_Primario, r, c, Colore_nomodifica)
                        Colore_modificato = True
                    End If
                End If
            Else
                If AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Form_Primario, r, c) <> Colore_nomodifica Then
                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(Form_Primario, r, c, Colore_nomodifica)
                    Colore_modificato = True
                End If
            End If
        Else
            Dim MyColore As System.Drawing.Color
            ' Strictly greater displayed values get the plus colour, and smaller ones the minus
            ' colour; equality was handled above.
            If Valore_PC < AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Primario, r, c) Then
                MyColore = COLORE_MODIFICHE_PLUS
            Else : MyColore = COLORE_MODIFICHE_MINUS
            End If

            If AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Form_Primario, r, c) <> MyColore Then
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_colori(Form_Primario, r, c, MyColore)
                Colore_modificato = True
                MemoColoreModificato = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeroes both the default and displayed vectors of the form over the bounds reported for
    ''' dimensions 2 and 3 of the default vector; the same bounds are applied to the displayed
    ''' vector.
    ''' </summary>
    Public Sub ResetCellValues(ByVal Form_Id As Integer)
        Dim r1, c1 As Integer

        For r1 = 0 To AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(2)
            For c1 = 0 To AppConstants.VectorDisplayHost.VectorDisplayService.UBound_vettore_default(3)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_default(Form_Id, r1, c1, 0)
                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Form_Id, r1, c1, 0)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Repaints the last found cell with black text and its stored back colour. This happens only
    ''' if the form is loaded, an object is selected, the vector flag is set and the cell lies
    ''' inside the data area, that is row 1..Bp2Count and column 1..Bp1Count, never a header.
    ''' </summary>
    Public Sub HighlightFoundCell(ByVal Id As Integer, ByVal Indice_Oggetto As Integer)
        If AppContext.AppState.GridStates(Id).FormLoaded = False Then Exit Sub
        If Indice_Oggetto <= 0 Then Exit Sub
        If IsVectorFlagSet(Id) = True Then
            If AppContext.AppState.GridStates(Id).LastBp2_trovato > 0 And AppContext.AppState.GridStates(Id).LastBp2_trovato <= AppContext.AppState.CalibrationParams(Id, Indice_Oggetto).Bp2Count And (AppContext.AppState.GridStates(Id).LastBp1_trovato > 0 And AppContext.AppState.GridStates(Id).LastBp1_trovato <= AppContext.AppState.CalibrationParams(Id, Indice_Oggetto).Bp1Count) Then
                AppContext.AppState.CalibEditors(Id).Grid_Filter.SetFilteredCellForeColor(AppContext.AppState.GridStates(Id).LastBp2_trovato, AppContext.AppState.GridStates(Id).LastBp1_trovato, Color.Black)
                AppContext.AppState.CalibEditors(Id).Grid_Filter.SetFilteredCellBackColor(AppContext.AppState.GridStates(Id).LastBp2_trovato, AppContext.AppState.GridStates(Id).LastBp1_trovato, AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_colori(Id, AppContext.AppState.GridStates(Id).LastBp2_trovato, AppContext.AppState.GridStates(Id).LastBp1_trovato))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns which .riga entry (2, 3 or 4) holds the conversion parameters for cell
    ''' (Bp2_Corrente, Bp1_Corrente) of the object.
    ''' </summary>
    Public Function ResolveValueSlot(ByVal Form_Id As Integer, ByVal Indice_oggetto As Integer, ByVal _
    Bp2_Corrente As Integer, ByVal Bp1_Corrente As Integer) As Integer
        Dim idx_dimensionalita As Integer
        idx_dimensionalita = 2
        Select Case AppContext.AppState.CalibrationParams(Form_Id, Indice_oggetto).tipondim
            Case 2
                ' For tipondim 2, example cells: (5,0) gives 4, (0,5) gives 3, and both (0,0) and
                ' (5,5) fall through to 2.
                If Bp1_Corrente = 0 And Bp2_Corrente <> 0 Then idx_dimensionalita = 4
                If Bp2_Corrente = 0 And Bp1_Corrente <> 0 Then idx_dimensionalita = 3
                If (Bp2_Corrente = 0 And Bp1_Corrente = 0) Then idx_dimensionalita = 2
            Case Else
                Select Case AppContext.AppState.CalibrationParams(Form_Id, Indice_oggetto).tipo
                    ' For tipo 60 and 61, every cell uses entry 3 whatever its position.
                    Case 60, 61
                        idx_dimensionalita = 3
                    Case Else
                        ' For other types, only row 0 with a nonzero column, for example (0,4),
                        ' uses entry 3; every other cell uses 2.
                        If Bp2_Corrente = 0 And Bp1_Corrente <> 0 Then
                            idx_dimensionalita = 3
                        Else
                            idx_dimensionalita = 2
                        End If
                End Select
        End Select
        ResolveValueSlot = idx_dimensionalita
    End Function

    ''' <summary>
    ''' Returns the displayed and default values of one cell, both converted through Bintoing_X with
    ''' the .riga(Bindimensionalita) parameters, along with their unconverted raw values. Any
    ''' exception is only printed through SuperDebugPrint, so the outputs then keep whatever was
    ''' assigned before the failure.
    ''' </summary>
    Public Sub ReadValueAndDefault(ByVal Form_Id As Integer, ByVal Indice_oggetto As Integer, ByVal Bp2_Corrente As Integer, ByVal Bp1_Corrente As Integer, ByVal Bindimensionalita As Integer, _
    ByRef ValoreVisualizzato As Double, ByRef ValoreDefault As Double, ByRef ValoreVisualizzato_Raw As ULong, ByRef ValoreDefault_Raw As ULong)
        Try
            Dim Valore_Ex, Valore_Default As ULong
            With AppContext.AppState.CalibrationParams(Form_Id, Indice_oggetto)
                ' For virtual breakpoints outside entry 2, the displayed value is returned
                ' unconverted in ValoreVisualizzato and in both raw outputs. ValoreDefault is left
                ' unassigned on this path.
                If .BpVirtuali Then
                    If Bindimensionalita <> 2 Then
                        Valore_Default = CByte(AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Id, Bp2_Corrente, Bp1_Corrente))
                        ValoreVisualizzato = Valore_Default
                        ValoreVisualizzato_Raw = Valore_Default
                        ValoreDefault_Raw = Valore_Default
                        Exit Sub
                    End If
                End If
                ' One-byte variables go through CByte, which raises an overflow for stored values
                ' outside 0..255; that error lands in the Catch below.
                If .BytesSingolaVar = 1 Then
                    Valore_Ex = CByte(AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Id, Bp2_Corrente, Bp1_Corrente))
                    ValoreVisualizzato = Bintoing_X(Valore_Ex, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                    Valore_Default = CByte(AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(Form_Id, Bp2_Corrente, Bp1_Corrente))
                    ValoreDefault = Bintoing_X(Valore_Default, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                    ValoreVisualizzato_Raw = Valore_Ex
                    ValoreDefault_Raw = Valore_Default
                Else
                    ' Wider variables keep only the low 32 bits of the stored value before
                    ' conversion, and the masked value is also what the raw outputs return.
                    Valore_Ex = CULng(AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Form_Id, Bp2_Corrente, Bp1_Corrente) And &HFFFFFFFFL)
                    ValoreVisualizzato = Bintoing_X(Valore_Ex, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                    Valore_Default = CULng(AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(Form_Id, Bp2_Corrente, Bp1_Corrente) And &HFFFFFFFFL)
                    ValoreDefault = Bintoing_X(Valore_Default, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                    ValoreVisualizzato_Raw = Valore_Ex
                    ValoreDefault_Raw = Valore_Default
                End If
            End With
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the displayed value of one cell with the parameters of its own .riga slot and
    ''' writes it through WriteRangeCell. The write happens only when the form's vector flag is set
    ''' or newIndexMatrix is True.
    ''' </summary>
    Public Sub WriteCellValue(ByVal FormId As Integer, ByVal _
    Bp2_Corrente As Integer, ByVal Bp1_Corrente As Integer, ByVal Indice_oggetto As Integer, Optional ByVal newIndexMatrix As Boolean = False)
        Dim ValoreLetto As Double
        Dim ValoreLetto_ex As ULong
        Dim ValoreLetto_unsigned As Byte
        Dim BindimensionalitaAttuale As Integer = ResolveValueSlot(FormId, Indice_oggetto, Bp2_Corrente, Bp1_Corrente)
        With AppContext.AppState.CalibrationParams(FormId, Indice_oggetto)
            ' Virtual breakpoint cells outside entry 2 are never written.
            If .BpVirtuali = True Then
                If BindimensionalitaAttuale <> 2 Then Exit Sub
            End If
            If .BytesSingolaVar = 1 Then
                ValoreLetto_unsigned = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(FormId, Bp2_Corrente, Bp1_Corrente)
                ValoreLetto = Bintoing_X(ValoreLetto_unsigned, .riga(BindimensionalitaAttuale).ParaDes1, .riga(BindimensionalitaAttuale).ParaDes2, .riga(BindimensionalitaAttuale).ParaDes3, .riga(BindimensionalitaAttuale).ParaDes4, .BytesSingolaVar, .Signed)
            Else
                ValoreLetto_ex = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(FormId, Bp2_Corrente, Bp1_Corrente)
                ValoreLetto = Bintoing_X(ValoreLetto_ex, .riga(BindimensionalitaAttuale).ParaDes1, .riga(BindimensionalitaAttuale).ParaDes2, .riga(BindimensionalitaAttuale).ParaDes3, .riga(BindimensionalitaAttuale).ParaDes4, .BytesSingolaVar, .Signed)
            End If
            ' Unlike ReadValueAndDefault, no 32-bit mask is applied here before conversion.
            If IsVectorFlagSet(FormId) = True Or newIndexMatrix = True Then WriteRangeCell(FormId, Bp2_Corrente, Bp1_Corrente, ValoreLetto, Indice_oggetto, BindimensionalitaAttuale)
        End With
    End Sub

    ''' <summary>
    ''' Returns the converted display value of cell (r1, c). Unlike WriteCellValue, it does not skip
    ''' virtual breakpoint cells.
    ''' </summary>
    Public Function ReadCellValue(ByVal Id As Integer, ByVal r1 As Integer, ByVal c As Integer, ByVal indice_oggetto As Integer) As Double
        Dim ValoreLetto As Double = 0
        Dim ValoreLetto_Unsigned As Byte
        Dim ValoreLetto_Ex As ULong
        Dim Bindimensionalita As Integer = ResolveValueSlot(Id, indice_oggetto, r1, c)
        With AppContext.AppState.CalibrationParams(Id, indice_oggetto)
            ' The one-byte path assigns to a Byte, so the implicit conversion allowed by Option
            ' Strict Off raises an overflow for stored values above 255.
            If .BytesSingolaVar = 1 Then
                ValoreLetto_Unsigned = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Id, r1, c)
                ReadCellValue = Bintoing_X(ValoreLetto_Unsigned, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                Exit Function
            Else
                ValoreLetto_Ex = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(Id, r1, c)
                ReadCellValue = Bintoing_X(ValoreLetto_Ex, .riga(Bindimensionalita).ParaDes1, .riga(Bindimensionalita).ParaDes2, .riga(Bindimensionalita).ParaDes3, .riga(Bindimensionalita).ParaDes4, .BytesSingolaVar, .Signed)
                Exit Function
            End If
        End With

    End Function

    ''' <summary>
    ''' For every loaded form, hides BUTTON21 and shows it again only when the form's vector flag is
    ''' set and its selected object has tipondim 1 or 2.
    ''' </summary>
    Public Sub UpdateToolbarVisibility()
        Dim s1 As Integer
        For s1 = 0 To CShort(UBound(AppContext.AppState.GridStates))
            If AppContext.AppState.GridStates(s1).FormLoaded = True Then
                AppContext.AppState.CalibEditors(s1).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(s1).ToolStripVettore.Items("BUTTON21"), False)
                If IsVectorFlagSet(s1) = True Then
                    If AppContext.AppState.GridStates(s1).indice_ultimo_oggetto_selezionato > 0 Then
                        Select Case AppContext.AppState.CalibrationParams(s1, AppContext.AppState.GridStates(s1).indice_ultimo_oggetto_selezionato).tipondim
                            Case 1, 2
                                AppContext.AppState.CalibEditors(s1).SetToolbarItemVisibility(AppContext.AppState.CalibEditors(s1).ToolStripVettore.Items("BUTTON21"), True)
                                ' TargetForExport is reset only on this branch; forms that do not
                                ' reach it keep their previous value.
                                AppContext.AppState.GridStates(s1).TargetForExport = -1
                                Dim iComPAREfORM As Integer = AppContext.AppState.GridStates(s1).finestra_confronto
                                If iComPAREfORM > -1 Then
                                    Dim iComPAREoBJECT As Integer = AppContext.AppState.GridStates(iComPAREfORM).indice_ultimo_oggetto_selezionato
                                    If iComPAREoBJECT > 0 Then
                                        ' The comparison window becomes the export target only if
                                        ' its selected object has the same tipondim as this form's
                                        ' object.
                                        If AppContext.AppState.CalibrationParams(iComPAREfORM, AppContext.AppState.GridStates(iComPAREfORM).indice_ultimo_oggetto_selezionato).tipondim = AppContext.AppState.CalibrationParams(s1, AppContext.AppState.GridStates(s1).indice_ultimo_oggetto_selezionato).tipondim Then
                                            AppContext.AppState.GridStates(s1).TargetForExport = iComPAREfORM
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Next
    End Sub

End Module
End Namespace
