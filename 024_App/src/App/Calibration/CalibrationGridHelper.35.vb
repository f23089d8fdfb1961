' Colours the breakpoint grid of the object selected in a calibration window by comparing each
' cell's displayed value with its default value and, optionally, with the object selected in a
' linked comparison window. It also converts raw cell values into scaled values.
' ApplyComparisonHighlight drives ColorCell over every cell of the comparison window and of the
' window itself. ColorCell stores each cell's colour in
' ApplicationModule.ContentArray.Vettore_colori, and only cells whose colour changed are repainted
' through Grid_Filter. The scaling helpers read Vettore_visualizzato and Vettore_default and
' convert them through the object's riga row chosen by GetDataTypeCode. All state lives in the
' AppState.CalibrationGlobals arrays and in ContentArray, indexed by window number.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStop
Imports DevComponents.Editors
Imports RemoteDeviceManagementInterface.IRDMProvider
Imports CalneZa.ECTConst
Imports RemotableChartValueGetSetInterface.IChartRemotableClientInterface
Imports RemotableChartValueGetSetStartStop.RemotableChartValueGetSetStartStop
Imports System.Reflection.Emit
Imports DorroLio
Imports System.Runtime.InteropServices
Imports CalneZa
Imports TalvaLor.TalvaLorModule
Imports CalibrationEditor
Imports Calibration.Comparison

