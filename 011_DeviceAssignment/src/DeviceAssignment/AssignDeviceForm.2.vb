' Lets the user map each transmitted DDB file name to a device from the shared device list, then
' rewrites configuration files so their device references follow that map. On load, a two-column
' grid is filled: column 0 holds a file's base name, and column 1 holds a combo of device base
' names plus "_NODEVICE", preselected when a device has the same name. Row header colors flag rows
' whose two names differ. On OK, ApplyDeviceAssignments reads a CAN address for each chosen
' device. It then walks the full file list and rewrites device names in WDB, CDB and X-suffixed
' XML files by matching column 0 and substituting column 1.
Option Strict On
Option Explicit On
Imports RemoteDeviceManagementInterface
Imports DevComponents.DotNetBar.Controls
Imports TalvaLor
Imports CalneZa


Namespace DeviceAssignment
Class AssignDeviceForm

    ''' <summary>
    ''' Names from the transmitted DDB file list; each becomes one grid row, with only the part
    ''' split out as nome shown in column 0.
    ''' </summary>
    Dim DDBNOMIArrayList As List(Of String)
    ''' <summary>
    ''' Full paths filled by the same call as DDBNOMIArrayList; ApplyDeviceAssignments opens each
    ''' one and patches it by extension, matching grid rows by name rather than by position in this
    ''' list.
    ''' </summary>
    Dim DDBFULLNOMIArrayList As List(Of String)

    ''' <summary>
    ''' Closing without ApplyDeviceAssignments leaves every file unchanged.
    ''' </summary>
    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The form sees the key when it has focus or KeyPreview is set; Escape then closes without
    ''' applying, like Cancel.
    ''' </summary>
    Private Sub AssignDevice_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Order matters: the file lists and the shared device list must be loaded before the grid is
    ''' built, since each row uses both, and header colors are set only after all combo values are
    ''' chosen.
    ''' </summary>
    Private Sub AssignDevice_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Carico_lingua_form(GestioneLingua, FormLanguage, Me, Me.Name, False)
        ' The form is disabled while the file lists are read, so no input reaches it before the
        ' grid exists.
        Me.Enabled = False
        'Carico i file DDB trasmessi
        ApplicationDataDirectoryGetDDBNOMIFileList(Riga_DDB_resi_comuni_utilizzati, DDBNOMIArrayList, DDBFULLNOMIArrayList)
        Me.Enabled = True
        '
        FileExistsBox.BackColor = MappaDevice.DefaultCellStyle.BackColor
        'Carico la lista device come prima cosa in modo da avere un feedback sulla situazione di partenza
        SharedDeviceListByFileName.LoadDeviceList(mainmenuform, CdvMacroAddress, SharedDeviceListChangedCaller, GetApplicationPath(), False, True, MainDataClass)
        '
        '
        MappaDevice.Rows.Clear()
        ' Header texts come from the translation table, keyed by the form name.
        MappaDevice.Columns(0).HeaderText = GetTraduction(Me.Name, "CURRENTDDB")
        MappaDevice.Columns(1).HeaderText = GetTraduction(Me.Name, "NEWDDB")
        For RoupeDBOf As Integer = 0 To DDBNOMIArrayList.Count - 1
            Dim path As String = ""
            Dim nome As String = ""
            Dim estensione As String = ""
            dividi_nome_file(DDBNOMIArrayList.Item(RoupeDBOf), path, nome, estensione)
            MappaDevice.Rows.Add()
            ' A fresh combo cell for each row; "_NODEVICE" is item 0 and stays selected when no
            ' device name matches.
            Dim mycell As New DataGridViewComboBoxCell
            mycell.Items.Add("_NODEVICE")
            For x As Integer = 0 To GetDeviceCount() - 1
                ' Devices with a negative ChildrenCount are left out of the combo; row x of the
                ' Devices table is read together with device index x, so both must follow the same
                ' order.
                If CType(SharedDeviceListByFileName.DevicesDataSet.Tables.Item("Devices").Rows.Item(x).Item("ChildrenCount"), Integer) >= 0 Then
                    ' Names are upper-cased, so the match below and the comparisons in
                    ' ApplyDeviceAssignments see one case.
                    mycell.Items.Add(UCase(SharedDeviceListByFileName.GetDevice_BaseName(x)))
                End If
            Next
            ' The combo replaces the default cell in column 1 of the row just added, whose index
            ' is the row count minus one.
            MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(1) = mycell
            ' The case of column 0 carries state: upper case means a device file exists for the
            ' name, and lower case on orange means none does. For example, "abc" facing a selected
            ' "ABC" later gives a gray header rather than a plain one.
            If System.IO.File.Exists(SharedDeviceListByFileName.GetDevice_PathAndBaseName_DaStringa(nome)) Then
                'la prima colonna ha sempre e solo file da copiare dall'HD al CD
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Value = UCase(nome)
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = MappaDevice.DefaultCellStyle.BackColor
            Else
                'la prima colonna ha sempre e solo file da copiare dall'HD al CD
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Value = LCase(nome)
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = Color.Orange
            End If
            'nella seconda colonna se ho un device selezionato lo faccio vedere
            mycell.Value = mycell.Items(0).ToString
            For runmycell As Integer = 0 To mycell.Items.Count - 1
                If UCase(mycell.Items.Item(runmycell).ToString) = UCase(nome) Then
                    mycell.Value = mycell.Items(runmycell).ToString
                    Exit For
                End If
            Next
        Next
        '
        UpdateRowHeaderColors()
        '
    End Sub
    ''' <summary>
    ''' Three states from comparing columns 1 and 0: red when the names differ ignoring case ("ABC"
    ''' against "_NODEVICE"), gray when they differ only in case ("ABC" against "abc"), and the grid
    ''' color when identical. In this form it runs only at the end of Load.
    ''' </summary>
    Public Sub UpdateRowHeaderColors()
        For RoupeDBOf As Integer = 0 To MappaDevice.Rows.Count - 1
            If UCase(CStr(MappaDevice.Rows.Item(RoupeDBOf).Cells.Item(1).Value)) <> UCase(CStr(MappaDevice.Rows.Item(RoupeDBOf).Cells.Item(0).Value)) Then
                'se i nomi DEVICE della colonna 1 e 2 sono differenti mi segnalo la riga di rosso
                MappaDevice.Rows.Item(RoupeDBOf).HeaderCell.Style.BackColor = Color.Red
            Else
                If CStr(MappaDevice.Rows.Item(RoupeDBOf).Cells.Item(1).Value) <> CStr(MappaDevice.Rows.Item(RoupeDBOf).Cells.Item(0).Value) Then
                    MappaDevice.Rows.Item(RoupeDBOf).HeaderCell.Style.BackColor = GetNETColorFromInt(RGB(200, 200, 200))
                Else
                    MappaDevice.Rows.Item(RoupeDBOf).HeaderCell.Style.BackColor = MappaDevice.BackColor
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assignments are written first and the form then closes; files that fail to open are skipped
    ''' inside ApplyDeviceAssignments.
    ''' </summary>
    Private Sub OkButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OkButton.Click
        '
        ApplyDeviceAssignments()
        '
        Me.Close()
    End Sub
    ''' <summary>
    ''' Two passes: first a CAN address for each grid row from the chosen device's data, then each
    ''' file in DDBFULLNOMIArrayList is patched according to its upper-cased extension. In every
    ''' branch only the first grid row whose column 0 matches is applied.
    ''' </summary>
    Public Sub ApplyDeviceAssignments()
        Dim DevReadFlag As Boolean
        Dim DevOk As Boolean
        '
        EcuDevices(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()
        '
        Dim ret As Integer
        Dim RowIndex As Integer
        ' One slot per grid row, indexed like the rows; a row whose chosen device file is absent
        ' or unreadable keeps 0, and that 0 is what gets written as CanAdr.
        Dim NewDev_vettCanAdr(MappaDevice.Rows.Count - 1) As Integer
        For RowIndex = 0 To MappaDevice.Rows.Count - 1
            Dim NewDeviceName As String = CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value)
            '
            Dim FullNewDeviceName As String = SharedDeviceListByFileName.GetDevice_PathAndBaseName_DaStringa(NewDeviceName)
            If System.IO.File.Exists(FullNewDeviceName) Then
                Dim TempDatasetLetto As New DataSet
                '
                If SharedDeviceListByFileName.MyReadXML_device_MACRO(mainmenuform, CdvMacroAddress, SharedDeviceListChangedCaller, TempDatasetLetto, SharedDeviceListByFileName.GetDevice_BaseIndex(FullNewDeviceName), DevOk, 0, False, False, 0, 0, True, DevReadFlag, False, False) = True Then
                    Dim NewDev_BoschKey As String = ""
                    Dim devEcuFound As Boolean = False
                    ' The key returned in NewDev_BoschKey selects the DevIDVAR entry on
                    ' EcuDevices(0) whose base CAN id is stored for this row.
                    TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(SharedDeviceListByFileName, EcuDevices(0).ECTCommObj, CLA, False, devEcuFound, False, False, TempDatasetLetto, DevReadFlag, NewDev_BoschKey, SharedDeviceListByFileName.GetDevice_BaseIndex(FullNewDeviceName))
                    NewDev_vettCanAdr(RowIndex) = CInt(EcuDevices(0).ECTCommObj.DevIDVAR.Item(NewDev_BoschKey).AskBaseCANId_Application_IDEFI)
                End If
                ' The dataset is disposed whether or not the read succeeded.
                TempDatasetLetto.Dispose()
                '
            End If
        Next
        '
        'apro e modifico i file wdb senza usare roupedb
        Dim WDBRun As Integer
        For WDBRun = 0 To DDBFULLNOMIArrayList.Count - 1
            Dim DaHere As String = DDBFULLNOMIArrayList.Item(WDBRun)
            Dim DaHerePath As String = ""
            Dim DaHerefilename As String = ""
            Dim DaHereExtension As String = ""
            dividi_nome_file(DaHere, DaHerePath, DaHerefilename, DaHereExtension)
            ' Upper-cased so that the Select Case matches any case, for example "wdb" goes to the
            ' WDB branch.
            DaHereExtension = DaHereExtension.ToUpper()
            'Apro il roupe db ed inserisco le modifiche
            Select Case DaHereExtension
                Case "WDB"
                    If System.IO.File.Exists(DaHere) Then
                        Dim RoupeDBApply As New EFITBaseNET
                        ' A file that cannot be opened is skipped with no message.
                        If EFIDbOpen(RoupeDBApply, DaHere, False, "", False, False) Then
                            Dim ActTabNum As Integer = 0
                            Dim e As Boolean = False
                            '
                            RoupeDBApply.EFIDtbSetActiveTable("WinCfg", ActTabNum, e)
                            Dim totrecord As Integer = RoupeDBApply.EFIDtbTableRecordsCount
                            For actualrecord As Integer = 1 To totrecord
                                RoupeDBApply.EFIDtbTableRecordsPointerOut = actualrecord
                                ' DBName is upper-cased so it can equal column 0, which is trimmed
                                ' and upper-cased in the match below.
                                Dim DBfullname As String = UCase(RoupeDBApply.EFIDtbTableRecordSet("DBName"))
                                Dim dbFilePath As String = ""
                                Dim dbFileBaseName As String = ""
                                Dim dbFileExt As String = ""
                                dividi_nome_file(DBfullname, dbFilePath, dbFileBaseName, dbFileExt)
                                dbFileBaseName = UCase(dbFileBaseName)
                                If DBfullname <> "" And dbFileBaseName = "" Then ret = 1
                                '
                                If DBfullname <> "" Then
                                    ' RowIndex is reused here and also indexes NewDev_vettCanAdr,
                                    ' so the CAN address written belongs to the matched row.
                                    For RowIndex = 0 To MappaDevice.Rows.Count - 1
                                        If UCase(Trim(CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(0).Value))) = dbFileBaseName Then
                                            If dbFileBaseName <> "" Then
                                                ' Each name of the path that is the base name with an
                                                ' extension is replaced. For example, "C:\ABCS\ABC.DEV\ABC.DDB"
                                                ' with ABC mapped to XYZ becomes "C:\ABCS\XYZ.DEV\XYZ.DDB".
                                                DBfullname = Mid(Replace("\" & UCase(DBfullname), "\" & dbFileBaseName & ".", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & "."), 2)
                                            Else
                                                ' Reached only when column 0 is blank after trimming
                                                ' and the path has no base name. The empty name is
                                                ' filled with the chosen device, so "C:\X\.DDB"
                                                ' becomes "C:\X\ABC.DDB", or it is filled with
                                                ' _NODEVICE when column 1 is empty.
                                                If CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) <> "" Then
                                                    DBfullname = Replace(UCase(DBfullname), "\.DEV", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & ".DEV")
                                                    DBfullname = Replace(UCase(DBfullname), "\.DDB", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & ".DDB")
                                                Else
                                                    DBfullname = Replace(UCase(DBfullname), "\.DEV", "\_NODEVICE.DEV")
                                                    DBfullname = Replace(UCase(DBfullname), "\.DDB", "\_NODEVICE.DDB")
                                                End If
                                            End If
                                            RoupeDBApply.EFIDtbTableRecordSet("DBName") = DBfullname
                                            ' The address comes from the first pass at the same
                                            ' row index.
                                            RoupeDBApply.EFIDtbTableRecordSet("CanAdr") = CStr(NewDev_vettCanAdr(RowIndex))
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                            RoupeDBApply.Dispose()
                        End If
                    End If
                ' Same matching and renaming as the WDB branch, but on the Device field of
                ' WinCfgInfo, and no CAN address is written.
                Case "CDB"
                    If System.IO.File.Exists(DaHere) Then
                        Dim RoupeDBApply As New EFITBaseNET
                        If EFIDbOpen(RoupeDBApply, DaHere, False, "", False, False) Then
                            Dim ActTabNum As Integer = 0
                            Dim e As Boolean = False
                            '
                            RoupeDBApply.EFIDtbSetActiveTable("WinCfgInfo", ActTabNum, e)
                            Dim totrecord As Integer = RoupeDBApply.EFIDtbTableRecordsCount
                            For actualrecord As Integer = 1 To totrecord
                                RoupeDBApply.EFIDtbTableRecordsPointerOut = actualrecord
                                Dim DBfullname As String = UCase(RoupeDBApply.EFIDtbTableRecordSet("Device"))
                                Dim dbFilePath As String = ""
                                Dim dbFileBaseName As String = ""
                                Dim dbFileExt As String = ""
                                dividi_nome_file(DBfullname, dbFilePath, dbFileBaseName, dbFileExt)
                                dbFileBaseName = UCase(dbFileBaseName)
                                If DBfullname <> "" And dbFileBaseName = "" Then ret = 1
                                If DBfullname <> "" Then
                                    For RowIndex = 0 To MappaDevice.Rows.Count - 1
                                        If UCase(Trim(CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(0).Value))) = dbFileBaseName Then
                                            If dbFileBaseName <> "" Then
                                                DBfullname = Mid(Replace("\" & UCase(DBfullname), "\" & dbFileBaseName & ".", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & "."), 2)
                                            Else
                                                If CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) <> "" Then
                                                    DBfullname = Replace(UCase(DBfullname), "\.DEV", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & ".DEV")
                                                    DBfullname = Replace(UCase(DBfullname), "\.DDB", "\" & CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value) & ".DDB")
                                                Else
                                                    DBfullname = Replace(UCase(DBfullname), "\.DEV", "\_NODEVICE.DEV")
                                                    DBfullname = Replace(UCase(DBfullname), "\.DDB", "\_NODEVICE.DDB")
                                                End If
                                            End If
                                            RoupeDBApply.EFIDtbTableRecordSet("Device") = DBfullname
                                            Exit For
                                        End If
                                    Next
                                End If
                            Next
                            RoupeDBApply.Dispose()
                        End If
                    End If
                Case Else
                    ' Any other extension is handled as XML only when it has exactly four
                    ' characters ending in X, such as "WDBX", where Substring(3) is "X"; all other
                    ' extensions are ignored.
                    If DaHereExtension.Length > 3 AndAlso DaHereExtension.Substring(3) = "X" Then
                        ' Any exception here is reported to the user. If it happens before WriteXml, the file
                        ' is left as it was and the remaining files are still processed.
                        Try
                            Dim modificato As Boolean = False
                            Dim RoupeDBApply As New DataSet
                            Dim XmlSettings As New System.Xml.XmlReaderSettings
                            ' DTDs are refused and no resolver is set, so reading does not fetch
                            ' external resources.
                            XmlSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                            XmlSettings.XmlResolver = Nothing
                            Using XmlIn As System.Xml.XmlReader = System.Xml.XmlReader.Create(DaHere, XmlSettings)
                                ' ReadSchema keeps the file's inline schema and column types, and
                                ' WriteSchema below writes them back.
                                RoupeDBApply.ReadXml(XmlIn, XmlReadMode.ReadSchema)
                            End Using
                            For TabOf As Integer = 0 To RoupeDBApply.Tables.Count - 1
                                ' Every table with a DeviceName column is scanned; unlike the WDB
                                ' and CDB branches, the whole value is compared with column 0, not
                                ' a base name split from a path.
                                If RoupeDBApply.Tables(TabOf).Columns.Contains("DeviceName") Then
                                    If RoupeDBApply.Tables(TabOf).Rows.Count > 0 Then
                                        For RowOf As Integer = 0 To RoupeDBApply.Tables(TabOf).Rows.Count - 1
                                            Dim DBfullname As String = Convert.ToString(RoupeDBApply.Tables(TabOf).Rows(RowOf).Item("DeviceName"))
                                            If DBfullname <> "" Then
                                                For RowIndex = 0 To MappaDevice.Rows.Count - 1
                                                    ' DeviceName is upper-cased before comparing, so
                                                    ' names stored in any case can match a row.
                                                    If UCase(Trim(CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(0).Value))) = UCase(DBfullname) Then
                                                        If DBfullname <> "" Then
                                                            RoupeDBApply.Tables(TabOf).Rows(RowOf).Item("DeviceName") = CStr(MappaDevice.Rows.Item(RowIndex).Cells.Item(1).Value)
                                                        Else
                                                            RoupeDBApply.Tables(TabOf).Rows(RowOf).Item("DeviceName") = "_NODEVICE"
                                                        End If
                                                        modificato = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            ' The file is rewritten only when at least one name changed, so
                            ' untouched files keep their contents and timestamps.
                            If modificato Then
                                RoupeDBApply.WriteXml(DaHere, XmlWriteMode.WriteSchema)
                            End If
                            RoupeDBApply = Nothing
                        Catch exc As Exception
                            MsgBox(DaHere & vbCrLf & exc.Message, MsgBoxStyle.Exclamation)

                        End Try
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The drop row is computed from the position, not hit-tested. The screen point is converted to
    ''' form client coordinates, then the header height, the grid's Top and 4 pixels are subtracted,
    ''' and the result is divided by row 0's height. For example, LocY 50 with 22-pixel rows gives
    ''' Fix(2.27) = 2, the third row.
    ''' </summary>
    Private Sub MappaDevice_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragDrop
        '
        Dim CurPoint As Point = PointToClient(New Point(e.X, e.Y))
        Dim LocY As Integer = CurPoint.Y - MappaDevice.ColumnHeadersHeight - MappaDevice.Top - 4
        Dim TmpDevName As String
        Dim Trovato As Integer
        '
        If MappaDevice.Rows.Count = 0 OrElse LocY < 0 Then Exit Sub
        Trovato = CInt(Fix(LocY / MappaDevice.Rows.Item(0).Height))
        If Trovato >= MappaDevice.Rows.Count Then Exit Sub
        TmpDevName = e.Data.GetData(DataFormats.Text).ToString()
        Dim DropCell As DataGridViewComboBoxCell = TryCast(MappaDevice.Rows.Item(Trovato).Cells.Item(1), DataGridViewComboBoxCell)
        ' Text is accepted only if it equals a combo item exactly, so a dropped name must be upper
        ' case like the items, or "_NODEVICE".
        If DropCell Is Nothing OrElse Not DropCell.Items.Contains(TmpDevName) Then Exit Sub
        MappaDevice.Rows.Item(Trovato).Cells.Item(1).Value = TmpDevName
        '
    End Sub
    ''' <summary>
    ''' Only text drags get the Copy effect; with None the grid raises no DragDrop for other data.
    ''' </summary>
    Private Sub MappaDevice_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragEnter
        '
        If (e.Data.GetDataPresent(DataFormats.Text)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
        '
    End Sub


Private Sub MappaDevice_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
End Sub
''' <summary>
''' Empty body; a click on cell content does nothing beyond the grid's own handling.
''' </summary>
Private Sub MappaDevice_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MappaDevice.CellContentClick
End Sub
End Class
End Namespace
