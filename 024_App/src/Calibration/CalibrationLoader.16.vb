' Keeps a calibration table grid consistent with what the device can store, and loads or reloads
' the table and descriptor behind a grid. NormalizeGridCells reads each cell of the selected
' object's value area and its breakpoint row or column. It clamps each number to a range derived
' from the binary encoding and the edit limits, converts it to raw form and back, and pushes the
' raw value to the vector display. It rewrites the cell when the round trip changes its formatted
' text. LoadCalibrationTable reads the selected device's XML into a DataSet, validates it, passes
' it to LoadCalibrationData and runs follow-up steps by table type, while ReloadDescriptor clears
' the grid's loaded state before loading the descriptor and refreshes the UI only on success. All
' three share per-grid state in AppContext.AppState, indexed by Ic.
Imports Nevron.GraphicsCore
Imports CalneZa
Imports CalneZa.StringModule
Imports DevComponents.DotNetBar
Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.BW_descrittori
Imports System.Xml

Namespace Calibration
Partial Module CalibrationLoader


    ''' <summary>
    ''' Normalizes the object at the current position (sequenza_corrente_tabella) of grid Ic's
    ''' Sequenza. The value area (rows and columns from 1) is processed only when the axis is not
    ''' shared. The breakpoint cells (row 0 or 1, and column 0 for tipondim 2) are processed only
    ''' when the object is not equispaced, not an array with shared axes and has no virtual
    ''' breakpoints. Each region goes through the same steps: range, clamp, raw round trip, display
    ''' update, conditional rewrite and tooltip.
    ''' </summary>
    Public Sub NormalizeGridCells(ByVal Ic As Integer)

        ''''''''''''''''''''''''''''''''''''''
        ' croba cell. e fa l'operazione opposta
        ''''''''''''''''''''''''''''''''''''''
        '
        ' potrebbe succedere (ad esempio con FOD) che il componente max resti aggiornato
        ' se non aggiorno la griglia. in quel caso, il giro successivo farò il changed del campo a valore invariato 
        ' risulta in questo caso variato.

        Dim acx As Integer
        Dim MIN, MAX As Double
        Dim FromBinary_MIN, FromBinary_MAX As Double
        Dim Valore As Double
        Dim Bin As Byte
        Dim newBin As ULong
        Dim newtext As String
        Dim indice_oggetto As Integer
        Dim ROW As Integer
        Dim COL As Integer


        indice_oggetto = AppContext.AppState.GridStates(Ic).Sequenza(AppContext.AppState.GridStates(Ic).sequenza_corrente_tabella).indice_oggetto
        ' Index 0 means no object is selected in the current sequence step, so no cell, display
        ' value or memo is touched.
        If indice_oggetto = 0 Then Exit Sub

        With AppContext.AppState.CalibrationParams(Ic, indice_oggetto)

            ' Any other tipondim leaves the grid unchanged. Of the two accepted values, 2 is the
            ' one that also gets the column 0 breakpoint pass further down.
            If .tipondim <> 1 And .tipondim <> 2 Then Exit Sub
            '''''''''''''''''''''''''''''''''''''''
            ' solo ingegneristico ...
            '''''''''''''''''''''''''''''''''''''''

            If .AsseCondiviso = False Then
                '''''''''''''''''''''''''''''''
                ' asse x o x e y
                '''''''''''''''''''''''''''''''
                acx = ResolveValueSlot(Ic, indice_oggetto, 1, 1)
                ' acx picks which riga entry supplies the conversion parameters, Format and edit
                ' limits for this region. The object index is also stored as the last modified
                ' one, a memo that ReloadDescriptor resets to 0.
                AppContext.AppState.GridStates(Ic).MEMO_indice_oggetto_modificato = indice_oggetto
                MIN = 9999999999999.0#
                MAX = -9999999999999.0#

                ' MinMaxIngCalcolato is given the four ParaDes parameters and the storage
                ' description (BytesSingolaVar, QBit, Signed, FloatValue) and returns two bounds
                ' in FromBinary_MIN and FromBinary_MAX. These bounds are not guaranteed to be in
                ' order, hence the swap below.
                MinMaxIngCalcolato(.riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, FromBinary_MIN, FromBinary_MAX, 0, 0)