Namespace App.Calibration
Partial Friend Module CalibrationGridHelper

    ''' <summary>
    ''' Recolours the selected object's grid in the comparison window (if any) and, when
    ''' bMemorizza_per_DmSupport is set, in this window too. skipFormUpdating is handed to ColorCell
    ''' as bcambiato_default, so on return it is True only if some cell differs from its default and
    ''' its stored colour had to change.
    ''' </summary>
    Sub ApplyComparisonHighlight(ByVal ind_calibr As Integer, ByVal bMemorizza_per_DmSupport As Boolean, ByRef skipFormUpdating As Boolean, ByVal bIsSlaveDevice As Boolean)
        Dim k, kk As Integer
        Dim finestra_confronto As Integer
        Dim tmp_bool_vettore(,) As Boolean
        Dim lastIndOgg As Integer
        Dim finestra_confronto_pass1, finestra_confronto_pass2 As Integer
        Dim bPresenze_modifiche_x_finestra_confronto As Boolean = False
        skipFormUpdating = False
        ' With the vector flag clear, the method returns before touching any colour or marker, and
        ' skipFormUpdating is left False.
        If Not IsVectorFlagSet(ind_calibr) Then
            Return
        End If


        lastIndOgg = AppState.CalibrationGlobals.Calibrations(ind_calibr).indice_ultimo_oggetto_selezionato
        ' Object indices start at 1 everywhere in this module, so 0 means nothing is selected and
        ' there is nothing to compare.
        If lastIndOgg = 0 Then
            Return
        End If

        finestra_confronto = AppState.CalibrationGlobals.Calibrations(ind_calibr).finestra_confronto
        Dim OnlineEditing_OggLastColCalibSrc_Codice_intero As Integer
        Dim bOggettiCompatibili As Boolean = True
        Dim bFinestraConfrontoValida As Boolean = True
        If (finestra_confronto > -1) Then
            If Not IsVectorFlagSet(finestra_confronto) Then
                bFinestraConfrontoValida = False
                bOggettiCompatibili = False
            Else
                OnlineEditing_OggLastColCalibSrc_Codice_intero = AppState.CalibrationGlobals.Calibrations(finestra_confronto).indice_ultimo_oggetto_selezionato

                If OnlineEditing_OggLastColCalibSrc_Codice_intero > 0 Then
                ' CompareMode_Class 2 matches objects by FactoryName and 1 by byte_inizio.QByte.
                ' Any other mode leaves bOggettiCompatibili True without a check.
                Select Case AppState.CalibrationGlobals.Calibrations(ind_calibr).CompareMode_Class
                    Case 2
                        If AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(lastIndOgg).FactoryName <> AppState.CalibrationGlobals.Calibrations(finestra_confronto).OGGETTI_ARRAY(OnlineEditing_OggLastColCalibSrc_Codice_intero).FactoryName Then
                            bOggettiCompatibili = False
                        End If


                    Case 1
                        If (AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(lastIndOgg).byte_inizio.QByte <> AppState.CalibrationGlobals.Calibrations(finestra_confronto).OGGETTI_ARRAY(OnlineEditing_OggLastColCalibSrc_Codice_intero).byte_inizio.QByte) Then
                            bOggettiCompatibili = False
                        End If
                End Select
                End If
            End If
        Else
            bOggettiCompatibili = False
        End If

        If bFinestraConfrontoValida Then
            ' The comparison-window pass needs both a window and a selected object there, because
            ' its grid size comes from that object.
            If (finestra_confronto > -1) And (OnlineEditing_OggLastColCalibSrc_Codice_intero > 0) Then
                If bOggettiCompatibili Then
                    ' When the objects are compatible, this window and its object become the
                    ' counterpart for ColorCell, so equal-to-default cells that differ from this
                    ' window get the difference colour. With -1 the counterpart is disabled and
                    ' only default-vs-displayed decides.
                    finestra_confronto_pass1 = ind_calibr
                    finestra_confronto_pass2 = lastIndOgg
                Else
                    finestra_confronto_pass1 = -1
                    finestra_confronto_pass2 = -1
                End If

                ' kk comes from Bp2Count (rows) and k from Bp1Count (columns). The ReDim bounds
                ' are inclusive, with row 0 and column 0 as headers. For example, Bp2Count 3 and
                ' Bp1Count 4 give a 4x5 array: corner (0,0) is skipped, 7 header cells are
                ' coloured, and 12 value cells are coloured.
                kk = AppState.CalibrationGlobals.Calibrations(finestra_confronto).OGGETTI_ARRAY(OnlineEditing_OggLastColCalibSrc_Codice_intero).Bp2Count
                k = AppState.CalibrationGlobals.Calibrations(finestra_confronto).OGGETTI_ARRAY(OnlineEditing_OggLastColCalibSrc_Codice_intero).Bp1Count

                ReDim tmp_bool_vettore(kk, k)
                For j As Integer = 0 To kk
                    For i As Integer = 0 To k
                        tmp_bool_vettore(j, i) = False
                        If Not ((j = 0) And (i = 0)) Then
                            If ((j = 0) Or (i = 0)) Then
                                ColorCell(finestra_confronto, finestra_confronto_pass1, OnlineEditing_OggLastColCalibSrc_Codice_intero, finestra_confronto_pass2, j, i, COLORE_INTESTAZIONI, tmp_bool_vettore(j, i), skipFormUpdating)
                            Else
                                ColorCell(finestra_confronto, finestra_confronto_pass1, OnlineEditing_OggLastColCalibSrc_Codice_intero, finestra_confronto_pass2, j, i, COLORE_VALORI, tmp_bool_vettore(j, i), skipFormUpdating)
                            End If

                            ' tmp_bool_vettore records per cell whether ColorCell changed its
                            ' stored colour. Any single change marks the comparison window as
                            ' having modifications.
                            If tmp_bool_vettore(j, i) Then
                                bPresenze_modifiche_x_finestra_confronto = True
                            End If
                        End If

                    Next
                Next

                ' With a single column, header cell (0,1) is forced to the header colour and
                ' flagged, so the repaint loop below always paints it.
                If k = 1 Then
                    ApplicationModule.ContentArray.Vettore_colori(finestra_confronto, 0, 1) = COLORE_INTESTAZIONI
                    tmp_bool_vettore(0, 1) = True
                End If
                ' Only cells whose colour changed are sent to Grid_Filter, which keeps repainting
                ' to the cells that need it. The corner (0,0) is never painted.
                For j As Integer = 0 To kk
                    For i As Integer = 0 To k
                        If (i > 0 Or j > 0) Then
                            If tmp_bool_vettore(j, i) Then
                                AppState.CalibrationGlobals.CalibrationMenus(finestra_confronto).Grid_Filter.SetFilteredCellBackColor(j, i, ApplicationModule.ContentArray.Vettore_colori(finestra_confronto, j, i))
                            End If
                        End If
                    Next i
                Next j

            End If

        End If

        ' Change markers are updated in both directions, this window against the comparison window
        ' and back. They receive the flag as it stands after the comparison-window pass only,
        ' since this window's own pass runs afterwards.
        If bMemorizza_per_DmSupport Then
            ComparisonHelpers.UpdateChangeMarkers(ind_calibr, finestra_confronto, lastIndOgg, bPresenze_modifiche_x_finestra_confronto)
        End If

        If bFinestraConfrontoValida Then
            ComparisonHelpers.UpdateChangeMarkers(finestra_confronto, ind_calibr, OnlineEditing_OggLastColCalibSrc_Codice_intero, bPresenze_modifiche_x_finestra_confronto)
        End If


        ' This window's own pass mirrors the first one, with the comparison window's object as
        ' counterpart when compatible. lastIndOgg is always above 0 here because of the early
        ' return.
        If bMemorizza_per_DmSupport Then
            If lastIndOgg > 0 And bOggettiCompatibili Then
                finestra_confronto_pass1 = finestra_confronto
                finestra_confronto_pass2 = OnlineEditing_OggLastColCalibSrc_Codice_intero
            Else
                finestra_confronto_pass1 = -1
                finestra_confronto_pass2 = -1
            End If


            ' The names are swapped relative to the first pass: here k holds Bp2Count (rows,
            ' looped by i) and kk holds Bp1Count (columns, looped by j).
            k = AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(lastIndOgg).Bp2Count
            kk = AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(lastIndOgg).Bp1Count

            ReDim tmp_bool_vettore(k, kk)
            For i As Integer = 0 To k
                For j As Integer = 0 To kk
                    tmp_bool_vettore(i, j) = False
                    If Not ((i = 0) And (j = 0)) Then
                        If ((i = 0) Or (j = 0)) Then
                            ColorCell(ind_calibr, finestra_confronto_pass1, lastIndOgg, finestra_confronto_pass2, i, j, COLORE_INTESTAZIONI, tmp_bool_vettore(i, j), skipFormUpdating)
                        Else
                            ColorCell(ind_calibr, finestra_confronto_pass1, lastIndOgg, finestra_confronto_pass2, i, j, COLORE_VALORI, tmp_bool_vettore(i, j), skipFormUpdating)
                        End If

                        If tmp_bool_vettore(i, j) Then
                            bPresenze_modifiche_x_finestra_confronto = True
                        End If
                    End If

                Next
            Next

            ' Same single-column header rule as in the first pass, applied to this window's cell
            ' (0,1).
            If kk = 1 Then
                ApplicationModule.ContentArray.Vettore_colori(ind_calibr, 0, 1) = COLORE_INTESTAZIONI
                tmp_bool_vettore(0, 1) = True
            End If

            For i As Integer = 0 To k
                For j As Integer = 0 To kk
                    If (i > 0 Or j > 0) Then
                        If tmp_bool_vettore(i, j) Then
                            AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).Grid_Filter.SetFilteredCellBackColor(i, j, ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j))
                        End If
                    End If
                Next j
            Next i
            ' The grid state is refreshed only after all changed cells of this window have been
            ' painted.
            CalibrationUi.CalibrationStateReset.RefreshGridState(AppState.CalibrationGlobals.CalibrationMenus(ind_calibr))

        End If

        ' The comparison with the reference calibration is skipped for slave devices.
        If (Not bIsSlaveDevice) Then
            ComparisonHelpers.CompareWithReference(ind_calibr, lastIndOgg, True)
        End If

        ' This is set on every path that gets past the two early returns, whether or not any
        ' colour changed.
        AppState.CalibrationGlobals.Calibrations(ind_calibr).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Picks the stored colour of cell (i,j) in window ind_calibr. Displayed equal to default
    ''' yields colore_memorizzato, or the counterpart's difference colour when a counterpart is
    ''' given and AreCellValuesEqual is False. Displayed differing from default yields the PLUS or
    ''' MINUS colour. Neither flag is ever cleared here, so callers must reset them first.
    ''' </summary>
    Sub ColorCell(ByVal ind_calibr As Integer, ByVal pass_ind_calibr1 As Integer, ByVal ind_ogg_1 As Integer, _
      ByVal pass_ind_ogg_2 As Integer, ByVal i As Integer, ByVal j As Integer, ByVal colore_memorizzato As Color, _
             ByRef bcambiato As Boolean, ByRef bcambiato_default As Boolean)
        ' -1 stands for "no window", so the call does nothing and both flags keep their incoming
        ' values.
        If (ind_calibr = -1) Then
            Exit Sub
        End If

        Dim indice_defo As Integer = 0

        ' When a reference calibration is loaded, defaults come from that calibration's slot in
        ' Vettore_default rather than from this window's own.
        If AppState.CalibrationGlobals.Calibrations(ind_calibr).ReferenceCalibrationLoaded Then
            indice_defo = ApplicationModule.ContentArray.Vettore_default(AppState.CalibrationGlobals.Calibrations(ind_calibr).ReferenceCalibrationIndex, i, j)
        Else
            indice_defo = ApplicationModule.ContentArray.Vettore_default(ind_calibr, i, j)
        End If

        'preso defo dalla tabella
        If (indice_defo = ApplicationModule.ContentArray.Vettore_visualizzato(ind_calibr, i, j)) Then
            'se il valore visualizzato è uguale a quello di default 
            If pass_ind_calibr1 > -1 And pass_ind_ogg_2 > 0 Then                      'se c'è un finestra di confronto
                ' A counterpart is used only when both its window index and its object index are
                ' valid.
                If Not AreCellValuesEqual(ind_calibr, pass_ind_calibr1, i, j) Then  'indirizzo non è presente nella finestra di confronto 
                    'quindi cambio colore
                    If ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) <> ComparisonHelpers.GetDifferenceColor(pass_ind_calibr1) Then
                        ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) = ComparisonHelpers.GetDifferenceColor(pass_ind_calibr1)
                        bcambiato = True
                        'cambio il colore 
                    End If
                Else  'finestra di confronto più del defo invia per ultimo il colore, quindi lo metto a posto
                    ' Equal to the counterpart as well, so the cell takes the colour chosen by the
                    ' caller, either header or value.
                    If ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) <> colore_memorizzato Then
                        ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) = colore_memorizzato
                        bcambiato = True
                    End If
                End If
            Else

                If ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) <> colore_memorizzato Then
                    ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) = colore_memorizzato
                    bcambiato = True
                End If
            End If
        Else                'senn c'è modificato
            Dim Colore As Color

            ' A displayed value above the default gives the PLUS colour, below gives MINUS. For
            ' example, default 10 and displayed 12 gives PLUS, while displayed 8 gives MINUS.
            If indice_defo < ApplicationModule.ContentArray.Vettore_visualizzato(ind_calibr, i, j) Then
                Colore = COLORE_MODIFICHE_PLUS
            Else
                Colore = COLORE_MODIFICHE_MINUS
            End If
            If ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) <> Colore Then

                ApplicationModule.ContentArray.Vettore_colori(ind_calibr, i, j) = Colore
                bcambiato = True
                ' bcambiato_default is raised only in this branch, meaning a cell that differs
                ' from its default was recoloured.
                bcambiato_default = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Inizializzo il vettore
    ''' </summary>
    ''' <param name="ind_calibr"></param>
    Sub ResetVectors(ByVal ind_calibr As Integer)
        ' Zeroes both the default and the displayed values of every cell within the bounds
        ' reported for dimensions 2 and 3. Afterwards each cell equals its default, so ColorCell
        ' treats it as unmodified. Vettore_colori is not touched.
        Dim i, j As Integer

        For i = 0 To ApplicationModule.ContentArray.UBound_vettore_default(2)
            For j = 0 To ApplicationModule.ContentArray.UBound_vettore_default(3)
                ApplicationModule.ContentArray.Vettore_default(ind_calibr, i, j) = 0
                ApplicationModule.ContentArray.Vettore_visualizzato(ind_calibr, i, j) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' colora la cella dell'ultimo valore trovato
    ''' </summary>
    ''' <param name="ind_calibr">indice della finestra</param>
    ''' <param name="indice_ogg">colonna a cui fa riferimento l'oggetto</param>
    Sub HighlightLastFoundCell(ByVal ind_calibr As Integer, ByVal indice_ogg As Integer)
        ' Repaints the last found cell with black text over its stored colour. Both
        ' LastBp2_trovato and LastBp1_trovato must lie in 1..count, so header row and column 0 are
        ' never targeted. For example, with Bp2Count 5 a value of 5 passes, while 0 or 6 skips
        ' painting.
        Dim bBp2_ok As Boolean
        Dim bBp1_ok As Boolean

        If Not AppState.CalibrationGlobals.Calibrations(ind_calibr).FormLoaded Then
            Exit Sub
        End If

        If indice_ogg <= 0 Then
            Exit Sub
        End If


        If IsVectorFlagSet(ind_calibr) Then
            bBp2_ok = AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp2_trovato > 0 And AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp2_trovato <= AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(indice_ogg).Bp2Count
            bBp1_ok = AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp1_trovato > 0 And AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp1_trovato <= AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(indice_ogg).Bp1Count
            If bBp2_ok And bBp1_ok Then
                AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).Grid_Filter.SetFilteredCellForeColor(AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp2_trovato, AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp1_trovato, Color.Black)
                AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).Grid_Filter.SetFilteredCellBackColor(AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp2_trovato, AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp1_trovato, ApplicationModule.ContentArray.Vettore_colori(ind_calibr, AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp2_trovato, AppState.CalibrationGlobals.Calibrations(ind_calibr).LastBp1_trovato))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the riga index used for scaling a cell. With tipondim 2, column-0 cells (ni 0, nj
    ''' not 0) give 4, row-0 cells give 3, and everything else, including (0,0), gives 2. For
    ''' example, nj 3 and ni 0 give 4. Otherwise tipo 60 or 61 gives 3 for every cell, and other
    ''' types give 3 for row-0 cells and 2 elsewhere.
    ''' </summary>
    Function GetDataTypeCode(ByVal ind_calibr As Integer, ByVal indice_ogg As Integer, ByVal nj As Integer, ByVal ni As Integer) As Integer
        Dim il_NJ As Integer = 2
        Dim tipondim As Byte = AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(indice_ogg).tipondim
        If tipondim = 2 Then

            If ni = 0 And nj <> 0 Then
                il_NJ = 4
            Else
                If nj = 0 And ni <> 0 Then
                    il_NJ = 3
                Else
                    il_NJ = 2
                End If
            End If
        Else
            Select Case AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(indice_ogg).tipo
                'Il volume e le var temperatura vanno messe a posto
                Case 60, 61
                    il_NJ = 3
                Case Else
                    If nj = 0 And ni <> 0 Then
                        il_NJ = 3
                    Else
                        il_NJ = 2
                    End If
            End Select
        End If
        Return il_NJ
    End Function
    ''' <summary>
    ''' Ottiene il valore visualizzato e quello di default della cella nj, ni dell'oggetto
    ''' e li trasforma nei relativi valori scalati
    ''' </summary>
    Sub ComputeScaledValues(ByVal Gu As Integer, ByVal indice_ogg As Integer, ByVal nj As Integer, ByVal ni As Integer, ByVal nt As Integer, ByRef zs As Double, ByRef V4 As Double, ByRef Wg As ULong, ByRef Kg As ULong)
        ' Unlike GetScaledValue, nt here is the riga index itself, not an object index. zs and V4
        ' receive the scaled displayed and default values, and Wg and Kg the raw ones.
        Try
            Dim valore_ulong, valore_letto As ULong
            Dim tmp_DescrOggetto As OggettoDescrittoreClass
            tmp_DescrOggetto = AppState.CalibrationGlobals.Calibrations(Gu).OGGETTI_ARRAY(indice_ogg)

            ' For virtual breakpoints outside row 2, the raw displayed byte is returned unscaled
            ' in zs, Wg and Kg. V4 is left unchanged.
            If tmp_DescrOggetto.BpVirtuali Then
                If nt <> 2 Then
                    valore_letto = CByte(ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, ni))
                    zs = valore_letto
                    Wg = valore_letto
                    Kg = valore_letto
                    Exit Sub
                End If
            End If

            If tmp_DescrOggetto.BytesSingolaVar = 1 Then
                ' One-byte variables are narrowed with CByte, which throws for values outside
                ' 0..255. That error lands in the Catch below.
                valore_ulong = CByte(ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, ni))
                zs = tmp_DescrOggetto.riga(nt).Scaling.Bintoing_X(valore_ulong, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
                valore_letto = CByte(ApplicationModule.ContentArray.Vettore_default(Gu, nj, ni))
                V4 = tmp_DescrOggetto.riga(nt).Scaling.Bintoing_X(valore_letto, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
                Wg = valore_ulong
                Kg = valore_letto
            Else
                ' Wider variables keep only the low 32 bits, so -1 becomes 4294967295 before
                ' Bintoing_X receives it together with the Signed flag.
                valore_ulong = CULng(ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, ni) And &HFFFFFFFFL)
                zs = tmp_DescrOggetto.riga(nt).Scaling.Bintoing_X(valore_ulong, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
                valore_letto = CULng(ApplicationModule.ContentArray.Vettore_default(Gu, nj, ni) And &HFFFFFFFFL)
                V4 = tmp_DescrOggetto.riga(nt).Scaling.Bintoing_X(valore_letto, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
                Wg = valore_ulong
                Kg = valore_letto
            End If
            tmp_DescrOggetto = Nothing

        Catch ex As Exception
            ' Errors are only printed. The ByRef outputs may then hold a mix of new and previous
            ' values.
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes a cell's scaled value and pushes it to the display. nt is the object index, and
    ''' the riga row comes from GetDataTypeCode.
    ''' </summary>
    Sub UpdateScaledValue(ByVal Gu As Integer, ByVal nj As Integer, ByVal oi As Integer, ByVal nt As Integer, Optional ByVal bScrivi_anche_se_non_calibrazione As Boolean = False)
        Dim tmp_val_char As Byte
        Dim tmp_val_ulong As ULong
        Dim tmp_val_double As Double
        Dim il_NJ As Integer
        Dim tmp_DescrOggetto As OggettoDescrittoreClass

        il_NJ = GetDataTypeCode(Gu, nt, nj, oi)
        tmp_DescrOggetto = AppState.CalibrationGlobals.Calibrations(Gu).OGGETTI_ARRAY(nt)

        ' Virtual-breakpoint objects are processed only for value cells (code 2), so their header
        ' cells are never rewritten here.
        If Not (tmp_DescrOggetto.BpVirtuali And Not (il_NJ = 2)) Then
            If tmp_DescrOggetto.BytesSingolaVar = 1 Then
                ' The displayed value is narrowed to Byte with no Try around it, so a conversion
                ' failure propagates to the caller.
                tmp_val_char = ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, oi)

                tmp_val_double = tmp_DescrOggetto.riga(il_NJ).Scaling.Bintoing_X(tmp_val_char, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)

            Else
                tmp_val_ulong = ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, oi) And &HFFFFFFFFL

                tmp_val_double = tmp_DescrOggetto.riga(il_NJ).Scaling.Bintoing_X(tmp_val_ulong, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)

            End If
            ' The display is written only when the window's vector flag is set, unless the
            ' optional argument forces it.
            If IsVectorFlagSet(Gu) Or bScrivi_anche_se_non_calibrazione Then
                SetCellDisplayValue(Gu, nj, oi, tmp_val_double, nt, il_NJ)
            End If
        End If
        tmp_DescrOggetto = Nothing
    End Sub
    ''' <summary>
    ''' Performs the same conversion as UpdateScaledValue and returns the result. It ignores
    ''' BpVirtuali and the vector flag and starts from 0.
    ''' </summary>
    Function GetScaledValue(ByVal Gu As Integer, ByVal nj As Integer, ByVal ni As Integer, ByVal nt As Integer) As Double
        Dim tmp_val_char As Byte
        Dim tmp_val_ulong As ULong
        Dim il_NJ As Integer
        Dim tmp_DescrOggetto As OggettoDescrittoreClass

        GetScaledValue = 0
        il_NJ = GetDataTypeCode(Gu, nt, nj, ni)
        tmp_DescrOggetto = AppState.CalibrationGlobals.Calibrations(Gu).OGGETTI_ARRAY(nt)

        If tmp_DescrOggetto.BytesSingolaVar = 1 Then
            tmp_val_char = ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, ni)
            GetScaledValue = tmp_DescrOggetto.riga(il_NJ).Scaling.Bintoing_X(tmp_val_char, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
        Else
            tmp_val_ulong = ApplicationModule.ContentArray.Vettore_visualizzato(Gu, nj, ni) And &HFFFFFFFFL
            GetScaledValue = tmp_DescrOggetto.riga(il_NJ).Scaling.Bintoing_X(tmp_val_ulong, tmp_DescrOggetto.BytesSingolaVar, tmp_DescrOggetto.Signed)
        End If

    End Function
    ''' <summary>
    ''' For every loaded window, the export button BUTTON21 is first hidden and then shown again
    ''' only when the vector flag is set and the selected object's tipondim is 1 or 2.
    ''' </summary>
    Sub UpdateExportSceneButtons()
        For ind_calibr As Integer = 0 To CShort(UBound(AppState.CalibrationGlobals.Calibrations))
            If AppState.CalibrationGlobals.Calibrations(ind_calibr).FormLoaded Then
                'Abilita o disabilita il bottone del toolbar di export scena
                'a seconda che si possa o meno fare una esportazione delle modifiche
                AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).ToolStripVettore.Items("BUTTON21"), False)
                'Prova se è lecito cercare una finestra di confronto per l'esporta scena 

                If IsVectorFlagSet(ind_calibr) Then
                    ' TargetForExport is reset and recomputed only in the tipondim 1 or 2 case.
                    ' Other cases and unloaded windows keep their previous target.
                    Dim indice_ultimo_ogg As Integer = AppState.CalibrationGlobals.Calibrations(ind_calibr).indice_ultimo_oggetto_selezionato
                    If indice_ultimo_ogg > 0 Then
                        Select Case AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(ind_calibr).indice_ultimo_oggetto_selezionato).tipondim
                            Case 1, 2
                                AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(ind_calibr).ToolStripVettore.Items("BUTTON21"), True)
                                AppState.CalibrationGlobals.Calibrations(ind_calibr).TargetForExport = -1
                                Dim soft_version_calibr_comb As Integer = AppState.CalibrationGlobals.Calibrations(ind_calibr).finestra_confronto
                                ' The comparison window becomes the export target only if its
                                ' selected object has the same tipondim as this window's.
                                ' Otherwise TargetForExport stays -1.
                                If soft_version_calibr_comb > -1 Then
                                    Dim indice_ultimo_ogg_comb As Integer = AppState.CalibrationGlobals.Calibrations(soft_version_calibr_comb).indice_ultimo_oggetto_selezionato
                                    If indice_ultimo_ogg_comb > 0 Then
                                        If AppState.CalibrationGlobals.Calibrations(soft_version_calibr_comb).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(soft_version_calibr_comb).indice_ultimo_oggetto_selezionato).tipondim = AppState.CalibrationGlobals.Calibrations(ind_calibr).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(ind_calibr).indice_ultimo_oggetto_selezionato).tipondim Then
                                            AppState.CalibrationGlobals.Calibrations(ind_calibr).TargetForExport = soft_version_calibr_comb
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Next ind_calibr
    End Sub


End Module
End Namespace
