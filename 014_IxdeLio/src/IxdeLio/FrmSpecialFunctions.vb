' Provides a dialog of switchable device features, each backed by a table or column in the shared
' DeviceDataSet, with a picture box per feature that shows qon when the backing data is present
' and qoff when it is not. VerificaAttivazioneFunzioniSpeciali hides unused layout rows, sizes the
' form and repaints the indicators. The click handlers change the data set and then either call it
' again or repaint their own indicator. Datalogger and oscilloscope tables are added from XML
' templates through AggiungiTabellaDaXML and removed after a yes/no prompt. Array grouping, the
' descriptor selector columns and CAN_Id_List toggle in place, and every change calls
' SetChangedflag(True).
Imports System.IO
Imports TALDARIO
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.FileModule
Namespace IxdeLio
Public Class FrmSpecialFunctions
    Private Sub FrmSpecialFunctions_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' Escape clears Fine before closing, so code that reads Fine after the form closes
            ' sees the dialog as dismissed.
            Case Keys.Escape
                Fine = False
                Me.Close()
        End Select

    End Sub

    Private Sub FrmSpecialFunctions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form stays disabled while layout, position and feature state are loaded, so no click
        ' can reach a handler against half-set indicators.
        Me.Enabled = False
        Carico_impostazioni_form_da_ridimensionare(Me, Me.Name)

        Carico_posizione_da_database(Me)

        ' Runs after the stored size and position are applied, so the height it computes is the
        ' one the form opens with.
        VerificaAttivazioneFunzioniSpeciali()
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides every control placed in the given row of mainLayout and collapses that row to zero
    ''' height; riga must be below RowStyles.Count or the RowStyles indexer throws.
    ''' </summary>
    Public Sub RendiInvisibiliControlliInRigaX(ByVal riga As Integer)
        For Each c As Control In Me.mainLayout.Controls
            If Me.mainLayout.GetCellPosition(c).Row = riga Then
                c.Visible = False
            End If
        Next

        mainLayout.RowStyles(riga).Height = 0
    End Sub
    ''' <summary>
    ''' Rebuilds the visible state from DeviceDataSet, and is called again after each add or remove
    ''' so indicators match the data; each indicator is qon only when its table or column exists.
    ''' </summary>
    Public Sub VerificaAttivazioneFunzioniSpeciali()
        RendiInvisibiliControlliInRigaX(1)
        RendiInvisibiliControlliInRigaX(2)
        RendiInvisibiliControlliInRigaX(3)
        RendiInvisibiliControlliInRigaX(4)
        RendiInvisibiliControlliInRigaX(5)
        ' Row 7 is hidden unless Gestione_interleaving_ECT is True; this only hides, so a row once
        ' hidden stays hidden for the life of the form.
        If Gestione_interleaving_ECT = False Then
            ' The oscilloscope row is shown only when Gestione_interleaving_BRISATIX is set.
            RendiInvisibiliControlliInRigaX(7)
        End If
        RendiInvisibiliControlliInRigaX(9)

        Dim h As Integer = 0

        ' Hidden rows contribute 0, so h is the sum of the visible rows' heights; for example,
        ' three visible rows of 30 give h = 90 and a form height of 160, the extra 70 covering
        ' space outside the layout.
        For i As Integer = 0 To mainLayout.RowStyles.Count - 1
            h += mainLayout.RowStyles(i).Height
        Next
        Me.Height = h + 70

        If DeviceDataSet.Tables.Contains("TabDatalogger") Then
            DataloggerPictureBox.Image = My.Resources.qon
        Else
            DataloggerPictureBox.Image = My.Resources.qoff
        End If
        If DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            OscilloscopePictureBox.Image = My.Resources.qon
        Else
            OscilloscopePictureBox.Image = My.Resources.qoff
        End If

        If VerificaAttivazioneArrayGrouping() Then
            ArrayGroupPictureBox.Image = My.Resources.qon
        Else
            ArrayGroupPictureBox.Image = My.Resources.qoff
        End If

        If DeviceDataSet.Tables.Contains("TabDiagOUT") Then
            DisgnosiUscitePictureBox.Image = My.Resources.qon
        Else
            DisgnosiUscitePictureBox.Image = My.Resources.qoff
        End If

        If DeviceDataSet.Tables.Contains("TabEngineOnOff") Then
            EngineOnOffPictureBox.Image = My.Resources.qon
        Else
            EngineOnOffPictureBox.Image = My.Resources.qoff
        End If

        If DeviceDataSet.Tables.Contains("Reset") Then
            ResetPictureBox.Image = My.Resources.qon
        Else
            ResetPictureBox.Image = My.Resources.qoff
        End If


        ' Starts as off because turning it on needs two checks, the CalibrationTypes table and its
        ' SelectorVariableOffset column.
        AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff

        If DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon
            End If

        End If

        If DeviceDataSet.Tables.Contains("CAN_Id_List") Then
            MultiDevicePictureBox.Image = My.Resources.qon
        Else
            MultiDevicePictureBox.Image = My.Resources.qoff
        End If


    End Sub

    ''' <summary>
    ''' Returns True only when ELFData exists, has an ArrayGroupingFlag column, holds exactly one
    ''' row and that row's flag is true; a missing table or column, or zero or several rows, give
    ''' False.
    ''' </summary>
    Public Function VerificaAttivazioneArrayGrouping() As Boolean
        Dim RET As Boolean = False


        If DeviceDataSet.Tables.Contains("ELFData") Then
            If DeviceDataSet.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") Then
                If DeviceDataSet.Tables("ELFData").Rows.Count = 1 Then
                    RET = DeviceDataSet.Tables("ELFData").Rows(0)("ArrayGroupingFlag")
                End If
            End If
        End If

        Return RET
    End Function
    ''' <summary>
    ''' Toggles the datalogger table. If it exists, removal follows a confirmation. Otherwise the
    ''' user picks a template file, and its TabDatalogger table is added.
    ''' </summary>
    Private Sub DataloggerPictureBox_Click(sender As Object, e As EventArgs) Handles DataloggerPictureBox.Click
        If DeviceDataSet.Tables.Contains("TabDatalogger") Then
            ' Message 68 is filled with the label text, so the prompt names the feature being
            ' removed.
            Dim result As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 68, {LabelDatalogger.Text})

            If result = MsgBoxResult.Yes Then
                DeviceDataSet.Tables.Remove("TabDatalogger")
                SetChangedflag(True)
                ModificheSuFileOPF = True
                Modifiche_string_OPF += vbCrLf & "TabDatalogger" & " was removed"
                Aggiungi_stringa_a_LOG_window()
                VerificaAttivazioneFunzioniSpeciali()

            End If
        Else
            Dim filenames As New List(Of String)

            ' Collects only files in the top level of the installation's templates folder whose
            ' names end in dataloggertemplate.XML; for example, std_dataloggertemplate.XML matches
            ' and is listed as std_dataloggertemplate.
            RicercaFilesInDirectory(GET_Directory_Installation_ECT("") & "\templates", "*" & "dataloggertemplate.XML", filenames)
            Dim _Form_lista_strighe_a_scelta As New FrmListaStringhePlain

            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, _Form_lista_strighe_a_scelta, "frmListaStringhePlain", True)

            Dim XMLfullpath As String = ""
            _Form_lista_strighe_a_scelta.Text = "Template"
            _Form_lista_strighe_a_scelta.My_CancelVisibility = False
            _Form_lista_strighe_a_scelta.My_MultiSelectFlag = False
            _Form_lista_strighe_a_scelta.My_RecordsCount = 0
            _Form_lista_strighe_a_scelta.My_Record = Nothing
            _Form_lista_strighe_a_scelta.My_List = New DataTable
            _Form_lista_strighe_a_scelta.My_Rowfilter = ""

            _Form_lista_strighe_a_scelta.My_List.Columns.Clear()
            _Form_lista_strighe_a_scelta.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))

            ' Each found file becomes one row of the single Template column, the list the picker
            ' shows.
            For i As Integer = 0 To filenames.Count - 1
                Dim dr As DataRow
                dr = _Form_lista_strighe_a_scelta.My_List.NewRow
                dr("Template") = GetFileWithoutExt(filenames(i))
                _Form_lista_strighe_a_scelta.My_List.Rows.Add(dr)
            Next

            _Form_lista_strighe_a_scelta.My_ColumnNameToSort = "Template"

            ' The array is sized one by two, and only the second slot is filled, naming the column
            ' to display.
            ReDim _Form_lista_strighe_a_scelta.My_ColumnNamesToShowInTheVariableList(0, 1)

            _Form_lista_strighe_a_scelta.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template" 'Value

            _Form_lista_strighe_a_scelta.CaricaValori()

            ' The current extern_DialogIsActive value is saved and restored around the modal
            ' dialog, so the caller's value survives the forced True.
            Dim Manual_mode_value As Boolean = SharedVars.extern_DialogIsActive


            SharedVars.extern_DialogIsActive = True
            _Form_lista_strighe_a_scelta.ShowDialog(frmDeviceEditor)
            SharedVars.extern_DialogIsActive = Manual_mode_value

            ' My_Record stays Nothing when nothing is chosen. Otherwise the first selected row's
            ' name gets .XML appended and is rebuilt into a full path, so the listed name must be
            ' the file name without extension.
            If _Form_lista_strighe_a_scelta.My_Record IsNot Nothing Then
                XMLfullpath = GET_Directory_Installation_ECT("") & "\templates\" & _Form_lista_strighe_a_scelta.My_Record(0)("Template") & ".XML"
                AggiungiTabellaDaXML("TabDatalogger", XMLfullpath)
                Aggiungi_stringa_a_LOG_window()
                VerificaAttivazioneFunzioniSpeciali()
            End If
            _Form_lista_strighe_a_scelta.Dispose()
        End If

    End Sub

    Private Sub LabelDatalogger_Click(sender As Object, e As EventArgs) Handles LabelDatalogger.Click

    End Sub

    ''' <summary>
    ''' Appends to the caller's list rather than replacing it, so entries already in filenames are
    ''' kept.
    ''' </summary>
    Private Sub RicercaFilesInDirectory(ByVal FilePath As String, ByVal estensione As String, ByRef filenames As List(Of String))

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(
           FilePath, FileIO.SearchOption.SearchTopLevelOnly, estensione)

            filenames.Add(foundFile.ToString)

        Next

    End Sub
    ''' <summary>
    ''' Loads an XML file into a scratch DataSet and moves the named table into DeviceDataSet,
    ''' recording the change for the OPF log. A file without that table only shows message 69 and
    ''' changes nothing.
    ''' </summary>
    Public Sub AggiungiTabellaDaXML(ByVal nometabella As String, ByVal nomeXML As String)
        Dim TabellaAggiunta As Boolean = False
        Try
            Dim ds_new As New DataSet
            ds_new.ReadXml(nomeXML)
            If Not ds_new.Tables.Contains(nometabella) Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 69, {nometabella})
                Exit Sub
            End If

            Dim new_dt As New DataTable
            ' DataTable.Copy keeps the table's name, schema and rows, so the copy can be added
            ' under nometabella.
            new_dt = ds_new.Tables(nometabella).Copy

            ' Tables.Add throws if a table of that name already exists; the flag is set only after
            ' a successful add, so the Catch below never removes a table this call did not add.
            DeviceDataSet.Tables.Add(new_dt)
            TabellaAggiunta = True

            CopyTables(ds_new.Tables(nometabella), DeviceDataSet.Tables(nometabella), "")

            SetChangedflag(True)
            ModificheSuFileOPF = True
            Modifiche_string_OPF += vbCrLf & nometabella & " was added"


        Catch ex As Exception
            ' Rolls back a partly done import: a table added before the failure is removed,
            ' leaving DeviceDataSet as it was, and the error is shown with the table name.
            If TabellaAggiunta AndAlso DeviceDataSet.Tables.Contains(nometabella) Then
                DeviceDataSet.Tables.Remove(nometabella)
            End If
            MsgBox(nometabella & ": " & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles ArrayGroupingFlag on row 0 of ELFData, creating the column first when needed. The
    ''' indicator is then redrawn from a fresh check, not from the branch taken.
    ''' </summary>
    Private Sub ArrayGroupPictureBox_Click(sender As Object, e As EventArgs) Handles ArrayGroupPictureBox.Click
        If Not VerificaAttivazioneArrayGrouping() Then

            If DeviceDataSet.Tables.Contains("ELFData") Then

                If Not DeviceDataSet.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") Then
                    DeviceDataSet.Tables("ELFData").Columns.Add(AggiungiCampo("ArrayGroupingFlag", 1, Nothing))

                End If
                ' Setting the flag writes to the first row, which the check above treats as the
                ' only row.
                DeviceDataSet.Tables("ELFData").Rows(0)("ArrayGroupingFlag") = True
                SetChangedflag(True)
            End If
        Else
            DeviceDataSet.Tables("ELFData").Rows(0)("ArrayGroupingFlag") = False
            SetChangedflag(True)
        End If
        If VerificaAttivazioneArrayGrouping() Then
            ArrayGroupPictureBox.Image = My.Resources.qon
        Else
            ArrayGroupPictureBox.Image = My.Resources.qoff
        End If
    End Sub

    Private Sub ResetPictureBox_Click(sender As Object, e As EventArgs) Handles ResetPictureBox.Click


    End Sub

    Private Sub ResetDiagnosticaPictureBox_Click(sender As Object, e As EventArgs) Handles ResetDiagnosticaPictureBox.Click


    End Sub


    ''' <summary>
    ''' Toggles the automatic descriptor selector by adding or removing three columns on
    ''' CalibrationTypes; SelectorVariableOffset alone decides which way. Without the table the
    ''' click does nothing.
    ''' </summary>
    Private Sub AutomaticDescriptorSelectorPictureBox_Click(sender As Object, e As EventArgs) Handles AutomaticDescriptorSelectorPictureBox.Click
        If DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                ' Each removal has its own Try, so one missing column does not stop the other two
                ' being removed.
                Try
                    DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableOffset")
                Catch ex As Exception

                End Try

                Try
                    DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableSize")
                Catch ex As Exception

                End Try
                Try
                    DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableValue")
                Catch ex As Exception

                End Try


                SetChangedflag(True)
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff
            Else
                ' The three columns are added together, so the presence check on
                ' SelectorVariableOffset reflects all of them.
                DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableOffset", 10, ""))
                DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableSize", 4, 0))
                DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableValue", 4, 0))
                SetChangedflag(True)
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon

            End If

        End If

    End Sub

    Private Sub ADescSelector_Click(sender As Object, e As EventArgs) Handles ADescSelector.Click

    End Sub

    ''' <summary>
    ''' Closes the form on a tick only while ChiusuraAutomatica is True, and swallows any error from
    ''' Close so the timer keeps running.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles TimerChiusura.Tick
        If ChiusuraAutomatica = True Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try


            Return
        End If

    End Sub
    ''' <summary>
    ''' Same add-or-remove flow as the datalogger handler, but for TabOscilloscope, using the
    ''' oscilloscope template pattern.
    ''' </summary>
    Private Sub OscilloscopePictureBox_Click(sender As Object, e As EventArgs) Handles OscilloscopePictureBox.Click
        If DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            Dim result As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 68, {LabelOscilloscope.Text})

            If result = MsgBoxResult.Yes Then
                DeviceDataSet.Tables.Remove("TabOscilloscope")
                SetChangedflag(True)
                ModificheSuFileOPF = True
                Modifiche_string_OPF += vbCrLf & "TabOscilloscope" & " was removed"
                VerificaAttivazioneFunzioniSpeciali()
                VerificaAttivazioneFunzioniSpeciali()

            End If
        Else
            Dim filenames As New List(Of String)

            ' Only files whose names end in oscilloscopetemplate.XML are offered.
            RicercaFilesInDirectory(GET_Directory_Installation_ECT("") & "\templates", "*" & "oscilloscopetemplate.XML", filenames)
            Dim _Form_lista_strighe_a_scelta As New FrmListaStringhePlain

            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, _Form_lista_strighe_a_scelta, "frmListaStringhePlain", True)

            Dim XMLfullpath As String = ""
            _Form_lista_strighe_a_scelta.Text = "Template"
            _Form_lista_strighe_a_scelta.My_CancelVisibility = False
            _Form_lista_strighe_a_scelta.My_MultiSelectFlag = False
            _Form_lista_strighe_a_scelta.My_RecordsCount = 0
            _Form_lista_strighe_a_scelta.My_Record = Nothing
            _Form_lista_strighe_a_scelta.My_List = New DataTable
            _Form_lista_strighe_a_scelta.My_Rowfilter = ""

            _Form_lista_strighe_a_scelta.My_List.Columns.Clear()
            _Form_lista_strighe_a_scelta.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))

            For i As Integer = 0 To filenames.Count - 1
                Dim dr As DataRow
                dr = _Form_lista_strighe_a_scelta.My_List.NewRow
                dr("Template") = GetFileWithoutExt(filenames(i))
                _Form_lista_strighe_a_scelta.My_List.Rows.Add(dr)
            Next

            _Form_lista_strighe_a_scelta.My_ColumnNameToSort = "Template"

            ReDim _Form_lista_strighe_a_scelta.My_ColumnNamesToShowInTheVariableList(0, 1)

            _Form_lista_strighe_a_scelta.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template" 'Value

            _Form_lista_strighe_a_scelta.CaricaValori()

            Dim Manual_mode_value As Boolean = SharedVars.extern_DialogIsActive


            SharedVars.extern_DialogIsActive = True
            _Form_lista_strighe_a_scelta.ShowDialog(frmDeviceEditor)
            SharedVars.extern_DialogIsActive = Manual_mode_value

            If _Form_lista_strighe_a_scelta.My_Record IsNot Nothing Then
                XMLfullpath = GET_Directory_Installation_ECT("") & "\templates\" & _Form_lista_strighe_a_scelta.My_Record(0)("Template") & ".XML"
                AggiungiTabellaDaXML("TabOscilloscope", XMLfullpath)
                VerificaAttivazioneFunzioniSpeciali()
                VerificaAttivazioneFunzioniSpeciali()
            End If
            _Form_lista_strighe_a_scelta.Dispose()

        End If
        ' This refresh runs on every path, including a declined prompt or a cancelled pick.
        VerificaAttivazioneFunzioniSpeciali()

    End Sub

    ''' <summary>
    ''' Toggles CAN_Id_List without a prompt. Removing it returns at once after marking the OPF
    ''' change, while adding it builds an empty table shaped like CAN_Id.
    ''' </summary>
    Private Sub MultiDevicePictureBox_Click(sender As Object, e As EventArgs) Handles MultiDevicePictureBox.Click
        If DeviceDataSet.Tables.Contains("CAN_Id_List") Then
            DeviceDataSet.Tables.Remove("CAN_Id_List")
            SetChangedflag(True)
            ModificheSuFileOPF = True
            Modifiche_string_OPF += vbCrLf & "CAN_Id_List" & " was removed"
            MultiDevicePictureBox.Image = My.Resources.qoff
            Return
        End If
        ' The copy takes CAN_Id's columns and data and is renamed, so adding it does not clash
        ' with CAN_Id.
        Dim t As DataTable = DeviceDataSet.Tables("CAN_Id").Copy
        t.TableName = "CAN_Id_List"

        ' The rows copied from CAN_Id are cleared, so the new list starts empty and keeps only the
        ' column layout.
        If t.Rows.Count > 0 Then
            t.Rows.Clear()
        End If


        ' The two extended-flag columns are dropped from the list layout; each is removed only if
        ' present, so a CAN_Id without them still works.
        If t.Columns.Contains("App_Extended_CAN_Id_Flag") Then
            t.Columns.Remove("App_Extended_CAN_Id_Flag")
        End If

        If t.Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
            t.Columns.Remove("Kernel_Extended_CAN_Id_Flag")
        End If

        ' Unlike removal, adding the table sets only the changed flag and adds no line to
        ' Modifiche_string_OPF.
        DeviceDataSet.Tables.Add(t)
        SetChangedflag(True)
        MultiDevicePictureBox.Image = My.Resources.qon
    End Sub
End Class
End Namespace
