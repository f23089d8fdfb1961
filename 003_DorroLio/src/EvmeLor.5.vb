Imports RemoteDeviceManagementInterface
Imports CalneZa
Imports System.IO
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Namespace Global.DorroLio

Partial Public Class EvmeLor
    Implements IDisposable

#Region "metodo MyWriteXML_device_DeviceFileName 11/3/2020"

    ''' <summary>
    ''' Returns True only for an unencrypted data set that was written. After the write, the loaded
    ''' version goes into the mirror, then the sibling multi-device files are synced.
    ''' </summary>
    Function MyWriteXML_device_DeviceFileName(ownerform As Form,
                                              MyRemotableInterface As IRemoteDeviceManagementInterface,
                                              db As DataSet, DeviceFileName As String, DeviceName As String,
                                              criptato As Boolean, VerificaFormaleCampiRichiesta As Boolean,
                                              aptu As Boolean, aptuP As String,
                                              ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean) As Boolean
        Dim bRes As Boolean = False

        'allineiamo il nome del dataset al nome del device
        If Not criptato Then
            ' The data set is named after the device without its multi-device suffix, so all
            ' siblings of one device share the same name.
            Dim _checkeddevicename = CleanMultiDeviceSuffix(DeviceName)
            If db.DataSetName <> _checkeddevicename Then
                db.DataSetName = _checkeddevicename
            End If

            If VerificaFormaleCampiRichiesta Then
                VerificaFormaleCampiDelleTabelleDelDataset(db)
            End If

            'guarda il path del file del device per vedere se può essere RW
            Dim IsDeviceRw As Boolean
            Dim DeviceReadOnly, DeviceHidden As Byte
            'scrivo l'xml
            If Me.WriteDatasetToXml(ownerform, MyRemotableInterface, db,
                                    DeviceFileName, XmlWriteMode.WriteSchema,
                                    criptato,
                                    IsDeviceRw,
                                    DeviceReadOnly, DeviceHidden,
                                    aptu, aptuP,
                                    DeviceIsEncryptedFlag,
                                    DeviceIsPPFlag) Then
                'qui la versione che è cambiata al di fuori dell'utente ha modificato la versione che era caricata
                'e l'utente può sovrascrivere. 
                'allora per non dar noia al controllo che c'è nella create device che dice che è stato fatto un retrofit
                'sul device do quì dentro la stessa versione che avevo originariamente 

                'indi qui vado a riscrivere nell'apposito spazio la versione originale

                Dim myversion As New CalneZa.VersionModule.MyVersion
                Dim mydt As DataTable = db.Tables("Version")
                ' The Tables indexer returns Nothing for a missing table, so mydt is read only
                ' after Contains. An empty Version table leaves myversion at its defaults.
                If db.Tables.Contains("Version") Then
                    If mydt.Rows.Count > 0 Then
                        myversion.Major = CInt(mydt.Rows(0)("Major"))
                        myversion.Minor = CInt(mydt.Rows(0)("Minor"))
                        myversion.Build = CInt(mydt.Rows(0)("Build"))
                        myversion.Revision = CInt(mydt.Rows(0)("Revision"))
                    End If
                End If
                CopyToBeautyMirror(MyRemotableInterface, EvmeLor.AlterDeviceEnum.DoNotAlterDevice, DeviceFileName, myversion, True)

                ' Runs after the mirror copy, so siblings are aligned with the file just written.
                SyncSiblingDevicesWithMain(DeviceFileName, MyRemotableInterface)
                bRes = True
            End If
        End If ' If Not criptato Then

        Return bRes
    End Function

#End Region