' The bounds are put in order: FromBinary_MIN = 100 with FromBinary_MAX = -50 gives MIN = -50 and
' MAX = 100. Equal bounds end the same on either branch, so the starting values set just above
' never survive.
If FromBinary_MIN < FromBinary_MAX Then
MIN = FromBinary_MIN
MAX = FromBinary_MAX
Else
MIN = FromBinary_MAX
MAX = FromBinary_MIN
End If

                ' Edit limits can only narrow the range, and they apply only when MinEdit is
                ' strictly below MaxEdit, so equal limits (both 0, say) mean no edit limit.
                ' Continuing the example, MinEdit 0 and MaxEdit 80 turn -50..100 into 0..80, while
                ' MinEdit -200 would leave MIN at -50.
                If .riga(acx).MinEdit <> .riga(acx).MaxEdit And .riga(acx).MinEdit < .riga(acx).MaxEdit Then
                    If MIN < .riga(acx).MinEdit Then MIN = .riga(acx).MinEdit
                    If MAX > .riga(acx).MaxEdit Then MAX = .riga(acx).MaxEdit
                End If


                '''''''''''''''''''''''''''''''
                ' per tutta la tabella
                '''''''''''''''''''''''''''''''

                For ROW = 1 To AppContext.AppState.GridStates(Ic).GridTotRows
                    ' Rows and columns start at 1, so row 0 and column 0 are left to the
                    ' breakpoint passes below.
                    For COL = 1 To AppContext.AppState.GridStates(Ic).GridTotCols

                        Valore = ParseValueAfterSeparator(AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(ROW, COL))

                        '''''''''''''''''''''''''''''''
                        ' applico il limite ingegneristico
                        ''''''''''''''''''''''''''''''''''''

                        If Valore > MAX Then
                            ' In the value area an out-of-range cell is written back at once: 95
                            ' against MAX 80 becomes 80. The later format comparison re-reads the
                            ' cell, so it compares against this rewritten text rather than what
                            ' the user typed.
                            Valore = MAX
                            WriteRangeCell(Ic, ROW, COL, Valore, indice_oggetto, acx)
                        End If
                        If Valore < MIN Then
                            Valore = MIN
                            WriteRangeCell(Ic, ROW, COL, Valore, indice_oggetto, acx)
                        End If

                        '''''''''''''''''''''''''''''''
                        ' applico il limite bin
                        ''''''''''''''''''''''''''''''''
                        ' calcolo bin
                        ' scrittura di Bin in tabella
                        If .BytesSingolaVar = 1 Then
                            ' For one-byte variables the raw result is held in a Byte. Wider ones
                            ' use a ULong that goes through RawToInt32 before reaching the display
                            ' service. Converting the raw value back with Bintoing_X gives the
                            ' engineering value the stored raw value stands for, which is what
                            ' gets formatted and compared.
                            Bin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                            ' The display receives the raw value at the same row and column as the
                            ' grid cell it came from.
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, ROW, COL, CInt(Bin))
                            Valore = Bintoing_X(Bin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)
                        Else
                            newBin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                            AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, ROW, COL, RawToInt32(newBin))
                            Valore = Bintoing_X(newBin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)

                        End If
                        '
                        ' verifico se arrotondamento inet può o non può aver cambiato il valore impostato
                        ' da umano... faccio la stringa
                        '
                        ' se il "nuovo" con stessi decimali umani del vecchio è diverso dal vecchio
                        ' allora hai cambiamneto da normalizzazione e devi asg.. il celltext e fare il changed
                        '
                        If FORMATTA_VALORE(Valore, .riga(acx).Format) <> Trim(AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(ROW, COL)) Then
                            ' Only a difference between the round-tripped value, formatted with
                            ' the row's Format, and the trimmed cell text causes a rewrite. If the
                            ' encoding can only represent steps of 0.5 and the user typed 1.2, the
                            ' round trip returns a different number and the cell is rewritten. An
                            ' exactly representable entry that formats to the same text is left
                            ' alone, so the cell is not reported as changed.
                            WriteRangeCell(Ic, ROW, COL, Valore, indice_oggetto, acx)
                        End If
                        ' The tooltip is refreshed for every visited cell, whether or not its text
                        ' changed.
                        UpdateCellTooltip(Ic, ROW, COL, acx)

                    Next

                Next

            End If

            ' This block does not depend on the value pass above. An object with a shared axis
            ' skips the value area and is handled only here.
            If Not .Equispaziato And Not .ArrayConAssiCondivisi And Not .BpVirtuali Then
                '''''''''''''''''
                ' Asse v or u condiviso
                ''''''''''''''''''''''
                Dim index_row_function As Integer = 0


                If .AsseCondiviso Then
                    ' With a shared axis, the tipondim 1 case reads its breakpoints from grid row
                    ' 1 instead of row 0. The Case Else branch uses row 0 regardless.
                    index_row_function = 1
                End If

                '''''''''''''''''''''''''''''''''''''
                ' Asse y o v
                '''''''''''''''''''''''''''''''''''''
                Select Case .tipondim

                    ' For tipondim 1 there is a single breakpoint row, resolved through
                    ' ResolveValueSlot with (index_row_function, 1), so it gets its own riga
                    ' entry, limits and format.
                    Case 1

                        ''''''''''''''''''''''''''''''
                        ' MATRICE CON ASSICONDIVISI
                        '''''''''''''''''
                        ''''''''''''''''''
                        ' Asse y
                        ''''''''''''''''''
                        acx = ResolveValueSlot(Ic, indice_oggetto, index_row_function, 1)
                        AppContext.AppState.GridStates(Ic).MEMO_indice_oggetto_modificato = indice_oggetto

                        MIN = 9999999999999.0#
                        MAX = -9999999999999.0#
                        MinMaxIngCalcolato(.riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, FromBinary_MIN, FromBinary_MAX, 0, 0)

If FromBinary_MIN < FromBinary_MAX Then
MIN = FromBinary_MIN
MAX = FromBinary_MAX
Else
MIN = FromBinary_MAX
MAX = FromBinary_MIN
End If

                        If .riga(acx).MinEdit <> .riga(acx).MaxEdit And .riga(acx).MinEdit < .riga(acx).MaxEdit Then
                            If MIN < .riga(acx).MinEdit Then MIN = .riga(acx).MinEdit
                            If MAX > .riga(acx).MaxEdit Then MAX = .riga(acx).MaxEdit
                        End If

                        ''''''''''''''''''''''''''
                        ' asse x
                        ''''''''''''''''''''''''''

                        For COL = 1 To AppContext.AppState.GridStates(Ic).GridTotCols
                            ' Columns run from 1, so the corner cell at column 0 of this row is
                            ' never normalized by this pass.
                            newtext = AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(index_row_function, COL)
                            ' Any cell whose text contains "MAX" is skipped entirely: no clamp, no
                            ' raw value sent to the display, no rewrite and no tooltip update.
                            If InStr(newtext, "MAX") = 0 Then

                                Valore = ParseValueAfterSeparator(newtext)

                                '''''''''''''''''''''''''''''''
                                ' applico il limite ingegneristico
                                ''''''''''''''''''''''''''''''''''''

                                If Valore > MAX Then Valore = MAX
                                ' Unlike in the value area, clamping here does not write the cell
                                ' at once. A clamped value normally formats differently from the
                                ' typed text, so the comparison below is what writes it back.
                                If Valore < MIN Then Valore = MIN
                                '''''''''''''''''''''''''''''''
                                ' applico il limite bin
                                ''''''''''''''''''''''''''''''''
                                ' calcolo bin
                                ' scrittura di Bin in tabella
                                If .BytesSingolaVar = 1 Then
                                    Bin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                    ' The display receives the raw breakpoint value at the same
                                    ' coordinates used with GetCelltext, row index_row_function
                                    ' and column COL.
                                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, index_row_function, COL, CInt(Bin))
                                    Valore = Bintoing_X(Bin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)
                                Else
                                    newBin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, index_row_function, COL, RawToInt32(newBin))
                                    Valore = Bintoing_X(newBin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)

                                End If
                                ' se arrotondamento inet ha cambato valore imposto da umano
                                ' dichiaro a changed..
                                If FORMATTA_VALORE(Valore, .riga(acx).Format) <> Trim(AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(index_row_function, COL)) Then
                                    WriteRangeCell(Ic, index_row_function, COL, Valore, indice_oggetto, acx)
                                End If

                                UpdateCellTooltip(Ic, index_row_function, COL, acx)
                            End If

                        Next

                    ' Only tipondim 2 can reach this branch, since every other value already
                    ' returned at the start. Its row axis is resolved with (0, 1) and always read
                    ' from row 0, even when the axis is shared.
                    Case Else

                        ''''''''''''''''''
                        ' asse x o u
                        ''''''''''''''''''
                        acx = ResolveValueSlot(Ic, indice_oggetto, 0, 1)
                        AppContext.AppState.GridStates(Ic).MEMO_indice_oggetto_modificato = indice_oggetto
                        MIN = 9999999999999.0#
                        MAX = -9999999999999.0#
                        MinMaxIngCalcolato(.riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, FromBinary_MIN, FromBinary_MAX, 0, 0)

If FromBinary_MIN < FromBinary_MAX Then
MIN = FromBinary_MIN
MAX = FromBinary_MAX
Else
MIN = FromBinary_MAX
MAX = FromBinary_MIN
End If

                        If .riga(acx).MinEdit <> .riga(acx).MaxEdit And .riga(acx).MinEdit < .riga(acx).MaxEdit Then
                            If MIN < .riga(acx).MinEdit Then MIN = .riga(acx).MinEdit
                            If MAX > .riga(acx).MaxEdit Then MAX = .riga(acx).MaxEdit
                        End If

                        ' Same per-cell steps as the tipondim 1 breakpoint pass, applied to row 0.
                        For COL = 1 To AppContext.AppState.GridStates(Ic).GridTotCols
                            newtext = AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(0, COL)
                            If InStr(newtext, "MAX") = 0 Then

                                Valore = ParseValueAfterSeparator(newtext)

                                '''''''''''''''''''''''''''''''
                                ' applico il limite ingegneristico
                                ''''''''''''''''''''''''''''''''''''
                                If Valore > MAX Then Valore = MAX
                                If Valore < MIN Then Valore = MIN

                                '''''''''''''''''''''''''''''''
                                ' applico il limite bin
                                ''''''''''''''''''''''''''''''''
                                ' calcolo bin
                                ' scrittura di Bin in tabella
                                If .BytesSingolaVar = 1 Then
                                    Bin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, 0, COL, CInt(Bin))
                                    Valore = Bintoing_X(Bin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)
                                Else
                                    newBin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                    AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, 0, COL, RawToInt32(newBin))
                                    Valore = Bintoing_X(newBin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)

                                End If
                                ' se arrotondamento inet ha cambato valore imposto da umano
                                ' dichiaro a changed..
                                If FORMATTA_VALORE(Valore, .riga(acx).Format) <> Trim(AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(0, COL)) Then
                                    WriteRangeCell(Ic, 0, COL, Valore, indice_oggetto, acx)
                                End If

                                UpdateCellTooltip(Ic, 0, COL, acx)
                            End If

                        Next

                End Select

                ' For tipondim 2 a second breakpoint set is read from column 0. It is resolved
                ' with (1, 0), so its range and format come from a different riga entry than the
                ' row axis.
                If .tipondim = 2 Then
                    ''''''''''''''
                    ' asse y
                    ''''''''''''''
                    acx = ResolveValueSlot(Ic, indice_oggetto, 1, 0)
                    AppContext.AppState.GridStates(Ic).MEMO_indice_oggetto_modificato = indice_oggetto

                    MIN = 9999999999999.0#
                    MAX = -9999999999999.0#
                    MinMaxIngCalcolato(.riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, FromBinary_MIN, FromBinary_MAX, 0, 0)

If FromBinary_MIN < FromBinary_MAX Then
MIN = FromBinary_MIN
MAX = FromBinary_MAX
Else
MIN = FromBinary_MAX
MAX = FromBinary_MIN
End If

                    If .riga(acx).MinEdit <> .riga(acx).MaxEdit And .riga(acx).MinEdit < .riga(acx).MaxEdit Then
                        If MIN < .riga(acx).MinEdit Then MIN = .riga(acx).MinEdit
                        If MAX > .riga(acx).MaxEdit Then MAX = .riga(acx).MaxEdit
                    End If


                    ' Rows run from 1, so the cell at row 0, column 0 is covered by neither
                    ' breakpoint pass.
                    For ROW = 1 To AppContext.AppState.GridStates(Ic).GridTotRows
                        newtext = AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(ROW, 0)
                        If InStr(newtext, "MAX") = 0 Then

                            Valore = ParseValueAfterSeparator(newtext)

                            '''''''''''''''''''''''''''''''
                            ' applico il limite ingegneristico
                            ''''''''''''''''''''''''''''''''''''
                            If Valore > MAX Then Valore = MAX
                            If Valore < MIN Then Valore = MIN

                            '''''''''''''''''''''''''''''''
                            ' applico il limite bin
                            ''''''''''''''''''''''''''''''''
                            ' calcolo bin
                            ' scrittura di Bin in tabella
                            If .BytesSingolaVar = 1 Then
                                Bin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, ROW, 0, CInt(Bin))
                                Valore = Bintoing_X(Bin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)
                            Else
                                newBin = Ingtobin_X(Valore, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed, False)
                                AppConstants.VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(Ic, ROW, 0, RawToInt32(newBin))
                                Valore = Bintoing_X(newBin, .riga(acx).ParaDes1, .riga(acx).ParaDes2, .riga(acx).ParaDes3, .riga(acx).ParaDes4, .BytesSingolaVar, .Signed)

                            End If
                            ' se arrotondamento inet ha cambato valore imposto da umano
                            ' dichiaro a changed..
                            If FORMATTA_VALORE(Valore, .riga(acx).Format) <> Trim(AppContext.AppState.CalibEditors(Ic).Grid_Filter.GetCelltext(ROW, 0)) Then
                                WriteRangeCell(Ic, ROW, 0, Valore, indice_oggetto, acx)
                            End If
                            UpdateCellTooltip(Ic, ROW, 0, acx)
                        End If

                    Next

                End If

            End If

        End With




    End Sub

    ''' <summary>
    ''' Table types other than the two cases below do nothing. Both handled types read the selected
    ''' device's XML into a fresh DataSet, check it with IsValidTableData and pass it to
    ''' LoadCalibrationData. The follow-up steps then depend on whether CalibrazioneCaricata ended
    ''' up set.
    ''' </summary>
    Public Sub LoadCalibrationTable(ByVal Ic As Integer, Optional ByVal index_descrittore As Integer = 0)


        Dim DirName, BaseName, Extension As String
        ' FALSE_RECALL is only handed to MyReadXML_device_MACRO and is not read again in this
        ' method.
        Dim FALSE_RECALL As Boolean
        Dim ChecksumStart, ChecksumEnd As Integer

        Select Case AppContext.AppState.GridStates(Ic).Base.TabelType

            Case ETabelTypes.NormalTable

                ''''''''''''''''
                ' tabella obsoleta
                ''''''''''''''''''''''''
                DirName = ""
                BaseName = ""
                Extension = ""
                dividi_nome_file(AppContext.AppState.GridStates(Ic).file_tabella, DirName, BaseName, Extension)

                '
                ' passo riferimento a una classe xml che elabora il documento.
                ' a elaborazione ultimata il documento va distrutto
                '
                Dim TAB_DOC As New System.Data.DataSet
                Dim DEVICE_PathAndCompleteName As String = AppContext.AppState.CalibEditors(Ic).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice)
                ' The read is told whether the program is still starting, through Not
                ' InizioProgramma. A failed read or a DataSet that fails IsValidTableData skips
                ' loading silently, with no message raised here.
                If AppContext.AppState.CalibEditors(Ic).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, TAB_DOC, AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice, FALSE_RECALL, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.InizioProgramma, False, False, False) Then
                    If CalibrationIO.TableSession.IsValidTableData(TAB_DOC, False) Then
                        LoadCalibrationData(Ic, TAB_DOC)
                        If AppContext.AppState.GridStates(Ic).CalibrazioneCaricata Then
                            ' In the normal table type, calibratedIndex runs only after a
                            ' successful load and only when the vector flag is set for this grid.
                            If IsVectorFlagSet(Ic) Then
                                CalibrationGrid.CalibrationGridCommands.calibratedIndex(Ic)
                            End If
                        End If
                    End If
                End If
                ' The DataSet is disposed on every path that reaches the end of this Case, whether
                ' or not the read and validation succeeded.
                TAB_DOC.Dispose()


            Case ETabelTypes.CommandDeviceTable

                ''''''''''''''''''''''''
                ' scheda remota
                ''''''''''''''''''''''''

                Dim osame3 As String = ""
                Dim TAB As New System.Data.DataSet
                Dim DEVICE_PathAndCompleteName As String = AppContext.AppState.CalibEditors(Ic).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice)
                osame3 = AppContext.AppState.GridStates(Ic).NomeInCalibrazione
                If AppContext.AppState.CalibEditors(Ic).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, TAB, AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice, FALSE_RECALL, 0, False, False, 0, 0, Not AppConstants.VectorDisplayHost.InizioProgramma, False, False, False) Then
                    If CalibrationIO.TableSession.IsValidTableData(TAB, False) Then
                        LoadCalibrationData(Ic, TAB)
                        If AppContext.AppState.GridStates(Ic).CalibrazioneCaricata Then
                            ' After a successful load the command-device table runs the custom
                            ' double-resolution value update with the loaded DataSet, shows the
                            ' close menu and re-runs the resize handling before the checksum label
                            ' is built.
                            CalibrationIO.TableSession.GridView7Cell_CUSTOM_DOUBLERES_ValueChanged(TAB, Ic, AppContext.AppState.CalibEditors(Ic), True)
                            AppContext.AppState.CalibEditors(Ic).Closemenu2.Visible = True
                            CalibrationIO.TableSession.MyCustomResizeEndFunction(Ic)

                            ' A new OggettoDescrittoreClass and the checksum bounds (both 0 at
                            ' this point) go to LoadChecksumValues first and then, in that order,
                            ' to ShowChecksumLabel.
                            Dim OggettoDescrittore As New OggettoDescrittoreClass
                            Call LoadChecksumValues(Ic, OggettoDescrittore, ChecksumStart, ChecksumEnd, False)
                            Call ShowChecksumLabel(Ic, OggettoDescrittore, ChecksumStart, ChecksumEnd)

                        End If


                    End If
                End If
                TAB.Dispose()
                ' Here calibratedIndex depends only on the vector flag, so unlike the normal table
                ' branch it also runs when the read, validation or load did not succeed.
                If IsVectorFlagSet(Ic) Then
                    CalibrationGrid.CalibrationGridCommands.calibratedIndex(Ic)
                End If

        End Select


    End Sub


    ''' <summary>
    ''' Returns True only when LoadDescriptor succeeds. Before the attempt it clears the
    ''' modified-object memo, the table file name and both loaded flags, and it disables monitoring.
    ''' A failed load therefore leaves the grid marked as not loaded and with no table file.
    ''' </summary>
    Public Function ReloadDescriptor(ByVal Ic As Integer, ByVal forcepath As Boolean) As Boolean

        'ritorna true se tutto ok
        AppContext.AppState.GridStates(Ic).MEMO_indice_oggetto_modificato = 0


        AppContext.AppState.GridStates(Ic).file_tabella = ""



        ''''''''''''''''
        AppContext.AppState.GridStates(Ic).CalibrazioneCaricata = False
        AppContext.AppState.GridStates(Ic).AlberoDescrittoreCaricato = False
        ' attivare monitoraggio ....
        AppContext.AppState.EnableMonitoring(Ic, False)


        ' The descriptor is found from the selected device index and nome_descrittore. forcepath
        ' is passed straight through, with an empty string as the last argument.
        If CalibrationIO.TableSession.LoadDescriptor(Ic, AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice, AppContext.AppState.GridStates(Ic).nome_descrittore, forcepath, "") Then

            ' No table is loaded right after the reset above, so the calibration index label shows
            ' "-".
            AppContext.AppState.CalibEditors(Ic).CalibrationIndex.Text = "-"
            ' The device label shows the device file name without folder or extension: a path
            ' ending in dev1.xml shows dev1.
            AppContext.AppState.CalibEditors(Ic).DeviceName.Text = IO.Path.GetFileNameWithoutExtension(AppContext.AppState.CalibEditors(Ic).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppContext.AppState.GridStates(Ic).device_selezionato_indiceDevice))
            AppContext.AppState.CalibEditors(Ic).DEVICESCELTO.Visible = True
            AppContext.AppState.CalibEditors(Ic).INFOTABELLACARICATA.Visible = True
            ' appena caricato NON ha senso.. abilito solo sullla CalibrazioneOBBLIGATORIA che potrei Non aver caricato
            AppContext.AppState.CalibEditors(Ic).Savetofilemenu2.Enabled = Not AppContext.AppState.GridStates(Ic).NewToBeSaved
            ' appena caricato la chiusura è subito abilitabile
            AppContext.AppState.CalibEditors(Ic).Closemenu2.Visible = True
            ' The tree is rebuilt only after the labels and menus are set. The comparison state,
            ' the calibration state and the workspace export are then updated in that order before
            ' returning True.
            CalibrationViewService.CalibrationTreeBuilder.RefreshTree(Ic, True, True)

            AppContext.AppState.CalibEditors(Ic).ValutaCompare()
            CalibrationEvents.AppState.UpdateCalibrationState(Ic)
            CalibrationEditor.CalibrationWorkspace.ExportWorkspace()
            Return True

        Else

            ' Nothing is restored on failure: file_tabella stays empty, both loaded flags stay
            ' False and monitoring stays disabled.
            Return False


        End If


    End Function


End Module
End Namespace
