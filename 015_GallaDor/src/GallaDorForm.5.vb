' Edits the tables of a DataSet through the grid Tabella and saves them either as XML or as a
' DorroLio.EFITBaseNET database. Saving goes from SuperSalvaDatabase, which commits, copies,
' cleans and routes by file extension, to either the shared XML writer or
' SalvaDatabaseTestoDaDataSet, which turns each table into 1-based string arrays. The editing
' methods change MyDataSet, mostly set OtherChanges, raise a matching event, and where needed
' resize the colour map ColoriLoc. Grid handlers track the current cell, block direct row
' deletion, and after a row is added they save and restore the grid position around
' TableRowValidated. ChangeParolaCode writes the new password into Criptok_Modificata and then
' saves at once.
Imports System.Text
Imports System.IO
Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface


Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' The extension that dividi_nome_file extracts decides both whether the old file is deleted
    ''' and which writer runs. For example, "data.sdbx" gives "SDBX", which takes the XML branch. An
    ''' unknown extension writes nothing and leaves any existing file in place.
    ''' </summary>
    Public Sub SuperSalvaDatabase(LocalDatabaseFileName As String, LocalDataSet As DataSet, MyEncoding As Encoding)
        Dim XMLCreated As Boolean
        Dim MyElab9 As String
        Dim NomeFileSolo9 As String
        Dim EstensioneFileSolo9 As String
        MyElab9 = ""
        NomeFileSolo9 = ""
        EstensioneFileSolo9 = ""
        CalneZa.FileModule.dividi_nome_file(LocalDatabaseFileName, MyElab9, NomeFileSolo9, EstensioneFileSolo9)
        Try
            ' Commits pending row edits so the copy carries no Added or Modified row states. Any
            ' failure is ignored and the save goes on.
            LocalDataSet.AcceptChanges()
        Catch ex As Exception
        End Try
        Dim MyNewDataSet As New DataSet
        ' DataSet.Copy gives an independent copy of structure and data, so CleanUpDataset below
        ' changes only the copy and not the dataset shown in the grid.
        MyNewDataSet = LocalDataSet.Copy
        ' The existing file is deleted only for the six extensions that are written below. If the
        ' delete fails, the error is swallowed.
        If File.Exists(LocalDatabaseFileName) AndAlso Array.IndexOf(New String() {"XML", "SDBX", "PRLX", "DLIX", "WDB", "CDB"}, UCase(EstensioneFileSolo9)) >= 0 Then
            Try
                File.Delete(LocalDatabaseFileName)
            Catch ex As Exception
            End Try
        End If
        CalneZa.DataSetUtilitiesModule.CleanUpDataset(MyNewDataSet)
        Select Case UCase(EstensioneFileSolo9)
            Case "XML", "SDBX", "PRLX", "DLIX"
                ' Writes the data together with its schema, using the code page of the dataset's
                ' encoding.
                Call FileDialogModule.SaveDialogUtilities.SharedStatus.MyWriteXML_general(_remoteDeviceInterface, MyNewDataSet, LocalDatabaseFileName, XmlWriteMode.WriteSchema, XMLCreated, MyEncoding.CodePage)
            Case "WDB", "CDB"
                ' Both password values are passed so that the database writer can re-key the file
                ' if they differ.
                Call SalvaDatabaseTestoDaDataSet(LocalDatabaseFileName, Me._baseDatabase, MyNewDataSet, Me.Criptok_Originale, Me.Criptok_Modificata)
        End Select
    End Sub

    ''' <summary>
    ''' Prepares Mydb, removes stale tables, applies any password change, then rebuilds each table
    ''' from MyDataSet as string arrays and saves everything with one EFIDtbSave at the end.
    ''' </summary>
    Public Sub SalvaDatabaseTestoDaDataSet(FileName As String, Mydb As DorroLio.EFITBaseNET, MyDataSet As DataSet, Criptok_originale As String, criptok_modificata As String)
        Dim MyFieldNames() As String
        Dim MyFieldDataType() As Integer
        Dim MyFieldDataDim() As Integer
        Dim MyRecordMatrix(,) As String
        Dim LipR As Integer
        Dim LipV As Integer
        Dim LipC As Integer
        Dim SizeLocal As Integer
        Dim TypeLocal As Integer
        Dim MyRecordCount As Integer
        ' An empty file name in slot 0 is taken as an unloaded database, so an empty one is loaded
        ' before the file name is set.
        If Mydb.EFIDtbGetDatabaseFileName(0) = "" Then
            Mydb.EFIDtbLoad("", "")
        End If
        Mydb.EFIDtbSetDatabaseFileName(FileName, 0)
        ' Runs backwards over the 1-based table indices, so removing table i does not shift the
        ' indices of tables still to be visited.
        For i = Mydb.EFIDtbTablesCount To 1 Step -1
            ' Tables missing from the dataset are dropped, so the file mirrors the dataset's set
            ' of tables.
            If Not (MyDataSet.Tables.Contains(Mydb.EFIDtbTableName(i))) Then
                Call Mydb.EFIDtbRemoveTable(i)
                Continue For
            End If
            'TABELLE SPECIALI (SPESSO MOLTO GRANDI E NON UTILI) CHE POSSONO ESSERCI
            Select Case Mydb.EFIDtbTableName(i)
                ' These tables are removed even when the dataset has them, and the write loop
                ' below skips them too, so they never reach the file.
                Case "ELFData", "ESTData", "ValidationResult"
                    Call Mydb.EFIDtbRemoveTable(i)
            End Select
        Next
        ' The re-key runs only when the password was changed, with the old password first and the
        ' new one second.
        If Criptok_originale <> criptok_modificata Then
            Call Mydb.EFIDtbSetNewParola(Criptok_originale, criptok_modificata)
            Criptok_originale = criptok_modificata
        End If
        ' Gives the arrays a minimal size in case the dataset has no table to write.
        ReDim MyRecordMatrix(0 To 0, 0 To 0)
        ReDim MyFieldNames(0 To 0)
        ReDim MyFieldDataType(0 To 0)
        ReDim MyFieldDataDim(0 To 0)
        Dim MyName As String
        For LipC = 1 To MyDataSet.Tables.Count
            Dim dt9 As DataTable
            Dim MyTableIndex As Integer
            dt9 = MyDataSet.Tables(LipC - 1)
            MyName = dt9.TableName
            Select Case MyName
                Case "ELFData", "ESTData", "ValidationResult"
                    ' eliminare dati ESTData e ELFData
                Case Else
                    ' Each array runs from 0 to Columns.Count and index 0 is unused. DataTable
                    ' column k goes to slot k+1, so 3 columns give slots 1 to 3.
                    ReDim MyFieldNames(0 To MyDataSet.Tables(LipC - 1).Columns.Count)
                    ReDim MyFieldDataType(0 To MyDataSet.Tables(LipC - 1).Columns.Count)
                    ReDim MyFieldDataDim(0 To MyDataSet.Tables(LipC - 1).Columns.Count)
                    For LipR = 1 To MyDataSet.Tables(LipC - 1).Columns.Count
                        MyFieldNames(LipR) = MyDataSet.Tables(LipC - 1).Columns(LipR - 1).Caption
                        ' Converts the .NET type name, such as "System.Double", into the numeric
                        ' type code used below. CaricaTipi shows the pairing: 1 Boolean, 2 Byte, 3
                        ' Int16, 4 Int32, 7 Double, 10 Text.
                        MyFieldDataType(LipR) = CalneZa.CommonModuleAC.DBEFIdbTypeNumber(MyDataSet.Tables(LipC - 1).Columns(LipR - 1).DataType.ToString)
                        Select Case (MyFieldDataType(LipR))
                            ' Text fields get a fixed width of 255. Every other code takes its
                            ' width from DBEFIDefaultSize.
                            Case 10  '"datatext,20"
                                SizeLocal = 255
                            Case Else
                                SizeLocal = CInt(DorroLio.EFIDbModule.DBEFIDefaultSize(MyFieldDataType(LipR)))
                        End Select
                        MyFieldDataDim(LipR) = SizeLocal
                    Next
                    ' The matrix is indexed [field, record] and is 1-based in both dimensions. A
                    ' table with 3 columns and 5 rows gives bounds (0 To 3, 0 To 5).
                    ReDim MyRecordMatrix(0 To MyDataSet.Tables(LipC - 1).Columns.Count, 0 To MyDataSet.Tables(LipC - 1).Rows.Count)

                    ' DEFINIRE L'ARRAY DEI DATI IN FORMATO MATRICE
                    MyRecordCount = MyDataSet.Tables(LipC - 1).Rows.Count
                    ' With zero rows the matrix keeps only its index-0 slots, but the table is
                    ' still created and written so its field definitions are kept.
                    If MyRecordCount > 0 Then
                        For LipV = 1 To MyDataSet.Tables(LipC - 1).Rows.Count
                            For LipR = 1 To MyDataSet.Tables(LipC - 1).Columns.Count
                                TypeLocal = MyFieldDataType(LipR)
                                Select Case TypeLocal
                                    ' CInt(True) is -1 and Str adds a leading space that Trim
                                    ' removes. So True is written as "-1", False as "0", and a
                                    ' null value also as "0".
                                    Case 1   'boolean
                                        If IsDBNull(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)) Then
                                            MyRecordMatrix(LipR, LipV) = "0"
                                        Else
                                            MyRecordMatrix(LipR, LipV) = Trim(Str(CInt(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1))))
                                        End If
                                    ' The value is formatted with the helper's arguments 10 and
                                    ' ".". Any comma is then replaced in place by a dot, so the
                                    ' decimal separator in the file is always ".". A null value is
                                    ' written as "0".
                                    Case 7   'double
                                        If IsDBNull(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)) Then
                                            MyRecordMatrix(LipR, LipV) = "0"
                                        Else
                                            MyRecordMatrix(LipR, LipV) = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CDbl(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)), 10, ".")
                                            CalneZa.StringModule.SostituisciStringa(MyRecordMatrix(LipR, LipV), ",", ".")
                                        End If
                                    ' Null text becomes an empty string, while null numeric values
                                    ' become "0".
                                    Case 10   ' text maxlen
                                        If IsDBNull(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)) Then
                                            MyRecordMatrix(LipR, LipV) = ""
                                        Else
                                            MyRecordMatrix(LipR, LipV) = CStr(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1))
                                        End If
                                    Case 2, 3, 4
                                        If IsDBNull(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)) Then
                                            MyRecordMatrix(LipR, LipV) = "0"
                                        Else
                                            MyRecordMatrix(LipR, LipV) = CStr(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1))
                                        End If
                                    ' For any other type code, a null value leaves the cell as
                                    ' Nothing. Other values are stored through GetWriteableValue.
                                    Case Else
                                        'ALTRIMENTI CONVERTO QUALSIASI ALTRA COSA IN STRINGA
                                        If Not IsDBNull(MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)) Then
                                            Dim o9 As Object
                                            o9 = MyDataSet.Tables(LipC - 1).Rows(LipV - 1).Item(LipR - 1)
                                            MyRecordMatrix(LipR, LipV) = GetWriteableValue(o9)
                                        End If
                                End Select
                            Next
                        Next
                    End If
                    ' A result of 0 means no table has that name, so the table is appended. It is
                    ' then made current, because the matrix is written to the current table.
                    MyTableIndex = Mydb.EFIDtbTableIndexByName(MyName, 0)
                    If MyTableIndex = 0 Then
                        MyTableIndex = Mydb.EFIDtbAddTable(MyName)
                    End If
                    Mydb.EFICurrentTableIndex = MyTableIndex
                    Call Mydb.EFIDtbTableSetRecordMatrix(MyFieldNames, MyFieldDataType, MyFieldDataDim, MyRecordMatrix, 0)
            End Select
        Next
        ' One save writes all tables, the removals and the password change together.
        Mydb.EFIDtbSave()
    End Sub

    ''' <summary>
    ''' Returns "" for Nothing or DBNull and otherwise the value's ToString, which for numbers and
    ''' dates follows the current culture.
    ''' </summary>
    Public Shared Function GetWriteableValue(ByVal o As Object) As String
        If (o Is Nothing) OrElse (IsDBNull(o)) Then
            GetWriteableValue = ""
        Else
            GetWriteableValue = o.ToString()
        End If
    End Function

    ''' <summary>
    ''' Returns False if reading DatabaseFileName throws or gives an empty name. Exit Function in
    ''' the Catch returns the Boolean default, False. Otherwise it returns whatever DtbHasChanged
    ''' reports.
    ''' </summary>
    Private Function IsDatabaseModified() As Boolean
        Dim R As Boolean = False
        Dim MyFileName As String
        Try
            MyFileName = DatabaseFileName
        Catch ex As Exception
            R = False
            Exit Function
        End Try
        If MyFileName = "" Then
            R = False
        Else
            If Not (DtbHasChanged()) Then
                R = False
            Else
                R = True
            End If
        End If
        IsDatabaseModified = R
    End Function

    ''' <summary>
    ''' Needs a selected row in the table list. The duplicate check compares trimmed names without
    ''' regard to case against column Captions, not ColumnNames. FieldAdded is raised after the
    ''' "already exists" message as well, but not when the type list is closed without a choice.
    ''' </summary>
    Public Sub AddField()
        Dim NW As String
        Dim NW3 As Integer
        Dim Exists As Boolean
        Dim i As Integer
        Dim MyName As String
        If IndiceRigaSelezionataNellaGridDelleTabelle >= 0 Then
            NW = InputBox("New field name", "?", "Fieldx")
            NW = Trim(NW)
            If NW <> "" Then
                Exists = False
                For i = 1 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count
                    MyName = MyDataSet.Tables(NomeTabellaSelezionata).Columns(i - 1).Caption
                    If Trim(UCase(NW)) = Trim(UCase(MyName)) Then
                        Exists = True
                        Exit For
                    End If
                Next
                If Not (Exists) Then
                    ' The control stays disabled while the modal type list is open.
                    Enabled = False
                    Global.Application.Product.Dialogs.ListContainer.SetTitle("Types")
                    Call CaricaTipi()
                    Call Global.Application.Product.Dialogs.ListContainer.ShowDialog()
                    Enabled = True
                    If Not (Global.Application.Product.Dialogs.ListContainer.SelectedIndex > -1) Then
                        Exit Sub
                    End If
                    ' The extra value is the code paired with the chosen item in CaricaTipi;
                    ' choosing "Double" gives 7.
                    NW3 = CInt(Global.Application.Product.Dialogs.ListContainer.SelectedExtraValue)
                    If NW3 = 10 Then
                        Dim DATACOLUMN2 As DataColumn
                        DATACOLUMN2 = AggiungiCampo(NW, NW3)
                        MyDataSet.Tables(NomeTabellaSelezionata).Columns.Add(DATACOLUMN2)
                    Else
                        Dim DATACOLUMN2 As DataColumn
                        DATACOLUMN2 = AggiungiCampo(NW, NW3)
                        MyDataSet.Tables(NomeTabellaSelezionata).Columns.Add(DATACOLUMN2)
                    End If
                    Call RidimensionaMappaColoriTabellaCorrente()
                    OtherChanges = True
                Else
                    MsgBox("Field: '" & NW & "' already exists", MsgBoxStyle.OkOnly, "!")
                End If
                RaiseEvent FieldAdded()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the shared list with the six type codes that SalvaDatabaseTestoDaDataSet handles by
    ''' name.
    ''' </summary>
    Public Sub CaricaTipi()
        Call Global.Application.Product.Dialogs.ListContainer.ClearList()
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Boolean", 1)
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Byte", 2)
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Int16", 3)
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Int32", 4)
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Double", 7)
        Call Global.Application.Product.Dialogs.ListContainer.AddItem("Text", 10)
    End Sub

    ''' <summary>
    ''' Resolves the .NET type from the name that DBMsTypeName gives for the code. The default is
    ''' False for Boolean, "" for Text and 0 for the rest. For example, AddTable calls this with
    ''' ("Field1", 4) to get an Int32 column.
    ''' </summary>
    Public Function AggiungiCampo(NameV As String, TypeV As Integer) As DataColumn
        Dim R As DataColumn
        Dim MyType As Type
        MyType = Type.GetType(CalneZa.CommonModuleAC.DBMsTypeName(TypeV))
        R = New DataColumn(NameV, MyType)
        R.Caption = NameV
        Select Case TypeV
            Case 1
                R.DefaultValue = False
            Case 10
                R.DefaultValue = ""
            Case Else
                R.DefaultValue = 0
        End Select
        AggiungiCampo = R
    End Function

    ''' <summary>
    ''' True only when the control is active, a table row is selected, and a table named
    ''' NomeTabellaSelezionata exists.
    ''' </summary>
    Public Function TabellaValida() As Boolean
        If Not (Attivo) Then
            TabellaValida = False
        Else
            If IndiceRigaSelezionataNellaGridDelleTabelle < 0 Then
                TabellaValida = False
            Else
                If Not (EFIDtbTableExists(NomeTabellaSelezionata)) Then
                    TabellaValida = False
                Else
                    TabellaValida = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Asks again until the input is an integer from 1 to 1000 written in plain form, and exits on
    ''' empty input. "5" is accepted. "05" fails because Trim(Str(5)) is "5". "2.5" fails because
    ''' CInt gives 2.
    ''' </summary>
    Public Sub EFIdtbTableAddRecord()
        Dim CNT As Integer
        Dim NW As String
        Dim ExitForNext As Boolean
        Dim r9 As DataRow
        Dim i As Integer
        If TabellaValida() Then
            ExitForNext = False
            Do While Not (ExitForNext)
                NW = InputBox("Number of records (1-1000) ?", "?", "1")
                If NW = "" Then
                    Exit Sub
                Else
                    If IsNumeric(NW) Then
                        CNT = CInt(Val(NW))
                        If Trim(Str(CNT)) = NW Then
                            If CNT > 0 And CNT <= 1000 Then
                                ExitForNext = True
                            End If
                        End If
                    End If
                End If
            Loop
            ' NewRow fills in the column default values. A row whose add throws is skipped.
            For i = 1 To CNT
                Try
                    r9 = MyDataSet.Tables(NomeTabellaSelezionata).NewRow()
                    MyDataSet.Tables(NomeTabellaSelezionata).Rows.Add(r9)
                    OtherChanges = True
                Catch ex As Exception
                End Try
            Next
            Call RidimensionaMappaColoriTabellaCorrente()
            ' Makes the next RowValidated mark the table changed and raise TableRowValidated.
            UserModifyingRowFlag = True
            RaiseEvent RecordAdded()
        End If
    End Sub

    ''' <summary>
    ''' Needs at least one selected grid row. The confirm dialog defaults to No. Each grid row is
    ''' mapped to its DataRow through its DataRowView, and rows whose removal throws are skipped.
    ''' </summary>
    Public Sub EFIDtbTableRemoveRecord()
        Dim NW2 As MsgBoxResult
        If TabellaValida() Then
            If Tabella.SelectedRows.Count = 0 Then
                NW2 = MsgBox("No selected record.", MsgBoxStyle.OkOnly, "!")
                Exit Sub
            End If
            NW2 = MsgBox("Do you want to remove the selected records ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
            If Not (NW2 = MsgBoxResult.No) Then
                Dim DataGrid_DataGridViewRow As DataGridViewRow
                For Each DataGrid_DataGridViewRow In Tabella.SelectedRows
                    Try
                        MyDataSet.Tables(NomeTabellaSelezionata).Rows.Remove(CType(DataGrid_DataGridViewRow.DataBoundItem, DataRowView).Row)
                        OtherChanges = True
                    Catch ex As Exception
                    End Try
                Next
                Call RidimensionaMappaColoriTabellaCorrente()
                RaiseEvent RecordRemoved()
            End If
        End If
    End Sub

    ''' <summary>
    ''' SelectedColumn must be inside the grid's column range, and the last column cannot be
    ''' removed. The removal relies on the grid column's position being the same as the DataTable
    ''' column's position.
    ''' </summary>
    Public Sub EFIDtbTableRemoveField()
        Dim NW2 As MsgBoxResult
        If TabellaValida() Then
            If Not (SelectedColumn = -1 Or (Tabella.Columns.Count - 1) < SelectedColumn) Then
                If Tabella.Columns.Count = 1 Then
                    NW2 = MsgBox("Can't remove all fields.", MsgBoxStyle.OkOnly, "!")
                    Exit Sub
                End If
                NW2 = MsgBox("Do you want to remove the field: '" & Tabella.Columns.Item(SelectedColumn).HeaderText & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
                If Not (NW2 = MsgBoxResult.No) Then
                    MyDataSet.Tables(NomeTabellaSelezionata).Columns.RemoveAt(SelectedColumn)
                    OtherChanges = True
                    Call RidimensionaMappaColoriTabellaCorrente()
                    RaiseEvent FieldRemoved()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The old name is the grid column's DataPropertyName. A name that already exists raises
    ''' DuplicateNameException and stops here.
    ''' </summary>
    Public Sub EFIDtbRenameField()
        Dim NW, NW2 As String
        If TabellaValida() Then
            If Not (SelectedColumn = -1 Or (Tabella.Columns.Count - 1) < SelectedColumn) Then
                NW = Tabella.Columns.Item(SelectedColumn).DataPropertyName
                NW2 = InputBox("Field's new name (" & NW & ")", "?", NW)
                If Not (NW2 = "") Then
                    Try
                        MyDataSet.Tables(NomeTabellaSelezionata).Columns.Item(NW).ColumnName = NW2
                    Catch ex As DuplicateNameException
                        MsgBox("Field: '" & NW2 & "' already exists", MsgBoxStyle.OkOnly, "!")
                        Exit Sub
                    End Try
                    ' Keeps Caption equal to the new name, because AddField checks Captions for
                    ' duplicates and saving writes Captions as the field names.
                    MyDataSet.Tables(NomeTabellaSelezionata).Columns.Item(NW2).Caption = NW2
                    Call RidimensionaMappaColoriTabellaCorrente()
                    RaiseEvent FieldRenamed()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renames the DataTable that NomeTabellaSelezionata names. An empty input or Cancel keeps the
    ''' old name.
    ''' </summary>
    Public Sub EFIDtbRenameTable()
        Dim NW, NW2 As String
        If TabellaValida() Then
            NW = NomeTabellaSelezionata
            NW2 = InputBox("Table's new name (" & NW & ")", "?", NW)
            If Not (NW2 = "") Then
                MyDataSet.Tables(NomeTabellaSelezionata).TableName = NW2
                RaiseEvent TableRenamed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the 0-based row and column of every cell the user enters.
    ''' </summary>
    Private Sub TrackCurrentCell(sender As Object, e As DataGridViewCellEventArgs) Handles Tabella.CellEnter
        IndiceRecordCorrenteBase0 = e.RowIndex
        IndiceFieldCorrenteBase0 = e.ColumnIndex
    End Sub

    ''' <summary>
    ''' If a password is set, the current one must be typed correctly first. Only a confirmed save
    ''' applies the new password: Criptok_Modificata is set and the database is written at once.
    ''' Declining resets Criptok_Modificata to the original. An empty new password is accepted,
    ''' because only Cancel stops the change.
    ''' </summary>
    Public Sub ChangeParolaCode()
        Dim Cancel As Boolean
        Dim ParolaAttuale As String
        Dim NuovaParola As String
        If Criptok_Originale <> "" Then
            ParolaAttuale = InputDialogs.InputDialogModule.InputS("Current Password:", "?", "", Cancel, False, True)
            If Cancel Then Exit Sub
            If ParolaAttuale <> Criptok_Originale Then
                MsgBox("Wrong Password ", MsgBoxStyle.OkOnly, "!")
                Exit Sub
            End If
        End If
        Dim df As MsgBoxResult
        NuovaParola = InputDialogs.InputDialogModule.InputS("New Password:", "?", "", Cancel, False, True)
        If Not Cancel Then
            df = MsgBox("Password for database '" & DatabaseFileName & "' has changed." & vbCrLf & "Do you want to save the database to confirm the change?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If df = MsgBoxResult.Yes Then
                Criptok_Modificata = NuovaParola
                SuperSalvaDatabase(DatabaseFileName, MyDataSet, MyDataSet_Encoding)
                SalvaDatabase_Completamento(DatabaseFileName)
            Else
                Criptok_Modificata = Criptok_Originale
                MsgBox("Password change has been canceled", MsgBoxStyle.OkOnly, "!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refuses to remove the only remaining table. The confirm dialog defaults to No.
    ''' </summary>
    Public Sub EFIDtbRemoveTable()
        Dim NW2 As MsgBoxResult
        If TabellaValida() Then
            If MyDataSet.Tables.Count = 1 Then
                MsgBox("Can't remove all tables", MsgBoxStyle.OkOnly, "!")
                Exit Sub
            End If
            NW2 = MsgBox("Do you want to remove table: '" & NomeTabellaSelezionata & "' ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "?")
            If Not (NW2 = MsgBoxResult.No) Then
                MyDataSet.Tables.Remove(NomeTabellaSelezionata)
                OtherChanges = True
                RaiseEvent TableRemoved()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only once after UserAddedRow or EFIdtbTableAddRecord set the flag, and clears it
    ''' straight away. The grid position is saved first and restored after the event's handlers have
    ''' run.
    ''' </summary>
    Private Sub OnRowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles Tabella.RowValidated
        If UserModifyingRowFlag Then
            Call MemoPosizione(Tabella)
            UserModifyingRowFlag = False
            Call RidimensionaMappaColoriTabellaCorrente()
            OtherChanges = True
            RaiseEvent TableRowValidated()
            Call RestorePosizione(Tabella)
        End If
    End Sub

    ''' <summary>
    ''' ColoriLoc is sized [columns, rows] with 0-based bounds, so 3 columns and 4 rows give (0 To
    ''' 2, 0 To 3). Errors, such as having no selected table, leave the array as it was.
    ''' </summary>
    Public Sub RidimensionaMappaColoriTabellaCorrente()
        Try
            ReDim ColoriLoc(0 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1, 0 To MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count - 1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The duplicate check compares names without regard to case. A new table starts with one Int32
    ''' column "Field1" and one row holding 0, then gets a filler through AddFillerToTable.
    ''' </summary>
    Public Sub AddTable()
        Dim Exists As Boolean
        Dim NW As String
        NW = InputBox("New table name", "?", "Tablex")
        NW = Trim(NW)
        If NW <> "" Then
            For Each dt As DataTable In MyDataSet.Tables
                If Trim(UCase(NW)) = Trim(UCase(dt.TableName)) Then
                    Exists = True
                    Exit For
                End If
            Next
            If Not (Exists) Then
                Dim r9 As DataRow
                MyDataSet.Tables.Add(NW)
                MyDataSet.Tables(NW).Columns.Add(AggiungiCampo("Field1", 4))
                r9 = MyDataSet.Tables(NW).NewRow
                r9(0) = 0
                MyDataSet.Tables(NW).Rows.Add(r9)

                ' aggiungere il filler
                Dim tblTarget As DataTable
                tblTarget = MyDataSet.Tables(NW)
                CalneZa.DataSetUtilitiesModule.AddFillerToTable(tblTarget)
                RaiseEvent TableAdded()
            Else
                MsgBox("Table: '" & NW & "' already exists", MsgBoxStyle.OkOnly, "!")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the row so that its RowValidated records the change.
    ''' </summary>
    Private Sub OnUserAddedRow(sender As Object, e As DataGridViewRowEventArgs) Handles Tabella.UserAddedRow
        UserModifyingRowFlag = True
    End Sub

    ''' <summary>
    ''' Cancels every deletion made directly in the grid, so rows can only be removed through
    ''' EFIDtbTableRemoveRecord with its confirmation.
    ''' </summary>
    Private Sub OnUserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles Tabella.UserDeletingRow
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Every key press in the grid is passed to CopiaIncolla.
    ''' </summary>
    Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs) Handles Tabella.KeyDown
        CopiaIncolla(Tabella, e)
    End Sub

    ''' <summary>
    ''' Removes every " ?" and " !" from the name, so "Orders ?" becomes "Orders".
    ''' </summary>
    Public Function NomeTabellaPulito(NomeTabella As String) As String
        Dim R As String
        R = NomeTabella
        Call CalneZa.StringModule.SostituisciStringa(R, " ?", "")
        Call CalneZa.StringModule.SostituisciStringa(R, " !", "")
        NomeTabellaPulito = R
    End Function

    ''' <summary>
    ''' Runs whenever any child control is removed from this control. It disposes the shared
    ''' save-dialog state and ends and disposes the remoting start/stop object.
    ''' </summary>
    Private Sub OnControlRemoved(sender As Object, e As ControlEventArgs) Handles MyBase.ControlRemoved
        FileDialogModule.SaveDialogUtilities.SharedStatus.Dispose()
        _deviceStartStop.EndRemoting()
        _deviceStartStop.Dispose()
    End Sub

    ''' <summary>
    ''' Saves the current cell's row and column. It then stores the first displayed cell's row index
    ''' in _columnWidthCache and its column index in _rowHeightCache. Either part is skipped when
    ''' its cell is Nothing.
    ''' </summary>
    Public Sub MemoPosizione(Grid As DataGridView)
        If Not (Grid.CurrentCell Is Nothing) Then
            Try
                _savedCurrentRow = Grid.CurrentCell.RowIndex
                _savedCurrentColumn = Grid.CurrentCell.ColumnIndex
            Catch ex As Exception
            End Try
        End If

        If Not (Grid.FirstDisplayedCell Is Nothing) Then
            Try
                _columnWidthCache = Grid.FirstDisplayedCell.RowIndex
                _rowHeightCache = Grid.FirstDisplayedCell.ColumnIndex
            Catch ex As Exception
            End Try
        End If
    End Sub
End Class
