Option Strict Off
Option Explicit On
Namespace PotentiometerCalibration
Module CalibrationTableTools
	'INIZIO X_DISPLAY_POTENZIOMETRI
    Public Structure ParsedLine
        Dim Text As String
        Dim LineType As Short
    End Structure

    Public Structure GridPosition
        Dim Row As Integer
        Dim Column As Integer
    End Structure

    ''' <summary>
    ''' Everything needed to report one committed cell later: the calibration passage with its
    ''' changed-area start and size, and the before/after bytes that WriteAndVerifyBytes recorded
    ''' while writing that cell and its mirrored copies.
    ''' </summary>
    Public Structure PendingWrite
        Dim Passage As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        Dim ModifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo
    End Structure

    Public InitialMode As Integer = 1
    Public InitialState As Integer = 0
    ''' <summary>
    ''' Filled by CommitEditedCell and emptied at the start of each SendCalibrationToDevice, which
    ''' sends every entry only after all writes of the store run have finished.
    ''' </summary>
    Private PendingWrites As New System.Collections.Generic.List(Of PendingWrite)

    ''' <summary>
    ''' Adds a third of the font size, but never less than 12, to the font size. Example: size 9
    ''' gives padding 3, raised to 12, so 21; size 48 gives padding 16, so 64. FillGridFromTable
    ''' uses it for both the column header height and every row height.
    ''' </summary>
    Public Function AddHeaderPadding(ByVal fontSize As Single) As Single
        Dim padding As Single

        padding = fontSize / 3
        If padding < 12 Then
            padding = 12
        End If
        AddHeaderPadding = fontSize + padding
    End Function
    ''' <summary>
    ''' Rebuilds the grid from device memory: one column per BreakPoint1 point, one row per
    ''' BreakPoint2 point, axis values in the headers and data values in the cells, while filling
    ''' the displayed and default raw arrays. It returns True only when every download succeeded and
    ''' the data block was filled. A failed download jumps to ReadDone, which still autosizes and
    ''' restores visibility; an empty DeviceName jumps past that to SkipAll, so the grid stays
    ''' hidden with only its empty columns and rows.
    ''' </summary>
    Public Function FillGridFromTable(ByVal windowIndex As Integer, ByVal control As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByVal grid As CalneZa.DBDataGridView) As Boolean
        Dim result As Boolean
        Dim maxValue As Double
        Dim title As String
        Dim index As Integer
        Dim rowIndex As Integer
        Dim columnIndex As Integer
        Dim byteOffset As Integer
        ' Slots 1 and 2 are used, matching the 1-based byte order that BytesToLong expects; slot 0
        ' is never filled.
        Dim rawBytes(2) As Byte
        Dim rawValue As UInt16
        Dim scaledValue As Double
        Dim bp3Value As Double
        Dim range As Double
        Dim stepValue As Double
        Dim dataBytes As Integer
        Dim bp1Bytes As Integer
        Dim bp2Bytes As Integer
        Dim wasVisible As Boolean
        Dim tableBytes() As Byte
        Dim headerBytes As Integer
        Dim bp1Offset As Integer

        ' Stays False unless control reaches the end of the data and title steps.
        result = False

        'SALVO STATO VISIBILE DELLA GRIGLIA
        wasVisible = grid.Visible

        ' Automatic column sizing is off while columns are rebuilt and is switched back on at
        ' ReadDone, on success and failure alike.
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        grid.ColumnHeadersHeight = CInt(AddHeaderPadding(grid.Font.Size))

        ' Hidden during the rebuild; the final visibility is decided at ReadDone from wasVisible
        ' and IsGridVisible.
        grid.Visible = False

        ' Every data value is read with at least one byte. Both axes start with the same size and
        ' change only for shared-axes tables, whose axes carry their own size.
        dataBytes = pot.NByteSingleValue
        If dataBytes < 1 Then dataBytes = 1
        bp1Bytes = dataBytes
        bp2Bytes = dataBytes
        ApplyHeaderStyle(grid)
        grid.TopLeftHeaderCell.Value = ""
        'RIPULISCO IL DATAGRID
        grid.Rows.Clear()
        grid.Columns.Clear()

        ' Exactly one column is always created first, so a table with BreakPoint1_Count of 0 or 1
        ' still has a column for its single data value; the loop that follows adds columns 2 to
        ' BreakPoint1_Count.
        For columnNumber As Integer = 1 To 1
            grid.Columns.Add(Trim(Str(columnNumber)), "")
            grid.Columns(columnNumber - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(columnNumber - 1).Width = 30
        Next

        ' Rows are created only for a positive BreakPoint2_Count. A table without a second
        ' breakpoint gets count 1 from LoadBreakPoint2Definition, so it still shows one row.
        If pot.BreakPoint2_Count > 0 Then
            grid.Rows.Add(pot.BreakPoint2_Count)
            Dim rowNumber As Integer
            For rowNumber = 0 To grid.Rows.Count - 1
                grid.Rows(rowNumber).Height = CInt(AddHeaderPadding(grid.Font.Size))
            Next
        End If
        Dim columnCount As Integer
        For columnCount = 2 To pot.BreakPoint1_Count
            grid.Columns.Add(Trim(Str(columnCount)), "")
            grid.Columns(columnCount - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(columnCount - 1).Width = 30
        Next

        ' With no device the arrays are not resized and nothing is read, and the function returns
        ' False.
        If pot.DeviceName = "" Then
            GoTo SkipAll
        End If
        ' Both arrays are sized from the breakpoint counts before any value is stored; index 0 of
        ' each dimension receives breakpoint raw values and indices from 1 receive data values.
        pot.Ridimensiona_vettore_visualizzato(pot.BreakPoint2_Count, pot.BreakPoint1_Count)
        pot.Ridimensiona_vettore_default(pot.BreakPoint2_Count, pot.BreakPoint1_Count)

        ' Formula and limit based scalings must be built before the first Bintoing_X call below,
        ' or axis and cell values would be converted with the converters left by the metadata
        ' step.
        LoadScalingsAndLimits(AppContext.AppContext.MainForm, control, pot)

        ' Scratch buffer addressed by table offset: DownloadTableBytes stores each byte at its
        ' offset through TabellaLetByte, and TabellaGetByte reads it back from the same offset.
        ReDim tableBytes(1000000)
        headerBytes = 0
        bp1Offset = 0

        ' Three layouts are handled: a table without BP3 whose axes sit at the data offset or in
        ' shared axes, a BP3 block holding one BP3 value before its own axes and data, and an
        ' equispaced table whose axis values are computed instead of read.
        If Not pot.EquiSpaced Then
            If Not pot.BreakPoint3_Exists Then

                ' Shared-axes tables read BP1 from the shared axis offset and size; otherwise the
                ' BP1 axis begins at DataRow_OffsetByte and uses the data value size.
                If pot.SharedAxesBased Then
                    bp1Offset = pot.BreakPoint1_SA_Offset
                    bp1Bytes = pot.BreakPoint1_SA_NbyteSingleValue
                Else
                    bp1Offset = pot.DataRow_OffsetByte
                End If

                ' Downloads only the BP1 axis. The end byte is inclusive: offset 100 with 8 points
                ' of 2 bytes reads bytes 100 to 115.
                If Not DownloadTableRange(bp1Offset, bp1Offset + (pot.BreakPoint1_Count * bp1Bytes) - 1, control, pot, tableBytes) Then GoTo ReadDone

                index = 0
                While index < pot.BreakPoint1_Count
                    ' A point is one byte, or two bytes joined by BytesToLong in the device's
                    ' LSBMSB order; any other size is read as its first byte only.
                    rawBytes(1) = pot.TabellaGetByte(bp1Offset + (index * bp1Bytes), tableBytes)
                    If bp1Bytes = 2 Then
                        rawBytes(2) = pot.TabellaGetByte(bp1Offset + (index * bp1Bytes) + 1, tableBytes)
                        rawValue = BytesToLong(rawBytes, bp1Bytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                    Else
                        rawValue = rawBytes(1)
                    End If
                    scaledValue = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(rawValue, bp1Bytes, pot.BreakPoint1_Signed)

                    ' The scaled value becomes the column header text, and the raw value goes to
                    ' row 0 of the displayed array at the 1-based column.
                    grid.Columns(index).HeaderText = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint1_Format)
                    pot.vettore_visualizzato_let(0, index + 1, rawValue)
                    index = index + 1
                End While
                ' Only axes stored inside the table push the data start forward; shared axes live
                ' elsewhere, so headerBytes stays 0 for them.
                If Not pot.SharedAxesBased Then
                    headerBytes = headerBytes + (pot.BreakPoint1_Count * bp1Bytes)
                End If

                ' A single-row table has no BP2 axis to read, and its row header stays empty.
                If pot.BreakPoint2_Count > 1 Then
                    Dim bp2Offset As Integer
                    bp2Offset = 0
                    If pot.SharedAxesBased Then
                        bp2Offset = pot.BreakPoint2_SA_Offset
                        bp2Bytes = pot.BreakPoint2_SA_Nbyte
                    Else
                        ' In a table with its own axes, BP2 follows the BP1 axis: data offset 100
                        ' with 8 one-byte BP1 points puts BP2 at 108.
                        bp2Offset = pot.DataRow_OffsetByte + headerBytes
                    End If

                    If Not DownloadTableRange(bp2Offset, bp2Offset + (pot.BreakPoint2_Count * bp2Bytes) - 1, control, pot, tableBytes) Then GoTo ReadDone

                    index = 0
                    While index < pot.BreakPoint2_Count
                        rawBytes(1) = pot.TabellaGetByte(bp2Offset + (index * bp2Bytes), tableBytes)
                        If bp2Bytes = 2 Then
                            rawBytes(2) = pot.TabellaGetByte(bp2Offset + (index * bp2Bytes) + 1, tableBytes)
                            rawValue = BytesToLong(rawBytes, bp2Bytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                        Else
                            rawValue = rawBytes(1)
                        End If
                        scaledValue = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(rawValue, bp2Bytes, pot.BreakPoint2_Signed)
                        grid.Rows(index).HeaderCell.Value = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint2_Format)
                        ' BP2 raw values go to column 0 of the displayed array at the 1-based row.
                        pot.vettore_visualizzato_let(index + 1, 0, rawValue)
                        index = index + 1
                    End While
                    If Not pot.SharedAxesBased Then
                        headerBytes = headerBytes + (pot.BreakPoint2_Count * bp2Bytes)
                    End If
                End If

            Else
                ' A BP3 block starts with one BP3 value of dataBytes bytes, followed by the BP1
                ' axis, the BP2 axis and the data. Example: offset 200, 2-byte values, 4 BP1 and 3
                ' BP2 points give BP3 at 200-201, BP1 at 202-209, BP2 at 210-215 and data from
                ' 216, so headerBytes ends at 16.
                headerBytes = 1 * dataBytes
                bp1Offset = pot.DataRow_OffsetByte
                ' The three areas are downloaded separately, and any failed read ends the fill at
                ' ReadDone with the result still False.
                If Not DownloadTableRange(bp1Offset, bp1Offset + dataBytes - 1, control, pot, tableBytes) Then GoTo ReadDone

                If Not DownloadTableRange(bp1Offset + dataBytes, bp1Offset + dataBytes + (pot.BreakPoint1_Count * bp1Bytes) - 1, control, pot, tableBytes) Then GoTo ReadDone

                If Not DownloadTableRange(bp1Offset + dataBytes + (pot.BreakPoint1_Count * bp1Bytes), bp1Offset + dataBytes + (pot.BreakPoint1_Count * bp1Bytes) + (pot.BreakPoint2_Count * bp2Bytes) - 1, control, pot, tableBytes) Then GoTo ReadDone

                ' DataRow_OffsetByte already points at the current BP3 block, set by
                ' LoadTableForBreakPoint from bp_3d_corrente.
                rawBytes(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte, tableBytes)
                If dataBytes = 2 Then
                    rawBytes(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + 1, tableBytes)
                    rawValue = BytesToLong(rawBytes, dataBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                Else
                    rawValue = rawBytes(1)
                End If
                ' The BP3 value is used only in the grid title.
                bp3Value = pot.BreakPoint3_ScalingOrFormula.scaling.Bintoing_X(rawValue, dataBytes, pot.BreakPoint3_Signed)
                index = 0

                While index < pot.BreakPoint1_Count
                    ' BP1 points are read after the BP3 value, so headerBytes, which holds only
                    ' the BP3 size at this point, is added to each offset.
                    rawBytes(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte + (index * bp1Bytes) + headerBytes, tableBytes)
                    If bp1Bytes = 2 Then
                        rawBytes(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + (index * bp1Bytes) + headerBytes + 1, tableBytes)
                        rawValue = BytesToLong(rawBytes, bp1Bytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                    Else
                        rawValue = rawBytes(1)
                    End If
                    scaledValue = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(rawValue, bp1Bytes, pot.BreakPoint1_Signed)

                    grid.Columns(index).HeaderText = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint1_Format)
                    pot.vettore_visualizzato_let(0, index + 1, rawValue)
                    index = index + 1
                End While
                ' From here headerBytes covers the BP3 value and the BP1 axis, so the BP2 axis is
                ' read after both.
                headerBytes = headerBytes + (pot.BreakPoint1_Count * bp1Bytes)

                ' The BP2 axis was downloaded above in every case, but it is parsed and counted in
                ' headerBytes only when there is more than one row.
                If pot.BreakPoint2_Count > 1 Then

                    index = 0
                    While index < pot.BreakPoint2_Count
                        rawBytes(1) = pot.TabellaGetByte(pot.DataRow_OffsetByte + (index * bp2Bytes) + headerBytes, tableBytes)
                        If bp2Bytes = 2 Then
                            rawBytes(2) = pot.TabellaGetByte(pot.DataRow_OffsetByte + (index * bp2Bytes) + headerBytes + 1, tableBytes)
                            rawValue = BytesToLong(rawBytes, bp2Bytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                        Else
                            rawValue = rawBytes(1)
                        End If
                        scaledValue = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(rawValue, bp2Bytes, pot.BreakPoint2_Signed)
                        grid.Rows(index).HeaderCell.Value = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint2_Format)
                        pot.vettore_visualizzato_let(index + 1, 0, rawValue)
                        index = index + 1
                    End While
                    headerBytes = headerBytes + (pot.BreakPoint2_Count * bp2Bytes)

                End If

            End If

        Else
            ' Equispaced axes take no table bytes. Headers are spread evenly between the scaled
            ' values of raw 0 and raw 255 with one byte. Example: if these scale to 0 and 255 and
            ' there are 6 points, the step is 51 and the headers read 0, 51, 102, 153, 204, 255.
            headerBytes = 0

            maxValue = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(255, 1, pot.BreakPoint1_Signed)
            range = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(255, 1, pot.BreakPoint1_Signed) - pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(0, 1, pot.BreakPoint1_Signed)
            stepValue = range / (pot.BreakPoint1_Count - 1)
            scaledValue = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(0, 1, pot.BreakPoint1_Signed)
            For index = 0 To pot.BreakPoint1_Count - 1
                ' Repeated adding of the step can drift past the top value, so each header is
                ' capped at the scaled value of 255.
                If scaledValue > maxValue Then scaledValue = maxValue
                grid.Columns(index).HeaderText = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint1_Format)
                scaledValue = scaledValue + stepValue
            Next

            ' The row headers of a multi-row equispaced table are built the same way from the BP2
            ' scaling; no raw axis values are stored in the arrays for this layout.
            If pot.BreakPoint2_Count > 1 Then
                maxValue = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(255, 1, pot.BreakPoint2_Signed)
                range = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(255, 1, pot.BreakPoint2_Signed) - pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(0, 1, pot.BreakPoint2_Signed)
                stepValue = range / (pot.BreakPoint2_Count - 1)
                scaledValue = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(0, 1, pot.BreakPoint2_Signed)
                For index = 0 To pot.BreakPoint2_Count - 1
                    If scaledValue > maxValue Then scaledValue = maxValue
                    grid.Rows(index).HeaderCell.Value = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.BreakPoint2_Format)
                    scaledValue = scaledValue + stepValue
                Next
            End If
        End If

        '### CONTENUTO TABELLA
        If Not DownloadTableRange(pot.DataRow_OffsetByte + headerBytes, pot.DataRow_OffsetByte + headerBytes + (pot.BreakPoint2_Count * pot.BreakPoint1_Count * dataBytes) - 1, control, pot, tableBytes) Then GoTo ReadDone
        For rowIndex = 1 To pot.BreakPoint2_Count
            For columnIndex = 1 To pot.BreakPoint1_Count

                ' Offset of a cell, row by row. Example: data offset 100, headerBytes 14, 8
                ' columns of 2 bytes, row 3, column 5 gives 100 + 14 + 2*8*2 + 4*2 = 154.
                byteOffset = pot.DataRow_OffsetByte + headerBytes
                byteOffset = byteOffset + ((rowIndex - 1) * pot.BreakPoint1_Count * dataBytes)
                byteOffset = byteOffset + ((columnIndex - 1) * dataBytes)

                rawBytes(1) = pot.TabellaGetByte(byteOffset, tableBytes)
                If dataBytes = 2 Then
                    rawBytes(2) = pot.TabellaGetByte(byteOffset + 1, tableBytes)
                    rawValue = BytesToLong(rawBytes, dataBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(pot.DeviceName).LSBMSB)
                Else
                    rawValue = rawBytes(1)
                End If

                scaledValue = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(rawValue, dataBytes, pot.DataRow_Signed)

                ' Grid rows and columns are 0-based while the loop counters and array indices are
                ' 1-based.
                grid.Rows(rowIndex - 1).Cells(columnIndex - 1).Value = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, pot.DataRow_Var_Format)

                pot.vettore_visualizzato_let(rowIndex, columnIndex, rawValue)

            Next
        Next
        'TITOLO GRIGLIA
        grid.TopLeftHeaderCell.Style.ForeColor = MelriZaCommonModule.BackgroundColor
        grid.TopLeftHeaderCell.Style.BackColor = MelriZaCommonModule.ForegroundColor

        ' Two-axis title reads " BP2 \ BP1 ", with "(BP3 :value)" appended when BP3 exists, for
        ' example " Speed \ Load(Temp :80) "; a single-row table shows only the BP1 label.
        If pot.BreakPoint2_Count > 1 Then
            title = " "
            title = title & Trim(pot.BreakPoint2_Label) & " \ " & Trim(pot.BreakPoint1_Label)
            If pot.BreakPoint3_Exists = True Then
                title = title & "(" & pot.BreakPoint3_Label & " :" & CalneZa.StringModule.FORMATTA_VALORE(bp3Value, pot.BreakPoint3_Format) & ")"
            End If
            title = title & " "
            grid.TopLeftHeaderCell.Value = title
        Else
            title = " "
            title = title & Trim(pot.BreakPoint1_Label)
            title = title & " "
            grid.TopLeftHeaderCell.Value = title
        End If

        grid.ColumnHeadersDefaultCellStyle.BackColor = MelriZaCommonModule.TextColor
        grid.RowHeadersDefaultCellStyle.BackColor = MelriZaCommonModule.TextColor
        grid.DefaultCellStyle.ForeColor = MelriZaCommonModule.BackgroundColor
        grid.DefaultCellStyle.BackColor = MelriZaCommonModule.ForegroundColor

        ' The default array starts as a copy of everything just read, axes included, so later
        ' edits can be compared against and folded back into it.
        For rowIndex = 0 To pot.BreakPoint2_Count   'riempio i due vettori (visualizzato e default)
            For columnIndex = 0 To pot.BreakPoint1_Count
                pot.vettore_default_let(rowIndex, columnIndex, pot.vettore_visualizzato_get(rowIndex, columnIndex))
            Next
        Next

        ' Mirroring runs after the default copy, so values it copies into the displayed array are
        ' not reflected in the default array.
        MirrorSymmetricArray(windowIndex, control, pot, grid)

        result = True

