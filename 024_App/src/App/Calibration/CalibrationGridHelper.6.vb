' Writes one in-memory calibration table to disk in the format picked by the target file's
' extension. Before writing, it can stamp the file name into the table's name field and recompute
' the stored checksum. Control runs in order: a snapshot of the table bytes, the header prompt and
' stamping, the checksum, a per-format writer, a restore of the snapshot for the Table type, and
' on success a refresh of labels, checksum display, file path and modified flags. Table bytes and
' UI state are shared through CalibrationGlobals. The header and checksum steps must therefore be
' copied into Tabella_array_0based before the format writers read it back.
Imports CalneZa
Imports TalvaLor
Imports ECTCheckSumProvider
Imports DorroLio
Imports System.IO
Imports System.Xml
Imports AppState
Imports CalibrationEditor
Imports MessageDisplay
Imports FileChangeNotifier
Imports Localization
Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Saves one calibration table to fileName in the format picked by its extension. Returns True
    ''' only when the save counts as done and the on-screen state has been refreshed. It returns
    ''' False when the user cancels the header prompt (cancelled is then True), when the address
    ''' range is not chosen or its size is declined, or when a BIN, TABX/ECFX/LRNX,
    ''' TAB/ECF/LRN or S-record/HEX write fails.
    ''' </summary>
    Public Function SaveCalibrationTableToFile(ByVal calIndex As Integer, _
                               ByVal fileName As String, _
                               ByVal silent As Boolean, _
                               ByRef cancelled As Boolean) As Boolean

        ' result stays False unless the success bookkeeping at the end runs; the cancel jump goes
        ' straight to the return.
        Dim result As Boolean
        result = False

        Dim chg_cal_file As Boolean
        Dim saveFailed As Boolean
        Dim filePath As String
        Dim fileTitle As String
        Dim fileExt As String

        saveFailed = False
        filePath = ""
        fileTitle = ""
        fileExt = ""

        cancelled = False

        ' chg_cal_file decides whether the file name is written into the table's name field before
        ' saving.
        chg_cal_file = False

        Dim calName As String
        Dim calDate As String
        Dim calTime As String


        ' These current name, date and time values are kept when no header stamping happens;
        ' stamping replaces them with what the buffer update returns.
        calName = CalibrationGlobals.Calibrations(calIndex).NomeInCalibrazione
        calDate = CalibrationGlobals.Calibrations(calIndex).DataInCalibrazione
        calTime = CalibrationGlobals.Calibrations(calIndex).OraInCalibrazione
        Dim backupTable() As Byte
        ' This snapshot of the table bytes is filled only for the Table type. It lets the header
        ' and checksum written for the file be undone in memory after the save, while
        ' Calibration-type tables keep the stamped bytes.
        ReDim backupTable(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1)

        If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = enmTableType.Table Then
            For mn As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                backupTable(mn) = CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(mn)
            Next
        End If

        Dim nameDescriptor As OggettoDescrittoreClass      'descrittore del nome
        nameDescriptor = New OggettoDescrittoreClass

        ' FindType50Object returns the name-field descriptor, or Nothing when the table has none;
        ' the New instance created just before is discarded.
        nameDescriptor = FindType50Object(calIndex)
        Dim tableName As String
        Dim tableBuffer() As Byte


        ' The name to stamp comes from fileName without its extension and is cut to the name
        ' field's byte length when that length is positive. For example, a 12-character name and
        ' an 8-byte field leave the first 8 characters.
        tableName = FileModule.GetFileWithoutExt(fileName)
        If GetType50ByteLength(calIndex) > 0 Then
            If Len(tableName) > GetType50ByteLength(calIndex) And GetType50ByteLength(calIndex) > 0 Then
                tableName = Left(tableName, GetType50ByteLength(calIndex))
            End If
        End If


        ' Stamping needs a name descriptor and ExportCount equal to 1, and is then on by default.
        ' The Yes/No/Cancel prompt (message 90, default No, showing the name) appears only when
        ' SavedCount is also 1 and the call is not silent.
        If nameDescriptor Is Nothing Then
            chg_cal_file = False
        Else
            If CalibrationGlobals.ExportCount = 1 Then
                chg_cal_file = True
                If CalibrationGlobals.SavedCount = 1 And Not silent Then
                    Dim positions(0) As String
                    positions(0) = tableName
                    Select Case MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton2, 90, positions)
                        Case MsgBoxResult.Yes
                            chg_cal_file = True
                        Case MsgBoxResult.No
                            chg_cal_file = False
                        Case MsgBoxResult.Cancel
                            ' Cancel leaves before anything in the table has been changed, so no
                            ' restore is needed; the method returns False with cancelled True.
                            cancelled = True
                            GoTo FINE
                    End Select
                End If
            Else
                chg_cal_file = False
            End If
        End If

        ' Splits fileName into path, title and extension; the extension drives the format choice
        ' below and is passed on to the S-record writer.
        FileModule.dividi_nome_file(fileName, filePath, fileTitle, fileExt)

        ' This is the working copy of the table; header and checksum are written into this buffer,
        ' not into the live array.
        ReDim tableBuffer(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1)
        For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
            tableBuffer(am) = CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am)
        Next am

        If chg_cal_file Then
            If Not nameDescriptor Is Nothing Then
                Dim newName As String
                Dim newDate As String
                Dim newTime As String
                newName = ""
                newDate = ""
                newTime = ""
                ' Writes tableName into the buffer at the descriptor's start byte over its byte
                ' length. It returns the resulting name, date and time, which replace the values
                ' shown after a successful save.
                ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(tableName, nameDescriptor.lunghezza_in_bytes.QByte, nameDescriptor.byte_inizio.QByte, tableBuffer, newName, newDate, newTime)
                calName = Trim(newName)
                calDate = newDate
                calTime = newTime
            End If
        End If

        ' Copies the stamped buffer back into the live array, since several format branches below
        ' rebuild their data from Tabella_array_0based.
        For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
            CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am) = tableBuffer(am)
        Next am

        Dim checksumValue As Integer
        Dim checksumBytes() As Byte
        Dim iNumBytes As Integer

        checksumValue = 0
        ReDim checksumBytes(-1)

        Dim checksumDescriptor As OggettoDescrittoreClass
        checksumDescriptor = New OggettoDescrittoreClass
        ' The checksum descriptor, or Nothing, is also passed later to ShowChecksumLabels, so it
        ' stays in scope after this block.
        checksumDescriptor = FindType10Object(calIndex)

        If Not checksumDescriptor Is Nothing Then
            Dim checksumCalc As CheckSum
            checksumCalc = New CheckSum
            If checksumCalc.CalculateCheckSum(checksumDescriptor.SubType, tableBuffer, checksumDescriptor.byte_inizio.QByte, checksumBytes, iNumBytes) Then
                ' checksumValue reads the first two bytes as low byte then high byte, taken before
                ' any reversal. For bytes 0x34 and 0x12 it is 52 + 18*256 = 4660. This needs at
                ' least two bytes from the calculation.
                checksumValue = checksumBytes(0) + checksumBytes(1) * 256
                ' When the device is not flagged LSBMSB, the byte order is reversed before the
                ' bytes are written into the table. The stored order therefore follows the device
                ' while checksumValue does not change.
                If Not CalibrationGlobals.Calibrations(calIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.Devicename).LSBMSB Then System.Array.Reverse(checksumBytes)
                ECTCalibrationMethods.AggiornaCheckSumBufferTabella(tableBuffer, checksumBytes, checksumDescriptor.lunghezza_in_bytes.QByte, checksumDescriptor.byte_inizio.QByte)
                For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                    CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am) = tableBuffer(am)
                Next am
            Else
                ' A failed checksum calculation only shows message 95 with the byte count. The
                ' save goes on with the table's existing checksum bytes and checksumValue left at
                ' 0.
                MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 95, New String() {CStr(iNumBytes)})
            End If
        End If

        ' The note menu items are hidden for every format and shown again only in the
        ' TABX/ECFX/LRNX branch, the one that stores notes.
        CalibrationGlobals.CalibrationMenus(calIndex).NOTE_TITOLO.Visible = False
        CalibrationGlobals.CalibrationMenus(calIndex).note_su_tabella_GO.Visible = False

        'vedo l'estensione

        Select Case UCase("." + fileExt)
            Case ".CDFX"


                Try
                    ' An existing target is deleted first; a failure to delete is ignored and left
                    ' to the writer.
                    If File.Exists(fileName) Then
                        File.Delete(fileName)
                    End If
                Catch
                End Try
                ReDim tableBuffer(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1)

                For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                    tableBuffer(am) = CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am)
                Next am
                ' The CDFX export gets the stamped name, date, time and checksumValue along with a
                ' fresh copy of the live bytes. AppSettingsKeys.Cancella runs for the file only
                ' when the export reports success.
                If ExportCalibrationXml(calIndex, fileName, calName, calDate, calTime, checksumValue, tableBuffer, True, Nothing) Then AppSettingsKeys.Cancella(fileName)
            Case ".TABX", ".ECFX", ".LRNX"

                CalibrationGlobals.CalibrationMenus(calIndex).NOTE_TITOLO.Visible = True
                CalibrationGlobals.CalibrationMenus(calIndex).note_su_tabella_GO.Visible = True

                Try
                    If File.Exists(fileName) Then
                        File.Delete(fileName)
                    End If
                Catch
                End Try
                ReDim tableBuffer(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1)

                For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                    tableBuffer(am) = CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am)
                Next am
                Dim tabella As String

                ' The table bytes are stored as Base64 text in the Data column.
                tabella = Convert.ToBase64String(tableBuffer)

                'apro il file xml
                Dim ds As DataSet
                Dim tb As DataTable
                Dim ro As DataRow
                Dim XmlTextWriter_Object As XmlTextWriter


                ' The XML holds one DataSet named after the file's title, with a single CDFA table
                ' and one row: device file name, descriptor name, notes and data.
                ds = New DataSet With {.DataSetName = Path.GetFileNameWithoutExtension(fileName)}
                tb = ds.Tables.Add("CDFA")
                tb.Columns.Add(CommonModuleAC.AggiungiCampo("DeviceName", 10, Nothing))
                tb.Columns.Add(CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
                tb.Columns.Add(CommonModuleAC.AggiungiCampo("Notes", 10, Nothing))
                tb.Columns.Add(CommonModuleAC.AggiungiCampo("Data", 10, Nothing))

                ro = tb.NewRow()
                ro("DeviceName") = Path.GetFileName(CalibrationGlobals.Calibrations(calIndex).Device_della_calibrazione_fullPathDeviceName)
                ro("Descriptor") = CalibrationGlobals.Calibrations(calIndex).nome_descrittore
                ' Notes are encoded as UTF-8 and then Base64, so line breaks and non-ASCII text
                ' survive inside the XML element.
                ro("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(CalibrationGlobals.Calibrations(calIndex).Notes))
                ro("Data") = tabella
                tb.Rows.Add(ro)
                ' Output is indented UTF-8 with a standalone declaration. WriteSchema embeds the
                ' column schema, so the file carries its own column definitions.
                XmlTextWriter_Object = New XmlTextWriter(fileName, System.Text.Encoding.UTF8) With {.Formatting = Formatting.Indented}

                XmlTextWriter_Object.WriteStartDocument(True)
                Try
                    ds.WriteXml(XmlTextWriter_Object, XmlWriteMode.WriteSchema)
                    AppSettingsKeys.Cancella(fileName)
                Catch
                    ' Only an exception inside WriteXml marks the save failed; the writer is
                    ' flushed and closed either way, so the file handle is released.
                    saveFailed = True
                End Try
                XmlTextWriter_Object.Flush()
                XmlTextWriter_Object.Close()
            Case ".TAB", ".ECF", ".LRN"
                Try
                    If File.Exists(fileName) Then
                        File.Delete(fileName)
                    End If
                Catch
                End Try
                Dim bln As Boolean
                bln = False
                ' With Binary_Format, the live bytes are written as they are, overwriting any
                ' file. Otherwise the DorroLio writer builds the file from tableBuffer, which at
                ' this point holds the same stamped bytes.
                If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.Binary_Format Then
                    'mette il contenuto del file ESCLUSI i primi 23 byte
                    'questi caratteri sono il nome del device piu una
                    'serie di ESC
                    ReDim tableBuffer(CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1)
                    For am As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                        tableBuffer(am) = CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(am)
                    Next am
                    Try
                        My.Computer.FileSystem.WriteAllBytes(fileName, tableBuffer, False)
                        bln = True
                    Catch
                    End Try

                Else

                    'costruisce, inserendo i caratteri che identificano
                    'il device e il suo descrittore
                    ' e ci mette i dati della calibrazione contenuti nel buffer
                    bln = DorroLio.EFIDbModule.ScriviFileTabellaDaBuffer(fileName, tableBuffer)

                End If

                ' Cancella runs only after a successful write; a failure in either path marks the
                ' save failed.
                If bln Then AppSettingsKeys.Cancella(fileName) Else saveFailed = True

            Case ".BIN"
                Dim errorText As String
                errorText = ""
                ' The BIN writer gets start offset 0, the device's full path and the descriptor
                ' name; on failure its errorText is shown in message 225.
                If Not CalibrationModule.SalvaBuffer(0UL, fileName, tableBuffer, 0, False, CalibrationGlobals.Calibrations(calIndex).Device_della_calibrazione_fullPathDeviceName, CalibrationGlobals.Calibrations(calIndex).nome_descrittore, errorText) Then
                    MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 225, New String() {errorText})
                    saveFailed = True
                Else
                    AppSettingsKeys.Cancella(fileName)
                End If

            Case ".HEX", ".S19", ".S28", ".S37"

                Dim UpperLimitAddress As ULong
                Dim num_bytes_nel_file As ULong
                Dim byteAddressSpace As Byte
                Dim bIllegalValue As Boolean
                Dim msg As String
                Dim selNumBytes As Integer
                Dim selStart As ULong
                Dim selEnd As ULong
                Dim selAddressSpace As Byte
                Dim selectionCancelled As Boolean
                Dim risposta As MsgBoxResult
                UpperLimitAddress = CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
                ' The defaults are the table's start address and the last byte it covers; for
                ' example, start 32768 with 256 bytes gives 33023. A successful selection below
                ' replaces both with the chosen start and inclusive end.
                num_bytes_nel_file = CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                ' The selection dialog returns byte count, start, end, address space and a cancel
                ' flag; a False return leaves the format branch.
                If _
                    ChooseCalibrationAddressRange(calIndex, _
                                           LanguageStrings.GetLocalizedString("frmListaIndirizziAreaSrecord", _
                                                                         "CALIBRATIONLIST_OUT_TITLE", Nothing), _
                                           CalibrationGlobals.Calibrations(calIndex).default_Calibration_Type, _
                                           selNumBytes, _
                                           selStart, _
                                           selEnd, _
                                           selAddressSpace, _
                                           selectionCancelled, _
                                           False, _
                                           False, _
                                           True) Then

                    UpperLimitAddress = selStart
                    num_bytes_nel_file = selEnd
                    byteAddressSpace = selAddressSpace
                Else
                    ' Message 226 appears only when the selection failed without a cancel. Either
                    ' way the save is marked as failed: the snapshot is restored after End Select,
                    ' the bookkeeping is skipped, and the method returns False.
                    If Not selectionCancelled Then
                        MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 226, New String() {})
                    End If
                    saveFailed = True
                    Exit Select
                End If

                Dim index As Integer
                Dim index_out As Integer


                ' The address space index is read from editor settings and passed to the S-record
                ' writer. The value it returns in index_out is stored back only after a successful
                ' write.
                index = CInt(Val(ApplicationModule.SharedData.Carica_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.EditorSettingsKey, "SRecordAddressSpace", "Index", False)))
                index_out = index
                bIllegalValue = False
                msg = ""

                ' The range is inclusive, so its size is end - start + 1. A range of 0x1000 to
                ' 0x10FF holds 256 bytes, so a 512-byte table triggers message 228 (default No)
                ' showing both sizes, and No marks the save failed.
                If (num_bytes_nel_file - UpperLimitAddress + 1) < tableBuffer.Length Then
                    risposta = MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, _
                                    New String() {Str((num_bytes_nel_file - UpperLimitAddress) + 1), Str(tableBuffer.Length)})
                Else
                    risposta = MsgBoxResult.Yes
                End If

                If risposta = MsgBoxResult.Yes Then
                    If _
                        CalibrationModule.SalvaBufferSRecord(fileExt, UpperLimitAddress, num_bytes_nel_file, tableBuffer, byteAddressSpace, fileName, index, _
                                           index_out, bIllegalValue, msg, ApplicationModule.SettingsDataSet, CalibrationGlobals.LanguageCode, Not ApplicationModule.IsDirty) Then
                        ApplicationModule.SharedData.Salva_Settaggi( _
                            ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.EditorSettingsKey, _
                            "SRecordAddressSpace", "Index", Str(index_out), False, False)

                        AppSettingsKeys.Cancella(fileName)
                    Else
                        ' An illegal value reported by the S-record writer is shown with its
                        ' message; any writer failure marks the save failed.
                        If bIllegalValue Then
                            MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 225, New String() {msg})
                        End If
                        saveFailed = True
                    End If
                Else
                    saveFailed = True
                End If

        End Select

        ' The pre-save snapshot is restored for the Table type on success and failure alike, so
        ' the stamped header and checksum exist only in the written file.
        If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = enmTableType.Table Then
            For mn As Integer = 0 To CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.num_bytes_tabella - 1
                CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based(mn) = backupTable(mn)
            Next
        End If
        ' Bookkeeping runs only when no branch set saveFailed. It clears the illegal name/date
        ' marker and its tooltip for every table type.
        If Not saveFailed Then
            CalibrationGlobals.Calibrations(calIndex).IllegalNameAndDateField = False
            CalibrationGlobals.CalibrationMenus(calIndex).IllegalName.Visible = False
            CalibrationGlobals.CalibrationMenus(calIndex).GetToolTip().SetToolTip(CalibrationGlobals.CalibrationMenus(calIndex).IllegalName, "")
            ' Only Calibration-type tables take the stamped name, date and time into their fields
            ' and labels, and UpdateCalibTabTitles runs after the name changes.
            If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = enmTableType.Calibration Then

                CalibrationGlobals.Calibrations(calIndex).NomeInCalibrazione = calName
                CalibrationGlobals.Calibrations(calIndex).DataInCalibrazione = calDate
                CalibrationGlobals.Calibrations(calIndex).OraInCalibrazione = calTime
                CalibrationGlobals.CalibrationMenus(calIndex).NOME_LABEL.Text = calName

                UpdateCalibTabTitles(calIndex)

                CalibrationGlobals.CalibrationMenus(calIndex).DATA_LABEL.Text = CalibrationGlobals.Calibrations(calIndex).FormattaData(calDate) + " " + calTime
            End If

            Dim loadedDescriptor As New OggettoDescrittoreClass
            Dim chkStored As Integer
            Dim chkCalculated As Integer
            ' The stored and recalculated checksums come from LoadAndVerifyChecksum and are shown
            ' with the checksum descriptor found before the save.
            LoadAndVerifyChecksum(calIndex, loadedDescriptor, chkStored, chkCalculated, False)

            ShowChecksumLabels(calIndex, checksumDescriptor, chkStored, chkCalculated)

            If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = enmTableType.Calibration Then
                ' Only Calibration-type tables adopt the saved file as their source file and
                ' directory; every type is marked as loaded.
                CalibrationGlobals.Calibrations(calIndex).file_tabella = fileName
                CalibrationGlobals.Calibrations(calIndex).DIRTROVATA_EDITOR = FileModule.GetPath(fileName)
            End If
            CalibrationGlobals.Calibrations(calIndex).CalibrazioneCaricata = True

            ' RefreshWindowTitle runs after file_tabella and the loaded flag have been set.
            RefreshWindowTitle(calIndex)

            If CalibrationGlobals.Calibrations(calIndex).BasicCalibrationInfo.TabelType = enmTableType.Calibration Then

                ' Clearing the modified state and NewToBeSaved leaves Savetofilemenu2 enabled.
                CalibrationGlobals.SetTableModified(calIndex, False)
                CalibrationGlobals.Calibrations(calIndex).NewToBeSaved = False
                CalibrationGlobals.CalibrationMenus(calIndex).Savetofilemenu2.Enabled = Not (CalibrationGlobals.Calibrations(calIndex).NewToBeSaved)
            End If
            result = True
        End If
' This is the target of the cancel jump: both the snapshot restore and the bookkeeping are
' skipped.
FINE:
        Return result


    End Function

End Module
End Namespace
