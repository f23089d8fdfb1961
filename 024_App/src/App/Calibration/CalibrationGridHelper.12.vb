' Writes one edited calibration cell, either a byte or a two-byte word, into a calibration's
' memory image through Write_WideBand_ArrayByte, then copies the same value into
' ContentArray.Vettore_visualizzato so the grid's displayed values match what was written. Each
' writer turns the breakpoint indices into a byte address relative to the descriptor's
' byte_inizio.QByte, where an index of 0 selects a breakpoint cell rather than a table cell. Word
' writers first split the value with SplitWordToBytes in the device's LSBMSB order, and leave both
' stores untouched when that fails. The remaining routines use the same per-calibration globals to
' show the absolute and percentage difference between displayed and default values for the current
' grid cell, ask whether to save a modified table, send a command, and pick a loader from the
' default calibration type.
Option Strict Off
Option Explicit On
Imports CalneZa
Imports AppState
Imports AppState2
Imports AppWindowState
Imports CalibrationEditor
Imports CalibrationUi
Imports FeatureAccess
Imports MessageDisplay

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Byte writer that picks among three layouts. For curves, cells with BP1=0 start at offset 0,
    ''' cells with BP2=0 start Bp1Count bytes in, and table cells start Bp1Count+Bp2Count bytes in;
    ''' 3D objects use the same scheme one byte further, and equispaced objects store table cells
    ''' only. Example (curve, start 100, Bp1Count 4, Bp2Count 3): BP1=0 with BP2=2 goes to 101,
    ''' BP1=3 with BP2=0 goes to 106, and BP1=2 with BP2=3 goes to 100 + (1*4+2) + 7 = 113.
    ''' </summary>
    Public Sub WriteByteCellUnchecked(ByVal MyIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByVal Value As ULong, ByVal BP1_index As Integer, ByVal BP2_index As Integer)

        Dim tmp_index As Int32
        ' Only element 0 is filled and a length of 1 is passed, so each call writes exactly one
        ' byte.
        Dim vArray(10) As Byte
        Dim tmp_byte As Byte

        With oggetto

            ' Equispaced objects take the final branch, where no breakpoint bytes are stored and
            ' both indices must be nonzero.
            If (Not (.Equispaziato = True)) Then

                If (.ThreeD_type = False) Then 'automaticamente è una curva: ha due BP: il primo è l'utente , il secondo è il costruttore

                    ' Curves start at offset 0, while the 3D branch below starts at 1, which moves
                    ' every address there one byte further.
                    tmp_index = 0

                    'se sono entrambi a 0 esco perchè ci sono valori di default
                    If ((BP1_index = 0) And (BP2_index = 0)) Then
                        Exit Sub
                    End If

                    'controllo se sono uno a 0 e uno non a 0 oppure entrambi diversi da 0
                    If (BP1_index = 0) Then

                        'BP1 è il padre e è a 0
                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        ' BP1=0 cells are indexed by BP2 alone from offset 0, so BP2=1 is the
                        ' first byte at byte_inizio.QByte.
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP2_index - 1) + tmp_index, vArray, 1)

                        'aggiorno il vettore dei visualizzati
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

                    ElseIf (BP2_index = 0) Then

                        'BP1 è il padre:sono sulla riga di default
                        tmp_index = tmp_index + .Bp1Count
                        ' BP2=0 cells are placed after the first Bp1Count bytes and indexed by
                        ' BP1.
                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP1_index - 1) + tmp_index, vArray, 1)
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte
                    Else  'non è zero il BP1 e non è zero il BP2

                        tmp_index = tmp_index + .Bp1Count
                        tmp_index = tmp_index + .Bp2Count

                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        ' With both indices nonzero, the table begins after Bp1Count+Bp2Count
                        ' bytes and rows are Bp1Count bytes apart, so BP1 picks the row and BP2
                        ' the column.
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (((BP1_index - 1) * .Bp1Count) + (BP2_index - 1)) + tmp_index, vArray, 1)
                        ' The displayed array gets the same converted byte that was written, so
                        ' the grid shows what was sent rather than the original ULong.
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte
                    End If

                Else                      'automaticamente è una tridimensionale (anche superficie): il primo è il padre l'utente , il secondo è il costruttore

                    ' Same three-case addressing as the curve branch, with every address one byte
                    ' higher; for example, start 100 with BP1=0 and BP2=2 writes to 102.
                    tmp_index = 1

                    'se sono entrambi a 0 esco perchè ci sono valori di default
                    If ((BP1_index = 0) And (BP2_index = 0)) Then

                        Exit Sub

                    End If

                    'controllo se sono uno a 0 e uno non a 0 oppure entrambi diversi da 0
                    If (BP1_index = 0) Then

                        'BP1 è il padre e è a 0
                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP2_index - 1) + tmp_index, vArray, 1)
                        'aggiorno il vettore dei visualizzati
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

                    ElseIf (BP2_index = 0) Then

                        'BP1 è il padre:sono sulla riga di default
                        tmp_index = tmp_index + .Bp1Count
                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP1_index - 1) + tmp_index, vArray, 1)
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte
                    Else  'non è zero il BP1 e non è zero il BP2

                        tmp_index = tmp_index + .Bp1Count
                        tmp_index = tmp_index + .Bp2Count

                        tmp_byte = CType(Value, Byte)
                        vArray(0) = tmp_byte
                        ' Example with start 100, Bp1Count 4, Bp2Count 3, BP1=2 and BP2=3: the
                        ' offset is 1+4+3 = 8, so the address is 100 + 6 + 8 = 114.
                        Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (((BP1_index - 1) * .Bp1Count) + (BP2_index - 1)) + tmp_index, vArray, 1)
                        ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

                    End If

                End If

            Else 'automaticamente è una lineare

                tmp_index = 0
                ' Equispaced tables store no breakpoint bytes, so a cell with either index at 0
                ' has nothing to write here.
                If ((BP1_index = 0) Or (BP2_index = 0)) Then
                    Exit Sub
                End If
                tmp_byte = CType(Value, Byte)
                vArray(0) = tmp_byte
                ' Only table cells exist here: start 100, Bp1Count 4, BP1=2 and BP2=3 give 100 + 4
                ' + 2 = 106.
                Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + ((BP1_index - 1) * .Bp1Count + (BP2_index - 1)) + tmp_index, vArray, 1)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte
            End If
        End With
    End Sub

    ''' <summary>
    ''' Word writer for objects whose cells sit in two rows of words. BP1=0 uses the first row,
    ''' every nonzero BP1 uses the row starting Bp1Count words later, and BP2 is the column. Offsets
    ''' count words, so they are doubled into bytes. Example with start 200, Bp1Count 5 and BP2=3:
    ''' BP1=0 gives 204, and BP1=1 gives 200 + (2+5)*2 = 214.
    ''' </summary>
    Public Sub WriteWordCellInCalibrationTable(ByVal MyIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByVal Value As ULong, ByVal BP1_index As Integer, ByVal BP2_index As Integer)

        Dim colonna As Int32
        Dim tmp_index As Int32
        Dim tmp_word As Int32
        Dim vArray(10) As Byte

        ' Without a column there is no cell to address in this layout, whatever BP1 is.
        If (BP2_index = 0) Then
            Exit Sub
        End If

        colonna = BP2_index - 1

        Dim indirizzo As Int32

        With oggetto

            Select Case BP1_index

                Case 0

                    tmp_index = 0
                    ' CInt turns the ULong into the 32-bit value the splitter takes, though only
                    ' two bytes are written afterwards.
                    tmp_word = CInt(Value)  'campo dell'utente che modifico perchè sono il parametro utente
                    Dim gest_err As Boolean
                    ' SplitWordToBytes fills vArray with the two bytes in the byte order stored
                    ' for the calibration's device name; gest_err comes back True when the split
                    ' fails.
                    Call SplitWordToBytes(tmp_word, vArray, CalibrationGlobals.Calibrations(MyIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(MyIndex).BasicCalibrationInfo.Devicename).LSBMSB, gest_err)
                    ' Returning here skips both the write and the display update, so the memory
                    ' image and Vettore_visualizzato stay consistent with each other.
                    If (gest_err = True) Then
                        Exit Sub
                    End If
                    indirizzo = .byte_inizio.QByte + (colonna + tmp_index) * 2
                    Write_WideBand_ArrayByte(MyIndex, indirizzo, vArray, 2)

                    'aggiorno il vettore dei visualizzati
                    ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_word

                Case Else

                    ' Every nonzero BP1 maps to this same row, so BP1 only chooses between the two
                    ' rows.
                    tmp_index = .Bp1Count
                    tmp_word = CInt(Value)
                    Dim gest_err As Boolean
                    Call SplitWordToBytes(tmp_word, vArray, CalibrationGlobals.Calibrations(MyIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(MyIndex).BasicCalibrationInfo.Devicename).LSBMSB, gest_err)
                    If (gest_err = True) Then
                        Exit Sub
                    End If
                    indirizzo = .byte_inizio.QByte + (colonna + tmp_index) * 2
                    Write_WideBand_ArrayByte(MyIndex, indirizzo, vArray, 2)

                    'aggiorno il vettore dei visualizzati
                    ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_word

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Word counterpart of WriteByteCellByDimension, with a one-word 3D shift. BP1=0 cells start at
    ''' word 0, BP2=0 cells at word Bp1Count, and table cells at word Bp1Count+Bp2Count with rows
    ''' Bp1Count words apart. Every word offset is doubled to get the byte address, and Equispaziato
    ''' is not consulted.
    ''' </summary>
    Public Sub WriteWordCellWithDeviceCheck(ByVal MyIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByVal Value As ULong, ByVal BP1_index As Integer, ByVal BP2_index As Integer)

        Dim tmp_index As Int32
        Dim tmp_word As Int32
        Dim vArray(10) As Byte
        Dim indirizzo As Int32

        With oggetto

            tmp_index = 0

            'se sono entrambi a 0 esco perchè ci sono valori di default
            If ((BP1_index = 0) And (BP2_index = 0)) Then
                Exit Sub
            End If

            ' The 3D shift is set before the branches, so it adds to each of the three addresses.
            If (.ThreeD_type = True) Then
                tmp_index = 1
            End If

            If (BP1_index = 0) Then

                tmp_word = CInt(Value)
                Dim gest_err As Boolean
                Call SplitWordToBytes(tmp_word, vArray, CalibrationGlobals.Calibrations(MyIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(MyIndex).BasicCalibrationInfo.Devicename).LSBMSB, gest_err)
                If (gest_err = True) Then
                    Exit Sub
                End If
                ' Example: start 300, not 3D, BP2=4 gives 300 + 3*2 = 306.
                indirizzo = .byte_inizio.QByte + (BP2_index - 1 + tmp_index) * 2
                Write_WideBand_ArrayByte(MyIndex, indirizzo, vArray, 2)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_word

            ElseIf (BP2_index = 0) Then

                'BP1 è il padre:sono sulla riga di default
                tmp_index = tmp_index + .Bp1Count
                tmp_word = CInt(Value)
                Dim gest_err As Boolean
                Call SplitWordToBytes(tmp_word, vArray, CalibrationGlobals.Calibrations(MyIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(MyIndex).BasicCalibrationInfo.Devicename).LSBMSB, gest_err)
                If (gest_err = True) Then
                    Exit Sub
                End If
                indirizzo = .byte_inizio.QByte + (BP1_index - 1 + tmp_index) * 2
                Write_WideBand_ArrayByte(MyIndex, indirizzo, vArray, 2)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_word

            Else  'non è zero il BP1 e non è zero il BP2

                tmp_index = tmp_index + .Bp1Count
                tmp_index = tmp_index + .Bp2Count
                tmp_word = CInt(Value)
                Dim gest_err As Boolean
                Call SplitWordToBytes(tmp_word, vArray, CalibrationGlobals.Calibrations(MyIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(MyIndex).BasicCalibrationInfo.Devicename).LSBMSB, gest_err)
                If (gest_err = True) Then
                    Exit Sub
                End If
                ' Example: start 300, 3D, Bp1Count 4, Bp2Count 3, BP1=2, BP2=1: the offset is
                ' 1+4+3 = 8 words, so the address is 300 + (4 + 0 + 8)*2 = 324.
                indirizzo = .byte_inizio.QByte + ((BP1_index - 1) * .Bp1Count + (BP2_index - 1) + tmp_index) * 2
                Write_WideBand_ArrayByte(MyIndex, indirizzo, vArray, 2)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_word

            End If

        End With

    End Sub

    ''' <summary>
    ''' Byte counterpart of WriteWordCellInCalibrationTable, using two rows of bytes. The first row
    ''' is for BP1=0, the second starts Bp1Count bytes in and is shared by every nonzero BP1, and
    ''' BP2 picks the column. Example with start 50, Bp1Count 6 and BP2=2: BP1=0 writes 51, and any
    ''' other BP1 writes 57.
    ''' </summary>
    Public Sub WriteByteCellInRow(ByVal MyIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByVal Value As ULong, ByVal BP1_index As Integer, ByVal BP2_index As Integer)

        Dim colonna As Int32
        Dim tmp_index As Int32
        Dim tmp_byte As Byte
        Dim vArray(10) As Byte

        ' BP2 picks the column, so BP2=0 has no cell here and nothing is written.
        If (BP2_index = 0) Then
            Exit Sub
        End If

        colonna = BP2_index - 1

        With oggetto

            Select Case BP1_index

                Case 0

                    tmp_index = 0
                    tmp_byte = CByte(Value)  'campo dell'utente che modifico perchè sono il parametro utente
                    vArray(0) = tmp_byte
                    Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + colonna + tmp_index, vArray, 1)

                    'aggiorno il vettore dei visualizzati
                    ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

                Case Else

                    tmp_index = .Bp1Count
                    tmp_byte = CByte(Value)
                    vArray(0) = tmp_byte
                    Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + colonna + tmp_index, vArray, 1)

                    'aggiorno il vettore dei visualizzati
                    ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Uses the same offsets as the curve branch of WriteByteCellUnchecked for every object. It
    ''' does not check Equispaziato or ThreeD_type, so there is no one-byte 3D shift.
    ''' </summary>
    Public Sub WriteByteCellByDimension(ByVal MyIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByVal Value As ULong, ByVal BP1_index As Integer, ByVal BP2_index As Integer)

        Dim tmp_index As Int32
        Dim tmp_byte As Byte
        Dim vArray(10) As Byte

        With oggetto

            tmp_index = 0

            'se sono entrambi a 0 esco perchè ci sono valori di default
            If ((BP1_index = 0) And (BP2_index = 0)) Then
                Exit Sub
            End If

            If (BP1_index = 0) Then

                'BP1 è il padre e è a 0
                tmp_byte = CByte(Value)
                vArray(0) = tmp_byte
                Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP2_index - 1) + tmp_index, vArray, 1)

                'aggiorno il vettore dei visualizzati
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

            ElseIf (BP2_index = 0) Then

                'BP1 è il padre:sono sulla riga di default
                tmp_index = tmp_index + .Bp1Count
                tmp_byte = CByte(Value)
                vArray(0) = tmp_byte
                Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + (BP1_index - 1) + tmp_index, vArray, 1)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

            Else  'non è zero il BP1 e non è zero il BP2

                tmp_index = tmp_index + .Bp1Count
                tmp_index = tmp_index + .Bp2Count
                tmp_byte = CByte(Value)
                vArray(0) = tmp_byte
                ' With Bp1Count 4 and Bp2Count 3, BP1=3 and BP2=1 land 8 + 0 + 7 = 15 bytes after
                ' byte_inizio.QByte.
                Write_WideBand_ArrayByte(MyIndex, .byte_inizio.QByte + ((BP1_index - 1) * .Bp1Count + (BP2_index - 1)) + tmp_index, vArray, 1)
                ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) = tmp_byte

            End If

        End With

    End Sub

    ''' <summary>
    ''' Shows message 33 with the selection text as its parameter. Then, only when the editor is
    ''' online, it calls SignalOutOfRange(False) and initializes the StaticTableStartAddress of the
    ''' device entry keyed by that same text.
    ''' </summary>
    Public Sub ConfirmResetDeviceTable(ByVal indice_oggeto As Integer, ByVal selezioni As String)

        Dim myString() As String

        ' The message service takes its parameters as a string array, so the single selection is
        ' wrapped in one.
        myString = New String(0) {selezioni}

        Dim risposta As MsgBoxResult = MessageService.ShowMessageBox(AppForms.AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 33, myString)

        ' The box offers only OK, so the answer does not change what follows; when offline,
        ' nothing happens beyond the message.
        If (CalibrationEditorModule.IsOnline = True) Then
            CursorManager.SignalOutOfRange(False)
            CalibrationGlobals.Calibrations(indice_oggeto).ECTCommObj.DevIDVAR(selezioni).StaticTableStartAddress.Initialize()
        End If

    End Sub

    ''' <summary>
    ''' Fills the correction labels for the current grid cell. Both the displayed and the default
    ''' raw values go through the row's Scaling.Bintoing_X with the object's byte size and sign, and
    ''' the resulting values are compared.
    ''' </summary>
    Public Sub UpdateCorrectionValues(ByVal MyIndex As Integer)

        ' While Dentro_Grid_EnterCell is set, the labels are left as they are.
        If (CalibrationGlobals.Calibrations(MyIndex).Dentro_Grid_EnterCell = True) Then
            Exit Sub
        End If

        Dim valore_visualizzato As Double
        Dim valore_default As Double
        Dim byte_visualizzato As Byte
        Dim word_visualizzato As UInt64
        Dim byte_default As Byte
        Dim word_default As UInt64
        Dim correzione_percentuale As Double
        Dim indice_riga As Integer
        Dim indice_oggetto As Integer
        Dim BP1_index As Integer
        Dim BP2_index As Integer

        CalibrationGlobals.CalibrationMenus(MyIndex).Grid_Filter.GetCurrentCellBPsIndexes(BP1_index, BP2_index)
        indice_oggetto = CalibrationGlobals.Calibrations(MyIndex).indice_oggetto

        With CalibrationGlobals.Calibrations(MyIndex).OGGETTI_ARRAY(indice_oggetto)

            ' The scaling row depends on the cell's breakpoint indices through GetDataTypeCode.
            indice_riga = GetDataTypeCode(MyIndex, indice_oggetto, BP1_index, BP2_index)

            If (.BytesSingolaVar = 1) Then
                byte_visualizzato = CByte(ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index))
                valore_visualizzato = .riga(indice_riga).Scaling.Bintoing_X(byte_visualizzato, .BytesSingolaVar, .Signed)
                byte_default = CByte(ApplicationModule.ContentArray.Vettore_default(MyIndex, BP1_index, BP2_index))
                valore_default = .riga(indice_riga).Scaling.Bintoing_X(byte_default, .BytesSingolaVar, .Signed)
            Else
                ' Multi-byte values keep only their low 32 bits before scaling; for example, a
                ' stored &H100000002 scales as 2.
                word_visualizzato = CULng(ApplicationModule.ContentArray.Vettore_visualizzato(MyIndex, BP1_index, BP2_index) And &HFFFFFFFFL)
                valore_visualizzato = .riga(indice_riga).Scaling.Bintoing_X(word_visualizzato, .BytesSingolaVar, .Signed)
                word_default = CULng(ApplicationModule.ContentArray.Vettore_default(MyIndex, BP1_index, BP2_index) And &HFFFFFFFFL)
                valore_default = .riga(indice_riga).Scaling.Bintoing_X(word_default, .BytesSingolaVar, .Signed)
            End If

            ' Differences are shown only when a single cell is selected; with a multi-selection
            ' the values are blanked but the labels stay visible.
            If (CalibrationGlobals.CalibrationMenus(MyIndex).Grid_Filter.GetOnlyOneSelected() = True) Then

                ' A zero default has no percentage, so the percentage labels are hidden instead of
                ' dividing by zero.
                If (Math.Abs(valore_default) > 0) Then
                    ' Example: a default of 50 and a displayed value of 55 give (55-50)/50*100 =
                    ' 10, and the absolute correction below is 5; both are formatted with the
                    ' row's Format.
                    correzione_percentuale = (valore_visualizzato - valore_default) / valore_default * 100
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Text = StringModule.FORMATTA_VALORE(correzione_percentuale, .riga(indice_riga).Format)
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_separatore.Visible = True
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Visible = True
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_etichetta.Visible = True
                Else
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_separatore.Visible = False
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Visible = False
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_etichetta.Visible = False
                    CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Text = ""
                End If

                ' The absolute difference is shown for any single selection, including when the
                ' default is zero.
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore.Text = StringModule.FORMATTA_VALORE(valore_visualizzato - valore_default, .riga(indice_riga).Format)
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore_separatore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore_etichetta.Visible = True

            Else

                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore.Text = ""
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Text = ""
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_separatore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore_etichetta.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore_separatore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore.Visible = True
                CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore_etichetta.Visible = True

            End If

        End With

    End Sub

    ''' <summary>
    ''' Resets the correction and direct-input boxes: the absolute and direct values show "0" and
    ''' the percentage is emptied.
    ''' </summary>
    Public Sub ResetCorrectionInputs(ByVal MyIndex As Integer)

        CalibrationGlobals.CalibrationMenus(MyIndex).correzione_assoluta_valore.Text = "0"
        CalibrationGlobals.CalibrationMenus(MyIndex).correzione_percentuale_valore.Text = ""
        CalibrationGlobals.CalibrationMenus(MyIndex).Valore_input_diretto.Text = "0"

    End Sub

    ''' <summary>
    ''' Asks to save only when a calibration is loaded, is not a reference, tipo is 0 and the table
    ''' is modified; otherwise annulla stays False and no dialog appears. annulla comes back True on
    ''' Cancel, and the save routines also receive it by reference.
    ''' </summary>
    Public Sub AskSaveModifiedCalibration(ByVal MyIndex As Integer, ByVal tipo As Integer, ByRef annulla As Boolean, ByVal solo_si_no As Boolean)

        ' Cleared first, so callers get False unless a later step sets it.
        annulla = False

        If (CalibrationGlobals.Calibrations(MyIndex).CalibrazioneCaricata = True) Then
            If (CalibrationGlobals.Calibrations(MyIndex).ReferenceCalibrationType = False) Then
                If (tipo = 0) Then
                    If (CalibrationGlobals.IsTableModified(MyIndex) = True) Then

                        ' A calibration not flagged NewToBeSaved is saved straight to its
                        ' file_tabella, while a new one goes through SaveCalibrationFile instead.
                        If (CalibrationGlobals.Calibrations(MyIndex).NewToBeSaved = False) Then

                            Dim myString() As String = New String() {BuildTabTitle(MyIndex)}
                            Dim stile As MsgBoxStyle = MsgBoxStyle.YesNoCancel
                            ' With solo_si_no the dialog has no Cancel button, so the dialog
                            ' itself cannot set annulla.
                            If (solo_si_no = True) Then
                                stile = MsgBoxStyle.YesNo
                            End If

                            Dim risposta As MsgBoxResult = MessageService.ShowMessageBox(AppForms.AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, stile, 37, myString)

                            Select Case risposta
                                Case MsgBoxResult.Yes
                                    SaveCalibrationTableToFile(MyIndex, CalibrationGlobals.Calibrations(MyIndex).file_tabella, False, annulla)
                                Case MsgBoxResult.No
                                    ' Answering No clears the modified flag without saving, so
                                    ' later checks treat the table as unchanged.
                                    CalibrationGlobals.SetTableModified(MyIndex, False)
                                Case MsgBoxResult.Cancel
                                    annulla = True
                            End Select

                        Else

                            Dim myString() As String = New String() {BuildTabTitle(MyIndex)}
                            Dim stile As MsgBoxStyle = MsgBoxStyle.YesNoCancel
                            If (solo_si_no = True) Then
                                stile = MsgBoxStyle.YesNo
                            End If

                            Dim risposta As MsgBoxResult = MessageService.ShowMessageBox(AppForms.AppRoot.MainForms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, stile, 37, myString)

                            Select Case risposta
                                Case MsgBoxResult.Yes
                                    SaveCalibrationFile(AppForms.AppRoot.MainForms.MainWindow, MyIndex, False, annulla)
                                Case MsgBoxResult.No
                                    CalibrationGlobals.SetTableModified(MyIndex, False)
                                Case MsgBoxResult.Cancel
                                    annulla = True
                            End Select

                        End If

                        ' Runs after whichever answer was given, Cancel included.
                        CalibrationStateReset.ResetMenuState(CalibrationGlobals.CalibrationMenus(MyIndex))

                    End If
                End If
            End If
        End If

    End Sub

    Public Sub SendCalibrationCommand(ByVal MyIndex As Integer, ByVal aggiorna As Boolean)

        ' Sends command 1100 through CalibrationProgressMonitor along with the table's current
        ' modified flag.
        CalibrationProgressMonitor.SendCommand(MyIndex, CalibrationGlobals.IsTableModified(MyIndex), 1100, 0UL, 0)

    End Sub

    ''' <summary>
    ''' Chooses the loader from default_Calibration_Type: 1 is editable, 2 exportable and 3
    ''' descriptions. Any other type runs no loader and returns False, since risultato keeps its
    ''' default.
    ''' </summary>
    Public Function LoadCalibrationByType(ByVal MyIndex As Integer, ByRef lista As List(Of String)) As Boolean

        Dim risultato As Boolean

        Select Case CalibrationGlobals.Calibrations(MyIndex).default_Calibration_Type
            Case 1
                risultato = LoadEditableCalibration(MyIndex, lista)
            Case 3
                risultato = LoadCalibrationDescriptions(MyIndex, lista)
            Case 2
                risultato = LoadExportableCalibration(MyIndex, lista)
        End Select

        Return risultato

    End Function

End Module
End Namespace
