' Loads one calibration object, chosen by its index, into a device's grid editor and prepares the
' editor around it. LoadObjectTable2 reads the object's packed 2-byte words in a fixed order: an
' optional 3D reference value, then the Bp1 breakpoints, then the Bp2 breakpoints, then the table
' body. Each raw word goes into both the displayed and the default arrays of ContentArray, and its
' converted value is written into the grid cell. ColorTableHeaders seeds the colour array and the
' header cells before those values arrive. SplitWordToBytes splits an integer into two bytes in
' either order. All state is shared per device through CalibrationGlobals and ContentArray,
' indexed by deviceId, row and column.
Imports CalneZa
Imports AppState


Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Row 0 holds the Bp1 breakpoints, column 0 holds the Bp2 breakpoints, and the cell at (Bp2
    ''' index, Bp1 index) holds the table values. When programmaticamente_flag is True, the final
    ''' reset of the pre-confirm memo and the toolbar state update are skipped.
    ''' </summary>
    Public Sub LoadObjectTable2(ByVal deviceId As Integer, ByVal mdi_id As Integer, Optional ByVal programmaticamente_flag As Boolean = False)
        Dim riga As OggettoDescrittoreClass
        Dim buffer_to_read As UInt64
        Dim valore As Double
        ' The 3D read below runs before any loop assigns i, so i still holds its default 0 there.
        Dim i, j, offset, offset_assoluto As Int32
        Dim reversal_pn As Boolean

        Dim add_sub_name As String

        ' The Integer literal 1 converts to True; the same flag is passed to every packed read.
        Dim visualizza_aree_riscalatura_flag As Boolean = 1
        Dim qstring As String

        '1) Applico il filtro
        CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.ProtonicReversal = (CalibrationGlobals.ColumnCount = 1)

        '2) resetto i label di controllo...
        HideFilterGrid(deviceId)

        '3) Remove infoasscondivisi text
        SetBp3dPanel(deviceId, False, "", "")

        'Rimuovo il pannello info dal fondo della griglia errore
        CalibrationGlobals.CalibrationMenus(deviceId).LayOutVettore.RowStyles.Item(0).Height = 0
        CalibrationGlobals.CalibrationMenus(deviceId).LayOutVettore.Refresh()

        '4) Visualizzo le linee e le colonne Bp della tabella
        LoadObjectDescriptor(deviceId, mdi_id)

        ' The descriptor is loaded first so that the object looked up next, and its breakpoint
        ' counts, are current when they are read.
        ClearAnimationChannelTitles(deviceId)

        ' Every count, format row, start address and type flag used below comes from this entry.
        riga = CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id)

        '5) Visualizzo tutti i lock di controllo per andare poi a visualizzare i LABEL corrispondenti
        SetBreakpointCount(deviceId,
                         riga.Bp2Count, riga.Bp1Count,
                         riga.riga(2).Format
                         )

        '5A) Visualizzo i switch button se necessario
        PlaceholderHookB(deviceId, True)

        'e) Dimensiono la griglia ...
        ResetFilterHeaderHeight(deviceId)

        'Prendo le Dimensioni attuali del vettore per riscalarlo in modo appriopriato !
        CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(riga.Bp2Count, riga.Bp1Count, CalibrationGlobals.Calibrations(deviceId).GridTotRows, CalibrationGlobals.Calibrations(deviceId).GridTotCols)

        ' The vectors are reset after their dimensions are set from the breakpoint counts, and
        ' before any value is stored into them.
        ResetVectors(deviceId)

        ' Header colours are applied before values are written, so the colour array is fully
        ' seeded for this object.
        ColorTableHeaders(deviceId, mdi_id)

        ' The BUTTON04 item is shown only when the calibration is not read-only.
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON04"), Not CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.ReadOnlyFlag)
        Dim toolbarItem As ToolStripItem = CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON04")
        ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(toolbarItem)

        CalibrationGlobals.Calibrations(deviceId).BPModificabileNelVettoreCorrente = True

        'Leggo il 3D DI RIFERIMENTO (se uso la mode senza camp) per evidenziarne la griglia....
        '****************************
        offset = 0
        ' A 3D object stores one extra reference word at the very start of its data. That word is
        ' shown in a panel and in the group text instead of in the grid.
        If riga.ThreeD_type = True Then
            ' Because offset and i are both 0 here, this reads the word at QByte itself.
            If Not ReadPackedValue(deviceId,
                                   CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id),
                                   (riga.byte_inizio.QByte + (i + offset) * 2),
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.Devicename,
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                   buffer_to_read,
                                   visualizza_aree_riscalatura_flag) Then
                ' A failed read is treated as raw 0, so the value shown is the conversion of zero
                ' rather than stale buffer data.
                buffer_to_read = 0
            End If
            ' The reference value is scaled with the format of row 1, while Bp1, Bp2 and the table
            ' use rows 3, 4 and 2.
            valore = ConvertRawValue(buffer_to_read, riga.riga(1), riga.BytesSingolaVar, riga.Signed)

            'Setto il top del grid_filter
            CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.Top = TwipsToPixelsY(CalibrationGlobals.CalibrationMenus(deviceId), CalibrationGlobals.Calibrations(deviceId).GPaneltop)

            'Visualizzazione del valore del ee 3D....
            add_sub_name = riga.riga(1).VarName & " :"
            SetBp3dPanel(deviceId, True, add_sub_name, FORMATTA_VALORE(valore, riga.riga(1).Format))

            UpdateGroupCells(deviceId,
                             mdi_id, "cdesc", _
                             riga.DescrizioneOggetto(CalibrationGlobals.LanguageId + 1) & _
                             " - " & _
                             riga.riga(1).VarName & " :" & _
                             FORMATTA_VALORE(valore, riga.riga(1).Format), Nothing)


            'Nascondo il pannello info in basso alla griglia errore
            CalibrationGlobals.CalibrationMenus(deviceId).LayOutVettore.RowStyles.Item(0).Height = 0
            CalibrationGlobals.CalibrationMenus(deviceId).LayOutVettore.Refresh()

            ' This shifts every following word by one: with a 3D reference, the first Bp1
            ' breakpoint sits at QByte + 2.
            offset = 1

        End If

        '5) Leggo i Bp della linea ######################################################################################
        For i = 0 To riga.Bp1Count - 1
            ' Each element is one word, so element k is read at byte QByte + k*2.
            If Not ReadPackedValue(deviceId,
                                   CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id),
                                   (riga.byte_inizio.QByte + (i + offset) * 2),
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.Devicename,
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                   buffer_to_read,
                                   visualizza_aree_riscalatura_flag) Then
                buffer_to_read = 0
            End If
            valore = ConvertRawValue(buffer_to_read, riga.riga(3), riga.BytesSingolaVar, riga.Signed)

            'Aggiorno il vettore array locale
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(deviceId, 0, i + 1) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)
            ' The displayed and default arrays receive the same raw value, so the defaults match
            ' what was just read.
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(deviceId, 0, i + 1) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)

            'Visualizzo il valore convertito del ee Bp1
            SetCellDisplayValue(deviceId, 0, i + 1, valore, mdi_id, 3)
        Next

        ' After this, offset points at the first Bp2 word: 1 + Bp1Count for 3D objects, or
        ' Bp1Count otherwise.
        offset += riga.Bp1Count


        '4) Leggo i Bp della colonna
        For i = 0 To riga.Bp2Count - 1
            If Not ReadPackedValue(deviceId,
                                   CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id),
                                   (riga.byte_inizio.QByte + (i + offset) * 2),
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.Devicename,
                                   CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                   buffer_to_read,
                                   visualizza_aree_riscalatura_flag) Then
                buffer_to_read = 0
            End If
            ' Failed reads again fall back to zero, as in the Bp1 loop.
            valore = ConvertRawValue(buffer_to_read, riga.riga(4), riga.BytesSingolaVar, riga.Signed)

            'Aggiorno il vettore array locale
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(deviceId, i + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)
            CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(deviceId, i + 1, 0) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)

            'Visualizzo il valore convertito del ee Bp2
            SetCellDisplayValue(deviceId, i + 1, 0, valore, mdi_id, 4)
        Next

        ' offset now points at the first table word, past all breakpoints.
        offset += riga.Bp2Count

        '3) Leggo tutta la tabella *****************************************************************************************
        For i = 1 To riga.Bp2Count
            ' The body is stored row-major, with Bp1 varying fastest.
            For j = 1 To riga.Bp1Count
                offset_assoluto = offset
                offset_assoluto += (i - 1) * riga.Bp1Count
                ' Example for a non-3D object with Bp1Count 3 and Bp2Count 2: offset is 5, so cell
                ' (2,3) is word 5 + 1*3 + 2 = 10, at byte QByte + 20.
                offset_assoluto += (j - 1)
                If Not ReadPackedValue(deviceId,
                                       CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id),
                                       (riga.byte_inizio.QByte + offset_assoluto * 2),
                                       CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.Devicename,
                                       CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(),
                                       buffer_to_read,
                                       visualizza_aree_riscalatura_flag) Then
                    buffer_to_read = 0
                End If
                valore = ConvertRawValue(buffer_to_read, riga.riga(2), riga.BytesSingolaVar, riga.Signed)

                'Aggiorno il vettore array locale
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(deviceId, i, j) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)
                ' BitConverter.GetBytes returns eight bytes for the 64-bit buffer, and ToInt32
                ' takes the first four, which on little-endian machines are its low 32 bits.
                CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(deviceId, i, j) = BitConverter.ToInt32(BitConverter.GetBytes(buffer_to_read), 0)

                'Visualizzo il valore convertito del vettore......****************
                ' La visualizzazione è ok, ma deve essere fatta in funzione del formato settato
                SetCellDisplayValue(deviceId, i, j, valore, mdi_id, 2)

            Next
        Next

        'Intestazione della cella in alto a sinistra ***************************************************************************************
        CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
        ' The corner label names the axes in the order that matches ProtonicReversal. It reads
        ' "Bp1 name \ Bp2 name" when reversal is on, and the opposite order otherwise.
        If CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.ProtonicReversal = True Then
            qstring = " " & Trim(riga.riga(3).VarName) & " \ " & Trim(riga.riga(4).VarName) & " "
        Else
            qstring = " " & Trim(riga.riga(4).VarName) & " \ " & Trim(riga.riga(3).VarName) & " "
        End If
        CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetCelltext(0, 0, qstring, "")

        'pinto l'intestazione della LINEA e della COLONNA dell'MDI selezionato
        For i = 1 To riga.Bp1Count
            ' Header ranges start at 1 because index 0 is the corner cell, which was coloured just
            ' above.
            CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
        Next

        For i = 1 To riga.Bp2Count
            CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetFilteredCellBackColor(i, 0, ECTConst.COLORE_INTESTAZIONI)
        Next

        'Pinto i valori nel grid_filter
        For i = 1 To CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id).Bp2Count

            For j = 1 To CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id).Bp1Count
                ' Only the grid's back colour is set here; the colour array got the value colour
                ' earlier in ColorTableHeaders.
                CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetFilteredCellBackColor(i, j, ECTConst.COLORE_VALORI)
            Next

        Next

        '8) Nello storico che l'oggetto è stato letto...
        riga.GiaLetto = True
        ' Clearing the local reference leaves the array entry in place; later code reads through
        ' OGGETTI_ARRAY directly.
        riga = Nothing

        ' This closes the PlaceholderHookB(deviceId, True) call made before the grid was sized.
        PlaceholderHookB(deviceId, False)

        ' The layout mode is switched only when the vector flag is not already set.
        If IsVectorFlagSet(deviceId) = False Then

            SetLayoutMode(deviceId, True)

        End If

        UpdateGroupBoxText(deviceId, mdi_id)

        '11) Verifica dati scrittura MDI *****
        CalibrationGlobals.CalibrationMenus(deviceId).InfoAssiCondivisi.Text = ""
        ' Scrolling returns to the first Bp2 row, and the memo index is cleared, so no earlier
        ' edit position carries over to the new object.
        CalibrationGlobals.CalibrationMenus(deviceId).Grid_Filter.SetFirstDisplayedBp2(1)
        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(deviceId, mdi_id, True, False)
        CalibrationGlobals.Calibrations(deviceId).MEMO_indice_oggetto_modificato = 0
        ' ************************************************************

        UpdateToolbarAvailability(deviceId, mdi_id)

        'Visualizzo l'aticona X cancellazione multipla off
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON11"), False)

        'Visualizzo l'aticona X cancellazione multpla (vettore) _______________################
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON12"), True)

        'Visualizzo l'aticona X cancellazione multpla (valori vettore default) ______________
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON13"), True)

        'Visualizzo l'icona cambiamento singolo numerico ______________
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON14"), True)

        'Visualizzo l'aticona A\B
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON21"), False)

        ' BUTTON03 is made visible for editable calibrations but is then disabled straight away,
        ' so it shows but cannot be used.
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON03"), Not CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.ReadOnlyFlag)

        'Disabilito on-fly extern animation
        CalibrationGlobals.CalibrationMenus(deviceId).SetToolbarItemEnable(CalibrationGlobals.CalibrationMenus(deviceId).ToolStripVettore.Items.Item("BUTTON03"), False)

        'External Ree: start external animation if tables i/o name is valid
        'Update extern reference on MB1 system
        Dim MB1_add_sub_name As String = CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id).riga(3).StatTabOFactoryName
        ' These are the external names of the Bp1 (row 3) and Bp2 (row 4) variables, checked below
        ' against channel 1's database.
        Dim MB1_add_sub_descr As String = CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id).riga(4).StatTabOFactoryName

        ' And binds tighter than Or, so MB0 tables qualify on their own. MB1 tables qualify only
        ' when both names pass the check and the object is not 3D. VB's And and Or evaluate every
        ' operand, so both name checks run even for MB0.
        If (CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.TabelType = TalvaLor.ENUM_CALIBRATION_ARRAY_MBx.MB0) Or _
            (CalibrationGlobals.Calibrations(deviceId).BasicCalibrationInfo.TabelType = TalvaLor.ENUM_CALIBRATION_ARRAY_MBx.MB1 And _
             CalibrationGlobals.Calibrations(deviceId).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(deviceId).CanaliAnimazioni(1).DbMisBasePuro_get(), MB1_add_sub_name) And _
             CalibrationGlobals.Calibrations(deviceId).ECTCommObj.StoElfNameValidoRigido(CalibrationGlobals.Calibrations(deviceId).CanaliAnimazioni(1).DbMisBasePuro_get(), MB1_add_sub_descr)) And _
             Not CalibrationGlobals.Calibrations(deviceId).OGGETTI_ARRAY(mdi_id).ThreeD_type Then

            ' The reference flag, the active and requested states and the toolbar button are all
            ' set together, so they stay consistent.
            CalibrationGlobals.Calibrations(deviceId).extern_animation_referenceOK = True
            SetAnimationActive(deviceId, True)
            SetAnimationRequested(deviceId, True)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(deviceId)

        Else
            ' 3D or extern reference not ok, set flag to false and disable all commands....
            CalibrationGlobals.Calibrations(deviceId).extern_animation_referenceOK = False
            ' In the other case all three states are cleared and the toolbar is refreshed, so no
            ' animation command stays available.
            SetAnimationActive(deviceId, False)
            SetAnimationRequested(deviceId, False)
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(deviceId)

        End If

        ' The last found breakpoints are reset, so the first lookup on the new object starts from
        ' zero.
        CalibrationGlobals.Calibrations(deviceId).LastBp2_trovato = 0
        CalibrationGlobals.Calibrations(deviceId).LastBp1_trovato = 0

        '# Initialize var source array
        CalibrationGlobals.Calibrations(deviceId).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ' Both animation channels reset their variable source, because the previous object's
        ' sources no longer apply.
        CalibrationGlobals.Calibrations(deviceId).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        UpdateChartVisibility(deviceId, mdi_id)

        ApplyComparisonHighlight(deviceId, True, reversal_pn, False)

        ' The cached last X data for both channels is cleared, so the first new value is never
        ' treated as unchanged.
        CalibrationGlobals.Calibrations(deviceId).LastDatoX_Grid(1) = ""
        CalibrationGlobals.Calibrations(deviceId).LastDatoX_Grid(2) = ""

        'Setto i colori del primo elemento...
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(deviceId, 0, 0) = ECTConst.COLORE_VALORI

        ' Interactive loads reset the pre-confirm memo and refresh the toolbar state; programmatic
        ' loads leave both as they are.
        If programmaticamente_flag = False Then

            ResetPreConfirmMemo(deviceId)
            UpdateToolbarState(deviceId, mdi_id)

        End If

    End Sub

    ''' <summary>
    ''' Splits valore into a low and a high byte and writes them into the first two slots of
    ''' buffer_target. flag_fuori_range reports values whose high part does not fit in one byte.
    ''' </summary>
    Public Sub SplitWordToBytes(ByRef valore As Integer,
                          ByRef buffer_target() As Byte,
                          ByVal virtual_nmode As Boolean,
                          ByRef flag_fuori_range As Boolean)

        ' The flag is cleared first, so callers see False on every successful split.
        flag_fuori_range = False

        ' The low byte is the remainder modulo 256. For 4660 that is 52.
        Dim Min As Byte = CByte(valore Mod 256)
        ' Subtracting the low byte first makes the division exact. For 4660 this gives (4660 - 52)
        ' / 256 = 18.
        Dim Max As Double = (valore - Min) / 256

        If Max > 255 Then
            ' Example: 65536 gives a high part of 256, so the flag is set and buffer_target is
            ' left unchanged.
            flag_fuori_range = True
            Exit Sub
        End If

        ' The division is exact here, so CByte converts a whole number between 0 and 255.
        Dim Max_byte As Byte = CByte((valore - Min) / 256)

        If virtual_nmode = False Then
            ' Without virtual_nmode the high byte comes first: 4660 becomes 18, 52.
            buffer_target(0) = Max_byte
            buffer_target(1) = Min
        Else
            ' With virtual_nmode the low byte comes first: 4660 becomes 52, 18.
            buffer_target(0) = Min
            buffer_target(1) = Max_byte
        End If

    End Sub

    ''' <summary>
    ''' Both loops include index 0, so the header row and column are covered. The range is
    ''' 0..Bp2Count by 0..Bp1Count, matching the grid laid out by LoadObjectTable2.
    ''' </summary>
    Public Sub ColorTableHeaders(ByRef Tabind As Int32, ByVal indice_mdi_num As Int32)
        Dim ind00, ind11 As Integer

        ' Tabind selects the device; it is read here and never assigned.
        For ind00 = 0 To CalibrationGlobals.Calibrations(Tabind).OGGETTI_ARRAY(indice_mdi_num).Bp2Count
            For ind11 = 0 To CalibrationGlobals.Calibrations(Tabind).OGGETTI_ARRAY(indice_mdi_num).Bp1Count

                ' 1) Questa operazione ci permetterà di distinguere tutte le celle ....
                If ind00 = 0 And ind11 = 0 Then

                Else
                    ' Header cells are updated in the colour array and in the grid, with black
                    ' text.
                    If ind00 = 0 Or ind11 = 0 Then
                        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(Tabind, ind00, ind11) = ECTConst.COLORE_INTESTAZIONI
                        CalibrationGlobals.CalibrationMenus(Tabind).Grid_Filter.SetFilteredCellForeColor(ind00, ind11, Color.Black)
                        CalibrationGlobals.CalibrationMenus(Tabind).Grid_Filter.SetFilteredCellBackColor(ind00, ind11, ECTConst.COLORE_INTESTAZIONI)

                    Else
                        ' Value cells are only marked in the colour array here; their grid
                        ' background is painted later by the caller. The corner (0,0) is skipped,
                        ' and LoadObjectTable2 sets its colour separately.
                        CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(Tabind, ind00, ind11) = ECTConst.COLORE_VALORI

                    End If

                End If

            Next
        Next

    End Sub

End Module
End Namespace
