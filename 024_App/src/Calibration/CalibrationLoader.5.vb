' Finds calibration descriptors by type code in the per-device descriptor table and saves the
' device's table buffer to a file whose format is chosen by its extension. SaveCalibrationTable
' copies the shared buffer and may rewrite its header name, date and time through the type-50
' descriptor. It then recomputes a checksum through the type-10 descriptor and writes the result
' back into AppState.BufferTabella before any file is written. For multisource tables the buffer
' is restored afterwards. When the save succeeds on a normal table, the name, date, path and saved
' state in AppState are updated.
Imports CalneZa
Imports TalvaLor, DorroLio
Imports AppContext
Imports AppConstants
Imports MessageHelpers
Imports MessageModule
Imports Localization

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' Returns the descriptor's byte length with a floor of 8. For example, a length of 5 gives 8
    ''' and a length of 12 gives 12.
    ''' </summary>
    Public Function GetMinimumDataLength(ByVal descrittore As OggettoDescrittoreClass) As Int32

        With descrittore

            GetMinimumDataLength = .lunghezza_in_bytes.QByte

        End With

        If GetMinimumDataLength < 8 Then GetMinimumDataLength = 8

    End Function


    ''' <summary>
    ''' Returns the byte length of the first descriptor with tipo 50, with no floor applied, or 0
    ''' when there is none. SaveCalibrationTable uses it as the maximum table-name length.
    ''' </summary>
    Public Function GetFileNameLimit(ByVal index_device As Integer) As Integer
        Dim i As Integer
        GetFileNameLimit = 0

        ' Descriptor indices run from 1 to num_oggetti, so a device with no objects returns 0.
        For i = 1 To AppState.GridStates(index_device).num_oggetti

            With AppState.CalibrationParams(index_device, i)

                Select Case .tipo

                    Case 50
                        GetFileNameLimit = .lunghezza_in_bytes.QByte
                        Exit For

                End Select

            End With

        Next

    End Function

    ''' <summary>
    ''' Like GetFileNameLimit, but the length is floored at 8 by GetMinimumDataLength and the
    ''' 1-based index is returned through indice_descrittore. When no type-50 descriptor exists, the
    ''' results stay 8 and -1.
    ''' </summary>
    Public Function GetTypeFiftyLengthAndIndex(ByVal index_device As Integer, ByRef indice_descrittore As Integer) As Int32
        Dim i As Integer

        indice_descrittore = -1
        GetTypeFiftyLengthAndIndex = 8

        For i = 1 To AppState.GridStates(index_device).num_oggetti

            With AppState.CalibrationParams(index_device, i)

                Select Case .tipo

                    Case 50
                        GetTypeFiftyLengthAndIndex = GetMinimumDataLength(AppState.CalibrationParams(index_device, i))
                        indice_descrittore = i

                        Exit For

                End Select

            End With

        Next

    End Function

    ''' <summary>
    ''' Returns the first descriptor with tipo 50, or Nothing. SaveCalibrationTable uses it to
    ''' decide whether the header name can be rewritten.
    ''' </summary>
    Public Function GetTypeFiftyObject(ByVal index_device As Integer) As OggettoDescrittoreClass
        Dim i As Integer

        For i = 1 To AppState.GridStates(index_device).num_oggetti

            If AppState.CalibrationParams(index_device, i).tipo = 50 Then

                Return AppState.CalibrationParams(index_device, i)

            End If

        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Returns the first descriptor with tipo 10, or Nothing. SaveCalibrationTable uses it as the
    ''' checksum descriptor.
    ''' </summary>
    Public Function GetTypeTenObject(ByVal index_device As Integer) As OggettoDescrittoreClass
        Dim i As Integer

        For i = 1 To AppState.GridStates(index_device).num_oggetti

            If AppState.CalibrationParams(index_device, i).tipo = 10 Then

                Return AppState.CalibrationParams(index_device, i)

            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True only when a branch of the extension Select finishes without setting ris. It
    ''' returns False if the user cancels the name prompt or if writing fails.
    ''' </summary>
    Public Function SaveCalibrationTable(ByVal index_device As Integer, ByVal fname As String, ByVal suppress_message As Boolean) As Boolean

        Dim ris As Boolean
        Dim salvato As Boolean
        Dim data_label As String
        Dim ora_label As String
        Dim nome_esistente As String
        Dim ext As String
        Dim fname_no_path As String
        Dim fname_no_path_no_ext As String
        Dim path As String
        Dim no_controllo_on_nome As Boolean
        Dim dimensione_descrittore As Integer

        Dim appo_index_descrittore As Integer

        Dim appo_nome As String
        Dim appo_data As String
        Dim appo_ora As String

        Dim appo_buffer_tabella_se_multisource() As Byte

        SaveCalibrationTable = False

        ris = False
        salvato = False

        ext = ""
        path = ""
        fname_no_path = ""

        no_controllo_on_nome = False

        nome_esistente = AppState.GridStates(index_device).NomeInCalibrazione
        data_label = AppState.GridStates(index_device).DataInCalibrazione
        ora_label = AppState.GridStates(index_device).OraInCalibrazione

        ' The array is always sized, but it is filled only for multisource tables. The header and
        ' checksum edits below go into the shared buffer, and this snapshot is put back at the end
        ' so those edits do not persist for multisource tables.
        ReDim appo_buffer_tabella_se_multisource(AppState.GridStates(index_device).Base.num_bytes_tabella - 1)

        'buffer tabella se tabella normale oppure sole tabelle calibrazione se multisource
        If AppState.GridStates(index_device).Base.TabelType = TableTypeEnum.Multisource Then
            For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                appo_buffer_tabella_se_multisource(j) = AppState.BufferTabella(index_device, j)
            Next
        End If


        Dim d As OggettoDescrittoreClass
        d = New OggettoDescrittoreClass

        ' The fresh instance is discarded, so d is Nothing whenever no type-50 descriptor exists.
        d = GetTypeFiftyObject(index_device)

        fname_no_path_no_ext = FileModule.GetFileWithoutExt(fname)


        ' The truncated name feeds only the header update and the prompt; the file path in fname
        ' is unchanged. For example, a limit of 8 turns "CALIBRATION1" into "CALIBRAT".
        dimensione_descrittore = GetFileNameLimit(index_device)

        If dimensione_descrittore > 0 Then

            If Len(fname_no_path_no_ext) > dimensione_descrittore And dimensione_descrittore > 0 Then

                fname_no_path_no_ext = Left(fname_no_path_no_ext, dimensione_descrittore)


            End If

        End If

        ' The header is rewritten only when a type-50 descriptor exists and vbBLUE is 1. If
        ' CheckNomeCalibrazioneChooseCanc is 1 and messages are not suppressed, the user chooses
        ' instead: Yes rewrites the header and No keeps it.
        If d Is Nothing Then

            no_controllo_on_nome = False

        Else

            If AppState.vbBLUE = 1 Then

                no_controllo_on_nome = True

                If AppState.CheckNomeCalibrazioneChooseCanc = 1 And Not suppress_message Then

                    Select Case MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton2, 90, fname_no_path_no_ext)

                        Case MsgBoxResult.Yes

                            no_controllo_on_nome = True

                        Case MsgBoxResult.No

                            no_controllo_on_nome = False

                        Case MsgBoxResult.Cancel

                            ' Cancel returns False before the shared buffer has been touched.
                            Exit Function

                    End Select

                End If

            Else

                no_controllo_on_nome = False

            End If


        End If

        ' il nome della tabella è passato come parametro anche quando si salva una copia se deve essere rinominato si faccia come segue

        FileModule.dividi_nome_file(fname, path, fname_no_path, ext)

        ' Working copy of the table. The header and checksum are applied here first and then
        ' copied into the shared buffer.
        Dim appo_buffer As Byte()
        ReDim appo_buffer(AppState.GridStates(index_device).Base.num_bytes_tabella - 1)

        For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
            appo_buffer(j) = AppState.BufferTabella(index_device, j)
        Next

        If no_controllo_on_nome = True Then

            If Not d Is Nothing Then

                appo_nome = ""
                appo_data = ""
                appo_ora = ""

                ' Writes the name into the header area given by the descriptor's start and length.
                ' Afterwards, appo_nome, appo_data and appo_ora replace the values taken from
                ' GridStates, so the labels and the CDFX export use them.
                ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(fname_no_path_no_ext, d.lunghezza_in_bytes.QByte, d.byte_inizio.QByte, appo_buffer, appo_nome, appo_data, appo_ora)

                nome_esistente = Trim(appo_nome)
                data_label = appo_data
                ora_label = appo_ora

            End If


        End If

        'aggiorna il checksum qualunque sia il salva come

        For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
            ' The copy-back happens before the checksum step, so a header update reaches the
            ' shared buffer even when there is no checksum descriptor or the checksum fails.
            AppState.BufferTabella(index_device, j) = appo_buffer(j)
        Next

        Dim CheckSumPosizione As Integer = 0
        Dim CheckSumAppoByteArray() As Byte = New Byte() {}

        Dim checksum_descriptor As OggettoDescrittoreClass
        checksum_descriptor = New OggettoDescrittoreClass
        checksum_descriptor = GetTypeTenObject(index_device)

        If Not checksum_descriptor Is Nothing Then

            'calcola codice

            Dim checksum As New CheckSumProvider.CheckSum()
            Dim ris_int As Integer

            ' The checksum is calculated over appo_buffer using the descriptor's SubType and start
            ' byte. On failure, message 95 shows ris_int, and the buffer keeps its header changes
            ' without a new checksum.
            If checksum.CalculateCheckSum(checksum_descriptor.SubType, appo_buffer, checksum_descriptor.byte_inizio.QByte, CheckSumAppoByteArray, ris_int) Then

                ' Reads the first two result bytes as little-endian before any reversal. For
                ' example, bytes {&H34, &H12} give &H1234 = 4660. This value goes only to
                ' ExportArxml.
                CheckSumPosizione = CheckSumAppoByteArray(0) + CheckSumAppoByteArray(1) * &H100

                ' When the device's LSBMSB flag is False, the byte order is reversed before being
                ' stored in the table. CheckSumPosizione is already fixed and does not change.
                If AppState.CalibEditors(index_device).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(index_device).Base.Devicename).LSBMSB = False Then
                    Array.Reverse(CheckSumAppoByteArray)
                End If
                ECTCalibrationMethods.AggiornaCheckSumBufferTabella(appo_buffer, CheckSumAppoByteArray, checksum_descriptor.lunghezza_in_bytes.QByte, checksum_descriptor.byte_inizio.QByte)


                ' Publishes the checksummed buffer, which every format branch below reads or
                ' reuses.
                For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                    AppState.BufferTabella(index_device, j) = appo_buffer(j)
                Next

            Else

                MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.Critical, 95, CStr(ris_int))

            End If

        End If

        'disegna le label e gli edit area in base all'estensione 
        AppState.CalibEditors(index_device).NOTE_TITOLO.Visible = False
        AppState.CalibEditors(index_device).note_su_tabella_GO.Visible = False

        'faccio il controllo sulla estensione 
        'determino l'estensione del file 
        Select Case UCase("." & ext)

            Case ".CDFX"

                ' An existing target file is deleted before writing, in this branch and in the
                ' other file-based branches.
                If System.IO.File.Exists(fname) Then

                    System.IO.File.Delete(fname)

                End If

                ' Re-read from the shared buffer, which now holds the header and checksum updates.
                ReDim appo_buffer(AppState.GridStates(index_device).Base.num_bytes_tabella - 1)

                For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                    appo_buffer(j) = AppState.BufferTabella(index_device, j)
                Next

                ExportArxml(index_device, fname, nome_esistente, data_label, ora_label, CheckSumPosizione, appo_buffer)

                MessageBoxer.settaNomeTabella(fname)

            ' These formats also show the notes controls. The file is an XML DataSet with one
            ' "CDFA" table holding a single row.
            Case ".TABX", ".ECFX", ".LRNX"


                AppState.CalibEditors(index_device).NOTE_TITOLO.Visible = True
                AppState.CalibEditors(index_device).note_su_tabella_GO.Visible = True

                If System.IO.File.Exists(fname) Then

                    System.IO.File.Delete(fname)

                End If

                ReDim appo_buffer(AppState.GridStates(index_device).Base.num_bytes_tabella - 1)

                For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                    appo_buffer(j) = AppState.BufferTabella(index_device, j)
                Next

                Dim cdfx_data As String = Convert.ToBase64String(appo_buffer)

                Dim ds_cdfx_file = New DataSet()
                ds_cdfx_file.DataSetName = IO.Path.GetFileNameWithoutExtension(fname)

                Dim dt_common_axis = ds_cdfx_file.Tables.Add("CDFA")

                dt_common_axis.Columns.Add(CommonModuleAC.AggiungiCampo("DeviceName", 10, Nothing))
                dt_common_axis.Columns.Add(CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
                dt_common_axis.Columns.Add(CommonModuleAC.AggiungiCampo("Notes", 10, Nothing))
                dt_common_axis.Columns.Add(CommonModuleAC.AggiungiCampo("Data", 10, Nothing))

                Dim rowAxis = dt_common_axis.NewRow()

                rowAxis("DeviceName") = IO.Path.GetFileName(AppState.GridStates(index_device).device_della_calibrazione_nome)
                rowAxis("Descriptor") = AppState.GridStates(index_device).nome_descrittore
                ' Notes are stored as Base64 of Windows-1252 bytes. Characters outside that code
                ' page are replaced by the encoder's fallback character.
                rowAxis("Notes") = Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(AppState.GridStates(index_device).Notes))
                rowAxis("Data") = cdfx_data

                dt_common_axis.Rows.Add(rowAxis)

                ' The schema is written inline so that the column definitions travel with the
                ' data.
                ds_cdfx_file.WriteXml(fname, XmlWriteMode.WriteSchema)

                MessageBoxer.settaNomeTabella(fname)

            Case ".TAB", ".ECF", ".LRN"

                If System.IO.File.Exists(fname) Then

                    System.IO.File.Delete(fname)

                End If

                ' In binary format the raw bytes are written. Otherwise ScriviFileTabellaDaBuffer
                ' writes appo_buffer, which already matches the shared buffer after the checksum
                ' copy.
                If AppState.GridStates(index_device).Base.Binary_Format = True Then
                    ReDim appo_buffer(AppState.GridStates(index_device).Base.num_bytes_tabella - 1)

                    For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                        appo_buffer(j) = AppState.BufferTabella(index_device, j)
                    Next

                    My.Computer.FileSystem.WriteAllBytes(fname, appo_buffer, False)
                Else
                    EFIDbModule.ScriviFileTabellaDaBuffer(fname, appo_buffer)
                End If

                MessageBoxer.settaNomeTabella(fname)

            Case ".BIN"

                Dim reason As String = ""

                ' On failure, message 225 shows the returned reason and ris is set, so the success
                ' steps are skipped.
                If EFIDbModule.SalvaBuffer(0, fname, appo_buffer, 0, False, AppState.GridStates(index_device).device_della_calibrazione_nome, AppState.GridStates(index_device).nome_descrittore, reason) = False Then

                    MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.Critical, 225, reason)

                    ris = True

                Else

                    MessageBoxer.settaNomeTabella(fname)

                End If

            Case ".S19", ".S28", ".S37", ".HEX"

                Dim Addr_mappa_allineata As ULong
                Dim Addr_mappa_allineata_end As ULong
                Dim last_segment As Byte
                Dim ris_mb As MsgBoxResult

                Dim Addr_selezionato As ULong
                Dim Addr_selezionato_end As ULong
                Dim segment_selezionato As Byte
                Dim selezione_annullata As Boolean

                Addr_mappa_allineata = AppState.GridStates(index_device).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue

                ' The default range is the selected table's start address through start + length -
                ' 1. For example, a start of &H8000 with a length of &H100 ends at &H80FF.
                Addr_mappa_allineata_end = AppState.GridStates(index_device).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + AppState.GridStates(index_device).Base.num_bytes_tabella - 1

                ' A confirmed selection replaces the default range, and only then is last_segment
                ' set.
                If SelectCalibrationRange(index_device, LocalizationService.GetLocalizedText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_OUT_TITLE", Nothing), AppState.GridStates(index_device).default_Calibration_Type, appo_index_descrittore, Addr_selezionato, Addr_selezionato_end, segment_selezionato, selezione_annullata, False, False, True) Then

                    Addr_mappa_allineata = Addr_selezionato
                    Addr_mappa_allineata_end = Addr_selezionato_end
                    last_segment = segment_selezionato

                Else

                    ' A cancelled selection fails silently; any other failure shows message 226.
                    ' Both paths set ris and skip the write.
                    If Not selezione_annullata Then

                        MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.Critical, 226)

                    End If

                    ris = True
                    Exit Select

                End If

                ' The S-record address-space index is read from the settings. It is saved back
                ' only if SalvaBufferSRecord succeeds and may have changed it.
                Dim AppoSRecordIndex As Integer = CInt(Val(VectorDisplayHost.SharedData.Carica_Settaggi(VectorDisplayHost.DeviceManager, MessageBoxer.ColourSectionName, "SRecordAddressSpace", "Index", False)))
                Dim AppoSRecordIndexNew As Integer = AppoSRecordIndex
                Dim AppoSRecordShowMsg As Boolean = False
                Dim AppoSRecordMsg As String = ""

                ' If the range is shorter than the buffer, the user must confirm, and the default
                ' answer is No. For example, &H8000–&H80FF is 256 bytes, so a 300-byte buffer
                ' triggers the prompt.
                If (Addr_mappa_allineata_end - Addr_mappa_allineata + 1) < appo_buffer.Length Then

                    ris_mb = MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 228, Str(Addr_mappa_allineata_end - Addr_mappa_allineata + 1), Str(appo_buffer.Length))

                Else

                    ris_mb = MsgBoxResult.Yes

                End If


                If ris_mb = MsgBoxResult.Yes Then

                    If EFIDbModule.SalvaBufferSRecord(ext, Addr_mappa_allineata, Addr_mappa_allineata_end, appo_buffer, last_segment, fname, AppoSRecordIndex, AppoSRecordIndexNew, AppoSRecordShowMsg, AppoSRecordMsg, VectorDisplayHost.MessageCatalog, AppState.VBGold, Not VectorDisplayHost.NO_UI) = True Then

                        VectorDisplayHost.SharedData.Salva_Settaggi(VectorDisplayHost.DeviceManager, MessageBoxer.ColourSectionName, "SRecordAddressSpace", "Index", Str(AppoSRecordIndexNew), False, False)

                        MessageBoxer.settaNomeTabella(fname)

                    Else


                        If AppoSRecordShowMsg Then

                            MessageBoxHelper.ShowMessage(My.Forms.frmMDI, VectorDisplayHost.MessageCatalog, VectorDisplayHost.LanguageIndex, AppState.VBGold, MsgBoxStyle.Critical, 225, AppoSRecordMsg)

                        End If

                        ris = True

                    End If

                Else

                    ' Declining the shorter range counts as a failed save.
                    ris = True

                End If


        End Select

        ' Restores the multisource snapshot whether or not the file was written.
        If AppState.GridStates(index_device).Base.TabelType = TableTypeEnum.Multisource Then
            For j As Integer = 0 To AppState.GridStates(index_device).Base.num_bytes_tabella - 1
                AppState.BufferTabella(index_device, j) = appo_buffer_tabella_se_multisource(j)
            Next
        End If

        ' On success only: clears the illegal-name marker and reloads the checksum display for
        ' every table type. The stored name, date, path and saved state are updated for normal
        ' tables only.
        If Not ris Then

            AppState.GridStates(index_device).IllegalNameAndDateField = False

            AppState.CalibEditors(index_device).IllegalName.Visible = False
            AppState.CalibEditors(index_device).GetTooltipManager().SetToolTip(AppState.CalibEditors(index_device).IllegalName, "")

            If AppState.GridStates(index_device).Base.TabelType = TableTypeEnum.Normal Then

                AppState.GridStates(index_device).NomeInCalibrazione = nome_esistente
                AppState.GridStates(index_device).DataInCalibrazione = data_label
                AppState.GridStates(index_device).OraInCalibrazione = ora_label

                AppState.CalibEditors(index_device).NOME_LABEL.Text = nome_esistente

                UpdateCalibrationTabs(index_device)

                AppState.CalibEditors(index_device).DATA_LABEL.Text = MessageBoxHelper.ToLocalShortDateFormat(data_label) & " " & ora_label

            End If

            Dim cella_passo_ord_max As New OggettoDescrittoreClass
            Dim checksum_inizio As Integer
            Dim checksum_fine As Integer

            ' Reloads the checksum start and end values, which ShowChecksumLabel then displays
            ' with the type-10 descriptor. That descriptor may be Nothing.
            LoadChecksumValues(index_device, cella_passo_ord_max, checksum_inizio, checksum_fine, False)

            ShowChecksumLabel(index_device, checksum_descriptor, checksum_inizio, checksum_fine)

            If AppState.GridStates(index_device).Base.TabelType = TableTypeEnum.Normal Then

                AppState.GridStates(index_device).file_tabella = fname
                AppState.GridStates(index_device).DIRTROVATA_EDITOR = FileModule.GetPath(fname)

            End If
            AppState.GridStates(index_device).CalibrazioneCaricata = True

            UpdateWindowTitle(index_device)

            If AppState.GridStates(index_device).Base.TabelType = TableTypeEnum.Normal Then

                ' Stores the calibration and marks it as no longer needing a save, which
                ' re-enables Savetofilemenu2.
                AppState.StoreCalibration(index_device, False)

                AppState.GridStates(index_device).NewToBeSaved = False
                AppState.CalibEditors(index_device).Savetofilemenu2.Enabled = Not AppState.GridStates(index_device).NewToBeSaved

            End If

            salvato = True

        End If

        Return salvato

    End Function


    ''' <summary>
    ''' Left-pads the decimal text of the byte with spaces to the given width. For example, 7 at
    ''' width 3 gives "  7", while 255 at width 2 stays "255".
    ''' </summary>
    Public Function PadByteToWidth(ByVal num As Byte, ByVal complete_len As Integer) As String

        ' Conversione e costruzione stringa
        PadByteToWidth = num.ToString.PadLeft(complete_len, Chr(32))

    End Function


End Module
End Namespace