' Reached on success and on any failed download; both paths autosize the columns and restore
' visibility.
ReadDone:
        grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        ' The grid is shown again only when it was visible before and MelriZaCommonModule.IsGridVisible is
        ' set.
        grid.Visible = wasVisible And MelriZaCommonModule.IsGridVisible

        grid.Refresh()

SkipAll:
        FillGridFromTable = result

    End Function
    '### CARICA SFONDO E COLORE SCRITTE TABELLA POTENZIOMETRO
    Public Sub ApplyHeaderStyle(ByRef grid As CalneZa.DBDataGridView)
        grid.RowHeadersDefaultCellStyle.BackColor = MelriZaCommonModule.TextColor
        grid.ColumnHeadersDefaultCellStyle.BackColor = MelriZaCommonModule.TextColor
    End Sub

    ''' <summary>
    ''' Downloads only when the control names a base database whose static table start address is
    ''' valid; otherwise it returns False without touching the buffer.
    ''' </summary>
    Public Function DownloadTableRange(ByVal startByte As Integer, ByVal endByte As Integer, ByRef control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByRef buffer() As Byte) As Boolean
        DownloadTableRange = False
        If control.DbMisBasePuro_get() = "" Then Exit Function
        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).StaticTableStartAddress.IsOK = False Then Exit Function
        DownloadTableRange = DownloadTableBytes(startByte, endByte, pot, buffer)
    End Function
    ''' <summary>
    ''' Loads the calibration metadata for map 1 and, on success, updates the control's calibration
    ''' passage. When no metadata matches, it sends message code 1150 with the control's passage to
    ''' the main menu, but only if that passage carries a non-blank ECTObjectGUID.
    ''' </summary>
    Public Function ReloadCalibrationControl(ByVal forceReload As Boolean, ByVal windowIndex As Short, ByVal formState As MelriZa.DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal calibrationTypeId As String, ByVal referenceChannel As String, ByVal reportCode As Short, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByRef control As TalvaLor.CtrlWinClass) As Boolean
        Dim mapIndex As Short

        mapIndex = 1

        If LoadCalibrationMetadata(formState, calibrationTypeId, windowIndex, mapIndex, referenceChannel, control, pot) = True Then
            App.DeviceStatus.CalibrationTools.UpdateCalibrationPassage(forceReload, control, reportCode)
            Return True
        Else
            ' ECTObjectGUID is turned into a string and trimmed, so a GUID of only spaces counts
            ' as absent.
            If New String(control.CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(control.CalibrazionePassaggio, 1150, Nothing)
            End If
            Return False
        End If
    End Function
    ''' <summary>
    ''' Locates the editable calibration table for the pot's database, checks the table password
    ''' when one is required, and stores the table start, length, map opening content, flag word
    ''' address and page settings in the pot. Nothing is done while IsGridVisible is False. It
    ''' returns early, leaving the pot unchanged, when an address is invalid, when no editable table
    ''' exists, or when the table found has the same start and length as the one already stored.
    ''' </summary>
    Public Sub LoadCalibrationFromDatabase(ByVal windowIndex As Integer, ByVal databaseName As String, ByVal control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro)

        Dim deviceName As String
        Dim tableStart As CalneZa.AddressS
        Dim wordOffset As Long
        Dim ammStart As CalneZa.AddressS
        Dim wordFlagAddress As CalneZa.AddressS
        Dim wordAddress As CalneZa.AddressS
        Dim tableLength As Integer
        Dim mapIndex As Short
        Dim messageResult As MsgBoxResult
        Dim passwordOk As Boolean
        Dim csiContent As String
        Dim passwordContent As String
        Dim deviceFound As Boolean
        Dim memoryMapRows As System.Data.DataRow()
        Dim downloadRows As System.Data.DataRow()
        Dim uploadRows As System.Data.DataRow()
        Dim editableRows As System.Data.DataRow()
        Dim exportableRows As System.Data.DataRow()
        Dim messageArgs As String()
        Dim checkSkipped As Boolean
        Dim passwordChanged As Boolean
        Dim pageSizeFound As Boolean

        deviceName = ""
        tableStart = New CalneZa.AddressS
        ammStart = New CalneZa.AddressS
        wordFlagAddress = New CalneZa.AddressS
        wordAddress = New CalneZa.AddressS

        If MelriZaCommonModule.IsGridVisible = False Then Exit Sub

        tableLength = 0
        ' setCurrentDtb must succeed first, because every read below uses the dataset it leaves in
        ' FormStates(windowIndex).
        If MelriZaCommonModule.FormStates(windowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, databaseName, AppContext.AppContext.DeviceCatalog) Then

            deviceFound = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, deviceFound, True, True, MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, databaseName, deviceName)
            passwordContent = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoGetPassSt(MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
            csiContent = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)

            ' Only memory-map rows of calibration type 1 are kept, ordered by Counter, and
            ' RicavaInsiemi_download_upload_editable_exportable then splits them into the four row
            ' sets.
            memoryMapRows = MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("MemoryMap").[Select]("CalibrationType=" & Str(CByte(1)), "Counter ASC")

            downloadRows = New System.Data.DataRow() {}
            uploadRows = New System.Data.DataRow() {}
            editableRows = New System.Data.DataRow() {}
            exportableRows = New System.Data.DataRow() {}

            AppContext.AppContext.DeviceCatalog.RicavaInsiemi_download_upload_editable_exportable(memoryMapRows, 1, downloadRows, uploadRows, editableRows, exportableRows)
            ' The AMM start comes from the first memory-map row; it is needed later to place the
            ' flag word relative to the table.
            ammStart = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(MelriZaCommonModule.IsGridVisible, deviceName, memoryMapRows(0), "XA_AMMStartAddress")

            If ammStart.IsOK = False Then Exit Sub

            mapIndex = 1

            'VERIFICA ADDRESS INIZIO ED END AMM X PROCEDERE CON VERIFICA PAROLA
            If editableRows.Length < mapIndex Then
                messageArgs = New String() {Str(mapIndex)}
                messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 31, messageArgs)
                Exit Sub
            End If

            tableStart = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(MelriZaCommonModule.IsGridVisible, deviceName, editableRows(mapIndex - 1), "XA_AMMStartAddress")

            If tableStart.IsOK = False Then Exit Sub

            If AppContext.AppContext.Devices(0).ECTCommObj.GetLunghezzaTabella(MelriZaCommonModule.IsGridVisible, editableRows(mapIndex - 1), deviceName, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", tableLength) = False Then Exit Sub
            ' Tells whether the table needs a password word; when it does, wordFlagAddress
            ' receives the absolute address of the flag word.
            pot.Parola_richiesta = AppContext.AppContext.Devices(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(editableRows(mapIndex - 1), deviceName, CalneZa.EvneZa.ContenutoCampoStpp(csiContent), passwordContent <> "", wordFlagAddress)
            If pot.Parola_richiesta = True Then
                If wordFlagAddress.IsOK = False Then
                    messageArgs = New String(-1) {}
                    messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 32, messageArgs)
                    Exit Sub
                End If
                ' The flag word keeps the same distance below the table start as below the AMM
                ' start. Example: AMM start 4096 and flag 4000 give 96; table start 5000 puts the
                ' word at 4904. A negative result leaves wordAddress initialised instead.
                wordOffset = CLng(ammStart.ReadOnlyAddressValue()) - CLng(wordFlagAddress.ReadOnlyAddressValue())
                If (tableStart.ReadOnlyAddressValue() - wordOffset) >= 0 Then
                    wordAddress.SetAddress(tableStart.ReadOnlyAddressValue() - wordOffset)
                Else
                    wordAddress.Initialize()
                End If
            End If

            ' An unchanged start and length means this table is already loaded, so the password is
            ' not asked again and the pot keeps its settings.
            If pot.NumBytesTabella = tableLength And pot.iniziotabella = tableStart.ReadOnlyAddressValue Then
                Exit Sub
            End If

            passwordOk = False

            If pot.Parola_richiesta = True Then
                checkSkipped = False
                passwordChanged = False
                ' Check_Parola_Tabelle reports through checkSkipped and passwordChanged whether
                ' the check was skipped and whether the password changed.
                If AppContext.AppContext.GridFilterService.Check_Parola_Tabelle(CType(AppContext.AppContext.MainForm, Form).Text, MelriZaCommonModule.IsGridVisible, AppContext.AppContext.Devices(0).ECTCommObj, deviceName, wordAddress.ReadOnlyAddressValue(), mapIndex, AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, False, checkSkipped, passwordChanged) = True Then
                    passwordOk = True

                    ' After a good password the map is opened and its descriptor checked before
                    ' the pot is updated below.
                    AppContext.AppContext.Devices(0).ECTCommObj.ApriMappa(deviceName, passwordContent, mapIndex, MelriZaCommonModule.IsGridVisible)
                    ApplicationRuntime.PollingModule.CheckDescriptorCompatibility(windowIndex, deviceName, 1, mapIndex, wordAddress, control.StoreDescriptorName)

                    If passwordChanged = True Then
                        CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(1, mapIndex, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName())
                    End If
                    control.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True
                Else
                    passwordOk = False
                    ' A skipped check leaves the control's password flag as it was; only a real
                    ' failure clears it.
                    If checkSkipped = False Then
                        control.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = False
                    End If
                End If
            End If
            ' Tables that need no word are accepted as found; tables that need one are stored only
            ' after a good password.
            If pot.Parola_richiesta = False Or passwordOk = True Then

                pot.DeviceName = deviceName

                pot.iniziotabella = tableStart.ReadOnlyAddressValue
                pot.NumBytesTabella = tableLength
                pot.ContenutoCampoPerAperturaMappa = passwordContent
                pot.IndirizzoAssolutoWwTabSelezionata = wordAddress.Clone
                pot.POT_ByteUpdateDelay = CLng(DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(editableRows(mapIndex - 1), ""))
                pot.POT_PageSize = DorroLio.ZenbeDor.PageSizeFromOpenedDatabase(editableRows(mapIndex - 1), "", pageSizeFound)
                pot.ReadOnlyCalibration = DorroLio.ZenbeDor.ReadOnlyFromOpenedDatabase(editableRows(mapIndex - 1))

            End If
        End If

    End Sub
    ''' <summary>
    ''' Reopens the calibration map when IsGridVisible is set and the pot has map opening content,
    ''' moves DataRow_OffsetByte to the start of the current BP3 block when BP3 exists, then refills
    ''' the grid and returns the fill result.
    ''' </summary>
    Public Function LoadTableForBreakPoint(ByVal windowIndex As Integer, ByVal control As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByVal grid As CalneZa.DBDataGridView) As Boolean

        If MelriZaCommonModule.IsGridVisible And pot.ContenutoCampoPerAperturaMappa <> "" Then

            Dim windowTitle As String
            windowTitle = App.DeviceStatus.CalibrationTools.GetWindowTitle(control)

            ApplicationRuntime.PollingModule.OpenCalibrationMap(windowIndex, pot.DeviceName, 1, control.StoreDescriptorName, 1, pot.ContenutoCampoPerAperturaMappa, pot.Parola_richiesta, pot.IndirizzoAssolutoWwTabSelezionata, windowTitle, False)
        End If
        If pot.BreakPoint3_Exists Then
            pot.DataRow_OffsetByte = pot.get_break_3d_byte_inizio(pot.bp_3d_corrente)
        End If

        LoadTableForBreakPoint = FillGridFromTable(windowIndex, control, pot, grid)

    End Function

    ''' <summary>
    ''' Reloads a pot's calibration setup when its table is missing, not loaded, or a reload is
    ''' flagged by PotArrayType 0 on a control with a calibration password. With skipTableLoad False
    ''' the grid is refreshed as well and displayUpdated reports it. Results are kept in the pot and
    ''' control rather than returned.
    ''' </summary>
    Public Sub UpdatePotentiometerTable(ByVal forceReload As Boolean, ByRef control As TalvaLor.CtrlWinClass, ByVal reportCode As Short, Optional ByVal skipTableLoad As Boolean = False, Optional ByRef displayUpdated As Boolean = False)
        displayUpdated = False
        Dim reloaded As Boolean
        Dim windowIndex As Short
        windowIndex = control.windowindex
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)

        ' VB's And binds tighter than Or, so this reads: (PotArrayType is 0 and a password exists)
        ' or no table start yet or the last table load failed.
        If pot.PotArrayType = 0 And App.KnobControl.KnobController.HasCalibrationPassword(control) Or pot.iniziotabella = 0 Or Not pot.tabellaCollegatacaricataCorrettamente Then

            ' A table that was never located must be loaded, so the caller's skip request is
            ' ignored.
            If pot.iniziotabella = 0 Then skipTableLoad = False
            If MelriZaCommonModule.FormStates(windowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, control.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then

                ' The store descriptor may be replaced or cleared here before
                ' HasValidCalibrationType checks it.
                ResolveStoreDescriptor(windowIndex, MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, control)

                If HasValidCalibrationType(MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, control) Then

                    If skipTableLoad = False Then

                        Dim staticTableStart As New CalneZa.AddressS
                        ' The table is located from the database only when the static table start
                        ' is valid and the control has a calibration password.
                        staticTableStart = AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MelriZaCommonModule.IsGridVisible, control.DbMisBasePuro_get(), False, True)

                        If staticTableStart.IsOK And App.KnobControl.KnobController.HasCalibrationPassword(control) Then
                            LoadCalibrationFromDatabase(control.windowindex, control.DbMisCompleto_get(), control, pot)
                        End If

                    End If

                    ' The flag is cleared by LoadCalibrationFromDatabase after a failed password
                    ' check and set by ResetCalibrationPassword.
                    If control.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True Then

                        Dim variableKey As String
                        variableKey = ""

                        ' ELF-based devices identify the variable by factory name and others by
                        ' static table index; the key becomes the reference channel filter in
                        ' LoadCalibrationMetadata.
                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented Then
                            variableKey = Trim(control.VarAddressAndSize.VarSource.FactoryName)
                        Else
                            variableKey = Trim(CStr(control.VarAddressAndSize.VarSource.StaticTableIndex))
                        End If

                        reloaded = ReloadCalibrationControl(forceReload, windowIndex, MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso, Trim(control.StoreDescriptorName), variableKey, reportCode, pot, control)

                        If reloaded = True Then

                            ' BP3 values are read and the nearest block chosen before the display
                            ' update, because FillGridFromTable reads the block chosen by
                            ' bp_3d_corrente.
                            ReadBreakPoint3Values(control)
                            pot.bp_3d_corrente = FindBreakPoint3Index(control)
                            ' "no" markers and cell 0,0 make the next animation pass treat the
                            ' highlight as unknown and paint it again.
                            pot.lastdato1 = "no"
                            pot.lastdato2 = "no"
                            pot.ultimaRigaModificata = 0
                            pot.ultimaColonnaModificata = 0

                            ' With -1, ComputeCorrectedValue and UpdateCellFromRaw do nothing, and
                            ' HighlightActiveCell uses the alarm colour while communication and
                            ' store are active.
                            control.CorrectionTypeDaDDBReadOnly = -1

                            App.KnobControl.KnobController.BindKnobToChannel(control, pot)

                            If skipTableLoad = False Then
                                MelriZaCommonModule.ItemControllers(control.windowindex).UpdatePotentiometerDisplay(True, control, -1, False, True, True)
                                displayUpdated = True
                            Else
                                ' With the table load skipped, PotArrayType 0 makes the next call
                                ' on a control with a password take the reload path again.
                                pot.PotArrayType = 0
                            End If
                            MelriZaCommonModule.FormStates(control.windowindex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

                        End If
                    Else
                        ' Without a valid password the side grid is hidden and its layout column
                        ' collapsed to width 0.
                        pot.MySideGrid.Visible = False
                        pot.MyLayout.ColumnStyles(1).Width = 0
                    End If
                Else
                    control.CorrectionTypeDaDDBReadOnly = -1
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Marks the grid cell whose headers are nearest to the live breakpoint values, colours it by
    ''' edit state, and scrolls so it sits near the middle of the view. The work is skipped while
    ''' both values format to their last one-decimal text and the colour has not changed; the cell
    ''' is repainted only when its position or colour changed.
    ''' </summary>
    Public Sub HighlightActiveCell(ByRef control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByRef grid As CalneZa.DBDataGridView, ByRef windowIndex As Short, ByRef controlId As Short, ByRef bp1Value As Double, ByRef bp2Value As Double)
        Dim headerValue As Double
        Dim nearestColumnValue As Double
        Dim nearestRowValue As Double
        Dim rowIndex, columnIndex, lastRowIndex, lastColumnIndex As Short
        Dim foundRow As Short = 0
        Dim foundColumn As Short = 0
        Dim currentValue As Double
        Dim currentRaw As UInt64
        Dim correctedValue As Double
        Dim correctedRaw As UInt64
        Dim decimals As String

        If MelriZaCommonModule.FormStates(control.windowindex).Loaded = False Then Exit Sub

        If control.StoreMapVisibility = False Then Exit Sub

        Dim markerColor As System.Drawing.Color = MelriZaCommonModule.MarkerColor
        Dim backColor As System.Drawing.Color

        ' Colour rule: HighlightColor when there is no communication, the store is disabled or the
        ' calibration is read-only; AlarmColor when the correction type is outside 1 to 3;
        ' SelectionColor when a correction would change the cell; GridColor otherwise.
        If App.KnobControl.KnobController.IsCommunicating = False Or control.StoreToCalibration1Enable = False Or pot.ReadOnlyCalibration = True Then
            backColor = MelriZaCommonModule.HighlightColor
        Else
            If control.CorrectionTypeDaDDBReadOnly < 1 Or control.CorrectionTypeDaDDBReadOnly > 3 Then
                backColor = MelriZaCommonModule.AlarmColor
            ElseIf ComputeCorrectedValue(control, currentValue, currentRaw, correctedValue, correctedRaw) = True Then
                backColor = MelriZaCommonModule.SelectionColor
            Else
                backColor = MelriZaCommonModule.GridColor
            End If
        End If

        decimals = ".0"

        ' Values are compared as one-decimal text, so 12.31 followed by 12.34 both give 12.3 and
        ' cause no search.
        If pot.lastdato1 <> CalneZa.StringModule.NUM_to_STRINGA_formato(bp1Value, "########0" & decimals) Or pot.lastdato2 <> CalneZa.StringModule.NUM_to_STRINGA_formato(bp2Value, "########0" & decimals) Or pot.UltimoColoreSfondoEvidenziato <> backColor Then

            'CERCO IL BREAKPOINT PIU VICINO
            nearestColumnValue = Double.MinValue
            nearestRowValue = Double.MinValue
            lastRowIndex = grid.Rows.Count - 1
            lastColumnIndex = grid.Columns.Count - 1
            For columnIndex = lastColumnIndex To 0 Step -1
                ' Val reads the leading number of the formatted header text.
                headerValue = Val(grid.Columns(columnIndex).HeaderCell.Value)
                If Math.Abs(headerValue - bp1Value) < Math.Abs(nearestColumnValue - bp1Value) Then
                    nearestColumnValue = headerValue
                    foundColumn = columnIndex
                End If
            Next

            ' The row search runs only when the grid has at least two rows. With one, row 0 is
            ' used.
            If lastRowIndex > 0 Then
                For rowIndex = lastRowIndex To 0 Step -1
                    headerValue = Val(grid.Rows(rowIndex).HeaderCell.Value)
                    If Math.Abs(headerValue - bp2Value) < Math.Abs(nearestRowValue - bp2Value) Then
                        nearestRowValue = headerValue
                        foundRow = rowIndex
                    End If
                Next
            End If

            ' The previous cell is restored before the new one is painted, so only one cell stays
            ' marked.
            If foundRow <> pot.ultimaRigaModificata Or foundColumn <> pot.ultimaColonnaModificata Or pot.UltimoColoreSfondoEvidenziato <> backColor Then
                ResetLastCellColor(control, pot, grid, windowIndex, controlId)

                grid.Rows(foundRow).Cells(foundColumn).Style.ForeColor = markerColor
                grid.Rows(foundRow).Cells(foundColumn).Style.BackColor = backColor
                pot.UltimoColoreSfondoEvidenziato = backColor

                Dim visibleRows, visibleColumns, rowMargin, columnMargin, firstRow, firstColumn As Integer

                ' Seven rows are assumed if the visible count cannot be computed.
                visibleRows = 7

                Try
                    ' Example: grid height 300 and last row height 30 give 9 visible rows, so the
                    ' row margin is 4 and a cell in row 10 puts row 6 at the top.
                    visibleRows = CInt(grid.Height / grid.Rows(grid.RowCount - 1).Height) - 1
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
                visibleColumns = MelriZaCommonModule.DisplayMode
                rowMargin = (visibleRows - 1) \ 2
                columnMargin = (visibleColumns - 1) \ 2
                ' Margins are clamped so the first shown row or column never goes below 0.
                If rowMargin > foundRow Then rowMargin = foundRow
                If columnMargin > foundColumn Then columnMargin = foundColumn

                firstRow = foundRow
                If foundRow > rowMargin Then
                    ' The view is shifted only to a visible row or column; hidden mirrored ones
                    ' leave the found cell at the top or left.
                    If grid.Rows(foundRow - rowMargin).Visible Then firstRow = foundRow - rowMargin
                End If
                firstColumn = foundColumn
                If foundColumn > columnMargin Then
                    If grid.Columns(foundColumn - columnMargin).Visible Then firstColumn = foundColumn - columnMargin
                End If

                If grid.Rows(firstRow).Cells(firstColumn).Visible Then
                    Try
                        grid.FirstDisplayedCell = grid.Rows(firstRow).Cells(firstColumn)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If

                ' These become the cell that CommitEditedCell and ComputeCorrectedValue work on.
                pot.ultimaRigaModificata = foundRow
                pot.ultimaColonnaModificata = foundColumn
            End If
            pot.lastdato1 = CalneZa.StringModule.NUM_to_STRINGA_formato(bp1Value, "########0" & decimals)
            pot.lastdato2 = CalneZa.StringModule.NUM_to_STRINGA_formato(bp2Value, "########0" & decimals)
        End If
    End Sub
    ''' <summary>
    ''' Applies the current correction to the last highlighted cell, copies the same value into the
    ''' hidden mirrored cells before it, and on full success shows the value, queues a PendingWrite
    ''' and updates the default array. Nothing happens when the correction leaves the value
    ''' unchanged.
    ''' </summary>
    Public Sub CommitEditedCell(ByVal control As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro)
        Dim writeFailed As Boolean
        Dim anyFailed As Boolean = False
        Dim lastRow, lastColumn, row, column As Short
        Dim currentValue As Double
        Dim currentRaw As UInt64
        Dim newValue As Double
        Dim newRaw As UInt64

        If ComputeCorrectedValue(control, currentValue, currentRaw, newValue, newRaw) = True Then

            ' The store command stays disabled until SendCalibrationToDevice re-enables it at
            ' StoreDone.
            If AppContext.AppContext.MainForm.StoreCommandEnabled = True Then
                AppContext.AppContext.MainForm.StoreCommandEnabled = False
            End If

            lastRow = pot.ultimaRigaModificata
            lastColumn = pot.ultimaColonnaModificata
            ' Highlight positions are 0-based grid indices; WriteCellValue and the arrays use
            ' 1-based indices.
            row = lastRow + 1
            column = lastColumn + 1

            ' All writes of this commit append their before/after bytes to this one array, so the
            ' queued PendingWrite covers the cell and its copies.
            Dim modifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo = {}

            WriteCellValue(pot, control, currentValue, newValue, row, column, modifiedBytes, True, writeFailed)
            anyFailed = anyFailed Or writeFailed

            Dim hiddenRow As Short
            ' Walks upward over rows hidden by MirrorSymmetricArray, stopping at the first visible
            ' one. Example: editing row 5 with rows 4 and 3 hidden and row 2 visible writes rows 4
            ' and 3.
            For hiddenRow = CShort(row - 1) To 1 Step -1
                If pot.MySideGrid.Rows(hiddenRow - 1).Visible = True Then
                    Exit For
                End If
                WriteCellValue(pot, control, currentValue, newValue, hiddenRow, column, modifiedBytes, True, writeFailed)
                anyFailed = anyFailed Or writeFailed
            Next

            Dim hiddenColumn As Short
            ' Same walk to the left over hidden columns in the edited row.
            For hiddenColumn = CShort(column - 1) To 1 Step -1
                If pot.MySideGrid.Columns(hiddenColumn - 1).Visible = True Then
                    Exit For
                End If
                WriteCellValue(pot, control, currentValue, newValue, row, hiddenColumn, modifiedBytes, True, writeFailed)
                anyFailed = anyFailed Or writeFailed
            Next

            ' When both the previous row and the previous column are hidden, every cell of the
            ' block above and to the left receives the value as well.
            If column > 1 And row > 1 Then
                If pot.MySideGrid.Columns(column - 1 - 1).Visible = False And pot.MySideGrid.Rows(row - 1 - 1).Visible = False Then
                    Dim blockColumn As Short
                    For blockColumn = CShort(column - 1) To 1 Step -1
                        Dim blockRow As Short
                        For blockRow = CShort(row - 1) To 1 Step -1
                            WriteCellValue(pot, control, currentValue, newValue, blockRow, blockColumn, modifiedBytes, True, writeFailed)
                            anyFailed = anyFailed Or writeFailed
                        Next
                    Next
                End If
            End If

            ' A single failed write cancels the display update, the queued report and the default
            ' update for the whole commit.
            If anyFailed = False Then
                If pot.MySideGrid.Visible = True Then pot.MySideGrid.Rows(lastRow).Cells(lastColumn).Value = CalneZa.StringModule.FORMATTA_VALORE(newValue, pot.DataRow_Var_Format)

                Dim passage As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
                passage = control.CalibrazionePassaggio
                ' The changed area starts at the table start plus the data offset and spans
                ' DataRow_Size bytes.
                passage.ChangedMemoryAreaStartAddress = CUInt(pot.iniziotabella + pot.DataRow_OffsetByte)
                passage.ChangedMemoryAreaSize = pot.DataRow_Size

                Dim pending As PendingWrite
                pending.Passage = passage
                pending.ModifiedBytes = modifiedBytes
                PendingWrites.Add(pending)

                ' Only the main cell is copied into the default array; mirrored cells keep their
                ' old default values.
                pot.vettore_default_let(row, column, pot.vettore_visualizzato_get(row, column))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows a raw value at a grid cell after clamping it to the data scaling's limits and
    ''' converting it to raw and back, so the text shows a value the scaling can represent. row and
    ''' column are used directly as grid indices and as array indices for the default copy.
    ''' </summary>
    Public Sub UpdateCellFromRaw(ByVal control As TalvaLor.CtrlWinClass, ByVal row As Short, ByVal column As Short, ByVal rawValue As UInt64)
        Dim raw As UInt64
        Dim value, minValue, maxValue, limitA, limitB As Double
        Dim byteCount As Integer
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)

        ' A correction type below 1 marks the control as not editable, so nothing is shown.
        If control.CorrectionTypeDaDDBReadOnly < 1 Then Exit Sub
        If column > 0 Or row > 0 Then
            '### casting e controllo intervallo sicurezza

            minValue = Double.MaxValue
            maxValue = Double.MinValue
            ' Sizes other than 1 are treated as 2 bytes.
            If pot.NByteSingleValue = 1 Then
                byteCount = 1
            Else
                byteCount = 2
            End If

            raw = rawValue
            value = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(raw, byteCount, pot.DataRow_Signed)

            'CONTROLLO INTERVALLI
            CalneZa.EvneZa.MinMaxIngCalcolato(pot.DataRow_Var_ScalingOrFormula.scaling, byteCount, 0, pot.DataRow_Signed, pot.DataRow_Float, limitA, limitB, 0, 0)
            ' MinMaxIngCalcolato can return its limits in either order, so they are sorted before
            ' clamping.
            If limitA < limitB Then
                minValue = limitA
                maxValue = limitB
            Else
                minValue = limitB
                maxValue = limitA
            End If

            If value > maxValue Then value = maxValue
            If value < minValue Then value = minValue

            raw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(value, byteCount, pot.DataRow_Signed, False)
            value = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(raw, byteCount, pot.DataRow_Signed)
            If pot.MySideGrid.Visible = True Then pot.MySideGrid.Rows(row).Cells(column).Value = CalneZa.StringModule.FORMATTA_VALORE(value, pot.DataRow_Var_Format)
            pot.vettore_default_let(row, column, pot.vettore_visualizzato_get(row, column))
        End If
    End Sub
    Public Sub ResetLastCellColor(ByRef control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByRef grid As CalneZa.DBDataGridView, ByVal windowIndex As Short, ByVal controlId As Integer)
        '#### CORRENTE SFONDO GRIGLIA POTENZIOMETRO
        If MelriZaCommonModule.FormStates(windowIndex).Loaded = False Then Exit Sub

        If control.StoreMapVisibility = False Then Exit Sub

        If pot.ultimaRigaModificata >= 0 And pot.ultimaRigaModificata < grid.Rows.Count Then
            If pot.ultimaColonnaModificata >= 0 And pot.ultimaColonnaModificata < grid.Columns.Count Then
                grid.Rows(pot.ultimaRigaModificata).Cells(pot.ultimaColonnaModificata).Style.ForeColor = MelriZaCommonModule.BackgroundColor
                grid.Rows(pot.ultimaRigaModificata).Cells(pot.ultimaColonnaModificata).Style.BackColor = MelriZaCommonModule.ForegroundColor
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts old and new values to raw bytes and, when writeToDevice is set, writes the new
    ''' bytes at the cell's table offset with verification, then stores the new raw value in the
    ''' displayed array. The offset is DataRow_OffsetByte, plus the header bytes before the data,
    ''' plus the cell index times the value size. On a failed write an error is shown, failed is set
    ''' and the array is left unchanged.
    ''' </summary>
    Public Sub WriteCellValue(ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByRef control As TalvaLor.CtrlWinClass, ByVal oldValue As Double, ByVal newValue As Double, ByVal row As Short, ByVal column As Short, ByRef modifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo, ByVal writeToDevice As Boolean, ByRef failed As Boolean)
        '#### SCRITTURA ARRAY BYTE
        Dim axesOffset As Integer
        Dim newRaw, oldRaw As UInt64
        Dim newBytes(10) As Byte
        Dim oldBytes(10) As Byte
        failed = False

        If pot.EquiSpaced = False Then
            If pot.BreakPoint3_Exists = False Then
                ' Offset of the data block inside the table: axes stored in the table come first,
                ' unless they are shared.
                axesOffset = 0 'OFFSET BYTE TABELLA

                ' Cell 0,0 is the title corner and is never written; other row 0 or column 0
                ' positions are.
                If row = 0 And column = 0 Then Exit Sub
                If pot.SharedAxesBased = False Then
                    ' Example: 8 BP1 and 6 BP2 points of 2 bytes give 28 header bytes; row 2,
                    ' column 3 is then at ((2-1)*8 + (3-1))*2 + 28 = 48 bytes past the data
                    ' offset.
                    axesOffset = axesOffset + (pot.BreakPoint1_Count * pot.NByteSingleValue)
                    If pot.BreakPoint2_Exists Then
                        axesOffset = axesOffset + (pot.BreakPoint2_Count * pot.NByteSingleValue)
                    End If
                End If

                ' The old bytes are prepared as well because WriteAndVerifyBytes records them as
                ' the values before the write.
                oldRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(oldValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
                SplitWordToBytes(oldRaw, CByte(pot.NByteSingleValue), oldBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)

                newRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(newValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
                SplitWordToBytes(newRaw, CByte(pot.NByteSingleValue), newBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)

                ' Without writeToDevice only the displayed array changes.
                If writeToDevice Then
                    If WriteAndVerifyBytes(control.windowindex, pot, pot.DataRow_OffsetByte + (((row - 1) * pot.BreakPoint1_Count + (column - 1)) * pot.NByteSingleValue) + axesOffset, oldBytes, newBytes, modifiedBytes, pot.NByteSingleValue) = False Then
                        ShowCalibrationError(pot.DeviceName)
                        failed = True
                        Exit Sub
                    End If
                End If
                pot.vettore_visualizzato_let(row, column, CInt(newRaw))

            Else
                ' BP3 blocks begin with one BP3 value, which moves the data block by one value
                ' size.
                axesOffset = 1 * pot.NByteSingleValue
                If row = 0 And column = 0 Then Exit Sub
                If pot.SharedAxesBased = False Then
                    axesOffset = axesOffset + (pot.BreakPoint1_Count * pot.NByteSingleValue)
                    If pot.BreakPoint2_Exists Then
                        axesOffset = axesOffset + (pot.BreakPoint2_Count * pot.NByteSingleValue)
                    End If
                End If

                oldRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(oldValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
                SplitWordToBytes(oldRaw, CByte(pot.NByteSingleValue), oldBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)

                newRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(newValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
                SplitWordToBytes(newRaw, CByte(pot.NByteSingleValue), newBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)
                If writeToDevice Then
                    If WriteAndVerifyBytes(control.windowindex, pot, pot.DataRow_OffsetByte + (((row - 1) * pot.BreakPoint1_Count + (column - 1)) * pot.NByteSingleValue) + axesOffset, oldBytes, newBytes, modifiedBytes, pot.NByteSingleValue) = False Then
                        ShowCalibrationError(pot.DeviceName)
                        failed = True
                        Exit Sub
                    End If
                End If
                pot.vettore_visualizzato_let(row, column, CInt(newRaw))
            End If
        Else
            axesOffset = 0
            ' Equispaced tables keep no axis bytes, so any row 0 or column 0 position has nothing
            ' to write.
            If row = 0 Or column = 0 Then Exit Sub

            oldRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(oldValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
            SplitWordToBytes(oldRaw, CByte(pot.NByteSingleValue), oldBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)

            newRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(newValue, pot.NByteSingleValue, pot.DataRow_Signed, False)
            SplitWordToBytes(newRaw, CByte(pot.NByteSingleValue), newBytes, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).LSBMSB, failed)

            If writeToDevice Then
                If WriteAndVerifyBytes(control.windowindex, pot, pot.DataRow_OffsetByte + (((row - 1) * pot.BreakPoint1_Count + (column - 1)) * pot.NByteSingleValue) + axesOffset, oldBytes, newBytes, modifiedBytes, pot.NByteSingleValue) = False Then
                    ShowCalibrationError(pot.DeviceName)
                    failed = True
                    Exit Sub
                End If
            End If
            pot.vettore_visualizzato_let(row, column, CInt(newRaw))
        End If

    End Sub
    ''' <summary>
    ''' Writes bytesAfter at the table start plus offset, then reads it back and compares, giving
    ''' the device up to about 500 ms to show the new bytes. Each attempt records the bytes read as
    ''' the after values, so modifiedBytes reflects what the device holds. It returns the result of
    ''' the last comparison.
    ''' </summary>
    Public Function WriteAndVerifyBytes(ByVal windowIndex As Integer, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByVal offset As Long, ByRef bytesBefore() As Byte, ByRef bytesAfter() As Byte, ByRef modifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo, ByVal byteCount As Integer) As Boolean
        Dim address As UInt64
        Dim byteIndex As Integer
        Dim verified As Boolean
        Dim startTime As Double
        Dim firstIndex As Integer
        Dim readBytes() As Byte
        Dim readOk As Boolean

        verified = True
        address = pot.iniziotabella + offset

        ' Entries are appended after those of earlier calls in the same commit. Example: after one
        ' 2-byte cell the array has 2 entries, and this cell fills entries 2 and 3.
        firstIndex = modifiedBytes.Length
        ReDim Preserve modifiedBytes(modifiedBytes.Length + byteCount - 1)
        For byteIndex = 1 To byteCount
            ' The recorded offset is relative to the table start, not an absolute address.
            modifiedBytes(firstIndex + byteIndex - 1).offset = CInt(offset + byteIndex - 1)
            modifiedBytes(firstIndex + byteIndex - 1).valueBefore = bytesBefore(byteIndex)
        Next

        AppContext.AppContext.Devices(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(pot.DeviceName, address, bytesAfter, 1, byteCount)

        ' A 10 ms pause comes before the first read-back, and the 500 ms window is timed from
        ' after it.
        Call CalneZa.TimeModule.msPause(10)
        startTime = My.Computer.Clock.TickCount

        ' Retries for up to 500 ms. Each failed check turns write-enable off, tries to reopen the
        ' calibration map and turns write-enable on again.
        Do
            verified = True
            readBytes = New Byte() {}
            ' A read counts only when it returns exactly byteCount bytes; a short read fails the
            ' attempt.
            If AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadCAN_versioni(MelriZaCommonModule.IsGridVisible, pot.DeviceName, address, byteCount, readBytes, readOk) = byteCount Then
                Select Case byteCount
                    Case 1
                        If readBytes(1) <> bytesAfter(1) Then verified = False
                        modifiedBytes(firstIndex).valueAfter = readBytes(1)
                    Case 2
                        If readBytes(1) <> bytesAfter(1) Or readBytes(2) <> bytesAfter(2) Then verified = False

                        modifiedBytes(firstIndex).valueAfter = readBytes(1)
                        modifiedBytes(firstIndex + 1).valueAfter = readBytes(2)
                    Case Else
                        For byteIndex = 1 To byteCount
                            If readBytes(byteIndex) <> bytesAfter(byteIndex) Then verified = False
                            modifiedBytes(firstIndex + byteIndex - 1).valueAfter = readBytes(byteIndex)
                        Next
                End Select
            Else
                verified = False
            End If

            ' After a failed comparison, write enable is turned off, the map is reopened and write
            ' enable is turned on again. Each retry reads the bytes again; they are sent only
            ' once, before the loop.
            If verified = True Then Exit Do

            AppContext.AppContext.Devices(0).ECTCommObj.SCO_DisWren()
            Dim windowTitle As String
            windowTitle = App.DeviceStatus.CalibrationTools.GetWindowTitle(FormController.ActiveControl)

            ' OpenCalibrationMap works on FormController.ActiveControl, not on the
            ' control whose cell is being written.
            ApplicationRuntime.PollingModule.OpenCalibrationMap(windowIndex, pot.DeviceName, 1, FormController.ActiveControl.StoreDescriptorName, 1, pot.ContenutoCampoPerAperturaMappa, pot.Parola_richiesta, pot.IndirizzoAssolutoWwTabSelezionata, windowTitle, False)
            AppContext.AppContext.Devices(0).ECTCommObj.SCO_EnWren()
        Loop While My.Computer.Clock.TickCount - startTime < 500
        Return verified
    End Function
    ''' <summary>
    ''' Runs one store pass over all loaded windows: each eligible potentiometer commits its
    ''' corrected cell under write enable, the knobs and controls are refreshed, and then every
    ''' queued PendingWrite is sent with code 1300. Polling is paused for the whole pass and
    ''' restored to its previous state at the end, and the store command is enabled again.
    ''' </summary>
    Public Sub SendCalibrationToDevice()
        Dim hasEditable, hasPotentiometer As Boolean
        Dim found As Boolean
        Dim pollingWasEnabled As Boolean
        Dim messageResult As MsgBoxResult

        ' Entries left from an earlier run are dropped so that only this run's writes are
        ' reported.
        PendingWrites.Clear()
        Call CheckPendingCalibration(hasPotentiometer, hasEditable)

        ' Leaves before polling is touched when data are invalid, nothing is editable or
        ' notifications are still pending, so nothing needs restoring.
        If Not (App.KnobControl.KnobController.IsDataValid And hasEditable And CalibrationMessaging.CalibrationNotifier.NotificationCounter = 0) Then
            Exit Sub
        End If

        AppContext.AppContext.MainForm.StoreCommandEnabled = False
        pollingWasEnabled = AppContext.AppContext.PollingEnabled
        AppContext.AppContext.PollingEnabled = False
        ' A 250 ms wait after stopping polling, before any device write.
        System.Threading.Thread.Sleep(250)

        If hasPotentiometer Then
            If hasEditable = False Then
                Dim emptyArgs As String()
                emptyArgs = {}
                messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 145, emptyArgs)
                GoTo StoreDone
            End If
        Else
            GoTo StoreDone
        End If

        ' Write enable wraps all commits and is turned off again right after the loop.
        AppContext.AppContext.Devices(0).ECTCommObj.SCO_EnWren()

        Dim windowIndex As Short

        For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded = True Then
                For Each currentControl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    Select Case currentControl.tipo
                        Case 6
                            ' A pot is committed only with a store descriptor, a calibration
                            ' password, an updatable control, store enabled and the store map
                            ' visible; read-only calibrations are skipped.
                            If Trim(currentControl.StoreDescriptorName) <> "" And App.KnobControl.KnobController.HasCalibrationPassword(currentControl) And currentControl.CtrlAggiornabile And currentControl.StoreToCalibration1Enable And currentControl.StoreMapVisibility Then
                                Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(currentControl.windowindex).FindPotentiometer(currentControl.MyKeyInCollection, found)

                                If pot.ReadOnlyCalibration = False Then CommitEditedCell(currentControl, pot)
                            End If
                    End Select
                Next
            End If
        Next

        AppContext.AppContext.Devices(0).ECTCommObj.SCO_DisWren()

        ' With RetryLimit above 0 every potentiometer knob gets its default value text and a
        ' refresh, and each loaded window's controls are refreshed; with RetryLimit exactly 1 a
        ' periodic scan also runs while communicating.
        If MelriZaCommonModule.RetryLimit > 0 Then
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded = True Then
                    For Each currentControl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                        Select Case currentControl.tipo
                            Case 6
                                currentControl.LastF4ValorePotComeStringa_ING = Trim(Str(currentControl.CustomDatoDefaultInBinario_positivo))
                                App.KnobControl.KnobController.RefreshKnobValue(currentControl)
                        End Select
                    Next
                End If
                If MelriZaCommonModule.FormStates(windowIndex).Loaded = True Then MelriZaCommonModule.ItemControllers(windowIndex).RefreshControls()
            Next

            If MelriZaCommonModule.RetryLimit = 1 Then
                If App.KnobControl.KnobController.IsCommunicating Then ApplicationRuntime.PollingModule.RunPeriodicScan()
            End If
        End If

        ' Sent only after all writes and refreshes; each entry carries the passage and bytes of
        ' one committed cell.
        For Each pending As PendingWrite In PendingWrites
            CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(pending.Passage, 1300, pending.ModifiedBytes)
        Next

' Every exit after polling was paused comes through here, so the store command, scan stage and
' polling state are always restored.
StoreDone:

        AppContext.AppContext.MainForm.StoreCommandEnabled = True
        ApplicationRuntime.PollingModule.ScanStage = 0

        AppContext.AppContext.PollingEnabled = pollingWasEnabled

    End Sub
    '### LETTURA VALORI BREAKPOINT 3
    Public Sub ReadBreakPoint3Values(ByVal control As TalvaLor.CtrlWinClass)
        Dim value As Double
        Dim index As Integer
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)

        If pot.BreakPoint3_Exists = False Then Exit Sub
        With pot

            For index = 1 To .numero_di_break_3d

                ' A fresh buffer for each block; the bytes are read back from it by table offset.
                Dim tableBytes(1000000) As Byte

                If DownloadTableRange(.get_break_3d_byte_inizio(index), .get_break_3d_byte_inizio(index) + .NByteSingleValue - 1, control, pot, tableBytes) Then

                    Dim rawValue As UInt16
                    If .NByteSingleValue = 2 Then
                        Dim rawBytes(2) As Byte
                        rawBytes(1) = tableBytes(.get_break_3d_byte_inizio(index))
                        rawBytes(2) = tableBytes(.get_break_3d_byte_inizio(index) + 1)
                        rawValue = BytesToLong(rawBytes, .NByteSingleValue, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(pot.DeviceName).LSBMSB)
                    Else
                        rawValue = tableBytes(.get_break_3d_byte_inizio(index))
                    End If

                    value = pot.BreakPoint3_ScalingOrFormula.scaling.Bintoing_X(rawValue, .NByteSingleValue, pot.BreakPoint3_Signed)

                    .let_break_3d_valore(index, value)
                End If

            Next index
        End With
    End Sub
    '### GET corrente index BP3 in tabella potenziometrica
    Public Function FindBreakPoint3Index(ByVal control As TalvaLor.CtrlWinClass) As Integer
        Dim result As Integer
        Dim channelValue As Double
        Dim index As Integer
        Dim bestDistance As Double
        Dim bestIndex As Integer
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)
        result = -1
        If pot.BreakPoint3_Exists = False Then Return result
        Dim current As MelriZa.Controllo_tipo_potenziometro = pot

        Call ReadReferenceChannelValue(control, pot, channelValue, pot.BreakPoint3_ReferenceChannel)
        bestDistance = Double.MaxValue

        ' With no blocks the loop does not run and index 1 is returned.
        bestIndex = 1
        For index = 1 To current.numero_di_break_3d
            If Math.Abs(channelValue - current.get_break_3d_valore(index)) < bestDistance Then
                bestIndex = index
                bestDistance = Math.Abs(channelValue - current.get_break_3d_valore(index))
            End If
        Next index
        result = bestIndex
        current = Nothing

        Return result

    End Function
    ''' <summary>
    ''' For non-equispaced tables of types 2 and 4 (columns) or 3 and 5 (rows, then columns), a
    ''' breakpoint equal to the first one starts a repeated section. The element just before it is
    ''' hidden, and every earlier row or column gets a copy of the current one's data. Nothing is
    ''' done when MelriZaCommonModule.NextIndex is 1.
    ''' </summary>
    Public Sub MirrorSymmetricArray(ByVal windowIndex As Integer, ByVal control As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByVal grid As CalneZa.DBDataGridView)

        ' The first value is compared as a raw integer, so only an exact raw match starts a
        ' repeated section.
        If MelriZaCommonModule.NextIndex = 1 Then Exit Sub

        Select Case pot.PotArrayType
            Case 2, 4
                If pot.EquiSpaced = False Then

                    'trova colonna uguale
                    Dim firstValue As Integer
                    Dim column, row, previousColumn As Short
                    ' Array column c is grid column c-1. Example: BP1 raw values 10, 20, 30, 10,
                    ' 20, 30 match at column 4, so grid column 2 (array column 3) is hidden and
                    ' columns 1 to 3 receive column 4's data; visible grid columns are 0, 1, 3, 4,
                    ' 5.
                    firstValue = pot.vettore_visualizzato_get(0, 1)
                    grid.Columns(0).Visible = True
                    For column = 2 To grid.Columns.Count
                        If pot.vettore_visualizzato_get(0, column) = firstValue Then
                            ' The column before a match is hidden even if an earlier iteration
                            ' made it visible.
                            grid.Columns(column - 1 - 1).Visible = False
                            grid.Columns(column - 1).Visible = True
                            For previousColumn = 1 To column - 1
                                For row = 1 To grid.Rows.Count
                                    If pot.vettore_visualizzato_get(row, previousColumn) <> pot.vettore_visualizzato_get(row, column) Then
                                        pot.vettore_visualizzato_let(row, previousColumn, pot.vettore_visualizzato_get(row, column))
                                        ' Each copied value is also redrawn so the grid matches
                                        ' the array.
                                        UpdateGridCellDisplay(pot, row, previousColumn, grid)
                                    End If
                                Next
                            Next

                        Else
                            grid.Columns(column - 1).Visible = True
                        End If
                    Next
                End If
            Case 3, 5
                If pot.EquiSpaced = False Then

                    Dim row, previous, column As Short
                    Dim firstValue As Integer
                    'orizzontale
                    firstValue = pot.vettore_visualizzato_get(1, 0)
                    grid.Rows(0).Visible = True
                    For row = 2 To grid.Rows.Count
                        If pot.vettore_visualizzato_get(row, 0) = firstValue Then
                            grid.Rows(row - 1 - 1).Visible = False
                            grid.Rows(row - 1).Visible = True
                            For previous = 1 To row - 1
                                For column = 1 To grid.Columns.Count
                                    If pot.vettore_visualizzato_get(previous, column) <> pot.vettore_visualizzato_get(row, column) Then
                                        pot.vettore_visualizzato_let(previous, column, pot.vettore_visualizzato_get(row, column))
                                        UpdateGridCellDisplay(pot, previous, column, grid)
                                    End If
                                Next
                            Next
                        Else
                            grid.Rows(row - 1).Visible = True
                        End If
                    Next
                    'VERTICALE
                    firstValue = pot.vettore_visualizzato_get(0, 1)
                    grid.Columns(0).Visible = True
                    For column = 2 To grid.Columns.Count
                        If pot.vettore_visualizzato_get(0, column) = firstValue Then
                            grid.Columns(column - 1 - 1).Visible = False
                            grid.Columns(column - 1).Visible = True
                            For previous = 1 To column - 1
                                For row = 1 To grid.Rows.Count
                                    If pot.vettore_visualizzato_get(row, previous) <> pot.vettore_visualizzato_get(row, column) Then
                                        pot.vettore_visualizzato_let(row, previous, pot.vettore_visualizzato_get(row, column))
                                        UpdateGridCellDisplay(pot, row, previous, grid)
                                    End If
                                Next
                            Next
                        Else
                            grid.Columns(column - 1).Visible = True
                        End If
                    Next
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Shows one displayed-array entry in the grid: row 0 is a column header using BP1 format and
    ''' scaling, column 0 is a row header using BP2, and any other position is a data cell using the
    ''' data scaling. All three convert with NByteSingleValue and DataRow_Signed. The grid is left
    ''' untouched while hidden.
    ''' </summary>
    Public Sub UpdateGridCellDisplay(ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal row As Short, ByVal column As Short, ByRef grid As CalneZa.DBDataGridView)
        Dim raw As UInt64
        raw = pot.vettore_visualizzato_get(row, column)
        Dim value As Double
        Dim format As String

        Select Case row
            Case 0
                format = pot.BreakPoint1_Format
                value = pot.BreakPoint1_ScalingOrFormula.scaling.Bintoing_X(raw, pot.NByteSingleValue, pot.DataRow_Signed)
            Case Else
                Select Case column
                    Case 0
                        format = pot.BreakPoint2_Format
                        value = pot.BreakPoint2_ScalingOrFormula.scaling.Bintoing_X(raw, pot.NByteSingleValue, pot.DataRow_Signed)
                    Case Else
                        format = pot.DataRow_Var_Format
                        value = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(raw, pot.NByteSingleValue, pot.DataRow_Signed)
                End Select

        End Select

        If grid.Visible Then
            If row > 0 And column > 0 Then
                grid.Rows(row - 1).Cells(column - 1).Value = CalneZa.StringModule.FORMATTA_VALORE(value, format)
            Else
                If row = 0 Then
                    grid.Columns(column - 1).HeaderText = CalneZa.StringModule.FORMATTA_VALORE(value, format)
                ElseIf column = 0 Then
                    grid.Rows(row - 1).HeaderCell.Value = CalneZa.StringModule.FORMATTA_VALORE(value, format)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Computes the value the current correction would give for the last highlighted cell and
    ''' returns True only when it differs from the current value after clamping and rounding through
    ''' the raw conversion. Type 1 adds the correction, type 2 applies it as a percentage, type 3
    ''' sets it, but only when Valore_ULONG_DaDevice is at least 4. Example: current 50 with type 2
    ''' and correction 10 gives 55; type 1 with -60 and a minimum of 0 gives 0. Correction types
    ''' below 1 return False.
    ''' </summary>
    Public Function ComputeCorrectedValue(ByVal control As TalvaLor.CtrlWinClass, ByRef currentValue As Double, ByRef currentRaw As UInt64, ByRef newValue As Double, ByRef newRaw As UInt64) As Boolean
        Dim changed As Boolean
        Dim deviceAction As Integer
        Dim correction As Double
        Dim row, column As Integer
        Dim minValue, maxValue As Double
        Dim limitA, limitB As Double
        Dim found As Boolean

        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)

        changed = False
        If control.CorrectionTypeDaDDBReadOnly >= 1 Then

            ' Highlight positions are 0-based and the array is 1-based, so cell 0,0 maps to array
            ' entry 1,1.
            row = pot.ultimaRigaModificata + 1
            column = pot.ultimaColonnaModificata + 1

            correction = control.Dato_ING_Scaled
            deviceAction = CInt(control.Valore_ULONG_DaDevice)

            If column > 0 Or row > 0 Then
                minValue = Double.MaxValue
                maxValue = Double.MinValue

                Dim byteCount As Integer
                If pot.NByteSingleValue = 1 Then
                    byteCount = 1
                Else
                    byteCount = 2
                End If

                ' The current value comes from the displayed array, not from the grid text.
                currentRaw = pot.vettore_visualizzato_get(row, column)
                currentValue = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(currentRaw, byteCount, pot.DataRow_Signed)
                CalneZa.EvneZa.MinMaxIngCalcolato(pot.DataRow_Var_ScalingOrFormula.scaling, byteCount, 0, pot.DataRow_Signed, pot.DataRow_Float, limitA, limitB, 0, 0)
                If limitA < limitB Then
                    minValue = limitA
                    maxValue = limitB
                Else
                    minValue = limitB
                    maxValue = limitA
                End If

                Select Case control.CorrectionTypeDaDDBReadOnly
                    Case 1      'somma
                        newValue = currentValue + correction
                    Case 2      'percentuale
                        newValue = currentValue * ((100.0 + correction) / 100.0)
                    Case 3      'valore assoluto
                        ' Below 4 the absolute correction is skipped and False is returned.
                        If deviceAction < 4 Then GoTo SkipCorrection
                        newValue = correction
                End Select

                If newValue > maxValue Then newValue = maxValue
                If newValue < minValue Then newValue = minValue

                ' The converted-back value is compared, so a change too small to alter the raw
                ' value counts as no change.
                newRaw = pot.DataRow_Var_ScalingOrFormula.scaling.Ingtobin_X(newValue, byteCount, pot.DataRow_Signed, False)
                newValue = pot.DataRow_Var_ScalingOrFormula.scaling.Bintoing_X(newRaw, byteCount, pot.DataRow_Signed)

                changed = (newValue <> currentValue)

            End If
SkipCorrection:
        End If

        Return changed
    End Function
    ''' <summary>
    ''' Reads one value byte by byte from consecutive device offsets and rebuilds it with
    ''' CalcolavaloreDaArray. The first byte read goes to valueBytes(0) when the device is LSB
    ''' first, and to the top slot otherwise, filling downwards. Any failed byte returns False.
    ''' useCache stays False, so every byte comes from the device; storeInCache is passed on to
    ''' ReadByteOrCached.
    ''' </summary>
    Private Function ReadMultiByteValue(ByVal windowIndex As Short, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal offset As Integer, ByVal deviceName As String, ByVal baseAddress As UInt64, ByRef value As UInteger, ByRef storeInCache As Boolean, ByVal cache() As Byte) As Boolean
        '### leggo memo che si trova in breakpoint attivo
        Dim success As Boolean
        Dim valueBytes(3) As Byte
        Dim byteNumber, byteIndex, firstByte, lastByte, stepSize, readValue As Short
        Dim useCache As Boolean = False
        success = False
        Dim byteCount As Integer
        byteCount = CalneZa.MathModule.LimitaIntegerA(4, pot.NByteSingleValue)
        Select Case byteCount
            Case 1
                stepSize = 1
                firstByte = 0
                lastByte = 0
            Case Else
                If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(deviceName).LSBMSB = True Then
                    firstByte = 0
                    lastByte = CShort(pot.NByteSingleValue - 1)
                    stepSize = 1
                Else
                    firstByte = CShort(pot.NByteSingleValue - 1)
                    lastByte = 0
                    stepSize = -1
                End If
        End Select

        ' Unused slots must be zero before the value is rebuilt from all four.
        System.Array.Clear(valueBytes, 0, valueBytes.Length)
        byteNumber = -1
        For byteIndex = firstByte To lastByte Step stepSize
            byteNumber = CShort(byteNumber + 1)
            readValue = ReadByteOrCached(windowIndex, deviceName, baseAddress, offset + byteNumber, 1, useCache, storeInCache, cache)
            If readValue < 0 Then GoTo ReadFailed
            valueBytes(byteIndex) = CByte(readValue)
        Next

        value = CalneZa.MathModule.CalcolavaloreDaArray(valueBytes)
        success = True