#Region "Accesso ai file con Win32"

    ''' <summary>
    ''' Ritorna lo stato di accesso in lettura del file
    ''' </summary>
    ''' <param name="FileFullName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFileAccessStatus(ByVal FileFullName As String) As Integer
        Dim iRes As Integer
        If System.IO.File.Exists(FileFullName) Then
            'prova ad aprire il file in lettura
            Dim fo As Long
            ' GENERIC_READ with share mode 0 and OPEN_EXISTING fails whenever any other process
            ' holds the file open, so an existing but busy file lands in the -1 branch.
            fo = CreateFileA(FileFullName, &H80000000, 0, 0, 3, 128, 0)
            ' -1 is INVALID_HANDLE_VALUE, meaning the open failed; this path returns _deviceCount.
            If fo = -1 Then
                iRes = _deviceCount
            Else
                iRes = _errorCount
            End If
            CloseHandle(fo)
        Else
            'il file non esiste
            iRes = _fileMissingStatus
        End If

        Return iRes
    End Function

#End Region

#Region "Multi Device"

    'Quello che voglio fare è espandere gli elementi con i multidevice espandendoli in più elementi 1 per prodotto.
    'poichè bisogna che siano visibili nel grid, devo mantenerli nell'ordine originale evidenziando a quale device originale
    'appartengono e quale sia il loro indice nella tabella originale (posizione nella riga), poi mi passo un oggetto che 
    'contiene proprio questa tabella e questo indice e uso quello.

    'al termine del processo sarà cura dello chiamante distinguere in base all'indice originale

    Public Sub EliminaNodiRigheInvisibili(ListaDevice As AdvancedDataGridView.TreeGridView)
        Dim needrefresh As Boolean
        ' Passes repeat until none deselects anything. Leaf rows are cleared before rows with
        ' children.
        Do
            needrefresh = False
            'se è invisibile ed è selezionato, me lo scordo proprio perchè sicuramente vuol dire che è vuoto
            For Each dsr As DataGridViewRow In ListaDevice.Rows
                If Not dsr.Visible And dsr.Selected Then
                    If ListaDevice.GetNodeForRow(dsr.Index).HasChildren = False Then
                        needrefresh = True
                        dsr.Selected = False
                    End If
                End If
            Next
        Loop While needrefresh

        Do
            needrefresh = False
            'se è invisibile ed è selezionato e ha figli, lo deseleziono
            For Each dsr As DataGridViewRow In ListaDevice.Rows
                If Not dsr.Visible And dsr.Selected Then
                    If ListaDevice.GetNodeForRow(dsr.Index).HasChildren Then
                        needrefresh = True
                        dsr.Selected = False
                    End If
                End If
            Next
        Loop While needrefresh
    End Sub

    ''' <summary>
    ''' partendo dalla chiave del device, identifica il range di indici su un datatable espanso.
    ''' </summary>
    ''' <param name="ExpandedDt"></param>
    ''' <param name="devicekey"></param>
    ''' <param name="firstindex"></param>
    ''' <param name="lastindex"></param>
    ''' <remarks></remarks>
    Public Sub GetIndexRangeOdDeviceKeyInExpandedList(ExpandedDt As DataTable, devicekey As String, ByRef firstindex As Integer, ByRef lastindex As Integer)
        firstindex = -1
        lastindex = -1
        'cerco il recordset corrispondente al device e tutti gli oggetti multi device successivi
        devicekey = CleanMultiDeviceSuffix(devicekey).ToUpper
        Dim flagdatrovare As Boolean = False
        For i = 0 To ExpandedDt.Rows.Count - 1
            Dim dev As String = CleanMultiDeviceSuffix(CStr(ExpandedDt.Rows(i)("DeviceName"))).ToUpper
            Dim childrencount As Integer = CInt(ExpandedDt.Rows(i)("ChildrenCount"))
            ' Only rows with ChildrenCount < 0 count as members. The name is compared without its
            ' "#0x" suffix and ignoring case, so DEV#0x1 and DEV#0x2 both match DEV.
            If dev.ToUpper = devicekey And childrencount < 0 Then
                flagdatrovare = True
                If firstindex = -1 Then firstindex = i
                lastindex = i

            Else
                ' Only the first contiguous run is returned. Without any match, both indexes stay
                ' -1.
                If flagdatrovare Then
                    'esce
                    Exit For
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Elemento fondamentale, qui viene espanso il datatable in ingresso da devices espandendo i multidevice trovati
    ''' </summary>
    ''' <param name="originalDt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExpandWithMultiDevice(originalDt As DataTable) As DataTable
        'GIUGNO 2024 RISCRITTO TUTTO PER DISTINGUERE GLI ELEMENTI ESPLOSI
        'Ritorna l'array esploso in maniera ordinata ma con un'informazione su quale riga originale dell'array iniziale l'elemento appartiene
        Dim ExpandedDt As New DataTable
        ' Clone copies only the schema, so rows are added one by one below, in the original order.
        ExpandedDt = originalDt.Clone
        'gli aggiungiamo la colonna originaldeviceindex
        ExpandedDt.Columns.Add(AggiungiCampoXML("OriginalDeviceIndex", ColumnTypeEnum.Int, Nothing))

        For ri As Integer = 0 To originalDt.Rows.Count - 1
            Dim dsrow As DataRow

            'check multidevice and not expanded
            Dim multidevice As Boolean = CBool(originalDt.Rows(ri)("MultiDevice"))
            Dim childrencount As Integer = CInt(originalDt.Rows(ri)("ChildrenCount"))

            ' Rows with ChildrenCount > 0 are copied unchanged, so they are never expanded twice.
            If multidevice And childrencount <= 0 Then 'con >0 torna lui e non si cambia niente
                ' Each run of whitespace separates two ids; an empty list still gives one
                ' empty element, so one row with a bare "#" name is produced.
                Dim el = Regex.Split(CStr(originalDt.Rows(ri)("ToEcu_App_CAN_Id_MultiDevice")).Trim, "\s+")
                Dim app = Regex.Split(CStr(originalDt.Rows(ri)("App_CAN_Id_MultiDevice")).Trim, "\s+")

                Dim elements = el.ToList
                Dim appelements = app.ToList

                ' One row per id, e.g. "0x10 0x11" and "0x20 0x21" on device X give
                ' X#0x10/0x10/0x20 and X#0x11/0x11/0x21.
                For row = 0 To elements.Count - 1

                    Dim targ = elements(row)
                    ' appelements is read at the same index as elements, so App_CAN_Id_MultiDevice
                    ' must hold at least as many ids as ToEcu_App_CAN_Id_MultiDevice, or this
                    ' throws.
                    Dim appt = appelements(row)
                    dsrow = ExpandedDt.NewRow
                    'metto i valori della riga attualmente considerata
                    For Each col As DataColumn In originalDt.Columns

                        dsrow(col.ColumnName) = originalDt.Rows(ri)(col.ColumnName)

                        Select Case col.ColumnName
                            Case "DeviceName"
                                Dim newdev = CStr(originalDt.Rows(ri)(col)) + "#" + targ
                                dsrow(col.ColumnName) = newdev

                            Case "ToEcu_App_CAN_Id"
                                dsrow(col.ColumnName) = targ

                            Case "App_CAN_Id"
                                dsrow(col.ColumnName) = appt
                        End Select
                    Next
                    'la metto comunque indicando l'indice originale
                    dsrow("OriginalDeviceIndex") = ri
                    ExpandedDt.Rows.Add(dsrow)
                Next
            Else

                dsrow = ExpandedDt.NewRow
                'metto i valori della riga attualmente considerata
                For Each col As DataColumn In originalDt.Columns
                    dsrow(col.ColumnName) = originalDt.Rows(ri)(col.ColumnName)
                Next
                'la metto comunque indicando l'indice originale
                dsrow("OriginalDeviceIndex") = ri
                ExpandedDt.Rows.Add(dsrow)
            End If
        Next
        Return ExpandedDt
    End Function

    Public Function ExtractMultiDeviceID(dbunknown As String) As String
        Dim mdk As String = ""
        Dim myDbname As String = System.IO.Path.GetFileNameWithoutExtension(dbunknown)
        Dim ss() = Split(myDbname, ".")
        ' A name counts as "vehicle.version" only when the first two dot parts are non-empty. In
        ' that case only the first part is searched, uppercased.
        If ss.Length > 1 AndAlso (ss(0).Length > 0 And ss(1).Length > 0) Then 'coppia veicolo identificativo e versione
            myDbname = ss(0).ToUpper
        End If
        Dim lastindex = myDbname.ToLower.LastIndexOf("#0x")
        ' A "#0x" at position 0 or at the very end yields "". Example: "ABC#0x12.1.0.xml" gives
        ' "0X12", uppercased because a version is present.
        If lastindex > 0 And lastindex < myDbname.Length - 1 Then
            mdk = myDbname.Substring(lastindex + 1, myDbname.Length - (lastindex + 1))
        End If
        Return mdk
    End Function

    Public Function InsertMultiDeviceId(Device_PathAndCompleteName As String, MultiDeviceid As String) As String

        'metto come chiave primaria del device la stessa del database.
        'Uso il codice veicolo ed eventualmente la sua versione per definirlo.
        'In futuro, quando questo non basterà, si aggiunge un preambolo all'id aggiungendoci una qualificazione per evitare di ripetere doppioni.
        'per la mappa criteri, per dare identificazioni al device. Se serve e ammesso, inserire una summa nel preambolo del file.

        'puliamo dal nome del file compreso di path eventuali #0x eccetera che non devono essere considerati
        'per l'ovvia ragione che servono così perchè lo sistemiamo ora.
        Device_PathAndCompleteName = CleanMultiDeviceSuffix(Device_PathAndCompleteName)
        ' Ids given with or without "#" give the same result.
        MultiDeviceid = MultiDeviceid.Replace("#", "")
        If MultiDeviceid = "" Then
            Return Device_PathAndCompleteName
        Else

            Dim mydir = System.IO.Path.GetDirectoryName(Device_PathAndCompleteName)
            Dim mydname = System.IO.Path.GetFileNameWithoutExtension(Device_PathAndCompleteName)
            Dim mydext = System.IO.Path.GetExtension(Device_PathAndCompleteName)

            Dim myDd = mydname
            Dim myvv = ""
            Dim ss() = Split(mydname, ".")
            If ss.Length > 1 AndAlso (ss(0).Length > 0 And ss(1).Length > 0) Then 'coppia veicolo identificativo e versione
                myDd = ss(0).ToUpper
                myvv = String.Join(".", ss, 1, ss.Length - 1).ToUpper 'dal secondo in avanti
            End If

            'Qui rimetto insieme il nome file secondo lo standard, devo considerare che la versione, se fa parte del nome, può anche contenere dei punti
            '#0xAB-CD-EF.versione.ext
            If myvv <> "" Then
                ' Example: "C:\d\ABC.1.0.xml" with "0x12" gives "C:\d\ABC#0x12.1.0.xml". The
                ' version may contain dots, and it is re-joined after the id.
                Return System.IO.Path.Combine(mydir, myDd & "#" & MultiDeviceid & "." & myvv & mydext)
            Else
                Return System.IO.Path.Combine(mydir, myDd & "#" & MultiDeviceid & mydext)
            End If

        End If

    End Function
    Public Function CleanMultiDeviceSuffix(Device_PathAndCompleteName As String) As String
        ' A blank name returns "" before any Path call.
        If Device_PathAndCompleteName.Trim = "" Then Return ""

        Dim mydir = System.IO.Path.GetDirectoryName(Device_PathAndCompleteName)
        Dim mydname = System.IO.Path.GetFileNameWithoutExtension(Device_PathAndCompleteName)
        Dim mydext = System.IO.Path.GetExtension(Device_PathAndCompleteName)

        Dim myDd = mydname
        Dim myvv = ""
        Dim ss() = Split(mydname, ".")
        If ss.Length > 1 AndAlso (ss(0).Length > 0 And ss(1).Length > 0) Then 'coppia veicolo identificativo e versione
            myDd = ss(0).ToUpper
            myvv = String.Join(".", ss, 1, ss.Length - 1).ToUpper 'dal secondo in avanti
        End If
        Dim lastindex = myDd.ToLower.LastIndexOf("#0x")
        ' Cuts from the last "#0x", so "C:\d\ABC#0x12.1.0.xml" becomes "C:\d\ABC.1.0.xml". Name
        ' and version come back uppercased whenever a version is present.
        If lastindex > 0 Then
            myDd = myDd.Substring(0, lastindex)
        End If

        'ora ricostruiamo il nome:
        Dim ens = myDd
        If myvv <> "" Then ens &= "." & myvv
        Return System.IO.Path.Combine(mydir, ens & mydext)

    End Function

    Public Function GetDeviceFileFullPathWithMultiDeviceIDIFRequired(listadevice As AdvancedDataGridView.TreeGridView, listadeviceindex As Integer) As String

        ' DeviceIndexColumn holds the row index into the Devices table.
        Dim _deviceindex As Integer = CInt(listadevice.Rows(listadeviceindex).Cells("DeviceIndexColumn").Value)
        Dim _hasmultidevice As Boolean = CBool(DevicesDataSet.Tables("Devices").Rows(_deviceindex)("MultiDevice"))
        Dim _multidevicekey As String = ""
        If _hasmultidevice Then
            ' ValueColumn is read only for multi-device entries; otherwise the plain device path
            ' is built.
            _multidevicekey = CStr(listadevice.Rows(listadeviceindex).Cells("ValueColumn").Value)
        End If

        Return BuildDeviceFilePath(_deviceindex, _multidevicekey)
    End Function

    Public Function GetDeviceFileFullPathWithMultiDeviceIDIFRequired(listadevice As DataGridView, listadeviceindex As Integer) As String

        Dim _deviceindex As Integer = CInt(listadevice.Rows(listadeviceindex).Cells("DeviceIndexColumn").Value)
        Dim _hasmultidevice As Boolean = CBool(DevicesDataSet.Tables("Devices").Rows(_deviceindex)("MultiDevice"))
        Dim _multidevicekey As String = ""
        If _hasmultidevice Then
            _multidevicekey = CStr(listadevice.Rows(listadeviceindex).Cells("ValueColumn").Value)
        End If

        Return BuildDeviceFilePath(_deviceindex, _multidevicekey)

    End Function


    Private Function BuildDeviceFilePath(_deviceindex As Integer, _multidevicekey As String) As String

        Dim originalfp = GetDevice_PathAndCompleteName(_deviceindex)
        Dim mydir = System.IO.Path.GetDirectoryName(originalfp)
        Dim mydname = System.IO.Path.GetFileNameWithoutExtension(originalfp)
        Dim mydext = System.IO.Path.GetExtension(originalfp)
        If _multidevicekey <> "" Then
            ' The key replaces the whole file name rather than being appended. Directory and
            ' extension always come from the device's own path.
            mydname = _multidevicekey
        End If

        Dim myDd = mydname
        Dim myvv = ""
        Dim ss() = Split(mydname, ".")

        If ss.Length > 1 AndAlso (ss(0).Length > 0 And ss(1).Length > 0) Then 'coppia veicolo identificativo e versione
            ' Example: key "ABC#0x12.1.0" on "C:\d\ABC.1.0.xml" gives "C:\d\ABC#0X12.1.0.xml",
            ' since the first part is uppercased.
            myDd = ss(0).ToUpper
            myvv = String.Join(".", ss, 1, ss.Length - 1).ToUpper 'dal secondo in avanti
        End If


        Dim ens = myDd
        If myvv <> "" Then ens &= "." & myvv
        Return System.IO.Path.Combine(mydir, ens & mydext)

    End Function

#End Region

End Class
End Namespace
