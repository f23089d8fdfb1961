' Searches the sub-devices of a multi-device entry for one the node answers to, and works out
' which calibration descriptor is active, either by reading a selector variable from the ECU or
' from a calibration buffer. ScanForDevices2 loads the device list and expands it, then tries each
' sibling device file of DeviceKey in turn until property extraction reports success; afterwards
' it always re-reads the main device file. GetCurrentDescriptorECU relies on
' IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore for the absolute start address of
' the chosen calibration, while GetCurrentDescriptorFILE decodes the same selector from bytes
' already in memory.
Imports System.IO
Imports System.Windows.Forms
Imports RemoteDeviceManagementInterface


Public Class ECTScanForDevice
    Implements IDisposable
    Protected disposed As Boolean = False
    ''' <summary>
    ''' Names passed to both property-extraction calls in ScanForDevices2; the list is rebuilt on
    ''' every call to that method.
    ''' </summary>
    Private DEVICECHANGEDNAME As List(Of String)
    ''' <summary>
    ''' Passed, together with C_PARENT_FORM, to every device-list and device-XML load in this class.
    ''' </summary>
    Private RDMI As IRemoteDeviceManagementInterface
    Private C_PARENT_FORM As System.Windows.Forms.Form

    Public Function ScanForDevices2(ByVal ECTCommObj As SyneBex,
                                    ByVal ECTDevicesXMLClassObj As DorroLio.EvmeLor,
                                    ByVal MyTitle As String, ByVal AlterParameter As DorroLio.EvmeLor.AlterDeviceEnum,
                                    ByVal DeviceKey As String, ByRef FoundSourceIDValue As String,
                                    ByRef FoundDeviceIndex As Integer,
                                    ByRef EcuInfoIsValid As Boolean) As Boolean
        'scorre i devices alla ricerca di uno che sia visto dal nodo. Quando lo trova setta l'indice e fa partire una lettura piena con il device trovato

        DEVICECHANGEDNAME = New List(Of String) From {
            "CAN",
            "K-LINE",
            "ETHERNET"
        }
        Dim Runner As Integer
        Dim exitcode As Boolean = False
        Dim sFileName As String
        Dim bar1 As CalneZa.BarForm
        Dim rowcount As Integer
        Dim SubDataSet As DataSet
        Dim SingleDevicePath As String
        Dim MultiDeviceIDString As String
        Dim newid As String
        Dim NewSingleDevicePath As String
        Dim CaricaRis As Boolean
        Dim lastproperty As String
        Dim ReadCode As Boolean
        Dim MainDeviceReadFlag As Boolean
        FoundSourceIDValue = ""
        ' The device list is loaded before DeviceKey is checked, so it is loaded even when the
        ' method returns False at once.
        ECTDevicesXMLClassObj.LoadDeviceList(C_PARENT_FORM, RDMI, AlterParameter, MyTitle, False, False, False)

        ' Expanded table has one row per multi-device instance; each row carries
        ' OriginalDeviceIndex and a DeviceName holding the multi-device ID.
        Dim ExpandedTable As DataTable = ECTDevicesXMLClassObj.ExpandWithMultiDevice(ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices"))
        If DeviceKey = "" Then Return exitcode
        If Not ECTCommObj.DevIDVAR.ContainsKey(DeviceKey) Then
            Return exitcode
        End If
        sFileName = ECTCommObj.DevIDVAR.Item(DeviceKey).GetDeviceFileFullRealPathWITHMultiDeviceID()
        lastproperty = ECTCommObj.DevIDVAR.Item(DeviceKey).EcuInfo
        Dim DeviceBaseIndex As Integer = ECTDevicesXMLClassObj.GetDevice_BaseIndex(sFileName)
        If DeviceBaseIndex < 0 Then Return exitcode
        ' The base file without the multi-device ID must exist on disk; if it is missing the scan
        ' is not attempted.
        If Not File.Exists(ECTCommObj.DevIDVAR.Item(DeviceKey).GetDeviceFileFullRealPathWithOUTMultiDeviceID()) Then Return exitcode
        Dim MultiFirstRowindex As Integer
        Dim Multilastrowindex As Integer
        ECTDevicesXMLClassObj.GetIndexRangeOdDeviceKeyInExpandedList(ExpandedTable, DeviceKey, MultiFirstRowindex, Multilastrowindex)
        ' Number of expanded rows that belong to DeviceKey; e.g. rows 4 to 6 give 3, and the
        ' progress bar is shown only when there is more than one.
        Dim subdevicenumber As Integer = Multilastrowindex - MultiFirstRowindex + 1
        bar1 = Nothing
        If subdevicenumber > 1 Then
            bar1 = New CalneZa.BarForm(DeviceKey)
            bar1.Show()
            bar1.Refresh()
            bar1.SetMax(subdevicenumber, False)
            bar1.MyMessageVisibility(True)
            bar1.SetMessage("")
            bar1.MyNumberVisibility(True)
            Application.DoEvents()
        End If
        ' Row range is inclusive and was filled by GetIndexRangeOdDeviceKeyInExpandedList.
        For Runner = MultiFirstRowindex To Multilastrowindex
            SubDataSet = New DataSet
            rowcount = CType(ExpandedTable.Rows(Runner).Item("OriginalDeviceIndex"), Integer)
            Dim BaseformFullPath As String = ECTDevicesXMLClassObj.GetDevice_BaseFormFullPath_FromIndex(rowcount)
            SingleDevicePath = ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(rowcount)
            newid = CType(ExpandedTable.Rows(Runner).Item("DeviceName"), String)
            MultiDeviceIDString = ECTDevicesXMLClassObj.ExtractMultiDeviceID(newid)
            ' Builds the sibling file path by inserting this row's multi-device ID into the base
            ' device path.
            NewSingleDevicePath = ECTDevicesXMLClassObj.InsertMultiDeviceId(SingleDevicePath, MultiDeviceIDString)
            Select Case NewSingleDevicePath
                ' The empty case skips the row whose path equals the main device file (sFileName),
                ' which is re-read separately after the loop.
                Case sFileName
                Case Else
                    'La riga seguente serve a fare il caricamento da dataA vero e proprio
                    CaricaRis = ECTDevicesXMLClassObj.MyReadXML_device_MACRO(C_PARENT_FORM, RDMI, AlterParameter, SubDataSet, NewSingleDevicePath, False, 0, False, False, 0, 0, True, False, False, False)

                    If CaricaRis Then
                        If Not bar1 Is Nothing Then
                            bar1.SetMessage(Path.GetFileName(NewSingleDevicePath))
                            ' Counter runs from 1; with first row 4, Runner 5 shows 2 of 3.
                            bar1.UpdateNumber(Runner - MultiFirstRowindex + 1, -1)
                            Application.DoEvents()
                        End If
                        If SubDataSet.Tables.Contains("PrgProgrammerHeader") Then
                            ' EcuInfoIsValid reflects only the last sub-device loaded; it is True
                            ' when the header EcuInfo equals the main entry's EcuInfo, or when the
                            ' file has no PrgProgrammerHeader table.
                            If CalneZa.StringModule.StringaNonNull(SubDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")) = lastproperty Then EcuInfoIsValid = True Else EcuInfoIsValid = False
                        Else
                            EcuInfoIsValid = True
                        End If


                        ' SourceError is set to 1 before the call, so a value of 0 afterwards can
                        ' only come from Get_Properties_ByDeviceName.
                        ECTCommObj.DevIDVAR.Item(DeviceKey).SourceError = 1
                        Get_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, DEVICECHANGEDNAME, True, False, True, True, SubDataSet, False, NewSingleDevicePath, DeviceKey)
                        ' A sub-device counts as found only if SourceError was cleared and a valid
                        ' static table start address was obtained; the first such row ends the
                        ' search.
                        If ECTCommObj.DevIDVAR.Item(DeviceKey).SourceError = 0 And ECTCommObj.DevIDVAR.Item(DeviceKey).StaticTableStartAddress.IsOK Then
                            exitcode = True
                            FoundSourceIDValue = ECTCommObj.DevIDVAR.Item(DeviceKey).SourceIDValue
                            ' FoundDeviceIndex receives the original (unexpanded) device index,
                            ' not the expanded row number.
                            FoundDeviceIndex = rowcount
                            Exit For
                        End If
                    End If
                    SubDataSet.Dispose()
                    If Not bar1 Is Nothing Then
                        ' The cancel button is only checked after a row that was actually loaded;
                        ' skipped rows never reach this point.
                        If bar1.EscapeInProgressBar Then Exit For
                    End If
            End Select
        Next
        If Not bar1 Is Nothing Then
            bar1.Close()
            bar1.Dispose()
        End If
        Dim ECTMainDevicesDataSetObj As DataSet
        ECTMainDevicesDataSetObj = New DataSet
        ' Runs whether or not a sub-device matched, so the main device file's data is passed to
        ' Get_MainDevice_Properties_ByDeviceName at the end of every scan that got past the early
        ' returns.
        ReadCode = ECTDevicesXMLClassObj.MyReadXML_device_MACRO(C_PARENT_FORM, RDMI, AlterParameter, ECTMainDevicesDataSetObj, sFileName, False, 0, False, False, 0, 0, True, MainDeviceReadFlag, False, False)
        If ReadCode Then
            Get_MainDevice_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, DEVICECHANGEDNAME, True, False, True, True, ECTMainDevicesDataSetObj, MainDeviceReadFlag, sFileName, DeviceKey)
        End If
        ECTMainDevicesDataSetObj.Dispose()
        Return exitcode
    End Function

    'Gestione Cambio Calibrazione


    Public Function GetCurrentDescriptorECU(ByVal on_line_mode As Boolean, ByVal ECTCommObj As SyneBex, ByVal ECTDevicesXMLClassObj As DorroLio.EvmeLor, ByVal DeviceBaseName As String, ByVal db As DataSet, ByVal category As Integer, ByVal Calibration1basedIndex As Integer, ByRef SelectorIsEnabled As Boolean) As List(Of String)
        ' SelectorIsEnabled ends True if at least one selector read from the ECU succeeded,
        ' whatever its value.
        SelectorIsEnabled = False
        GetCurrentDescriptorECU = New List(Of String)
        ' Without a SelectorVariableOffset column no selectors are defined, and an empty list is
        ' returned.
        If db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
            Dim row() As DataRow = db.Tables("CalibrationTypes").Select("Category=" & category)
            For c As Integer = 0 To row.Length - 1
                Dim id As String = CType(row(c).Item("ID"), String)
                ' Per-row Try: a bad cast (e.g. a DBNull size) or any failure in address lookup or
                ' reading is logged, and the loop moves on to the next calibration type.
                Try
                    Dim SelectorVariableOffset As String = CType(row(c).Item("SelectorVariableOffset"), String)
                    Dim SelectorVariableSize As Integer = CType(row(c).Item("SelectorVariableSize"), Integer)
                    Dim SelectorVariableValue As Integer = CType(row(c).Item("SelectorVariableValue"), Integer)
                    If SelectorVariableOffset <> "" And SelectorVariableSize > 0 Then
                        Dim StartAddress As New CalneZa.AddressS
                        ' Address of the selected calibration is recomputed for each row; the
                        ' selector offset is then added to it.
                        StartAddress = IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore(on_line_mode, ECTCommObj, ECTDevicesXMLClassObj, DeviceBaseName, db, category, Calibration1basedIndex)
                        If StartAddress.IsOK Then
                            Dim Offset = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, row(c), "SelectorVariableOffset")
                            If Offset.IsOK Then
                                Dim EmptyBuffer(-1) As Byte
                                Dim SomeRetMult As UInt64
                                Dim tlenreturned As Integer
                                ' Reads SelectorVariableSize bytes at calibration start plus
                                ' selector offset; the value comes back in SomeRetMult, and the
                                ' empty buffer is not used for the result.
                                If ECTCommObj.SCO_ReadDataCAN(on_line_mode, DeviceBaseName, StartAddress.ReadOnlyAddressValue + Offset.ReadOnlyAddressValue, SelectorVariableSize, tlenreturned, SomeRetMult, EmptyBuffer) Then
                                    SelectorIsEnabled = True
                                    If SomeRetMult = SelectorVariableValue Then
                                        ' Every matching ID is added in upper case, so more than
                                        ' one descriptor can be returned.
                                        GetCurrentDescriptorECU.Add(id.ToUpper)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try


            Next
        End If
        Return GetCurrentDescriptorECU
    End Function

    Public Function IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore(ByVal on_line_mode As Boolean, ByVal ECTCommObj As SyneBex, ByVal ECTDevicesXMLClassObj As DorroLio.EvmeLor, ByVal DeviceBaseName As String, ByVal db As DataSet, ByVal category As Integer, ByVal Calibration1basedIndex As Integer) As CalneZa.AddressS
        Dim RetAddress As New CalneZa.AddressS
        RetAddress.Initialize()
        Dim someaddr As New CalneZa.AddressS
        Dim tempaddr As New CalneZa.AddressS
        ' These two calls are made on the open database before the MemoryMap rows are selected.
        ECTCommObj.ContenutoCampoGetPassSt(db)
        Dim cpvers As String = ECTCommObj.DevIDVAR.Item(DeviceBaseName).CpVersion
        ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(db)
        Dim MemoryMAPDatatable As DataTable = db.Tables("MemoryMap")
        ' MemoryMap rows of this calibration category, ordered by Counter, so the download rows
        ' keep the Counter order used by Calibration1basedIndex.
        Dim myrow As DataRow() = db.Tables("MemoryMap").Select("CalibrationType=" & Str(category), "Counter ASC")
        Dim DownloadDataRows() As DataRow = {}
        Dim UploadDataRows() As DataRow = {}
        Dim EditableDataRows() As DataRow = {}
        Dim ExportableDataRows() As DataRow = {}
        ECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(myrow, category, DownloadDataRows, UploadDataRows, EditableDataRows, ExportableDataRows)
        ' With no download rows, or no valid static table start address, the freshly initialized
        ' address is returned.
        If DownloadDataRows.Length = 0 Then Return RetAddress
        Dim StaticTableStartAddress = ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(on_line_mode, DeviceBaseName, False, True)
        If Not StaticTableStartAddress.IsOK Then Return RetAddress

        If MemoryMAPDatatable.Columns.Contains("XA_AMMStartAddress") Then
            ' Calibration1basedIndex is 1-based: index 1 picks DownloadDataRows(0), and an index
            ' beyond the download rows throws, which the caller's Try catches.
            RetAddress = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, DownloadDataRows(Calibration1basedIndex - 1), "XA_AMMStartAddress")
            RetAddress.IsOK()
        End If

        Return RetAddress
    End Function

    ''' <summary>
    ''' Same selector test as GetCurrentDescriptorECU, but the bytes come from CalibrationBuffer,
    ''' with the offset taken relative to the start of the buffer; returns the first matching ID
    ''' unchanged, or an empty string.
    ''' </summary>
    Public Function GetCurrentDescriptorFILE(ByVal on_line_mode As Boolean, ByVal ECTCommObj As SyneBex, ByVal DeviceBaseName As String, ByVal db As DataSet, ByVal category As Integer, CalibrationBuffer() As Byte, ByRef SelectorIsEnabled As Boolean) As String
        SelectorIsEnabled = False
        If db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
            Dim row() As DataRow = db.Tables("CalibrationTypes").Select("Category=" & category)
            For c As Integer = 0 To row.Length - 1
                Dim id As String = CType(row(c).Item("ID"), String)
                Try

                    Dim SelectorVariableOffset As String = CType(row(c).Item("SelectorVariableOffset"), String)
                    Dim SelectorVariableSize As Integer = CType(row(c).Item("SelectorVariableSize"), Integer)
                    Dim SelectorVariableValue As Integer = CType(row(c).Item("SelectorVariableValue"), Integer)
                    If SelectorVariableOffset <> "" And SelectorVariableSize > 0 Then
                        Dim Offset = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, row(c), "SelectorVariableOffset")
                        If Offset.IsOK Then
                            ' The array gets upper bound SelectorVariableSize, so its bytes sit at
                            ' indices 1 to size and index 0 stays unused.
                            Dim SelectorValue(SelectorVariableSize) As Byte
                            ' An offset plus size that runs past the end of CalibrationBuffer
                            ' throws here and is logged by the outer Catch.
                            Array.ConstrainedCopy(CalibrationBuffer, CInt(Offset.ReadOnlyAddressValue), SelectorValue, 1, SelectorVariableSize)
                            Dim SomeRetMult As UInt64
                            Try
                                SomeRetMult = 0
                                Dim k As Integer
                                ' When LSBMSB is True the first buffer byte is least significant:
                                ' bytes 34 12 give 0x1234; otherwise the first byte is most
                                ' significant and they give 0x3412.
                                If ECTCommObj.DevIDVAR(DeviceBaseName).LSBMSB Then
                                    For k = SelectorVariableSize To 2 Step -1
                                        SomeRetMult += SelectorValue(k)
                                        SomeRetMult *= &H100
                                    Next
                                    ' After the downward loop k is 1, so the first byte is added
                                    ' last without a shift; for size 1 the loop does not run and k
                                    ' is still 1.
                                    SomeRetMult += SelectorValue(k)
                                Else
                                    For k = 1 To CShort(SelectorVariableSize - 1)
                                        SomeRetMult += SelectorValue(k)
                                        SomeRetMult *= &H100
                                    Next
                                    ' After the upward loop k equals the size, so the last byte is
                                    ' added unshifted.
                                    SomeRetMult += SelectorValue(k)
                                End If
                                SelectorIsEnabled = True
                                If SomeRetMult = SelectorVariableValue Then
                                    Return id
                                End If
                            Catch
                                ' A failure while accumulating leaves this row unmatched without
                                ' setting SelectorIsEnabled.
                                SomeRetMult = 0
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            Next
        End If
        Return ""
    End Function

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose(True) runs first; finalization is then suppressed for this instance.
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Overridable so a derived class can release its own resources; here it only records disposal,
    ''' and repeated calls just leave the flag True.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' Note that this is not thread safe.
        End If

        Me.disposed = True
    End Sub
#End Region
End Class
