' Imports channels from another device file into the current device's Channels table. A file
' dialog repeats until the user picks a readable device file, other than the current one, whose
' Channels table has FactoryName and TabAdr columns. When ELF validation is in use, the user can
' choose to import only channels whose factory name is found in the current device's ELF. Each
' channel whose factory name is new is copied in, together with any scaling and group rows it
' refers to that the current device lacks. A text report is built along the way and shown at the
' end, followed by a refresh and commit when anything was added.
Imports System.Text

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl



#Region "Completa canali con altro device "

    ''' <summary>
    ''' Works on the shared DeviceModule.DeviceDataSet and reports every step in builderReport.
    ''' Returns before touching the dataset if the user cancels the file dialog, hits a read error,
    ''' or declines one of the ELF prompts.
    ''' </summary>
    Public Sub CompletaCanaliConAltroDevice()

        '******************
        'inizializzazione
        '******************
        Dim builderReport As New StringBuilder
        ' Fixed to "Channels", so the indexgroup/visible branch further down always takes its
        ' first case.
        Dim tableName As String = "Channels"

        'apertura file
        Dim fileScelti(0) As String
        Dim ds As DataSet
        Dim letturaEseguita As Boolean
        Dim haErrore As Boolean
        ' Starts the dialog in the directory saved by the last successful import, read from the
        ' same setting that is saved once a valid file is chosen.
        Dim path As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", False)
        ' With no saved directory, falls back to the DEVICE subfolder of the data directory.
        If path = "" Then path = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\"
        ' Only three things leave this loop: the user cancelling the dialog, a read that reports
        ' an error, or a valid file (Exit While). Any other outcome, such as an unreadable file or
        ' one without the needed table or columns, disposes the dataset and shows the dialog
        ' again.
        While (True)
            If Not CalneZa.DialogModule.ApriFile(frmDeviceEditor, fileScelti, Determina_titolo_filedialog(SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), "", Replace(".XML", ".", ""), path, "", False) Then Return
            ' An empty choice, or the current device's own file (compared case-insensitively),
            ' does nothing and the dialog reappears.
            If UCase(fileScelti(0)) = "" OrElse UCase(fileScelti(0)) = UCase(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice)) Then
            Else

                ds = New DataSet
                ' A False return only disposes ds and loops. A True return with haErrore set
                ' aborts the whole import.
                If SharedVars.ECTDevicesXMLClassObj.MyReadXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, ds, fileScelti(0), letturaEseguita, haErrore) Then
                    If haErrore Then
                        ds.Dispose()
                        Return
                    Else
                        'controllo la presenza delle sezioni: se non c'è  quella dei canali esci senza fare nulla
                        If ds.Tables.Contains(tableName) Then
                            ' Both columns are needed later: FactoryName drives matching, and
                            ' TabAdr is overwritten on each added row.
                            If ds.Tables(tableName).Columns.Contains("FactoryName") And ds.Tables(tableName).Columns.Contains("TabAdr") Then

                                'Modify 17.08.2020
                                SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", CalneZa.FileModule.GetPath(fileScelti(0)), False, False)
                                ' Leaves the loop with ds still open; the rest of the method reads
                                ' it.
                                Exit While
                            End If
                        End If
                    End If
                End If
                ds.Dispose()
            End If
        End While

        '**********************
        Dim t As New Stopwatch
        t.Start()
        '****************

        'chiedo all'utente se vuole che elf validation (del canale corrente del device destinazione,
        ' deve validare anche i canali del device sorgente)
        Dim elfEnable As Boolean = False


        ' elfEnable ends up True only if an ELF file exists, the user answers Yes, and
        ' LoadElfForValidation succeeds.
        If DeviceModule.Using_ELF_For_Validation Then

            Dim elfDate As Date
            Dim elfFound As Boolean
            Dim ELFHrex As String = ChannelsModule.GetElfFileName(elfDate)
            Dim sNewLabelNamePointer As String = ""
            Dim elfErrorText As String = ""
            Dim elfErrorCode As Long = 0

            ' If the ELF is found, the user is asked with Yes/No/Cancel. Otherwise the user is
            ' asked, with the file name as argument, whether to go on without ELF filtering.
            If CalneZa.BriraLix.ELFExists(ELFHrex, elfDate, elfFound, SharedVars.extern_CheckELFDateEnable) Then
                'chiedo all'utente se vuole validare anche le variabili dell'altro device
                Dim strArray2(0) As String
                strArray2(0) = ""

                Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 57, strArray2)
                    Case MsgBoxResult.Cancel
                        ' Cancel aborts before any row is added.
                        Return
                    Case MsgBoxResult.No
                        elfEnable = False
                    Case MsgBoxResult.Yes
                        elfEnable = True

                        Dim bNewLabelSize As Integer

                        ' The label name and size come from the first row of the current device's
                        ' ELFData table; a null size is passed as 0.
                        sNewLabelNamePointer = CalneZa.StringModule.StringaNonNull(DeviceModule.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
                        If IsDBNull(DeviceModule.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringSize")) Then
                            bNewLabelSize = 0
                        Else
                            bNewLabelSize = CInt(DeviceModule.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringSize"))
                        End If

                        'MODIFY 04.02.2021
                        ' MODIFY 27.1.2020
                        Dim done As Boolean = False

                        done = DeviceModule.ElfClassObject.LoadElfForValidation(ChannelsModule.PermettiELFConAddressCheck, ELFHrex, ChannelsModule.ValidationEmpty(), ChannelsModule.CaricaTutteILabelELFSalvandoliInValidation(), ChannelsModule.DimensioniCaricamentoELFInElfValidation(False), ElfData.GetElfCache(DeviceModule.DeviceDataSet), sNewLabelNamePointer, bNewLabelSize, elfErrorText, elfErrorCode)


                        ' A failed load reports the error for that file and falls back to
                        ' importing every channel, as if the user had answered No.
                        If Not done Then
                            ChannelsModule.ElfCheckError(ELFHrex)
                            elfEnable = False
                        End If

                End Select


            Else
                'se l'elf non esiste lo chiedo all'utente: è importante che non esista validazione dell'elf
                Dim Array2(0) As String
                Array2(0) = ELFHrex
                ' Answering No aborts; Yes continues with elfEnable False, so every new channel is
                ' imported.
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 41, Array2) = MsgBoxResult.No Then Return
                elfEnable = False
            End If
        Else
            elfEnable = False
        End If


        '********************************
        builderReport.AppendLine("Start of channel import job:        " & Date.Now.ToString)
        '*******
        'eseguo selezione dei canali da importare
        '*******
        builderReport.AppendLine("")
        If elfEnable Then
            builderReport.AppendLine("Channels will be imported if their factory names can be found in the elf of current device")
        Else
            builderReport.AppendLine("All channels will be imported")
        End If

        Dim intra As Integer = 0

        ' Finishes any pending grid edit before rows are appended to the table behind it.
        ChannelsModule.VariableCalibrationValueEndOfFillDataGridView(CHANNELS_ALL)


        ' The new TabAdr values start right after this: with 5 existing rows LastTab is 4, so the
        ' first imported channel gets 5, the second 6, and so on.
        Dim LastTab As Integer = DeviceModule.DeviceDataSet.Tables(tableName).Rows.Count - 1
        ' Stops the user adding a row through the navigator while the import runs. Every early
        ' Return above comes before this line, so the button never stays disabled.
        ChannelsNavigator_AddNewItem.Enabled = False

        Dim visible As Boolean = True
        Dim indexgroup As Integer = 2
        ' These two values are passed to Naviga2 when a factory name is looked up in the ELF.
        If tableName = "Channels" Then
            indexgroup = 8
            visible = False
        ElseIf tableName = "CalibrationValues" Then
            indexgroup = 4
            visible = False
        End If

        '********************
        'seleziono solo strutture che hanno fattory name NON già trovati nel device corrente
        Dim factoryname2Indice As New Dictionary(Of String, Integer)
        For i As Integer = 0 To DeviceModule.DeviceDataSet.Tables(tableName).Rows.Count - 1
            If Not factoryname2Indice.ContainsKey(CStr(DeviceModule.DeviceDataSet.Tables(tableName).Rows(i).Item("FactoryName"))) Then factoryname2Indice.Add(CStr(DeviceModule.DeviceDataSet.Tables(tableName).Rows(i).Item("FactoryName")), i)
        Next


        ' Each source row is imported only if it passes the ELF check (when enabled) and its
        ' factory name is not already in the current device. A repeated factory name in the source
        ' file is not added to the dictionary, so each copy is imported.
        For Each rowOriginale As DataRow In ds.Tables(tableName).Rows
            Dim esiste As Boolean = True


            If DeviceModule.Using_ELF_For_Validation Then
                If elfEnable Then
                    'cerco nell'elf corrente del device destinazione il factoryname corrente della struttura letta dal file sorgente
                    Dim indexInELFchild As Integer = -1
                    Dim NameChildUsedinELFOutdata As String = ""
                    'verifico che il label name sia presente nell'elf del device corrente
                    Dim nodeDest As New ElfClass.ELFChildType
                    nodeDest.NewName = ""

                    ' Naviga2 leaves indexInELFchild at -1 when the factory name is not in the
                    ' current ELF, and such rows are skipped.
                    DeviceModule.ElfClassObject.Naviga2(CStr(rowOriginale.Item("FactoryName")), visible, indexgroup, indexInELFchild, NameChildUsedinELFOutdata, nodeDest)
                    If indexInELFchild = -1 Then esiste = False
                End If
            End If

            If esiste Then
                'se il factoryname NON esiste aggiungo struttura
                If Not factoryname2Indice.ContainsKey(CStr(rowOriginale.Item("FactoryName"))) Then
                    builderReport.AppendLine("")
                    builderReport.AppendLine("Adding channel " & CStr(rowOriginale.Item("FactoryName")) & "...")


                    'aggiungi channel
                    Dim currentRow As DataRow
                    currentRow = DeviceModule.DeviceDataSet.Tables(tableName).NewRow

                    ' Fills every target column first, so columns the source file lacks get the
                    ' column default, or "", False or 0 by type, instead of DBNull.
                    For Each sourceColumn As DataColumn In DeviceModule.DeviceDataSet.Tables(tableName).Columns
                        'inizializzo la cella
                        If sourceColumn.DataType.Name.Equals("String") Then
                            If (sourceColumn.DefaultValue IsNot Nothing) AndAlso Not IsDBNull(sourceColumn.DefaultValue) Then
                                currentRow.Item(sourceColumn.ColumnName) = sourceColumn.DefaultValue
                            Else
                                currentRow.Item(sourceColumn.ColumnName) = ""
                            End If
                        ElseIf sourceColumn.DataType.Name.Equals("Boolean") Then
                            If (sourceColumn.DefaultValue IsNot Nothing) AndAlso Not IsDBNull(sourceColumn.DefaultValue) Then
                                currentRow.Item(sourceColumn.ColumnName) = sourceColumn.DefaultValue
                            Else
                                currentRow.Item(sourceColumn.ColumnName) = False
                            End If
                        Else
                            If (sourceColumn.DefaultValue IsNot Nothing) AndAlso Not IsDBNull(sourceColumn.DefaultValue) Then
                                currentRow.Item(sourceColumn.ColumnName) = sourceColumn.DefaultValue
                            Else
                                currentRow.Item(sourceColumn.ColumnName) = 0
                            End If
                        End If

                    Next


                    'copio dati
                    For Each targetColumn As DataColumn In ds.Tables(tableName).Columns
                        If DeviceModule.DeviceDataSet.Tables(tableName).Columns.Contains(targetColumn.ColumnName) Then

                            currentRow.Item(targetColumn.ColumnName) = rowOriginale.Item(targetColumn.ColumnName)

                            ' Any column whose name contains "_ScalingID" is matched to the
                            ' current device by scaling ID. The parameters are compared, and a new
                            ' scaling row is added when the ID is unknown.
                            If targetColumn.ColumnName.Contains("_ScalingID") Then   '9.11.2015 gestione cambio arrow
                                ' The source ID is upper-cased, and the search below compares it
                                ' ignoring case, so a current-device ID matches in any case.
                                Dim scalingId As String = CStr(rowOriginale.Item(targetColumn.ColumnName)).ToUpper


                                Dim G1 As Double
                                Dim O1 As Double
                                Dim G2 As Double
                                Dim O2 As Double

                                ' If the source file has no scaling with this ID, the defaults
                                ' below (G1=1, O1=0, G2=0, O2=1) are used for both comparing and
                                ' creating.
                                Dim roworig As DataRow() = ds.Tables("CalibrationScalings").Select("ID='" & scalingId.Replace("'", "''") & "'")

                                If roworig.Length > 0 Then
                                    G1 = CDbl(roworig(0).Item("G1"))
                                    O1 = CDbl(roworig(0).Item("O1"))
                                    G2 = CDbl(roworig(0).Item("G2"))
                                    O2 = CDbl(roworig(0).Item("O2"))

                                Else
                                    G1 = 1
                                    O1 = 0
                                    G2 = 0
                                    O2 = 1
                                End If

                                Dim IDCurrent As String = ""
                                Dim params_are_equals As Boolean = False
                                ' Stops at the first current scaling whose ID matches ignoring
                                ' case. That scaling's own spelling of the ID is written into the
                                ' channel, and its parameters are kept even when they differ from
                                ' the source's.
                                For Each row As DataRow In DeviceModule.DeviceDataSet.Tables("CalibrationScalings").Rows
                                    If String.Equals(CStr(row.Item("ID")), scalingId, StringComparison.OrdinalIgnoreCase) Then
                                        IDCurrent = CStr(row.Item("ID"))
                                        If CDbl(row.Item("G1")) = G1 And CDbl(row.Item("O1")) = O1 And CDbl(row.Item("G2")) = G2 And CDbl(row.Item("O2")) = O2 Then
                                            params_are_equals = True
                                        End If
                                        Exit For
                                    End If
                                Next
                                If IDCurrent <> "" Then
                                    builderReport.AppendLine(" Scaling " & scalingId & " exists in the current device")
                                    If params_are_equals Then
                                        builderReport.AppendLine("  and the Scalings of the 2 devices have the same parameters")
                                    Else
                                        builderReport.AppendLine("  but the Scaling of the imported device has different parameters.")
                                        builderReport.AppendLine("  The parameters of the Scaling of the current device will be used instead.")
                                    End If
                                    ' Overwrites the raw value copied a few lines up.
                                    currentRow.Item(targetColumn.ColumnName) = IDCurrent


                                Else
                                    'aggiungo struttura e la punto 
                                    builderReport.AppendLine(" Scaling " & scalingId & " do NOT exist in the current device and will be added to the Scaling list.")

                                    ' Only a warning: a current scaling with identical parameters
                                    ' under another ID is reported, but a new row is still added.
                                    For Each row As DataRow In DeviceModule.DeviceDataSet.Tables("CalibrationScalings").Rows
                                        If CDbl(row.Item("G1")) = G1 And CDbl(row.Item("O1")) = O1 And CDbl(row.Item("G2")) = G2 And CDbl(row.Item("O2")) = O2 Then
                                            builderReport.AppendLine("  warning error. The Scaling " & CStr(row.Item("ID")) & " of the current device has the same parameters as Scaling " & scalingId & " of the imported device")
                                            Exit For
                                        End If
                                    Next
                                    ' The new scaling uses the upper-cased ID, so a source ID
                                    ' "abc" arrives as "ABC" in both the scaling table and the
                                    ' channel.
                                    Dim id As String = scalingId
                                    Dim currScalingRow As DataRow = DeviceModule.DeviceDataSet.Tables("CalibrationScalings").NewRow
                                    currScalingRow.Item("ID") = id

                                    currScalingRow.Item("Type") = Trim(Str(1))
                                    currScalingRow.Item("LimitType") = ""
                                    currScalingRow.Item("LimitMode") = 0
                                    currScalingRow.Item("RangeCorrectionModeForEquiSpacedBP") = 0
                                    currScalingRow.Item("EquiSpacedBPCount") = 0
                                    currScalingRow.Item("G1") = G1
                                    currScalingRow.Item("O1") = O1
                                    currScalingRow.Item("G2") = G2
                                    currScalingRow.Item("O2") = O2
                                    DeviceModule.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(currScalingRow)
                                    currentRow.Item(targetColumn.ColumnName) = id

                                End If


                            ElseIf targetColumn.ColumnName.Contains("GroupID") Then   '9.11.2015 gestione cambio arrow
                                Dim value As String = CStr(rowOriginale.Item(targetColumn.ColumnName))
                                Dim groupids() As String = Split(value, ";")
                                For index As Integer = 0 To UBound(groupids)
                                    ' Only groups the current device lacks are copied. The source
                                    ' "Groups" table is searched first, and "CalibrationGroups"
                                    ' only when "Groups" is absent.
                                    If DeviceModule.DeviceDataSet.Tables("Groups").Select("ID='" & groupids(index).Replace("'", "''") & "'").Length = 0 Then
                                        Dim sourceRows() As DataRow = New DataRow(0) {}
                                        Dim rig As Integer = 0
                                        If ds.Tables.Contains("Groups") Then
                                            sourceRows = ds.Tables("Groups").Select("ID='" & groupids(index).Replace("'", "''") & "'")
                                            rig = sourceRows.Length
                                        ElseIf ds.Tables.Contains("CalibrationGroups") Then
                                            sourceRows = ds.Tables("CalibrationGroups").Select("ID='" & groupids(index).Replace("'", "''") & "'")
                                            rig = sourceRows.Length
                                        End If

                                        ' An ID found in neither source table is kept in the
                                        ' channel's list without a matching group row.
                                        If rig > 0 Then
                                            Dim targetRow As DataRow = DeviceModule.DeviceDataSet.Tables("Groups").NewRow
                                            For Each targetColumn2 As DataColumn In DeviceModule.DeviceDataSet.Tables("Groups").Columns
                                                ' Copies only the columns both tables share; other
                                                ' target columns keep the new row's defaults.
                                                If sourceRows(0).Table.Columns.Contains(targetColumn2.ColumnName) Then
                                                    targetRow.Item(targetColumn2.ColumnName) = sourceRows(0)(targetColumn2.ColumnName)
                                                End If
                                            Next

                                            DeviceModule.DeviceDataSet.Tables("Groups").Rows.Add(targetRow)
                                        End If

                                    End If
                                Next
                                ' The whole list is stored unchanged, in the original order.
                                currentRow.Item(targetColumn.ColumnName) = value

                            End If
                        End If
                    Next

                    ' intra counts added channels; it sets TabAdr and becomes the total shown at
                    ' the end.
                    intra += 1
                    currentRow.Item("TabAdr") = LastTab + intra
                    DeviceModule.DeviceDataSet.Tables(tableName).Rows.Add(currentRow)


                End If
            End If
        Next

        builderReport.AppendLine("")
        builderReport.AppendLine("End of channel import job: " & Date.Now.ToString)

        t.Stop()

        ' The report is shown whether or not any channel was added.
        DeviceModule.MostraMessageBoxConPossibiltaDiCopiareTestoErrore(builderReport.ToString)

        ' Refresh, revalidation and commit run only when at least one row was added.
        If intra > 0 Then
            'inserito record correttamente
            ChannelsModule.RefreshAfterInsert()

            ChannelsModule.HoAppenaCreatoUnNuovoSetProduct()
            SetChangedflag(True)
            SetChangedflag(True)

            ChannelsModule.UpdateDeviceList()

            Dim HaEseguitoCommit As Boolean
            If DeviceModule.Using_ELF_For_Validation Then
                Dim elfDateCurrent As Date
                Dim elfFileCurrent As String = ChannelsModule.GetElfFileName(elfDateCurrent)
                ' Revalidates the whole Channels table against the current device's ELF file,
                ' including rows added without ELF filtering.
                ChannelsModule.ValidateElfVariables(elfFileCurrent, False, False, tableName, False, True)
            End If

            ChannelsModule.ViewPathModify(True)

            'Se sto modificando informazioni allora faccio in modo che venga eseguito il CommitTrans
            HaEseguitoCommit = ChannelsModule.DB_Module_Commit(True)
            'Siccome questa routine viene chiamata molto spesso
            'l'accettazione delle modifiche viene fatta senza rieseguire la query
            DeviceModule.DeviceDataSet.AcceptChanges()
            ChannelsModule.DB_Module_Commit(HaEseguitoCommit)

            ChannelsModule.OpenSpecificTable()
            ' New rows were appended at the end, so the last index is the last imported channel,
            ' which becomes the displayed one.
            If DeviceModule.DeviceDataSet.Tables(tableName).Rows.Count > 0 Then ChannelsModule.CreateChannelById(DeviceModule.DeviceDataSet.Tables(tableName).Rows.Count - 1, False)
            CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CHANNELS_ALL)
            ChannelsModule.CHANNELS2Form(CHANNELS_ALL)

            'Added 21.02.2011 
            ChannelsModule.DimensionaPaginaSelezioneDevice()
        End If
        ' The final message gets the number of added channels as its first argument, including 0
        ' when nothing was imported.
        Dim A(1) As String
        A(0) = Trim(Str(intra))
        A(1) = ""
        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, A)
        ' Restores the navigator button disabled before the import.
        ChannelsNavigator_AddNewItem.Enabled = True
    End Sub

#End Region


#Region "Compatibility with Jet database"
    ''' <summary>
    ''' Ends any grid and alarm editing, rebuilds the channel at IndiceRecordCanaleCorrenteBase0,
    ''' then reopens the table and redraws the form. The form is redrawn only after the table is
    ''' reopened.
    ''' </summary>
    Private Sub Standard_DoSomeCheck_LastRecord()
        ChannelsModule.VariableCalibrationValueEndOfFillDataGridView(CHANNELS_ALL)
        AlarmsEndOfFill()
        ChannelsModule.CreateChannelById(IndiceRecordCanaleCorrenteBase0, False)
        ChannelsModule.OpenSpecificTable()
        ChannelsModule.CHANNELS2Form(CHANNELS_ALL)
    End Sub

#End Region

End Class
End Namespace
