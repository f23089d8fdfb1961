' Turns a calibration file into a plain binary image on disk and then adjusts that image. The
' source can be raw binary, a Motorola S-record file, a CDFX file or a readable ASCII/XML table.
' After conversion it can blank control characters in a name field, rewrite the stored checksum
' and cut the image to a maximum length. For S-record input, the address window to extract comes
' from the device file's MemoryMap table, and the user may pick it in a list dialog. Descriptor
' offsets come from CalibrationValues rows filtered by Type. Both list pickers save and restore
' the shared IsPickerShowing flag around their modal dialog.
Option Explicit On
Option Strict On

Imports CalneZa
Imports System.IO

Partial Public Class Calibration

    ''' <summary>
    ''' Several names share one value (1 is DisplayName, Name, VarName and DisplayId_Field), so
    ''' compare these by number; turning a value back into text can give any of the names that share
    ''' it.
    ''' </summary>
    Public Enum KeyFieldEnum As Integer
        Undefined = -1
        FactoryName = 0
        DisplayName = 1
        ASAPName = 2
        ' The same fields under the names the calibration editor gives them (the display name is
        ' the variable's name; ECSX and CDFX imports key on index 0, display identifier 1, name 2).
        Name = 1
        VarName = 1
        Index_Field = 0
        DisplayId_Field = 1
        Name_Field = 2
    End Enum

    ''' <summary>
    ''' Clears the list first, then adds the ID of every CalibrationTypes row whose Category equals
    ''' the given value. Any exception is swallowed, for example a missing table or column, or a
    ''' DBNull ID that CStr cannot convert. In that case the list keeps only the IDs added before
    ''' the failure.
    ''' </summary>
    Public Sub GetDescriptorListOfTheSelectedCategory(ByVal db As DataSet, ByVal Categoria As Byte, ByRef DescriptorsList As List(Of String))
        DescriptorsList.Clear()
        Select Case Categoria
            Case 1 'non preprogrammata
                Try
                    ' The three branches differ only in the number put into the filter: Category 1
                    ' here, 2 and 3 below.
                    Dim rows As DataRow() = db.Tables("CalibrationTypes").Select("Category=" & CStr(1))
                    Dim row As DataRow
                    For Each row In rows
                        DescriptorsList.Add(CStr(row("ID")))
                    Next row
                Catch ex As Exception

                End Try


            Case 2 'preprogrammata da modificare
                Try
                    Dim rows As DataRow() = db.Tables("CalibrationTypes").Select("Category=" & CStr(2))
                    Dim row As DataRow
                    For Each row In rows
                        DescriptorsList.Add(CStr(row("ID")))
                    Next row
                Catch ex As Exception

                End Try


            Case 3 'tarature
                Try
                    Dim rows As DataRow() = db.Tables("CalibrationTypes").Select("Category=" & CStr(3))
                    Dim row As DataRow
                    For Each row In rows
                        DescriptorsList.Add(CStr(row("ID")))
                    Next row
                Catch ex As Exception

                End Try


            ' Any category other than 1, 2 or 3 leaves the list empty, because it was cleared on
            ' entry.
            Case Else

        End Select
    End Sub


    ''' <summary>
    ''' Shows the descriptors in a one-column modal list owned by b. Returns the chosen text, or an
    ''' empty string when the dialog is closed without a selection. The column must be added before
    ''' the rows, and CaricaValori runs only after the rows and the column headings are set.
    ''' </summary>
    Private Function PickDescriptor(ByVal b As System.Windows.Forms.Form, ByVal DescriptorsList As List(Of String)) As String
        Dim frmLst As New CalneZa.FrmListaStringhePlain
        CalneZa.EvneZa.Carico_lingua_form(TextDataSet, _languageCode, frmLst, "frmListaStringhePlain", False)
        frmLst.SearchVisible = False
        frmLst.My_MultiSelectFlag = False
        frmLst.My_RecordsCount = 0
        frmLst.My_Record = Nothing
        frmLst.My_List = New DataTable
        frmLst.My_Rowfilter = ""
        frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
        frmLst.Text = VoceDiDatabaseMenu("frmDescriptorType", "WINNAME")
        Dim i As Integer
        For i = 0 To DescriptorsList.Count - 1
            Dim myRow As DataRow = frmLst.My_List.NewRow()
            myRow.Item("Descriptor") = DescriptorsList(i)
            Call frmLst.My_List.Rows.Add(myRow)
        Next i
        ' A one-row column map: slot 0 holds the DataTable field name and slot 1 holds the
        ' localized heading shown for it.
        ReDim frmLst.My_ColumnNamesToShowInTheVariableList(0, 1)
        frmLst.My_ColumnNamesToShowInTheVariableList(0, 0) = "Descriptor"
        frmLst.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu("frmDescriptorType", "WINNAME")

        frmLst.CaricaValori()
        ' The previous flag value is restored after the dialog instead of being reset to False, so
        ' a picker opened while another one is showing leaves the outer state intact.
        Dim saveSilentFlag As Boolean = IsPickerShowing
        IsPickerShowing = True
        frmLst.ShowDialog(b)
        IsPickerShowing = saveSilentFlag
        ' My_Record is Nothing when the dialog was closed without choosing a row.
        If (frmLst.My_Record Is Nothing) Then
            PickDescriptor = ""
            frmLst.Dispose()
        Else
            PickDescriptor = CStr(frmLst.My_Record(0).Item("Descriptor"))
            frmLst.Dispose()
        End If
    End Function


    ''' <summary>
    ''' Looks up a localized text item by table and item key in TextDataSet for the current
    ''' language; the optional arg array is passed through to GetMenuItem.
    ''' </summary>
    Public Function VoceDiDatabaseMenu(ByVal TABELLA As String, ByVal VOCE As String, Optional ByVal arg As String() = Nothing) As String
        Return CalneZa.EvneZa.GetMenuItem(TextDataSet, TABELLA, _languageCode, VOCE, "", arg, False)
    End Function


    ''' <summary>
    ''' Returns True when the binary image was produced and adjusted, or when no calibration file
    ''' name was given. Returns False when the source is missing, the format is not recognised or
    ''' any step fails. CDFXKeyField is used only for CDFX input. MaxByte of zero or less turns off
    ''' truncation.
    ''' </summary>
    Function CreaFileBinarioCheContieneIDatiDellaCalibrazione( _
                                byVal silentmode As Boolean, _
                                byVal parentform As Form, _
                                byVal on_line_mode As Boolean, _
                                ByVal NomeCompletoFileDeviceTarget As String, _
                                byVal db As DataSet, _
                                ByVal deviceisencrypted As Boolean, _
                                ByVal IndiceCalibrazioneTarget0Based As Integer, _
                                byVal NomeCompletoFileCalibrazione As String, _
                                byVal descriptorNameToFixCheckSumAndNameField As String, _
                                byVal NomeFileBinarioCheContieneIDati As String, _
                                ByVal CDFXKeyField As KeyFieldEnum, _
                                        Optional ByVal MaxByte As Integer = 0 _
                                    ) As Boolean

        Dim drive As String
        Dim dir As String
        Dim name As String
        drive = ""
        dir = ""
        name = ""

        ' A blank name counts as success but writes no output file, so a True result does not by
        ' itself mean the output file exists.
        If NomeCompletoFileCalibrazione.Trim = "" Then
            CreaFileBinarioCheContieneIDatiDellaCalibrazione = True
            Exit Function
        End If

        If Not System.IO.File.Exists(NomeCompletoFileCalibrazione) Then
            CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
            Exit Function
        End If

        dividi_nome_file(NomeCompletoFileCalibrazione, drive, dir, name)

        ' The extension is upper-cased, so matching ignores case (".s19" and ".S19" take the same
        ' branch).
        Select Case System.IO.Path.GetExtension(NomeCompletoFileCalibrazione).ToUpper
            Case ".BIN"
                Try
                    ' File.Copy without the overwrite argument throws when the destination already
                    ' exists; that case ends in False.
                    System.IO.File.Copy(NomeCompletoFileCalibrazione, NomeFileBinarioCheContieneIDati)
                Catch e As Exception
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End Try


            Case ".S19", ".S28", ".S37"
                Dim tmp3 As Boolean
                Dim Device_DescriptorID As String = ""
                Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, tmp3, False, False, db, deviceisencrypted, NomeCompletoFileDeviceTarget, Device_DescriptorID)
                Dim rit As Boolean = False

                Try
                    ' Requested_Calibration_Type is passed as the category and the 0-based target
                    ' index is passed as is. An exception and a False result both end the function
                    ' with False.
                    rit = ConvertSrecordToBinary(silentmode, parentform, on_line_mode, NomeCompletoFileCalibrazione, NomeFileBinarioCheContieneIDati, NomeCompletoFileDeviceTarget, Me.Requested_Calibration_Type, IndiceCalibrazioneTarget0Based)
                Catch ex As Exception
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End Try

                If Not rit Then
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End If

            Case ".CDFX"
                Dim tmp3 As Boolean
                Dim Device_DescriptorID As String = ""
                Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, tmp3, False, False, db, deviceisencrypted, NomeCompletoFileDeviceTarget, Device_DescriptorID)

                Dim Index1_Base As Integer = 0
                Dim Index2_Base As Integer = 0
                Dim Index3_Base As Integer = 0
                Dim Index4_Base As Integer = 0
                Dim Index5_Base As Integer = 0
                ' On success the decoded image sits in the class field Tabella_array_0based. The
                ' write below depends on that field still holding this file's data.
                If ReadCdfx(False, False, parentform, "All", 0, db, NomeCompletoFileCalibrazione, True, CDFXKeyField, Index1_Base, Index2_Base, Index3_Base, Index4_Base, Index5_Base) Then


                Else
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End If

                Try
                    ' WriteAllBytes creates or overwrites the output file with the whole buffer.
                    System.IO.File.WriteAllBytes(NomeFileBinarioCheContieneIDati, Tabella_array_0based)
                Catch e As Exception
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End Try

            ' Any other extension is accepted only when the library recognises the content as a
            ' readable ASCII or XML table; otherwise the result is False.
            Case Else
                'Convert frm format into binary
                If CalneZa.ECTCalibrationMethods.CalibrationASCIIFormatOrXML(NomeCompletoFileCalibrazione) Then
                    'OK, it is a readable file
                    If CalneZa.ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(NomeCompletoFileCalibrazione, NomeFileBinarioCheContieneIDati) Then
                        'OK, file converted

                    Else
                        CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                        Exit Function
                    End If
                Else
                    'Unrecognized format
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End If


        End Select

        'Fix the checksum and name descriptor value replacing non ascii characters
        If descriptorNameToFixCheckSumAndNameField <> "" Then
            Dim modificato As Boolean = False
            Dim BufferContenenteLaTabella() As Byte = System.IO.File.ReadAllBytes(NomeFileBinarioCheContieneIDati)
            Dim tmp4 As Boolean
            Dim deviceName As String = ""
            ' The last argument receives the device descriptor ID. It keys DevIDVAR below to get
            ' the byte order used for the checksum.
            Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, tmp4, False, False, db, deviceisencrypted, NomeCompletoFileDeviceTarget, deviceName)

            Dim ValoreDescriptorName As New OggettoDescrittoreClass
            ' When there is not exactly one Type=50 row, the descriptor comes back as Nothing and
            ' the name loop is skipped.
            LoadDataDescriptor(db, descriptorNameToFixCheckSumAndNameField, ValoreDescriptorName)
            If Not ValoreDescriptorName Is Nothing Then
                ' Every byte below 0x20 in the name field becomes a space. For example, at offset
                ' 100 with length 4, the bytes 41 00 42 0A become 41 20 42 20. The field must lie
                ' inside the image, or indexing throws.
                For indice As Integer = 0 To CShort(ValoreDescriptorName.lunghezza_in_bytes.QByte - 1)
                    If BufferContenenteLaTabella(ValoreDescriptorName.byte_inizio.QByte + indice) < &H20 Then
                        modificato = True
                        BufferContenenteLaTabella(ValoreDescriptorName.byte_inizio.QByte + indice) = &H20
                    End If
                Next
            End If


            'Fix the checksum value
            Dim OggettoCalCheckSum As New OggettoDescrittoreClass
            ' Looks up the single Type=10 row; when there is none or more than one, the object
            ' becomes Nothing and the checksum step is skipped.
            LoadChecksumDescriptor(db, descriptorNameToFixCheckSumAndNameField, OggettoCalCheckSum)
            Dim lunghezza_effettiva As Integer
            If Not OggettoCalCheckSum Is Nothing Then
                Dim byteCheckSumTemp() As Byte = {}
                Dim cCheckSum As New ECTCheckSumProvider.CheckSum
                ' SubType is cast to the provider's checksum type id. The computed checksum bytes
                ' come back in byteCheckSumTemp.
                Dim result As Boolean = cCheckSum.CalculateCheckSum(CType(OggettoCalCheckSum.SubType, ECTCheckSumProvider.CheckSum.CheckSumTypeId), BufferContenenteLaTabella, OggettoCalCheckSum.byte_inizio.QByte, byteCheckSumTemp, lunghezza_effettiva)

                If result Then
                    Dim LunghezzaCRC As Integer = byteCheckSumTemp.Length
                    Dim crc16 As Integer = 0
                    If byteCheckSumTemp.Length = 2 Then
                        ' Reads the two bytes low-byte first: {&H34, &H12} gives &H1234.
                        crc16 = byteCheckSumTemp(0) + byteCheckSumTemp(1) * (256)
                    End If

                    ' When the device is not flagged LSBMSB, the computed bytes are reversed
                    ' before storing, so {&H34, &H12} is written as {&H12, &H34}.
                    If Not _communication.DevIDVAR(deviceName).LSBMSB Then
                        Array.Reverse(byteCheckSumTemp)
                    End If


                    ' UBound is the last index, so the array gets the same length as the computed
                    ' checksum.
                    Dim TotLun2 As Integer = UBound(byteCheckSumTemp)
                    Dim byteCheckSumNelFiletemp(TotLun2) As Byte
                    ' Reads the checksum currently stored in the image at the descriptor's offset
                    ' and length.
                    Call CalneZa.ECTCalibrationMethods.LeggiCheckSumBufferTabella(BufferContenenteLaTabella, byteCheckSumNelFiletemp, OggettoCalCheckSum.lunghezza_in_bytes.QByte, OggettoCalCheckSum.byte_inizio.QByte)
                    If Not _communication.DevIDVAR(deviceName).LSBMSB Then
                        Array.Reverse(byteCheckSumNelFiletemp)
                    End If

                    Dim crc1NelFile As Integer = 0
                    If byteCheckSumNelFiletemp.Length = 2 Then
                        ' Same low-byte-first reading as for the computed value, applied to the
                        ' stored bytes after the same possible reversal.
                        crc1NelFile = byteCheckSumNelFiletemp(0) + byteCheckSumNelFiletemp(1) * (256)
                    End If


                    ' Writes the computed bytes over the stored ones. The modified flag is then
                    ' set in every case, so the file is rewritten whenever a checksum descriptor
                    ' exists.
                    Call CalneZa.ECTCalibrationMethods.AggiornaCheckSumBufferTabella(BufferContenenteLaTabella, byteCheckSumTemp, OggettoCalCheckSum.lunghezza_in_bytes.QByte, OggettoCalCheckSum.byte_inizio.QByte)
                    modificato = True
                Else
                    'Problems with crc calculation (no support in crc library or other reasons)
                    ' On this path the output file still holds the converted image, without the
                    ' name or checksum changes.
                    CreaFileBinarioCheContieneIDatiDellaCalibrazione = False
                    Exit Function
                End If
            End If


            If modificato Then
                ' The final False means overwrite, not append.
                Call My.Computer.FileSystem.WriteAllBytes(NomeFileBinarioCheContieneIDati, BufferContenenteLaTabella, False)
            End If
        End If

        ' When the image is longer than MaxByte, only the first MaxByte bytes are kept. With
        ' MaxByte 4096 and a 5000-byte file, ReDim Preserve to index 4095 keeps 4096 bytes.
        ' Shorter files are left as they are and are not padded.
        If MaxByte > 0 Then
            Dim Buffer As Byte() = System.IO.File.ReadAllBytes(NomeFileBinarioCheContieneIDati)
            If Buffer.Length > MaxByte Then
                ReDim Preserve Buffer(MaxByte - 1)
                System.IO.File.WriteAllBytes(NomeFileBinarioCheContieneIDati, Buffer)
            End If
        End If

        CreaFileBinarioCheContieneIDatiDellaCalibrazione = True
    End Function

    ''' <summary>
    ''' Needs exactly one CalibrationValues row with Type=10 for the calibration type. Then it
    ''' copies offset, length and SubType into the passed object and returns True. With zero or
    ''' several rows it sets the object to Nothing and returns False. The caller must pass an
    ''' existing instance, because fields are assigned into it.
    ''' </summary>
    Private Function LoadChecksumDescriptor(ByVal db As DataSet, ByVal Calibration_ID As String, ByRef CalCheckSumObj As OggettoDescrittoreClass) As Boolean
        Dim result As Boolean = False
        ' Single quotes in the ID are doubled so that the filter expression stays a valid quoted
        ' literal.
        Dim CalibrationValues_Rows As DataRow() = db.Tables("CalibrationValues").Select("Type=10 AND CalibrationTypeID='" & Replace(Calibration_ID, "'", "''") & "'")
        If CalibrationValues_Rows.Length = 1 Then
            CalCheckSumObj.byte_inizio.QByte = CInt(CalibrationValues_Rows(0).Item("OffsetByte"))
            CalCheckSumObj.lunghezza_in_bytes.QByte = CInt(CalibrationValues_Rows(0).Item("NByte"))
            CalCheckSumObj.SubType = CUShort(CalibrationValues_Rows(0).Item("SubType"))
            result = True
        Else
            CalCheckSumObj = Nothing
        End If
        LoadChecksumDescriptor = result
    End Function

    ''' <summary>
    ''' Works like the checksum lookup but selects the Type=50 row that describes the name field.
    ''' </summary>
    Private Function LoadDataDescriptor(ByVal db As DataSet, ByVal Calibration_ID As String, ByRef CalCheckSumObj As OggettoDescrittoreClass) As Boolean
        Dim result As Boolean = False
        Dim CalibrationValues_Rows As DataRow() = db.Tables("CalibrationValues").Select("Type=50 AND CalibrationTypeID='" & Replace(Calibration_ID, "'", "''") & "'")
        If CalibrationValues_Rows.Length = 1 Then
            CalCheckSumObj.byte_inizio.QByte = CInt(CalibrationValues_Rows(0).Item("OffsetByte"))
            CalCheckSumObj.lunghezza_in_bytes.QByte = CInt(CalibrationValues_Rows(0).Item("NByte"))
            CalCheckSumObj.SubType = CUShort(CalibrationValues_Rows(0).Item("SubType"))
            result = True
        Else
            CalCheckSumObj = Nothing
        End If
        LoadDataDescriptor = result
    End Function

    ''' <summary>
    ''' A point with three coordinates, declared in the order X, Z, Y.
    ''' </summary>
    Public Structure Point3d
        Public X As Double
        Public Z As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' A two-dimensional array of Point3d plus minimum and maximum values for each of its three
    ''' quantities.
    ''' </summary>
    Public Structure TypeDati3d
        Public matrix3d(,) As Point3d
        Public bp1_min As Double
        Public value_min As Double
        Public bp2_min As Double
        Public bp1_max As Double
        Public value_max As Double
        Public bp2_max As Double
    End Structure


    ''' <summary>
    ''' Gets the address window and fill byte for the category and target, then decodes the S-record
    ''' file within that window and writes the result. Adding 1 to the 0-based target gives the
    ''' 1-based position the lookup expects. A value of -1 becomes 0, which means every matching
    ''' row. Message 225 reports a decode or write failure. Message 226 reports a failed lookup,
    ''' unless the user cancelled.
    ''' </summary>
    Private Function ConvertSrecordToBinary( _
            ByVal silentmode As Boolean, _
            ByVal parentform As Form, _
            ByVal on_Line_mode As Boolean, _
            ByVal NomeCompletoFileCalibrazione As String, _
            ByVal NomeProvvisorioFileStandard As String, _
            ByVal NomeCompletoFileDeviceTarget As String, _
            ByVal Categoria As Integer, _
            ByVal TabellaTargetBase0 As Integer _
            ) As Boolean

        Dim TabellaSelezionataBase1 As Integer = 0


        ' An empty array handed to the converter; whatever it holds afterwards is what gets
        ' written to the output file.
        Dim BufferVuoto(-1) As Byte
        Dim intestazione As String = ""
        Dim Primo As ULong
        Dim Ultimo As ULong
        Dim riempimento As Byte
        Dim Escaped As Boolean

        ' Passing 0 as the save-buffer size means only the maximum-size window is offered for each
        ' row.
        If GetTabellaDiCategoriaData(silentmode, parentform, on_Line_mode, NomeCompletoFileDeviceTarget, Categoria, TabellaTargetBase0 + 1, TabellaSelezionataBase1, 0, Primo, Ultimo, riempimento, Escaped) Then
            ' CUInt throws for addresses above &HFFFFFFFF; that exception reaches the caller's
            ' Try. A nonzero return from the converter is a failure, and intestazione then carries
            ' text for the message.
            If CalneZa.ECTCalibrationMethods.ConvertiDaSrecord(NomeCompletoFileCalibrazione, BufferVuoto, intestazione, CUInt(Primo), CUInt(Ultimo)) <> 0 Then
                If Not silentmode Then
                    Filtered_Gestione_MsgBox(silentmode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 225, intestazione)
                End If
                ConvertSrecordToBinary = False
                Exit Function
            End If
        Else
            ' Escaped is set when the user closed the picker, which is a deliberate cancel, so no
            ' error message is shown.
            If Not Escaped Then
                If Not silentmode Then
                    Filtered_Gestione_MsgBox(silentmode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 226, intestazione)
                End If
            End If
            ConvertSrecordToBinary = False
            Exit Function
        End If

        Try
            System.IO.File.WriteAllBytes(NomeProvvisorioFileStandard, BufferVuoto)
        Catch ex As Exception
            If Not silentmode Then
                Filtered_Gestione_MsgBox(silentmode, parentform, TextDataSet, DictionaryDataSet, _languageCode, MsgBoxStyle.Critical, 225, "")
            End If
            ConvertSrecordToBinary = False
            Exit Function
        End Try

        ConvertSrecordToBinary = True

    End Function


    ''' <summary>
    ''' Loads the device file into a temporary DataSet and takes the MemoryMap rows whose
    ''' CalibrationType equals the category. Each row considered must give a start address, a
    ''' maximum size and a fill byte, and becomes one candidate window with an inclusive end. A
    ''' second candidate is added when a different save-buffer size is given. The window is then
    ''' taken directly or chosen in a dialog. On True, the selected ID, start, end and fill byte are
    ''' set. The ByRef start and end may also be changed when the result is False.
    ''' </summary>
    Function GetTabellaDiCategoriaData( _
            ByVal silentmode As Boolean, _
            ByVal parentform As Form, _
            ByVal on_Line_mode As Boolean, _
            ByVal NomeCompletoFileDeviceTarget As String, _
            ByVal Categoria As Integer, _
            ByVal TabellaTargetBase1 As Integer, _
            ByRef TabellaSelezionataBase1 As Integer, _
            ByVal DimensioneBufferPerSalvataggio As Integer, _
            ByRef Partenza As ULong, _
            ByRef Arrivo As ULong, _
            ByRef riempimento As Byte, _
            ByRef Escaped As Boolean _
                    ) As Boolean

        Dim ret As Boolean = False
        Dim humanMadeFlag As Boolean
        Dim crypted As Boolean
        Dim errore As Boolean = False
        Dim tmpdataset1 As New DataSet
        ' When the device file cannot be read, the result is False and Escaped is left untouched.
        If _sharedData.MyReadXML_general(_remoteDeviceInterface, _alterDeviceMode, tmpdataset1, NomeCompletoFileDeviceTarget, humanMadeFlag, crypted) Then
            Dim Device_DescriptorID As String = ""
            Dim Device_IsEncrypted As Boolean = False
            Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, Device_IsEncrypted, False, False, tmpdataset1, crypted, NomeCompletoFileDeviceTarget, Device_DescriptorID)

            Dim memorymap As DataTable = tmpdataset1.Tables("MemoryMap")

            'Devo recuperare le stringhe del FBS e dell'indirizzo  di partenza della memoria da riempire


            'Cerco la riga nella tabella N delle categorie di tarature "N" à la categoria
            Dim rows As DataRow() = memorymap.Select("CalibrationType = " & Trim(Str(Categoria)))


            Dim items As New List(Of CalibraType)
            Dim itemscount As Integer = 0

            If rows.Length <> 0 Then
                ' All three S-record columns must exist; otherwise the result is False with no
                ' candidates.
                If memorymap.Columns.Contains("SRecordStartAddress") Then
                    If memorymap.Columns.Contains("SRecordMaxSize") Then
                        If memorymap.Columns.Contains("SRecordFill") Then

                            'OK, I can convert S record now

                            Dim rowindex As Integer = 0
                            Do While rowindex <= rows.Length - 1
                                ' A target of zero or less takes every matching row; otherwise
                                ' only the row at that 1-based position among the matches.
                                If TabellaTargetBase1 <= 0 Or TabellaTargetBase1 = rowindex + 1 Then
                                    ' The start address is resolved by the communication layer
                                    ' from the row's SRecordStartAddress, using the online mode
                                    ' and the device descriptor ID.
                                    Dim saddress As AddressS = _communication.Get_XA_AMMStartAddress(on_Line_mode, Device_DescriptorID, rows(rowindex), "SRecordStartAddress")
                                    Dim Msize As String = StringaNonNull(rows(rowindex), "SRecordMaxSize")
                                    Dim fbs As String = StringaNonNull(rows(rowindex), "SRecordFill")

                                    ' A single row without a valid address, size or fill byte sets
                                    ' errore, and then all candidates are dropped and the result
                                    ' is False.
                                    If saddress.IsOK And Msize <> "" And fbs <> "" Then

                                        Partenza = saddress.ReadOnlyAddressValue
                                        ' The size text is parsed leniently as hex or decimal; a
                                        ' size of zero counts as an error.
                                        Dim dimensione As ULong = CULng(ValTollerante_EsaDecSeparatori(Msize, False))
                                        If Partenza >= 0 And dimensione > 0 Then

                                            ' The end address is inclusive: start &H8000 with size
                                            ' &H1000 gives &H8FFF.
                                            Arrivo = CULng(Partenza + (dimensione - 1))

                                            Dim temp As New CalibraType
                                            ' The ID is the row's 1-based position among the
                                            ' matching rows, which is also what a target position
                                            ' refers to.
                                            temp.ID = rowindex + 1
                                            temp.Partenza = Partenza
                                            temp.Arrivo = Arrivo
                                            temp.FillByteText = fbs
                                            temp.source = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE")
                                            itemscount += 1
                                            items.Add(temp)

                                            ' When the save buffer is, for example, &H800 bytes
                                            ' and differs from the maximum size, a second window
                                            ' &H8000 to &H87FF is offered for the same row.
                                            If DimensioneBufferPerSalvataggio > 0 And DimensioneBufferPerSalvataggio <> dimensione Then
                                                Arrivo = CULng(Partenza + (DimensioneBufferPerSalvataggio - 1))

                                                Dim temp2 As New CalibraType
                                                temp2.ID = rowindex + 1
                                                temp2.Partenza = Partenza
                                                temp2.Arrivo = Arrivo
                                                temp2.FillByteText = fbs
                                                temp2.source = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE")

                                                itemscount += 1
                                                items.Add(temp2)
                                            End If
                                        Else
                                            errore = True
                                        End If
                                    Else
                                        errore = True
                                    End If
                                End If
                                rowindex += 1
                            Loop

                            If Not errore Then

                                ' In silent mode the first entry is taken without asking. If no
                                ' row matched the target position, items is empty: silent mode
                                ' then returns False, and otherwise an empty picker is shown.
                                If items.Count = 0 And silentmode Then
                                    ret = False
                                ElseIf items.Count = 1 Or silentmode Then
                                    TabellaSelezionataBase1 = items(0).ID
                                    Partenza = items(0).Partenza
                                    Arrivo = items(0).Arrivo
                                    riempimento = CByte(ValTollerante_EsaDecSeparatori(items(0).FillByteText, False))
                                    ret = True
                                Else

                                    ' Lists the candidates with start and end shown as "0x" hex
                                    ' text. The selected row's Start, End and FillByte are parsed
                                    ' back from that text rather than taken from items.
                                    Dim frmLst As New CalneZa.FrmListaStringhePlain
                                    CalneZa.EvneZa.Carico_lingua_form(TextDataSet, _languageCode, frmLst, "frmListaStringhePlain", False)
                                    frmLst.SearchVisible = False
                                    frmLst.My_MultiSelectFlag = False
                                    frmLst.My_RecordsCount = 0
                                    frmLst.My_Record = Nothing
                                    frmLst.My_List = New DataTable
                                    frmLst.My_Rowfilter = ""
                                    frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 3, Nothing))
                                    frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Start", 10, Nothing))
                                    frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("End", 10, Nothing))
                                    frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Source", 10, Nothing))
                                    frmLst.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FillByte", 10, Nothing))
                                    frmLst.Text = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_TITLE")
                                    Dim i As Integer
                                    For i = 0 To items.Count - 1
                                        Dim myRow As DataRow = frmLst.My_List.NewRow()
                                        myRow.Item("ID") = items(i).ID
                                        myRow.Item("Start") = "0x" & Hex(items(i).Partenza)
                                        myRow.Item("End") = "0x" & Hex(items(i).Arrivo)
                                        myRow.Item("FillByte") = items(i).FillByteText
                                        myRow.Item("Source") = items(i).source
                                        Call frmLst.My_List.Rows.Add(myRow)
                                    Next i
                                    ' Four display columns. FillByte is in the table but not in
                                    ' this map.
                                    ReDim frmLst.My_ColumnNamesToShowInTheVariableList(3, 1)
                                    frmLst.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                                    frmLst.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ID")
                                    frmLst.My_ColumnNamesToShowInTheVariableList(1, 0) = "Start"
                                    frmLst.My_ColumnNamesToShowInTheVariableList(1, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS")
                                    frmLst.My_ColumnNamesToShowInTheVariableList(2, 0) = "End"
                                    frmLst.My_ColumnNamesToShowInTheVariableList(2, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS")
                                    frmLst.My_ColumnNamesToShowInTheVariableList(3, 0) = "Source"
                                    frmLst.My_ColumnNamesToShowInTheVariableList(3, 1) = VoceDiDatabaseMenu("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE")
                                    frmLst.CaricaValori()
                                    Dim saveSilentFlag As Boolean = IsPickerShowing
                                    IsPickerShowing = True
                                    frmLst.ShowDialog(parentform)
                                    IsPickerShowing = saveSilentFlag
                                    If (frmLst.My_Record Is Nothing) Then
                                        ' Tells the caller the user cancelled, so no error message
                                        ' is shown for it.
                                        Escaped = True
                                        ret = False
                                        frmLst.Dispose()
                                    Else
                                        Try
                                            TabellaSelezionataBase1 = CInt(Val(frmLst.My_Record(0).Item("ID")))
                                            Partenza = CULng(ValTollerante_EsaDecSeparatori(CStr(frmLst.My_Record(0).Item("Start")), False))
                                            Arrivo = CULng(ValTollerante_EsaDecSeparatori(CStr(frmLst.My_Record(0).Item("End")), False))
                                            riempimento = CByte(ValTollerante_EsaDecSeparatori(CStr(frmLst.My_Record(0).Item("FillByte")), False))
                                            ret = True
                                        Catch
                                            ' The rethrow skips the Dispose at the end of the
                                            ' function, so the DataSet is disposed here; Finally
                                            ' disposes the form on both paths.
                                            tmpdataset1.Dispose()
                                            Throw
                                        Finally
                                            frmLst.Dispose()
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Reached on every path except a rethrown parse error.
        tmpdataset1.Dispose()
        GetTabellaDiCategoriaData = ret
    End Function

    ''' <summary>
    ''' Closes the link to the first server node only; when the array or that element is Nothing,
    ''' nothing happens.
    ''' </summary>
    Public Sub CloseCommunication()
        If Not _serverNodes Is Nothing Then
            If Not _serverNodes(0) Is Nothing Then
                _serverNodes(0).CloseCommunicationWithTheNode()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One candidate S-record window. ID is the 1-based matching-row position. Partenza and Arrivo
    ''' are inclusive bounds. FillByteText is kept as unparsed text, and source is the localized
    ''' label naming which size produced the window.
    ''' </summary>
    Public Structure CalibraType
        Public ID As Integer
        Public Partenza As ULong
        Public Arrivo As ULong
        Public FillByteText As String
        Public source As String
    End Structure

End Class