ReadFailed:
        Return success
    End Function
    '### Download tabella pot
    Public Function DownloadTableBytes(ByVal startByte As Integer, ByVal endByte As Integer, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByRef buffer() As Byte) As Boolean
        DownloadTableBytes = False
        Dim byteCount As Integer
        Dim index As Integer
        byteCount = endByte - startByte + 1
        Dim downloaded(byteCount - 1) As Byte
        If AppContext.AppContext.Devices(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, pot.DeviceName, pot.iniziotabella + startByte, byteCount, downloaded) = 1 Then
            For index = 0 To byteCount - 1
                ' The downloaded bytes are taken from index 1 onward, so downloaded(index + 1)
                ' lands at table offset startByte + index.
                pot.TabellaLetByte(startByte + index, downloaded(index + 1), buffer)
            Next
            DownloadTableBytes = True
        Else
            DownloadTableBytes = False
        End If
DownloadDone:
        Exit Function
        Resume DownloadDone
        Resume Next
    End Function
    ''' <summary>
    ''' Finds the pot's calibration definition for a descriptor and reference channel, trying
    ''' curves, then maps, then cuboids, and loads the data and breakpoint definitions from the
    ''' first matching row. Curves and maps need exactly one row; cuboids accept one or more and
    ''' also record every BP3 block offset. condizioneReferenceChannel becomes 1 on a match and 2
    ''' when nothing matches, in which case it returns False.
    ''' </summary>
    Public Function LoadCalibrationMetadata(ByVal formState As MelriZa.DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal calibrationTypeId As String, ByVal windowIndex As Short, ByVal mapIndex As Integer, ByVal referenceChannel As String, ByRef control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro) As Boolean

        ' Cleared first so BP3 data and scaling flags from an earlier descriptor cannot survive;
        ' FormulaData and LimitsData False make LoadScalingsAndLimits rebuild those scalings.
        pot.condizioneReferenceChannel = 0
        pot.numero_di_break_3d = 0
        pot.bp_3d_corrente = 0

        pot.LimitBasedCalibrationScalings = False
        pot.LimitsData = False

        pot.FormulaBasedCalibrationScalings = False
        pot.FormulaData = False

        Dim rows As System.Data.DataRow()
        Dim hasValidated As Boolean
        hasValidated = False

        ' The Validated filter is applied only to ELF-based devices whose CalibrationTypes table
        ' has that column.
        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented = True Then
            If formState.Dataset.Tables.Contains("CalibrationTypes") Then
                If formState.Dataset.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                    hasValidated = True
                End If
            End If
        End If

        Dim hasOpen As Boolean
        hasOpen = False

        If formState.Dataset.Tables.Contains("CalibrationValues") Then
            If formState.Dataset.Tables("CalibrationValues").Columns.Contains("Open") Then
                hasOpen = True
            End If
        End If

        Dim filter As String
        filter = "(CalibrationTypeID='" & calibrationTypeId & "') And (Var_ReferenceChannel='" & referenceChannel & "')"

        If hasValidated = True Then
            filter = filter & " And (Validated=true)"
        End If

        ' The Open filter is applied only to encrypted devices whose CalibrationValues table has
        ' that column.
        If hasOpen Then
            If formState.DeviceIsEncrypted Then
                filter = filter & " And (Open=true)"
            End If
        End If

        rows = formState.Dataset.Tables("CalibrationCurves").[Select](filter)
        CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(rows, "Var_ReferenceChannel", referenceChannel, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

        ' Zero or several matching curves both fall through to the maps table.
        If rows.Length = 1 Then
            pot.condizioneReferenceChannel = 1

            pot.NByteSingleValue = rows(0).Item("NByteSingleValue")

            ' Types 62, 63, 64, 65, 67 and 68 read their axes from CalibrationSharedAxes; the
            ' breakpoint loaders depend on SharedAxesBased being set first.
            Select Case rows(0).Item("Type")
                Case 62, 63, 64, 65, 67, 68
                    pot.SharedAxesBased = True
                Case Else
                    pot.SharedAxesBased = False
            End Select

            LoadDataRowDefinition(formState.Dataset, pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

            LoadBreakPoint1Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

            LoadBreakPoint2Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

            LoadBreakPoint3Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

            Return True

        Else
            filter = "CalibrationTypeID='" & calibrationTypeId & "' And Var_ReferenceChannel='" & referenceChannel & "'"
            If hasValidated = True Then
                filter = filter & " And (Validated=true)"
            End If

            If hasOpen Then
                If formState.DeviceIsEncrypted Then
                    filter = filter & " And (Open=true)"
                End If
            End If

            rows = formState.Dataset.Tables("CalibrationMaps").[Select](filter)
            CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(rows, "Var_ReferenceChannel", referenceChannel, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

            If rows.Length = 1 Then
                pot.condizioneReferenceChannel = 1

                Select Case rows(0).Item("Type")
                    Case 62, 63, 64, 65, 67, 68
                        pot.SharedAxesBased = True
                    Case Else
                        pot.SharedAxesBased = False
                End Select

                LoadDataRowDefinition(formState.Dataset, pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                LoadBreakPoint1Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                LoadBreakPoint2Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                LoadBreakPoint3Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                Return True

            Else
                filter = "CalibrationTypeID='" & calibrationTypeId & "' And Var_ReferenceChannel='" & referenceChannel & "'"
                If hasValidated = True Then
                    filter = filter & " And (Validated=true)"
                End If

                If hasOpen Then
                    If formState.DeviceIsEncrypted Then
                        filter = filter & " And (Open=true)"
                    End If
                End If

                rows = formState.Dataset.Tables("CalibrationCuboids").[Select](filter)
                CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(rows, "Var_ReferenceChannel", referenceChannel, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                If rows.Length > 0 Then
                    pot.condizioneReferenceChannel = 1

                    ' Cuboids always keep their axes inside each block.
                    pot.SharedAxesBased = False

                    LoadDataRowDefinition(formState.Dataset, pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                    LoadBreakPoint1Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                    LoadBreakPoint2Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                    LoadBreakPoint3Definition(formState.Dataset, AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(formState.FullPathDatabaseName), pot, rows(0), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)

                    Dim cuboidRows() As System.Data.DataRow
                    ' Every cuboid row with the same data and breakpoint labels is one BP3 block;
                    ' with three rows numero_di_break_3d is 3 and their offsets are stored at
                    ' indices 1 to 3.
                    cuboidRows =
                        formState.Dataset.Tables("CalibrationCuboids").[Select]("Var_Label='" &
                                   CStr(rows(0).Item("Var_Label")) & "' And BreakPoint1_Label='" &
                                   CStr(rows(0).Item("BreakPoint1_Label")) & "' And BreakPoint2_Label='" &
                                   CStr(rows(0).Item("BreakPoint2_Label")) & "' And BreakPoint3_Label='" &
                                   CStr(rows(0).Item("BreakPoint3_Label")) & "'")
                    pot.numero_di_break_3d = CShort(cuboidRows.Length)
                    Dim lastCuboid As Integer = UBound(cuboidRows)
                    For cuboidIndex As Integer = 0 To lastCuboid
                        pot.let_break_3d_byte_inizio(cuboidIndex + 1, cuboidRows(cuboidIndex).Item("OffsetByte"))
                    Next

                    Return True
                Else
                    pot.condizioneReferenceChannel = 2
                    Return False
                End If

            End If
        End If
    End Function
    '### CARICA DEFINIZIONE VARIABILE DATI
    Private Sub LoadDataRowDefinition(ByVal dataset As System.Data.DataSet, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal row As System.Data.DataRow, ByVal elfOriented As Boolean)
        pot.PotArrayType = row.Item("Type")
        ' When the column is missing, EquiSpaced keeps its earlier value.
        If row.Table.Columns.Contains("EquiSpaced") Then pot.EquiSpaced = row.Item("EquiSpaced")
        pot.NByteSingleValue = CInt(row.Item("NByteSingleValue"))

        pot.DataRow_FactoryName = row.Item("FactoryName")
        pot.DataRow_OffsetByte = row.Item("OffsetByte")
        pot.DataRow_Size = row.Item("NByte")
        pot.DataRow_Signed = row.Item("Signed")
        Dim elfVarType As Byte = row.Item("ELFVarType")
        pot.DataRow_Float = CalneZa.EvneZa.IsFloat(elfVarType)

        pot.DataRow_Var_Label = row.Item("Var_Label")
        pot.DataRow_Var_Format = row.Item("Var_Format")

        pot.DataRow_ReferenceChannel.TemporaryChannelID = row.Item("Var_ReferenceChannel")

        Dim formulaId As String = ""
        Dim formula As String = ""

        Dim hasFormulaColumn As Boolean = row.Table.Columns.Contains("Var_FormulaID")
        If hasFormulaColumn Then
            formulaId = row.Item("Var_FormulaID")
            ' A formula ID whose formula cannot be found is treated as no formula, so the scaling
            ' path is used.
            If formulaId <> "" Then
                formula = CalneZa.ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, dataset, row.Item("CalibrationTypeID"))
                If formula = "" Then
                    formulaId = ""
                End If
            End If
        End If
        If formulaId <> "" Then
            pot.DataRow_Var_ScalingOrFormula.FormulaID = formulaId
            pot.DataRow_Var_ScalingOrFormula.Formula = formula
            pot.FormulaBasedCalibrationScalings = True
        Else
            Dim CalibrationScaling As System.Data.DataRow() = dataset.Tables("CalibrationScalings").[Select]("(ID = '" & row.Item("Var_ScalingID") & "')")
            If CalibrationScaling.Length > 0 Then
                pot.DataRow_Var_ScalingOrFormula.ScalingID = row.Item("Var_ScalingID")
                pot.DataRow_Var_ScalingOrFormula.LimitType = Val(CalibrationScaling(0).Item("LimitType"))
                pot.DataRow_Var_ScalingOrFormula.LimitMode = Val(CalibrationScaling(0).Item("LimitMode"))

                If pot.DataRow_Var_ScalingOrFormula.LimitType > 0 Then
                    pot.LimitBasedCalibrationScalings = True
                Else
                    Dim G1 As Double
                    Dim O1 As Double
                    Dim G2 As Double
                    Dim O2 As Double
                    Dim g3 As Double
                    Dim o3 As Double
                    G1 = CalibrationScaling(0).Item("G1")
                    O1 = CalibrationScaling(0).Item("O1")
                    G2 = CalibrationScaling(0).Item("G2")
                    O2 = CalibrationScaling(0).Item("O2")
                    ' G3 and O3 default to 1 and 0 when the scaling table lacks those columns.
                    g3 = 1.0
                    o3 = 0.0
                    If CalibrationScaling(0).Table.Columns.Contains("G3") Then
                        g3 = CalibrationScaling(0).Item("G3")
                    Else
                        g3 = 1
                    End If

                    If CalibrationScaling(0).Table.Columns.Contains("O3") Then
                        o3 = CalibrationScaling(0).Item("O3")
                    Else
                        o3 = 0
                    End If

                    pot.DataRow_Var_ScalingOrFormula.scaling =
                        New GallaNor.ScaleConverter(G1, O1, G2, O2, g3, o3)
                End If
            End If
        End If
    End Sub
    '### CARICA DEFINIZIONE BREAKPOINT 1
    Private Sub LoadBreakPoint1Definition(ByVal dataset As System.Data.DataSet, ByVal deviceKey As String, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal row As System.Data.DataRow, ByVal elfOriented As Boolean)

        Dim prefix As String = "BreakPoint1_"
        Dim sourceRows(-1) As System.Data.DataRow
        If pot.SharedAxesBased Then
            sourceRows = dataset.Tables("CalibrationSharedAxes").[Select]("FactoryName='" & row(prefix & "FactoryName") & "'")
            If sourceRows.Length = 0 Then
                pot.BreakPoint1_Count = 0
                Exit Sub
            End If

            'TABELLA SHARED AXES
            pot.BreakPoint1_SA_FactoryName = sourceRows(0).Item("FactoryName")
            pot.BreakPoint1_SA_Offset = sourceRows(0).Item("OffsetByte")

            ' This size becomes the BP1 point size that FillGridFromTable uses for shared axes.
            pot.BreakPoint1_SA_NbyteSingleValue = DialogService.MessageBoxHelper.GetDataSize(sourceRows(0))

        Else
            ReDim sourceRows(0)
            sourceRows(0) = row
        End If

        'CARICAMENTO PROPRIETA BREAKPOINT1 UTILI AL DISPLAY
        pot.BreakPoint1_Count = sourceRows(0).Item("BreakPoint1_Count")
        pot.BreakPoint1_Label = sourceRows(0).Item("BreakPoint1_Label")
        pot.BreakPoint1_Format = sourceRows(0).Item("BreakPoint1_Format")
        pot.BreakPoint1_Signed = sourceRows(0).Item("Signed")
        pot.BreakPoint1_ReferenceChannel.InitAsChannel(sourceRows(0).Item("BreakPoint1_ReferenceChannel"), dataset, deviceKey, elfOriented, MelriZaCommonModule.IsGridVisible)

        Dim formulaId As String = ""
        Dim formula As String = ""

        Dim hasFormulaColumn As Boolean = sourceRows(0).Table.Columns.Contains("BreakPoint1_FormulaID")
        If hasFormulaColumn Then
            formulaId = sourceRows(0).Item("BreakPoint1_FormulaID")
            If formulaId <> "" Then
                formula = CalneZa.ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, dataset, sourceRows(0).Item("CalibrationTypeID"))
                If formula = "" Then
                    formulaId = ""
                End If
            End If
        End If
        If formulaId <> "" Then
            pot.BreakPoint1_ScalingOrFormula.FormulaID = formulaId
            pot.BreakPoint1_ScalingOrFormula.Formula = formula
            pot.FormulaBasedCalibrationScalings = True
        Else
            Dim CalibrationScaling As System.Data.DataRow()

            CalibrationScaling = dataset.Tables("CalibrationScalings").[Select]("(ID='" & sourceRows(0).Item("BreakPoint1_ScalingID") & "')")

            If CalibrationScaling.Length > 0 Then
                pot.BreakPoint1_ScalingOrFormula.ScalingID = sourceRows(0).Item("BreakPoint1_ScalingID")
                pot.BreakPoint1_ScalingOrFormula.LimitType = Val(CalibrationScaling(0).Item("LimitType"))
                pot.BreakPoint1_ScalingOrFormula.LimitMode = Val(CalibrationScaling(0).Item("LimitMode"))

                If pot.BreakPoint1_ScalingOrFormula.LimitType > 0 Then
                    pot.LimitBasedCalibrationScalings = True
                Else
                    Dim G1 As Double
                    Dim O1 As Double
                    Dim G2 As Double
                    Dim O2 As Double
                    Dim g3 As Double
                    Dim o3 As Double
                    G1 = CalibrationScaling(0).Item("G1")
                    O1 = CalibrationScaling(0).Item("O1")
                    G2 = CalibrationScaling(0).Item("G2")
                    O2 = CalibrationScaling(0).Item("O2")
                    g3 = 1.0
                    o3 = 0.0
                    If CalibrationScaling(0).Table.Columns.Contains("G3") Then
                        g3 = CalibrationScaling(0).Item("G3")
                    Else
                        g3 = 1
                    End If

                    If CalibrationScaling(0).Table.Columns.Contains("O3") Then
                        o3 = CalibrationScaling(0).Item("O3")
                    Else
                        o3 = 0
                    End If

                    pot.BreakPoint1_ScalingOrFormula.scaling =
                        New GallaNor.ScaleConverter(G1, O1, G2, O2, g3, o3)

                End If
            End If
        End If
    End Sub
    '### CARICA DEFINIZIONE BREAKPOINT 2
    Private Sub LoadBreakPoint2Definition(ByVal dataset As System.Data.DataSet, ByVal deviceKey As String, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal row As System.Data.DataRow, ByVal elfOriented As Boolean)

        If row.Table.Columns.Contains("BreakPoint2_Label") = True Then
            Dim prefix As String = "BreakPoint2_"
            Dim sourceRows(-1) As System.Data.DataRow
            If pot.SharedAxesBased Then
                sourceRows = dataset.Tables("CalibrationSharedAxes").[Select]("FactoryName='" & row(prefix & "FactoryName") & "'")
                ' An unmatched shared axis leaves BP2 with no rows and marked absent.
                If sourceRows.Length = 0 Then
                    pot.BreakPoint2_Count = 0
                    pot.BreakPoint2_Exists = False
                    Exit Sub
                End If
                prefix = "BreakPoint1_"

                'TABELLA SHARED AXES
                pot.BreakPoint2_SA_FactoryName = sourceRows(0).Item("FactoryName")
                pot.BreakPoint2_SA_Offset = sourceRows(0).Item("OffsetByte")
                pot.BreakPoint2_SA_Nbyte = DialogService.MessageBoxHelper.GetDataSize(sourceRows(0))

            Else
                ReDim sourceRows(0)
                sourceRows(0) = row
            End If

            pot.BreakPoint2_Exists = True
            pot.BreakPoint2_Count = sourceRows(0).Item(prefix & "Count")

            pot.BreakPoint2_Label = sourceRows(0).Item(prefix & "Label")
            pot.BreakPoint2_Format = sourceRows(0).Item(prefix & "Format")
            pot.BreakPoint2_Signed = sourceRows(0).Item("Signed")
            pot.BreakPoint2_ReferenceChannel.InitAsChannel(sourceRows(0).Item(prefix & "ReferenceChannel"), dataset, deviceKey, elfOriented, MelriZaCommonModule.IsGridVisible)

            Dim formulaId As String = ""
            Dim formula As String = ""
            Dim hasFormulaColumn As Boolean
            hasFormulaColumn = sourceRows(0).Table.Columns.Contains("BreakPoint2_FormulaID")
            If hasFormulaColumn Then
                formulaId = sourceRows(0).Item("BreakPoint2_FormulaID")
                If formulaId <> "" Then
                    formula = CalneZa.ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, dataset, sourceRows(0).Item("CalibrationTypeID"))

                    If formula = "" Then
                        formulaId = ""
                    End If
                End If

            End If
            If formulaId <> "" Then
                pot.BreakPoint2_ScalingOrFormula.FormulaID = formulaId
                pot.BreakPoint2_ScalingOrFormula.Formula = formula
                pot.FormulaBasedCalibrationScalings = True
            Else
                Dim CalibrationScaling As System.Data.DataRow()
                CalibrationScaling = dataset.Tables("CalibrationScalings").[Select]("(ID='" & sourceRows(0).Item(prefix & "ScalingID") & "')")

                If CalibrationScaling.Length > 0 Then
                    pot.BreakPoint2_ScalingOrFormula.ScalingID = sourceRows(0).Item(prefix & "ScalingID")
                    pot.BreakPoint2_ScalingOrFormula.LimitType = Val(CalibrationScaling(0).Item("LimitType"))
                    pot.BreakPoint2_ScalingOrFormula.LimitMode = Val(CalibrationScaling(0).Item("LimitMode"))

                    If pot.BreakPoint2_ScalingOrFormula.LimitType > 0 Then
                        pot.LimitBasedCalibrationScalings = True
                    Else

                        Dim G1 As Double
                        Dim O1 As Double
                        Dim G2 As Double
                        Dim O2 As Double
                        Dim g3 As Double
                        Dim o3 As Double
                        G1 = CalibrationScaling(0).Item("G1")
                        O1 = CalibrationScaling(0).Item("O1")
                        G2 = CalibrationScaling(0).Item("G2")
                        O2 = CalibrationScaling(0).Item("O2")
                        g3 = 1.0
                        o3 = 0.0
                        If CalibrationScaling(0).Table.Columns.Contains("G3") Then
                            g3 = CalibrationScaling(0).Item("G3")
                        Else
                            g3 = 1
                        End If

                        If CalibrationScaling(0).Table.Columns.Contains("O3") Then
                            o3 = CalibrationScaling(0).Item("O3")
                        Else
                            o3 = 0
                        End If

                        pot.BreakPoint2_ScalingOrFormula.scaling =
                            New GallaNor.ScaleConverter(G1, O1, G2, O2, g3, o3)

                    End If
                End If
            End If

        Else
            '### BREAKPOINT 2 NON PRESENTE
            pot.BreakPoint2_Exists = False
            pot.BreakPoint2_Count = 1
            pot.BreakPoint2_Label = ""
            pot.BreakPoint2_Format = ""
            pot.BreakPoint2_ReferenceChannel.InitAsChannel("", Nothing, "", False, False)

            pot.BreakPoint2_ScalingOrFormula.FormulaID = ""
            pot.BreakPoint2_ScalingOrFormula.ScalingID = ""
            pot.BreakPoint2_ScalingOrFormula.LimitType = 0
            pot.BreakPoint2_ScalingOrFormula.scaling =
                 New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0)
        End If
    End Sub
    '### CARICA DEFINIZIONE BREAKPOINT 3
    Private Sub LoadBreakPoint3Definition(ByVal dataset As System.Data.DataSet, ByVal deviceKey As String, ByRef pot As MelriZa.Controllo_tipo_potenziometro, ByVal row As System.Data.DataRow, ByVal elfOriented As Boolean)

        ' BP3 always comes from the main row and is never shared. A missing BreakPoint3_Label
        ' column clears the labels and scaling ID, sets a neutral converter and marks BP3 absent;
        ' LoadCalibrationMetadata has already set the block count to 0.
        If row.Table.Columns.Contains("BreakPoint3_Label") = True Then

            pot.BreakPoint3_Exists = True
            pot.BreakPoint3_Label = row.Item("BreakPoint3_Label")
            pot.BreakPoint3_Format = row.Item("BreakPoint3_Format")
            pot.BreakPoint3_Signed = row.Item("Signed")
            pot.BreakPoint3_ReferenceChannel.InitAsChannel(row.Item("BreakPoint3_ReferenceChannel"), dataset, deviceKey, elfOriented, MelriZaCommonModule.IsGridVisible)

            Dim formulaId As String = ""
            Dim formula As String = ""
            Dim hasFormulaColumn As Boolean
            hasFormulaColumn = row.Table.Columns.Contains("BreakPoint3_FormulaID")
            If hasFormulaColumn Then
                formulaId = row.Item("BreakPoint3_FormulaID")
                If formulaId <> "" Then
                    formula = CalneZa.ECTCalibrationMethods.GetFormulaDaFormulaID(formulaId, dataset, row.Item("CalibrationTypeID"))
                    If formula = "" Then
                        formulaId = ""
                    End If
                End If

            End If
            If formulaId <> "" Then
                pot.BreakPoint3_ScalingOrFormula.FormulaID = formulaId
                pot.BreakPoint3_ScalingOrFormula.Formula = formula
                pot.FormulaBasedCalibrationScalings = True
            Else
                Dim CalibrationScaling As System.Data.DataRow()
                CalibrationScaling = dataset.Tables("CalibrationScalings").[Select]("(ID='" & row.Item("BreakPoint3_ScalingID") & "')")

                'Richiama le scale da DTB CALIBRAZIONI
                If CalibrationScaling.Length > 0 Then
                    pot.BreakPoint3_ScalingOrFormula.ScalingID = row.Item("BreakPoint3_ScalingID")
                    pot.BreakPoint3_ScalingOrFormula.LimitType = Val(CalibrationScaling(0).Item("LimitType"))
                    pot.BreakPoint3_ScalingOrFormula.LimitMode = Val(CalibrationScaling(0).Item("LimitMode"))

                    If pot.BreakPoint3_ScalingOrFormula.LimitType > 0 Then
                        pot.LimitBasedCalibrationScalings = True
                    Else
                        Dim G1 As Double
                        Dim O1 As Double
                        Dim G2 As Double
                        Dim O2 As Double
                        Dim g3 As Double
                        Dim o3 As Double
                        G1 = CalibrationScaling(0).Item("G1")
                        O1 = CalibrationScaling(0).Item("O1")
                        G2 = CalibrationScaling(0).Item("G2")
                        O2 = CalibrationScaling(0).Item("O2")
                        g3 = 1.0
                        o3 = 0.0
                        If CalibrationScaling(0).Table.Columns.Contains("G3") Then
                            g3 = CalibrationScaling(0).Item("G3")
                        Else
                            g3 = 1
                        End If

                        If CalibrationScaling(0).Table.Columns.Contains("O3") Then
                            o3 = CalibrationScaling(0).Item("O3")
                        Else
                            o3 = 0
                        End If

                        pot.BreakPoint3_ScalingOrFormula.scaling =
                            New GallaNor.ScaleConverter(G1, O1, G2, O2, g3, o3)

                    End If
                End If

            End If
        Else
            'BP3 NON UTILIZZATO

            pot.BreakPoint3_Exists = False
            pot.BreakPoint3_Label = ""
            pot.BreakPoint3_Format = ""

            pot.BreakPoint3_ReferenceChannel.InitAsChannel("", Nothing, "", False, False)

            pot.BreakPoint3_ScalingOrFormula.FormulaID = ""
            pot.BreakPoint3_ScalingOrFormula.ScalingID = ""
            pot.BreakPoint3_ScalingOrFormula.LimitType = 0

            pot.BreakPoint3_ScalingOrFormula.scaling =
                 New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0)

        End If
    End Sub
    ''' <summary>
    ''' Splits one record into its double-quoted fields, stored as fields(line, field) with both
    ''' indices from 1; continuation lines of LineType 3 each fill the next line number. The first
    ''' dimension is kept, so the caller must size it for all lines of a record, while the second
    ''' grows as needed. On return lineIndex points at the record's last line. Running past lastLine
    ''' shows message 36 with the index. Only the first line is upper-cased; continuation lines are
    ''' used as read.
    ''' </summary>
    Public Sub ParseQuotedFields(ByRef lines() As ParsedLine,
                                   ByRef lineIndex As Integer, ByVal lastLine As Integer, ByRef fields(,) As String)
        Dim messageResult As MsgBoxResult
        Dim lineNumber As Integer = 0
        Dim fieldText As String = ""
        Dim fieldStart, fieldEnd As Integer
        Dim text As String = ""

        ' Clears earlier fields while keeping the first dimension.
        ReDim fields(UBound(fields, 1), 0)
        text = UCase(lines(lineIndex).Text)
        Do
            lineNumber = CShort(lineNumber + 1)
            Dim searchPosition As Integer = 1
            Dim fieldNumber As Integer = 0
            Do
                CalneZa.StringModule.EstrapolaStringaFraDelimitatori(searchPosition, text, """", """", fieldText, fieldStart, fieldEnd, False)
                If fieldStart > 0 Then
                    fieldNumber = CShort(fieldNumber + 1)
                    If UBound(fields, 2) < fieldNumber Then
                        ReDim Preserve fields(UBound(fields, 1), fieldNumber)
                    End If
                    fields(lineNumber, fieldNumber) = Trim(fieldText)
                    ' Searching restarts two characters after the field end, past the closing
                    ' quote. Example: "A" "B" gives fields(1,1) = A and fields(1,2) = B.
                    searchPosition = fieldEnd + 2
                End If
            Loop While fieldStart > 0
            lineIndex = lineIndex + 1
            If lineIndex > lastLine Then
                Dim messageArgs As String() = {Str(lineIndex)}
                messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 36, messageArgs)
            Else
                text = lines(lineIndex).Text
                ' A continuation line loops back to parse the next line number.
                If lines(lineIndex).LineType = 3 Then Continue Do
                ' A line that is not a continuation belongs to the next record, so the index steps
                ' back to the last consumed line.
                lineIndex = lineIndex - 1
            End If
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Reads lines until one starts with @ or #, returning True with that line. At end of file it
    ''' returns False and line holds the last line read, or is unchanged if none was read.
    ''' </summary>
    Public Function ReadNextDataLine(ByRef fileNumber As Short, ByRef line As String) As Boolean
        Dim found As Boolean = False
        Do While Not EOF(fileNumber)
            line = LineInput(fileNumber)
            If Len(line) > 0 Then
                Select Case Left(line, 1)
                    Case "@", "#"
                        found = True
                        Exit Do
                End Select
            End If
        Loop
        Return found
    End Function
    ''' <summary>
    ''' Returns the channel's last numeric reading when it succeeded and turns "no" markers into
    ''' empty text, so the next HighlightActiveCell pass sees a change and paints. On a failed
    ''' reading value is left unchanged; for a loaded form, editing is disabled, the failure is
    ''' reported, the marked cell is restored and the markers are reset to "no" with cell 0,0, which
    ''' stops UpdateAnimationState from highlighting until a good reading.
    ''' </summary>
    Public Sub ReadReferenceChannelValue(ByVal control As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro, ByRef value As Double, ByRef channel As TalvaLor.OnTheFlyChannel)
        If channel.EsitoUltimaLettura Then
            value = channel.GetUltimoValoreNumericoLetto
            If pot.lastdato1 = "no" Then pot.lastdato1 = ""
            If pot.lastdato2 = "no" Then pot.lastdato2 = ""
        Else
            If MelriZaCommonModule.FormStates(control.windowindex).Loaded Then
                AccessControl.EditPermissions.SetEditEnabled(False)

                AppContext.AppContext.NotifyReadFailure()

                ResetLastCellColor(control, pot, pot.MySideGrid, control.windowindex, control.ID)

                pot.lastdato1 = "no"
                pot.lastdato2 = "no"
                pot.ultimaRigaModificata = 0
                pot.ultimaColonnaModificata = 0

            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the byte from the cache or from the device, or -1 when the device read fails; the
    ''' Short return type makes room for that -1 beside 0 to 255. A good device read is kept in the
    ''' cache at the same offset when storeInCache is set.
    ''' </summary>
    Public Function ReadByteOrCached(ByVal windowIndex As Short, ByVal deviceName As String, ByVal baseAddress As UInt64, ByVal offset As Long, ByVal byteCount As Byte, ByVal useCache As Boolean, ByVal storeInCache As Boolean, ByVal cache() As Byte) As Short
        Dim result As Short
        Dim readValue As Byte
        If useCache = True Then
            result = cache(offset)
        Else
            If ReadCanByte(deviceName, baseAddress + offset, readValue) = True Then
                result = readValue
                If storeInCache = True Then cache(offset) = readValue
            Else
                result = -1
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Forces a full reload of the pot's table: a zero start and an unloaded flag make
    ''' UpdatePotentiometerTable take the reload path without skipping the table, and the password
    ''' flag is set to True before that call, which may clear it again. The knob range is
    ''' recalculated afterwards, and a slider of type 7 gets its clamped pointer value again while
    ''' communicating.
    ''' </summary>
    Public Sub ResetCalibrationPassword(ByVal windowIndex As Integer, ByVal control As TalvaLor.CtrlWinClass)
        CalneZa.CommonModuleAC.SuperDebugPrint("reset password pot")
        Dim found As Boolean
        Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, found)
        If found Then
            pot.iniziotabella = 0
            pot.tabellaCollegatacaricataCorrettamente = False
            control.PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True

            UpdatePotentiometerTable(False, control, 1100)

            Call App.KnobControl.KnobController.RecalculateKnobRange(control.windowindex, control)
            If App.KnobControl.KnobController.IsCommunicating Then
                If control.PotSliderID = 7 Then MelriZaCommonModule.ItemControllers(control.windowindex).SetPotValue(control, MelriZaCommonModule.ItemControllers(control.windowindex).GetClampedPointerValue(control))
            End If

        End If
    End Sub
    ''' <summary>
    ''' Shows message 33 with the device name; the answer is not used.
    ''' </summary>
    Public Sub ShowCalibrationError(ByVal deviceName As String)
        Dim messageResult As MsgBoxResult
        Dim messageArgs As String() = {deviceName}
        messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 33, messageArgs)
    End Sub

    ''' <summary>
    ''' Splits a value into a 1-based byte array. One byte keeps only the low byte. Two bytes are
    ''' ordered by lsbFirst: 4660 gives low 52 and high 18, so (52, 18) when LSB first and (18, 52)
    ''' otherwise. A high part above 255 sets overflow and leaves both bytes 0: 70000 gives 273.
    ''' Sizes other than 1 are handled as 2.
    ''' </summary>
    Public Sub SplitWordToBytes(ByVal value As UInt64, ByVal byteCount As Byte, ByRef bytes() As Byte, ByVal lsbFirst As Boolean, ByRef overflow As Boolean)
        overflow = False
        bytes(1) = 0
        bytes(2) = 0
        Dim lowByte As UInt64 = value Mod 256
        If byteCount = 1 Then
            bytes(1) = CByte(lowByte)
            bytes(2) = 0
        Else
            Dim highCheck As Long
            highCheck = CLng((value - lowByte) / 256)
            If highCheck > Byte.MaxValue Then
                overflow = True
            Else
                Dim highByte As Long
                highByte = CLng((value - lowByte) / 256)

                If lsbFirst = False Then
                    bytes(1) = CByte(highByte)
                    bytes(2) = CByte(lowByte)
                Else
                    bytes(1) = CByte(lowByte)
                    bytes(2) = CByte(highByte)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads a single byte only while MelriZaCommonModule.IsGridVisible is set. Otherwise it returns False
    ''' with value 0. The device call must return exactly 1 to count as a read.
    ''' </summary>
    Public Function ReadCanByte(ByVal deviceName As String, ByVal address As UInt64, ByRef value As Byte) As Boolean
        Dim readBytes() As Byte
        Dim readOk As Boolean

        If MelriZaCommonModule.IsGridVisible Then
            readBytes = {}
            If AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadCAN_versioni(MelriZaCommonModule.IsGridVisible, deviceName, address, 1, readBytes, readOk) = 1 Then
                ' The byte is taken from index 1, like the other 1-based byte buffers in this
                ' module.
                value = readBytes(1)
                Return True
            Else
                value = 0
                Return False
            End If
        Else
            value = 0
            Return False
        End If
    End Function
    ''' <summary>
    ''' Puts a row back to defaults, with the same neutral converter used for absent breakpoints.
    ''' </summary>
    Public Sub ResetRowData(ByRef row As CalneZa.RigaClass)

        row.Assoluto = False
        row.VarName = ""
        row.TMP_PRO_DES_ParaDes0 = 0

        row.Scaling = New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0)

        row.StatTabOFactoryName = ""
        row.MinEdit = 0
        row.MaxEdit = 0

        row.indice_correlato = 0

    End Sub
    ''' <summary>
    ''' Converts a raw value with the control's custom scaling, using the byte count filtered for
    ''' potentiometer variables and the sign given by CustomConversionANDType.
    ''' </summary>
    Public Function ConvertCustomValue(ByRef control As TalvaLor.CtrlWinClass, ByRef rawValue As UInt64, ByRef scaledValue As Double) As Double
        Dim byteCount As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(control, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(control.DbMisBasePuro_get).ElfOriented)
        Return control.CustomScaling.Bintoing_X(rawValue, byteCount, CalneZa.EvneZa.IsSigned(control.CustomConversionANDType))
    End Function

    #Region "gestione scrittura potenziometro"

    ''' <summary>
    ''' Calls MarkSwitchedDevices for each loaded window.
    ''' </summary>
    Public Sub RefreshAllPanels()
        Dim windowIndex As Short
        For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                MelriZaCommonModule.ItemControllers(windowIndex).MarkSwitchedDevices()
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each updatable potentiometer with a calibration password and a visible side grid,
    ''' restores the marked cell's colours and resets the markers to "no" with cell 0,0; the
    ''' highlight comes back only after ReadReferenceChannelValue gets a good reading.
    ''' </summary>
    Public Sub ClearAllHighlights()
        Dim windowIndex As Short
        Dim found As Boolean
        For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                For Each currentControl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    If currentControl.CtrlAggiornabile Then
                        Select Case currentControl.tipo
                            Case 6
                                If App.KnobControl.KnobController.HasCalibrationPassword(currentControl) Then

                                    Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(currentControl.windowindex).FindPotentiometer(currentControl.MyKeyInCollection, found)
                                    If pot.MySideGrid.Visible Then
                                        ResetLastCellColor(currentControl, pot, pot.MySideGrid, windowIndex, currentControl.ID)
                                        pot.lastdato1 = "no"
                                        pot.lastdato2 = "no"
                                        pot.ultimaRigaModificata = 0
                                        pot.ultimaColonnaModificata = 0
                                    End If
                                End If
                        End Select

                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' One animation pass over every updatable control in the loaded windows. Calibration curves
    ''' (tipo 104) and cuboids (tipo 105) follow their reference channels in grid and charts, or
    ''' clear the marker when a reading fails or animation is off. Potentiometers (tipo 6) read
    ''' their channels, switch the BP3 block when needed and call HighlightActiveCell. bp1Value and
    ''' bp2Value are shared across all controls of the pass.
    ''' </summary>
    Public Sub UpdateAnimationState()
        Dim windowIndex As Short
        Dim controlId As Short = 0
        Dim channelValue As Double
        Dim bp1Value As Double
        Dim bp2Value As Double
        Dim found As Boolean
        Dim newBp3Index As Integer

        For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                For Each currentControl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    If currentControl.CtrlAggiornabile Then

                        Select Case currentControl.tipo

                            Case 104
                                Dim curveArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(currentControl.windowindex).GetCalibrationArray(currentControl.MyKeyInCollection, found)

                                If MelriZaCommonModule.IsGridVisible And curveArray.animation_referenceOK And curveArray.animation_activeVar And curveArray.animation_requested Then
                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.EsitoUltimaLettura Then
                                        curveArray.AnalizzaCanaleAnimazione(MelriZaCommonModule.IsGridVisible, 1, MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1, channelValue)
                                        bp1Value = channelValue

                                        ' Types 2, 4, 62 and 64 mark a normal breakpoint and 7 and
                                        ' 67 use the step variant; both only while LastDato1_Grid
                                        ' is not "no".
                                        Select Case CInt(MelriZaCommonModule.FormStates(windowIndex).CalibrationArrayElementValuesDataRow("Type"))
                                            Case 2, 4, 62, 64
                                                If MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid <> "no" Then
                                                    curveArray.Aggiorna_breakpoint_attivo_in_Grid(bp1Value, bp2Value)
                                                End If

                                            Case 7, 67
                                                If MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid <> "no" Then
                                                    curveArray.Aggiorna_breakpoint_attivo_in_Grid_gradoni(bp1Value, bp2Value)
                                                End If
                                        End Select

                                    Else
                                        curveArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                        MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid = "no"
                                        MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid = "no"
                                        MelriZaCommonModule.FormStates(windowIndex).Lastr_trovato = 0
                                        MelriZaCommonModule.FormStates(windowIndex).Lastc_trovato = 0

                                        ' SymbolClearingStatus makes the chart cleanup run once:
                                        ' the second label is hidden and the first constant line
                                        ' on axis 2 is moved to AssexGraficoMin - 1000.
                                        If currentControl.TwoDChartType > 0 Then
                                            If MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = False Then
                                                MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = True
                                                MelriZaCommonModule.FormStates(windowIndex).LastDato_Graph = "no"
                                                CType(curveArray.StripGrafico.Labels(1), Nevron.Chart.NContentPanel).Visible = False
                                                Try
                                                    If curveArray.StripGrafico.Charts(0).Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines.Count > 0 Then
                                                        CType(curveArray.StripGrafico.Charts(0).Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(windowIndex).AssexGraficoMin - 1000.0
                                                    End If
                                                Catch ex As Exception
                                                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try
                                                curveArray.StripGrafico.Refresh()
                                            End If
                                        End If

                                        curveArray.ChartVar_ValidAnimationPoint = False
                                    End If

                                Else
                                    If curveArray.animation_activeVar Then
                                        curveArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()
                                    End If

                                    MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid = "no"
                                    MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid = "no"
                                    MelriZaCommonModule.FormStates(windowIndex).Lastr_trovato = 0
                                    MelriZaCommonModule.FormStates(windowIndex).Lastc_trovato = 0

                                    If currentControl.TwoDChartType > 0 Then
                                        If MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = False Then
                                            MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = True
                                            MelriZaCommonModule.FormStates(windowIndex).LastDato_Graph = "no"
                                            If curveArray.StripGrafico.Labels.Count = 2 Then
                                                If curveArray.StripGrafico.Labels(0).Text <> "" Then
                                                    curveArray.StripGrafico.Labels(1).Text = "" : CType(curveArray.StripGrafico.Labels(1), Nevron.Chart.NContentPanel).Visible = False
                                                End If

                                            End If
                                            With curveArray.StripGrafico.Charts(0)
                                                If .Axes.Count > 2 Then
                                                    If .Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines.Count > 0 Then
                                                        CType(.Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(windowIndex).AssexGraficoMin - 1000.0
                                                    End If
                                                End If
                                            End With
                                            curveArray.StripGrafico.Refresh()
                                        End If

                                    End If

                                End If

                            Case 105
                                Dim cuboidArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(currentControl.windowindex).GetCalibrationArray(currentControl.MyKeyInCollection, found)

                                If MelriZaCommonModule.IsGridVisible And cuboidArray.animation_referenceOK And cuboidArray.animation_activeVar And cuboidArray.animation_requested Then
                                    ' Cuboids need good readings from both reference channels
                                    ' before anything is marked.
                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.EsitoUltimaLettura And MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.EsitoUltimaLettura Then
                                        cuboidArray.AnalizzaCanaleAnimazione(MelriZaCommonModule.IsGridVisible, 1, MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1, channelValue)

                                        bp1Value = channelValue

                                        cuboidArray.AnalizzaCanaleAnimazione(MelriZaCommonModule.IsGridVisible, 2, MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2, channelValue)

                                        bp2Value = channelValue

                                        Select Case CInt(MelriZaCommonModule.FormStates(windowIndex).CalibrationArrayElementValuesDataRow("Type"))
                                            Case 3, 5, 63, 65
                                                If MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid <> "no" And MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid <> "no" Then
                                                    cuboidArray.Aggiorna_breakpoint_attivo_in_Grid(bp1Value, bp2Value)
                                                    ' In 3D the values and the chart are refreshed only
                                                    ' when the pending value or breakpoint position
                                                    ' differs from the shown one.
                                                    If cuboidArray.GetVisualizzazione3d Then
                                                        cuboidArray.ChartVar_ValidAnimationPoint = True
                                                        If cuboidArray.ChartVar_animated_C_Val <> cuboidArray.ChartVar_animated_pre_C_Val Or cuboidArray.ChartVar_animated_R_Val <> cuboidArray.ChartVar_animated_pre_R_Val Then
                                                            cuboidArray.ChartVar_animated_C_Val = cuboidArray.ChartVar_animated_pre_C_Val
                                                            cuboidArray.ChartVar_animated_R_Val = cuboidArray.ChartVar_animated_pre_R_Val
                                                            cuboidArray.Chart3D_MostraValoriDeiBP()
                                                        End If
                                                        If cuboidArray.ChartVar_animated_C_BP <> cuboidArray.ChartVar_animated_pre_C_BP Or cuboidArray.ChartVar_animated_R_BP <> cuboidArray.ChartVar_animated_pre_R_BP Then
                                                            cuboidArray.ChartVar_animated_C_BP = cuboidArray.ChartVar_animated_pre_C_BP
                                                            cuboidArray.ChartVar_animated_R_BP = cuboidArray.ChartVar_animated_pre_R_BP
                                                            cuboidArray.Chart3D_aggiorna_grafico3d(False)
                                                        End If

                                                    End If
                                                End If

                                            Case 8, 68
                                                If MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid <> "no" And MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid <> "no" Then
                                                    cuboidArray.Aggiorna_breakpoint_attivo_in_Grid_gradoni(bp1Value, bp2Value)
                                                End If

                                        End Select
                                    Else
                                        cuboidArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()

                                        MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid = "no"
                                        MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid = "no"
                                        MelriZaCommonModule.FormStates(windowIndex).Lastr_trovato = 0
                                        MelriZaCommonModule.FormStates(windowIndex).Lastc_trovato = 0

                                        If currentControl.TwoDChartType > 0 Then
                                            If MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = False Then
                                                MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = True
                                                MelriZaCommonModule.FormStates(windowIndex).LastDato_Graph = "no"

                                                CType(cuboidArray.StripGrafico.Labels(1), Nevron.Chart.NContentPanel).Visible = False
                                                Try
                                                    If cuboidArray.StripGrafico.Charts(0).Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines.Count > 0 Then
                                                        CType(cuboidArray.StripGrafico.Charts(0).Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(windowIndex).AssexGraficoMin - 1000.0
                                                    End If
                                                Catch ex As Exception
                                                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                End Try

                                                cuboidArray.StripGrafico.Refresh()
                                            End If
                                        End If

                                        ' Breakpoint positions of -1 clear the 3D marker, and
                                        ' ChartVar_ValidAnimationPoint makes this run once.
                                        If cuboidArray.GetVisualizzazione3d Then
                                            If cuboidArray.ChartVar_ValidAnimationPoint Then
                                                cuboidArray.ChartVar_ValidAnimationPoint = False
                                                cuboidArray.ChartVar_animated_C_BP = -1
                                                cuboidArray.ChartVar_animated_R_BP = -1
                                                cuboidArray.Chart3D_aggiorna_grafico3d(False)
                                            End If
                                        End If

                                    End If

                                Else
                                    If cuboidArray.animation_activeVar Then
                                        cuboidArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()
                                    End If

                                    MelriZaCommonModule.FormStates(windowIndex).LastDato1_Grid = "no"
                                    MelriZaCommonModule.FormStates(windowIndex).LastDato2_Grid = "no"
                                    MelriZaCommonModule.FormStates(windowIndex).Lastr_trovato = 0
                                    MelriZaCommonModule.FormStates(windowIndex).Lastc_trovato = 0
                                    If currentControl.TwoDChartType > 0 Then
                                        If MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = False Then
                                            MelriZaCommonModule.FormStates(windowIndex).SymbolClearingStatus = True
                                            MelriZaCommonModule.FormStates(windowIndex).LastDato_Graph = "no"

                                            If cuboidArray.StripGrafico.Labels.Count = 2 Then
                                                If cuboidArray.StripGrafico.Labels(0).Text <> "" Then
                                                    cuboidArray.StripGrafico.Labels(1).Text = "" : CType(cuboidArray.StripGrafico.Labels(1), Nevron.Chart.NContentPanel).Visible = False
                                                End If
                                            End If

                                            With cuboidArray.StripGrafico.Charts(0)
                                                If .Axes.Count > 2 Then
                                                    If .Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines.Count > 0 Then
                                                        CType(.Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines(0), Nevron.Chart.NAxisConstLine).Value = MelriZaCommonModule.FormStates(windowIndex).AssexGraficoMin - 1000.0
                                                    End If
                                                End If
                                            End With
                                            cuboidArray.StripGrafico.Refresh()
                                        End If
                                    End If

                                    If cuboidArray.GetVisualizzazione3d Then
                                        If cuboidArray.ChartVar_ValidAnimationPoint Then
                                            cuboidArray.ChartVar_ValidAnimationPoint = False
                                            cuboidArray.ChartVar_animated_C_BP = -1
                                            cuboidArray.ChartVar_animated_R_BP = -1
                                            cuboidArray.Chart3D_aggiorna_grafico3d(False)
                                        End If
                                    End If

                                End If

                            Case 6
                                If App.KnobControl.KnobController.HasCalibrationPassword(currentControl) Then
                                    Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(currentControl.windowindex).FindPotentiometer(currentControl.MyKeyInCollection, found)
                                    Select Case pot.PotArrayType

                                        ' One-axis types use only BP1; the grid has one row, so
                                        ' HighlightActiveCell does not search rows and bp2Value
                                        ' keeps its last value.
                                        Case 2, 4, 62, 64
                                            ReadReferenceChannelValue(currentControl, pot, channelValue, pot.BreakPoint1_ReferenceChannel)
                                            bp1Value = channelValue
                                            If pot.lastdato1 <> "no" Then
                                                If MelriZaCommonModule.FormStates(windowIndex).Loaded = True Then
                                                    HighlightActiveCell(currentControl, pot, pot.MySideGrid, windowIndex, controlId, bp1Value, bp2Value)
                                                End If
                                            End If

                                        Case 3, 5, 63, 65
                                            ReadReferenceChannelValue(currentControl, pot, channelValue, pot.BreakPoint1_ReferenceChannel)
                                            bp1Value = channelValue
                                            ReadReferenceChannelValue(currentControl, pot, channelValue, pot.BreakPoint2_ReferenceChannel)
                                            bp2Value = channelValue

                                            ' When the nearest BP3 block changes, the grid is
                                            ' reloaded for that block and, on success, the markers
                                            ' are reset so the next highlight repaints.
                                            If pot.BreakPoint3_Exists = True Then
                                                newBp3Index = FindBreakPoint3Index(currentControl)

                                                If newBp3Index <> pot.bp_3d_corrente Then
                                                    pot.bp_3d_corrente = newBp3Index

                                                    pot.tabellaCollegatacaricataCorrettamente = LoadTableForBreakPoint(windowIndex, currentControl, pot, pot.MySideGrid)
                                                    If pot.tabellaCollegatacaricataCorrettamente Then
                                                        pot.lastdato1 = "no"
                                                        pot.lastdato2 = "no"
                                                        pot.ultimaRigaModificata = 0
                                                        pot.ultimaColonnaModificata = 0
                                                        If pot.MySideGrid.Visible = False Then
                                                            MelriZaCommonModule.ItemControllers(windowIndex).UpdatePotentiometerDisplay(True, currentControl, -1, False, True, True)
                                                            MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If pot.lastdato1 <> "no" And pot.lastdato2 <> "no" Then
                                                If MelriZaCommonModule.FormStates(windowIndex).Loaded = True Then
                                                    HighlightActiveCell(currentControl, pot, pot.MySideGrid, windowIndex, controlId, bp1Value, bp2Value)
                                                End If
                                            End If

                                    End Select
                                End If
                        End Select

                    End If
                Next
            End If
        Next
    End Sub
    '### CHECK SE LA VARIABILE HA UN TIPO DI CALIBRAZIONE VALIDO
    Public Function HasValidCalibrationType(ByVal dataset As System.Data.DataSet, ByVal control As TalvaLor.CtrlWinClass) As Boolean
        Dim valid As Boolean
        Dim descriptorName As String

        valid = False
        descriptorName = control.StoreDescriptorName
        If CalneZa.ECTCalibrationMethods.CalibrazioniValide(dataset) Then
            If dataset.Tables.Contains("CalibrationTypes") Then
                Dim typeRows As System.Data.DataRow()
                typeRows = dataset.Tables("CalibrationTypes").[Select]("ID='" & descriptorName & "'")
                If typeRows.Length = 1 Then
                    valid = True
                End If
            End If
        End If

        Return valid

    End Function
    ''' <summary>
    ''' Builds the conversions that depend on device values, each kind only once per load. Formula
    ''' scalings are built from online formula variables for every part with a formula ID, BP2 and
    ''' BP3 only when present, and FormulaData is set. Limit scalings are built from up to 31 online
    ''' limit values through ApplyLimitScaling, and LimitsData is set. A failed read leaves its flag
    ''' False, so the next call tries again.
    ''' </summary>
    Public Sub LoadScalingsAndLimits(ByVal ownerForm As Form, ByVal control As TalvaLor.CtrlWinClass, ByRef pot As MelriZa.Controllo_tipo_potenziometro)
        Dim deviceFound As Boolean

        If pot.FormulaBasedCalibrationScalings = True And pot.FormulaData = False Then
            Dim formulaVariables As System.Collections.Generic.Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent) = New System.Collections.Generic.Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)
            Dim deviceDataset As System.Data.DataSet = New System.Data.DataSet
            If AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(ownerForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, deviceDataset, control.DbMisCompleto_get, deviceFound, 0, False, False, 0, 0, True, False, False, False) Then

                CalneZa.EvneZa.RicavaVariabiliFormule(deviceDataset, formulaVariables, Trim(control.StoreDescriptorName))

                Dim limits As TalvaLor.ECTLimitsClass = New TalvaLor.ECTLimitsClass(AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.GridFilterService, AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName)
                If limits.Leggi_valori_formula_on_line(CType(AppContext.AppContext.MainForm, Form).Text, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), ownerForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, control.DbMisCompleto_get(), 1, formulaVariables) Then
                    Dim minValue, maxValue As Double

                    If pot.DataRow_Var_ScalingOrFormula.FormulaID <> "" Then
                        CalneZa.EvneZa.GetFormulaScaling(pot.DataRow_Var_ScalingOrFormula.Formula, formulaVariables, pot.NByteSingleValue, minValue, maxValue, pot.DataRow_Var_ScalingOrFormula.scaling)
                    End If

                    If pot.BreakPoint1_ScalingOrFormula.FormulaID <> "" Then
                        CalneZa.EvneZa.GetFormulaScaling(pot.BreakPoint1_ScalingOrFormula.Formula, formulaVariables, pot.NByteSingleValue, minValue, maxValue, pot.BreakPoint1_ScalingOrFormula.scaling)
                    End If

                    If pot.BreakPoint2_Exists And pot.BreakPoint2_ScalingOrFormula.FormulaID <> "" Then
                        CalneZa.EvneZa.GetFormulaScaling(pot.BreakPoint2_ScalingOrFormula.Formula, formulaVariables, pot.NByteSingleValue, minValue, maxValue, pot.BreakPoint2_ScalingOrFormula.scaling)
                    End If

                    If pot.BreakPoint3_Exists And pot.BreakPoint3_ScalingOrFormula.FormulaID <> "" Then
                        CalneZa.EvneZa.GetFormulaScaling(pot.BreakPoint3_ScalingOrFormula.Formula, formulaVariables, pot.NByteSingleValue, minValue, maxValue, pot.BreakPoint3_ScalingOrFormula.scaling)
                    End If

                    pot.FormulaData = True

                End If
                ' The limits reader and the device dataset are disposed whether or not the read
                ' succeeded.
                limits.Dispose()
            End If
            deviceDataset.Dispose()

        End If
        If pot.LimitBasedCalibrationScalings = True And pot.LimitsData = False Then
            Dim limits As TalvaLor.ECTLimitsClass = New TalvaLor.ECTLimitsClass(AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.GridFilterService, AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName)

            ' Indices 0 to 30; ApplyLimitScaling reads LimitType and LimitType + 10, so LimitType
            ' must be 20 or less.
            Dim limitValues(30) As Double
            If limits.Leggi_limiti_on_line(CType(AppContext.AppContext.MainForm, Form).Text, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), ownerForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, control.DbMisCompleto_get(), Trim(control.StoreDescriptorName), 1, limitValues) Then

                If pot.DataRow_Var_ScalingOrFormula.LimitType > 0 Then
                    If ApplyLimitScaling(pot.DataRow_Var_ScalingOrFormula, limitValues) = False Then GoTo LimitsDone
                End If

                If pot.BreakPoint1_ScalingOrFormula.LimitType > 0 Then
                    If ApplyLimitScaling(pot.BreakPoint1_ScalingOrFormula, limitValues) = False Then GoTo LimitsDone
                End If

                If pot.BreakPoint2_Exists And pot.BreakPoint2_ScalingOrFormula.LimitType > 0 Then
                    If ApplyLimitScaling(pot.BreakPoint2_ScalingOrFormula, limitValues) = False Then GoTo LimitsDone
                End If

                If pot.BreakPoint3_Exists And pot.BreakPoint3_ScalingOrFormula.LimitType > 0 Then
                    If ApplyLimitScaling(pot.BreakPoint3_ScalingOrFormula, limitValues) = False Then GoTo LimitsDone
                End If
                ' LimitsData is set only when every limit scaling was applied; a jump to
                ' LimitsDone leaves it False.
                pot.LimitsData = True
            End If
