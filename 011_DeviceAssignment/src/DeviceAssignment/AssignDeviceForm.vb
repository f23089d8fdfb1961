' Lets the user map each device name found in the project's files to a new device, then rewrites
' the stored references to match. Load asks FileListLoader to fill ListFileName and
' ListFileNameJolly. It then builds one grid row per ListFileName entry: column 0 holds the
' current name, and column 1 is a combo of the known devices. When the user presses OK,
' SaveDeviceAssignments runs three passes in order. Pass 0 reads an address for each row's chosen
' device. Pass 1 rewrites paths in WDB and CDB databases. Pass 2 renames DeviceName values in XML
' datasets. All passes match a stored name to a row by comparing it with the row's trimmed,
' upper-cased column 0 value.
Imports System.IO
Imports System.Xml
Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.StringModule
Imports DorroLio
Imports DorroLio.EFIDbModule
Imports TalvaLor
Imports EctMain
Imports Resources2
Imports ProjectFiles
Imports WindowStateNotifier

Namespace DeviceAssignment
Friend Class AssignDeviceForm

    ''' <summary>
    ''' Filled by reference at Load and read only by SaveDeviceAssignments. It lists the files that
    ''' passes 1 and 2 open, so saving depends on Load having run first.
    ''' </summary>
    Private ListFileNameJolly As List(Of String)
    ''' <summary>
    ''' Each entry becomes one grid row in the same order, so a row index here is also a MappaDevice
    ''' row index.
    ''' </summary>
    Private ListFileName As List(Of String)

    ''' <summary>
    ''' Closes without saving. Nothing is written to disk unless OK runs SaveDeviceAssignments.
    ''' </summary>
    Private Sub cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Escape does the same as cancel: the form closes and no assignments are saved.
    ''' </summary>
    Private Sub AssignDevice_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
        End Select

    End Sub

    Private Sub AssignDevice_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim Fullmemorydatatable As New DataTable

        Carico_lingua_form(LanguageHelper.MainMenuData, MainMenuStartup.ProductName, Me, Me.Name, False)

        ' The form stays disabled while the file scan runs, so no input reaches the grid before
        ' both lists are filled.
        Me.Enabled = False
        Call FileListLoader.CercaRFOSuCartellaModuliCui_DevicePath(MainMenuStartup.LastErrorText, ListFileName, ListFileNameJolly)
        Me.Enabled = True

        fe.BackColor = MappaDevice.DefaultCellStyle.BackColor

        ' The device list is reloaded before the combos are built. The expanded table supplies the
        ' ChildrenCount, Main, MultiDevice and DeviceName columns that are read below.
        Call MainMenuStartup.SharedData.LoadDeviceList(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, WindowNotifier.GetMainMenuManagerName(), False, True, MainMenuStartup.DebugLogging)
        Fullmemorydatatable = MainMenuStartup.SharedData.ExpandWithMultiDevice(MainMenuStartup.SharedData.DevicesDataSet.Tables("Devices"))


        ' Rows are cleared before they are added, so the grid holds exactly one row per
        ' ListFileName entry.
        MappaDevice.Rows.Clear()

        MappaDevice.Columns.Item(0).HeaderText = LanguageHelper.FindMessageLanguageMatchInField(Me.Name, "CURRENTDDB")
        MappaDevice.Columns.Item(1).HeaderText = LanguageHelper.FindMessageLanguageMatchInField(Me.Name, "NEWDDB")

        ' Of the three outputs of dividi_nome_file, only Tag is used; it is taken as the row's
        ' current device name.
        For i = 0 To ListFileName.Count - 1

            Dim Unit As String = ""
            Dim Tag As String = ""
            Dim Col As String = ""

            dividi_nome_file(ListFileName.Item(i), Unit, Tag, Col)

            MappaDevice.Rows.Add()
            Dim comboCell As New DataGridViewComboBoxCell
            ' "_NOCHANGE" is always item 0. It is the default choice, and the save passes treat
            ' it, compared case-insensitively, as "leave references alone".
            comboCell.Items.Add("_NOCHANGE")


            ' ChildrenCount 0 adds the name as stored. A negative count with Main set adds it
            ' upper-cased when MultiDevice is set, otherwise as stored. For example, -1, Main,
            ' MultiDevice, "Pump" adds "PUMP". Positive counts, and negative counts on rows
            ' without Main, add nothing.
            For ii As Integer = 0 To Fullmemorydatatable.Rows.Count - 1
                If CInt(Fullmemorydatatable.Rows.Item(ii).Item("ChildrenCount")) = 0 Then
                    comboCell.Items.Add(StringaNonNull(Fullmemorydatatable.Rows.Item(ii), "DeviceName"))
                ElseIf CInt(Fullmemorydatatable.Rows.Item(ii).Item("ChildrenCount")) < 0 And CBool(Fullmemorydatatable.Rows.Item(ii).Item("Main")) = True Then
                    If CBool(Fullmemorydatatable.Rows.Item(ii).Item("MultiDevice")) = True Then
                        comboCell.Items.Add(StringaNonNull(Fullmemorydatatable.Rows.Item(ii), "DeviceName").ToUpper)
                    Else
                        comboCell.Items.Add(StringaNonNull(Fullmemorydatatable.Rows.Item(ii), "DeviceName"))
                    End If
                End If
            Next ii
            ' Rows.Add creates a default cell, so the combo cell replaces cell 1 of the new last
            ' row.
            MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(1) = comboCell

            ' The case of column 0 records whether the main file exists. For tag "Pump", an
            ' existing file shows "PUMP" on the default colour, and a missing one shows "pump" on
            ' orange. UpdateRowHighlights later compares these exact strings.
            If File.Exists(MainMenuStartup.SharedData.CleanMultiDeviceSuffix(MainMenuStartup.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(Tag))) Then
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Value = UCase(Tag)
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = MappaDevice.DefaultCellStyle.BackColor
            Else
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Value = LCase(Tag)
                MappaDevice.Rows.Item(MappaDevice.Rows.Count - 1).Cells(0).Style.BackColor = Color.Orange
            End If
            ' The combo starts on "_NOCHANGE" and then moves to the first item whose upper case
            ' equals the tag's. The value is set to the item's own text, so it is always one of
            ' the combo's items.
            comboCell.Value = comboCell.Items.Item(0).ToString

            For iC As Integer = 0 To comboCell.Items.Count - 1
                If UCase(comboCell.Items.Item(iC).ToString) = UCase(Tag) Then
                    comboCell.Value = comboCell.Items.Item(iC).ToString
                    Exit For
                End If
            Next

        Next

        ' Runs once, after every row and combo exists.
        UpdateRowHighlights()


    End Sub

    ''' <summary>
    ''' Colours each row header from its two cells. Red means the names differ even ignoring case.
    ''' Grey, RGB(200,200,200), means they differ only in case. The grid's BackColor means they are
    ''' identical. For example, "pump" and "PUMP" give grey, while a row left on "_NOCHANGE" gives
    ''' red unless its tag is itself "_NOCHANGE".
    ''' </summary>
    Public Sub UpdateRowHighlights()
        Dim i As Integer
        For i = 0 To MappaDevice.Rows.Count - 1
            If UCase(CStr(MappaDevice.Rows.Item(i).Cells(1).Value)) <> UCase(CStr(MappaDevice.Rows.Item(i).Cells(0).Value)) Then
                MappaDevice.Rows.Item(i).HeaderCell.Style.BackColor = Color.Red
            Else

                If CStr(MappaDevice.Rows.Item(i).Cells(1).Value) <> CStr(MappaDevice.Rows.Item(i).Cells(0).Value) Then
                    MappaDevice.Rows.Item(i).HeaderCell.Style.BackColor = CalneZa.FormAndControlModule.GetNETColorFromInt(RGB(200, 200, 200))
                Else
                    MappaDevice.Rows.Item(i).HeaderCell.Style.BackColor = MappaDevice.BackColor
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Close runs only after SaveDeviceAssignments returns.
    ''' </summary>
    Private Sub ok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ok.Click
        SaveDeviceAssignments()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pass 0 must come before pass 1, because pass 1 writes the CanAddress values collected by row
    ''' index. Pass 2 runs after both passes, and its timestamp test looks at the WDB and CDB files
    ''' next to each dataset.
    ''' </summary>
    Public Sub SaveDeviceAssignments()
        Dim MultiDeviceFlag As Boolean
        Dim DeviceReadFlag As Boolean
        Dim WdbOpenFlag As Boolean
        Dim CdbOpenFlag As Boolean

        Dim i As Integer
        ' Holds one slot per grid row. A row whose chosen device has no main file, or whose read
        ' fails, keeps the default 0.
        Dim CanAddress() As Integer = New Integer(MappaDevice.Rows.Count - 1) {}
        Dim iRow As Integer
        Dim iFile As Integer

        'Parte 0
        MainMenuStartup.ServerNodes(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()

        ' Pass 0: each row's chosen combo value is resolved to its main device path.
        For iRow = 0 To MappaDevice.Rows.Count - 1 Step 1

            Dim TheCellVal As String = CStr(MappaDevice.Rows.Item(iRow).Cells(1).Value)

            Dim newmain As String = MainMenuStartup.SharedData.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(TheCellVal)

            ' The multi-device suffix is stripped only for the existence check. The read itself is
            ' given newmain unchanged.
            If File.Exists(MainMenuStartup.SharedData.CleanMultiDeviceSuffix(newmain)) Then
                Dim LocalDs As New DataSet


                If MainMenuStartup.SharedData.MyReadXML_device_MACRO(My.Forms.MainMenuForm, _
                                             MainMenuStartup.RemoteDeviceManager, _
                                             MainMenuStartup.DeviceAlterMode, _
                                             LocalDs, _
                                             newmain, _
                                             DeviceReadFlag, _
                                             0, _
                                             False, _
                                             False, _
                                             0, _
                                             0, _
                                             True, _
                                             MultiDeviceFlag, _
                                             False, _
                                             False) Then

                    Dim ts As String = ""

                    ' ts is filled by this call and is then used as the key into DevIDVAR.
                    Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.SharedData, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.ExtraFilePaths, False, False, False, False, LocalDs, MultiDeviceFlag, newmain, ts)
                    CanAddress(iRow) = MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(ts).AskBaseCANId_Application_IDEFI
                End If

                ' LocalDs is disposed whether or not the read succeeded.
                LocalDs.Dispose()

            End If
        Next

        'Parte 1
        For iFile = 0 To ListFileNameJolly.Count - 1

            ' Pass 1: only files whose third dividi_nome_file output is "WDB" or "CDB", in any
            ' case, are handled here.
            Dim srcit As String = ListFileNameJolly.Item(iFile)
            Dim Unitar As String = ""
            Dim Tagrest As String = ""
            Dim Colrest As String = ""
            dividi_nome_file(srcit, Unitar, Tagrest, Colrest)
            Colrest = Colrest.ToUpper
            If (Colrest = "WDB") Then


                If File.Exists(srcit) Then

                    Dim Dbn As New EFITBaseNET

                    ' A file that fails to open is skipped, and none of its records change.
                    If EFIDbOpen(Dbn, srcit, WdbOpenFlag, "", False, False) Then

                        ' Only the WinCfg table is walked, and its records are addressed from 1
                        ' through EFIDtbTableRecordsCount.
                        Dbn.EFIDtbSetActiveTable("WinCfg", 0, False)

                        Dim i2 As Integer
                        Dim filePath As String
                        Dim thisName As String
                        Dim thisName2 As String
                        Dim thisName3 As String

                        For i2 = 1 To Dbn.EFIDtbTableRecordsCount
                            ' The pointer must be set before RecordSet is read or written, because
                            ' those accesses act on the current record.
                            Dbn.EFIDtbTableRecordsPointerOut = i2


                            ' The path is upper-cased so that it, thisName2 and the Replace below
                            ' all work in the same case.
                            filePath = UCase(Dbn.EFIDtbTableRecordSet("DBName"))

                            thisName = "" : thisName2 = "" : thisName3 = ""
                            dividi_nome_file(filePath, thisName, thisName2, thisName3)
                            thisName2 = UCase(thisName2)

                            If filePath <> "" And thisName2 = "" Then
                                i = 1
                            End If

                            Dim myth As Integer

                            ' Records with an empty DBName are left untouched.
                            If filePath <> "" Then
                                ' Only the first row whose trimmed, upper-cased column 0 equals
                                ' thisName2 is used; Exit For ends the search there.
                                For myth = 0 To MappaDevice.Rows.Count - 1 Step 1
                                    If (UCase(Trim(CStr(MappaDevice.Rows.Item(myth).Cells(0).Value))) = thisName2) Then

                                        If (thisName2 <> "") Then

                                            If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value).ToUpper <> "_NOCHANGE") Then
                                                ' Replace works on the names of the upper-cased path
                                                ' that are the device's name with an extension, and
                                                ' puts in the new name in the combo item's own case.
                                                ' Example: thisName2 "PUMP" and new name "Valve"
                                                ' turn "X\PUMPS\PUMP.DEV\PUMP.DDB" into
                                                ' "X\PUMPS\Valve.DEV\Valve.DDB".
                                                filePath = Mid(Replace("\" & UCase(filePath), "\" & thisName2 & ".", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & "."), 2)

                                            End If


                                        Else
                                            ' This branch runs when both the record's name and the
                                            ' row's column 0 are empty. It fills in a nameless
                                            ' ".DEV" or ".DDB" segment. Because the second Replace
                                            ' upper-cases the whole path again, "X\.DEV\.DDB" with
                                            ' "Valve" becomes "X\VALVE.DEV\Valve.DDB".
                                            If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) <> "") Then
                                                If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value).ToUpper <> "_NOCHANGE") Then

                                                    filePath = Replace(UCase(filePath), "\.DEV", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & ".DEV")
                                                    filePath = Replace(UCase(filePath), "\.DDB", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & ".DDB")
                                                End If
                                            End If

                                        End If


                                        ' Writes only when the stored name is non-empty and
                                        ' differs from filePath both as stored and in upper
                                        ' case. The row's address is written
                                        ' together with it, so a record whose path stays the same
                                        ' keeps its old CanAdr.
                                        If Dbn.EFIDtbTableRecordSet("DBName") <> "" And Dbn.EFIDtbTableRecordSet("DBName") <> filePath And UCase(Dbn.EFIDtbTableRecordSet("DBName")) <> filePath Then
                                            Dbn.EFIDtbTableRecordSet("DBName") = filePath

                                            Dbn.EFIDtbTableRecordSet("CanAdr") = CanAddress(myth)

                                        End If

                                        ' The search stops at the first matching row whether or
                                        ' not the record was written.
                                        Exit For
                                    End If
                                Next
                            End If

                        Next
                        Dbn.Dispose()
                    End If


                End If
            ElseIf (Colrest = "CDB") Then


                If File.Exists(srcit) Then

                    Dim Dbn As New EFITBaseNET

                    If EFIDbOpen(Dbn, srcit, CdbOpenFlag, "", False, False) Then

                        ' CDB files get the same mapping, applied to the Device field of
                        ' WinCfgInfo, but no CanAdr is written.
                        Dbn.EFIDtbSetActiveTable("WinCfgInfo", 0, False)

                        Dim i2 As Integer
                        Dim filePath As String
                        Dim thisName As String
                        Dim thisName2 As String
                        Dim thisName3 As String

                        For i2 = 1 To Dbn.EFIDtbTableRecordsCount
                            Dbn.EFIDtbTableRecordsPointerOut = i2


                            filePath = UCase(Dbn.EFIDtbTableRecordSet("Device"))

                            thisName = "" : thisName2 = "" : thisName3 = ""
                            dividi_nome_file(filePath, thisName, thisName2, thisName3)
                            thisName2 = UCase(thisName2)

                            If filePath <> "" And thisName2 = "" Then
                                i = 1
                            End If

                            Dim myth As Integer

                            If filePath <> "" Then
                                For myth = 0 To MappaDevice.Rows.Count - 1 Step 1
                                    If (UCase(Trim(CStr(MappaDevice.Rows.Item(myth).Cells(0).Value))) = thisName2) Then

                                        If (thisName2 <> "") Then

                                            If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value).ToUpper <> "_NOCHANGE") Then
                                                ' Same name replacement as in the WDB branch,
                                                ' applied to the Device path.
                                                filePath = Mid(Replace("\" & UCase(filePath), "\" & thisName2 & ".", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & "."), 2)

                                            End If


                                        Else
                                            If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) <> "") Then
                                                If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value).ToUpper <> "_NOCHANGE") Then

                                                    filePath = Replace(UCase(filePath), "\.DEV", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & ".DEV")
                                                    filePath = Replace(UCase(filePath), "\.DDB", "\" & CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) & ".DDB")
                                                End If
                                            End If

                                        End If


                                        ' Only the exact stored text is compared here. A stored
                                        ' "x\pump.dev" whose path otherwise stays the same is
                                        ' still rewritten as "X\PUMP.DEV".
                                        If Dbn.EFIDtbTableRecordSet("Device") <> "" And Dbn.EFIDtbTableRecordSet("Device") <> filePath Then
                                            Dbn.EFIDtbTableRecordSet("Device") = filePath
                                        End If

                                        Exit For
                                    End If
                                Next
                            End If

                        Next
                        Dbn.Dispose()
                    End If


                End If

            End If

        Next


        'Parte 2

        For iFilter As Integer = 0 To ListFileNameJolly.Count - 1

            ' Pass 2 walks the same file list again, this time for XML datasets.
            Dim src As String = ListFileNameJolly.Item(iFilter)
            Dim Unitar As String = ""
            Dim Tagrest As String = ""
            Dim Colrest As String = ""
            dividi_nome_file(src, Unitar, Tagrest, Colrest)
            Colrest = Colrest.ToUpper
            ' Substring(3) must equal exactly "X", so only four-character values ending in X
            ' qualify: "WDBX" is handled, "WDBXY" is not. The length test keeps Substring from
            ' throwing on shorter values.
            If Colrest.Length > 3 AndAlso Colrest.Substring(3) = "X" Then

                ' An exception in one file ends work on that file only and is reported, and the
                ' loop goes on with the next.
                Try


                    Dim isTableModified As Boolean = False

                    Dim tmpds As New DataSet

                    ' DTDs are ignored and no resolver is set, so no external resource is fetched.
                    ' ReadSchema also loads the schema stored in the file.
                    Using xmlIn As XmlReader = XmlReader.Create(src, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing})
                        Call tmpds.ReadXml(xmlIn, XmlReadMode.ReadSchema)
                    End Using

                    Dim i_t As Integer

                    For i_t = 0 To tmpds.Tables.Count - 1

                        ' Only tables that have a DeviceName column are scanned; other tables are
                        ' left as read.
                        If tmpds.Tables.Item(i_t).Columns.Contains("DeviceName") Then

                            If tmpds.Tables.Item(i_t).Rows.Count > 0 Then

                                For i2 As Integer = 0 To tmpds.Tables.Item(i_t).Rows.Count - 1
                                    ' A DBNull DeviceName reads as empty and is skipped.
                                    Dim ThisCellValue As String = UCase(Convert.ToString(tmpds.Tables.Item(i_t).Rows.Item(i2)("DeviceName")))

                                    If ThisCellValue <> "" Then
                                        For myth As Integer = 0 To MappaDevice.Rows.Count - 1
                                            ' The stored DeviceName is compared in upper case, so
                                            ' "PUMP", "Pump" and "pump" match a row showing "PUMP"
                                            ' or "pump".
                                            If (UCase(Trim(CStr(MappaDevice.Rows.Item(myth).Cells(0).Value))) = ThisCellValue) Then

                                                If (ThisCellValue <> "") Then
                                                    If (CStr(MappaDevice.Rows.Item(myth).Cells(1).Value).ToUpper <> "_NOCHANGE") Then

                                                        ' The exact stored text is compared, so a change of
                                                        ' case alone, such as "pump" to "PUMP", is still
                                                        ' written and marks the table modified.
                                                        If CStr(tmpds.Tables.Item(i_t).Rows.Item(i2)("DeviceName")) <> CStr(MappaDevice.Rows.Item(myth).Cells(1).Value) Then
                                                            tmpds.Tables.Item(i_t).Rows.Item(i2)("DeviceName") = CStr(MappaDevice.Rows.Item(myth).Cells(1).Value)
                                                            isTableModified = True
                                                        End If

                                                    End If
                                                End If

                                                Exit For
                                            End If
                                        Next
                                    End If

                                Next

                            End If


                        End If


                    Next

                    ' A dataset is also rewritten when its sibling WDB or CDB file is newer than
                    ' it, even if no name changed. For example, "A.WDBX" is rewritten when "A.WDB"
                    ' has a later timestamp.
                    Dim filWDB As String = Path.ChangeExtension(src, ".WDB")
                    If File.Exists(filWDB) Then
                        If Not isTableModified Then isTableModified = FileDateTime(filWDB) > FileDateTime(src)
                    End If
                    Dim filCDB As String = Path.ChangeExtension(src, ".CDB")
                    If File.Exists(filCDB) Then
                        If Not isTableModified Then isTableModified = FileDateTime(filCDB) > FileDateTime(src)
                    End If

                    If isTableModified Then
                        ' Writing with WriteSchema keeps the schema in the file, so the next
                        ' ReadSchema load gets the same tables.
                        Call tmpds.WriteXml(src, XmlWriteMode.WriteSchema)
                    End If

                    tmpds = Nothing

                Catch ex As Exception
                    ' The message shows the file path and the exception text before the loop moves
                    ' to the next file.
                    MsgBox(src & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                End Try

            End If

        Next


    End Sub

    ''' <summary>
    ''' Maps the drop point to a row. With a header of 20, Top 10 and row height 22, client Y 80
    ''' gives Hp 34 and Hc 46, so index 46 \ 22 = 2. Every row is taken to have row 0's height.
    ''' </summary>
    Private Sub MappaDevice_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragDrop

        Dim p As Point = PointToClient(New Point(e.X, e.Y))
        Dim Hp As Integer = MappaDevice.ColumnHeadersHeight + MappaDevice.Top + 4
        Dim Hc As Integer = (p.Y - Hp)
        If MappaDevice.Rows.Count = 0 Then Exit Sub
        Dim ItemIndex As Integer = Hc \ MappaDevice.Rows.Item(0).Height
        If ItemIndex < 0 OrElse ItemIndex >= MappaDevice.Rows.Count Then Exit Sub
        ' Only a name among the row's combo items is taken.
        If Not CType(MappaDevice.Rows.Item(ItemIndex).Cells(1), DataGridViewComboBoxCell).Items.Contains(e.Data.GetData(DataFormats.Text).ToString) Then Exit Sub

        ' The dropped text becomes the row's new device choice; it passed the item check above, so
        ' it is one of the combo's entries.
        MappaDevice.Rows.Item(ItemIndex).Cells(1).Value = e.Data.GetData(DataFormats.Text).ToString


    End Sub


    ''' <summary>
    ''' Only text drags get the Copy effect, so DragDrop is raised only for drags that carry text.
    ''' </summary>
    Private Sub MappaDevice_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MappaDevice.DragEnter
        If (e.Data.GetDataPresent(DataFormats.Text)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub MappaDevice_DragLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub MappaDevice_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MappaDevice.CellContentClick

    End Sub
End Class
End Namespace