LimitsDone:

            limits.Dispose()

        End If
    End Sub
    ''' <summary>
    ''' Builds a linear converter from a pair of limit values: gain is (limitValues(LimitType) -
    ''' limitValues(LimitType + 10)) / 256. LimitMode 1 gives offset 0, mode 2 offsets by -128 times
    ''' the gain, and any other mode uses limitValues(LimitType + 10). Example: LimitType 3 with
    ''' values 100 and -28 gives gain 0.5, offset -64 in mode 2 and -28 otherwise. It always returns
    ''' True.
    ''' </summary>
    Public Function ApplyLimitScaling(ByRef scalingOrFormula As DorroLio.DtbScalingOrFormula, ByVal limitValues() As Double) As Boolean
        Dim gain As Double
        gain = (limitValues(scalingOrFormula.LimitType) - limitValues(scalingOrFormula.LimitType + 10)) / 256.0

        Dim offset As Double
        offset = 0
        If scalingOrFormula.LimitMode = 1 Then
            offset = 0.0
        ElseIf scalingOrFormula.LimitMode = 2 Then
            offset = -(gain * 128.0)
        Else
            offset = limitValues(scalingOrFormula.LimitType + 10)
        End If
        Dim secondGain As Double = 0
        Dim secondOffset As Double = 1

        scalingOrFormula.scaling = New GallaNor.ScaleConverter(gain, offset, secondGain, secondOffset, 1, 0)

        Return True
    End Function
    ''' <summary>
    ''' Joins a 1-based byte array into one number. When LSB first, bytes(byteCount) is the most
    ''' significant: (52, 18) gives 18*256 + 52 = 4660. Otherwise bytes(1) is the most significant.
    ''' A single byte is returned as it is.
    ''' </summary>
    Public Function BytesToLong(ByVal bytes() As Byte, ByVal byteCount As Integer, ByVal lsbFirst As Boolean) As Long
        Dim value As Long
        Dim index As Integer

        If lsbFirst = True Then
            For index = byteCount To 2 Step -1
                value = value + bytes(index)
                value = value * 256
            Next
            value = value + bytes(1)
        Else
            For index = 1 To byteCount - 1
                value = value + bytes(index)
                value = value * 256
            Next
            value = value + bytes(byteCount)

        End If
        Return value
    End Function
    #End Region
    ''' <summary>
    ''' True when two different potentiometer controls, in any windows, use the same database
    ''' (case-insensitive) and the same variable address. Every pair is compared, and the search
    ''' stops at the first match.
    ''' </summary>
    Public Function HasDuplicateVariable() As Boolean
        Dim duplicate As Boolean
        duplicate = False
        For Each windowControls As System.Collections.Generic.Dictionary(Of Integer, TalvaLor.CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each firstControl As TalvaLor.CtrlWinClass In windowControls.Values
                If firstControl.tipo = 6 Then
                    For Each otherWindowControls As System.Collections.Generic.Dictionary(Of Integer, TalvaLor.CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
                        For Each secondControl As TalvaLor.CtrlWinClass In otherWindowControls.Values
                            If secondControl.MyKeyInCollection <> firstControl.MyKeyInCollection Then
                                If secondControl.tipo = firstControl.tipo And secondControl.DbMisCompleto_get.ToUpper = firstControl.DbMisCompleto_get.ToUpper And SameVariableAddress(secondControl.VarAddressAndSize, firstControl.VarAddressAndSize) = True Then
                                    duplicate = True

                                    GoTo Done
                                End If

                            End If
                        Next
                    Next
                End If
            Next
        Next
Done:
        Return duplicate
    End Function
    ''' <summary>
    ''' Compares addresses by type: type 1 by full address value, type 2 by static table index, type
    ''' 3 by factory name. Different types or any other type give False.
    ''' </summary>
    Public Function SameVariableAddress(ByVal first As TalvaLor.MyVarAddressAndSize, ByVal second As TalvaLor.MyVarAddressAndSize) As Boolean

        If first.VarSource.Type = second.VarSource.Type Then
            Select Case first.VarSource.Type
                Case CType(1, CalneZa.ECTConst.AddressType)
                    Return first.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue = second.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue

                Case CType(2, CalneZa.ECTConst.AddressType)
                    Return first.VarSource.StaticTableIndex = second.VarSource.StaticTableIndex

                Case CType(3, CalneZa.ECTConst.AddressType)
                    Return first.VarSource.FactoryName = second.VarSource.FactoryName
            End Select
        End If
        Return False
    End Function
    #Region "TARA POTENZIOMETRI"
    ''' <summary>
    ''' hasPotentiometer becomes True for any potentiometer in a loaded window. hasEditable becomes
    ''' True for the first one with a password, an updatable control, a good last reading, store
    ''' enabled, a visible store map and a calibration that is not read-only; the scan stops there.
    ''' </summary>
    Public Sub CheckPendingCalibration(ByRef hasPotentiometer As Boolean, ByRef hasEditable As Boolean)

        hasPotentiometer = False
        hasEditable = False

        For windowIndex As Integer = 0 To UBound(MelriZaCommonModule.FormStates)
            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                For Each currentControl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    If currentControl.tipo = 6 Then
                        hasPotentiometer = True
                        If App.KnobControl.KnobController.HasCalibrationPassword(currentControl) And currentControl.CtrlAggiornabile And currentControl.RisultatoUltimaLettura And currentControl.StoreToCalibration1Enable And currentControl.StoreMapVisibility Then

                            Dim found As Boolean
                            Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(currentControl.windowindex).FindPotentiometer(currentControl.MyKeyInCollection, found)
                            If pot.ReadOnlyCalibration = False Then
                                hasEditable = True
                                Exit For
                            End If
                        End If
                    End If
                Next
                If hasEditable = True Then Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' When a potentiometer's store descriptor is missing from CalibrationTypes, it is replaced by
    ''' the only type of category 1 (message 37 with old name, control title and new ID) or, if
    ''' there is not exactly one such type, cleared (message 38). Either way the window is marked
    ''' Modified. Nothing happens without a descriptor or a CalibrationTypes table.
    ''' </summary>
    Public Sub ResolveStoreDescriptor(ByVal windowIndex As Integer, ByVal dataset As System.Data.DataSet, ByRef control As TalvaLor.CtrlWinClass)
        If control.tipo = 6 Then
            If control.StoreDescriptorName <> "" Then
                If dataset.Tables.Contains("CalibrationTypes") Then
                    Dim typeRows As System.Data.DataRow()

                    typeRows = dataset.Tables("CalibrationTypes").[Select]("ID='" & control.StoreDescriptorName & "'")

                    If typeRows.Length = 0 Then
                        typeRows = dataset.Tables("CalibrationTypes").[Select]("Category=" & CStr(CByte(1)))
                        If typeRows.Length = 1 Then
                            Dim messageArgs As String() = {control.StoreDescriptorName.Trim, control.CustomTitle.Trim & " (" & control.CustomDescription.Trim & ")", CStr(typeRows(0).Item("ID")).Trim}
                            Dim messageResult As MsgBoxResult
                            messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 37, messageArgs)

                            control.StoreDescriptorName = CType(typeRows(0).Item("ID"), String)
                            MelriZaCommonModule.ItemControllers(windowIndex).Modified = True
                        Else
                            Dim messageArgs As String() = {control.StoreDescriptorName.Trim, control.CustomTitle.Trim & " (" & control.CustomDescription.Trim & ")"}
                            Dim messageResult As MsgBoxResult
                            messageResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 38, messageArgs)

                            control.StoreDescriptorName = ""
                            MelriZaCommonModule.ItemControllers(windowIndex).Modified = True

                        End If
                    End If
                End If
            End If
        End If
    End Sub
    #End Region

End Module
End Namespace
