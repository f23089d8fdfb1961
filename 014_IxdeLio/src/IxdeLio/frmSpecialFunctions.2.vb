' Lets the user switch optional features of the loaded calibration database on or off, and shows
' an on/off picture for each one. A feature counts as on when a named table exists in
' CalibrationStore.Database, or a named column or flag is present. Each click handler adds or
' removes that table or column and calls ArraySettings.NeedSaveGuid(True). After a change,
' VerificaAttivazioneFunzioniSpeciali runs again, or the single picture is set directly, so the
' display matches the data. Datalogger and oscilloscope tables come from XML templates chosen in a
' FrmListaStringhePlain dialog and are added through AggiungiTabellaDaXML.
Imports CalneZa
Imports SessionHelpers
Imports AppState
Imports AppLifecycle
Imports FormLocalizer
Imports DataStorage
Imports UserMessages
Imports Languages
Imports WaitForms

Namespace IxdeLio
Public Class frmSpecialFunctions

  Private Sub frmSpecialFunctions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Dim KeyCode As Integer = e.KeyCode
    ' Dividing by &H10000 moves the modifier bits of KeyData down, so Shift gives 1, Control 2 and
    ' Alt 4.
    Dim Shift As Integer = e.KeyData \ &H10000
    If KeyCode = Keys.Escape Then
      ' The shared wait form is hidden before closing so it does not stay on screen after this
      ' form goes away.
      ArraySettings.MyWaitForm.Visible = False
      Me.Close()
    End If
  End Sub

  Private Sub frmSpecialFunctions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ' The form stays disabled while sizes, language and feature states are loaded, so the user
    ' cannot click a picture that is still half set up.
    Me.Enabled = False

    Dim sFn As Form = Me
    FormState.Carico_Dimensioni_Mem(sFn, Me.Name)

    ArraySettings.Applico_lingua_forms(Me)
    VerificaAttivazioneFunzioniSpeciali()

    Me.Enabled = True
  End Sub

  ''' <summary>
  ''' Hides every control in the given table row and sets that row's height to 0, so the row takes
  ''' no space; riga must be a valid index into RowStyles.
  ''' </summary>
  Public Sub RendiInvisibiliControlliInRigaX(ByVal riga As Integer)
    For Each ctrl As Control In mainLayout.Controls
      'get the position of the control in the table'
      Dim pos As TableLayoutPanelCellPosition = mainLayout.GetCellPosition(ctrl)
      If pos.Row = riga Then ctrl.Visible = False
    Next

    mainLayout.RowStyles(riga).Height = 0

  End Sub


  ''' <summary>
  ''' Rows 1 to 5 and 9 are hidden on every call, and row 7 unless DevReset is set. Hiding a row
  ''' twice changes nothing, so each click handler can call this method again just to refresh the
  ''' pictures.
  ''' </summary>
  Public Sub VerificaAttivazioneFunzioniSpeciali()
    RendiInvisibiliControlliInRigaX(1)
    RendiInvisibiliControlliInRigaX(2)
    RendiInvisibiliControlliInRigaX(3)
    RendiInvisibiliControlliInRigaX(4)
    RendiInvisibiliControlliInRigaX(5)
    If Not SettingsRoot.AppContext.DevReset Then
      RendiInvisibiliControlliInRigaX(7)
    End If
    RendiInvisibiliControlliInRigaX(9)

    ' The form height is the sum of the row heights after hiding, plus 50; hidden rows add 0. For
    ' example, three visible rows of 30 give a Height of 140.
    Dim h As Integer = 0
    For rowIndex As Integer = 0 To mainLayout.RowStyles.Count - 1
      Dim rs As RowStyle = mainLayout.RowStyles(rowIndex)
      h += rs.Height
    Next

    Me.Height = h + 50


    If CalibrationStore.Database.Tables.Contains("TabDatalogger") Then 'è attivo
      DataloggerPictureBox.Image = My.Resources.qon
    Else
      DataloggerPictureBox.Image = My.Resources.qoff
    End If


    If CalibrationStore.Database.Tables.Contains("TabOscilloscope") Then 'è attivo
      OscilloscopePictureBox.Image = My.Resources.qon
    Else
      OscilloscopePictureBox.Image = My.Resources.qoff
    End If


    If VerificaAttivazioneArrayGrouping() Then
      ArrayGroupPictureBox.Image = My.Resources.qon
    Else
      ArrayGroupPictureBox.Image = My.Resources.qoff
    End If


    If CalibrationStore.Database.Tables.Contains("TabDiagOUT") Then 'è attivo
      DisgnosiUscitePictureBox.Image = My.Resources.qon
    Else
      DisgnosiUscitePictureBox.Image = My.Resources.qoff
    End If


    If CalibrationStore.Database.Tables.Contains("TabEngineOnOff") Then 'è attivo
      EngineOnOffPictureBox.Image = My.Resources.qon
    Else
      EngineOnOffPictureBox.Image = My.Resources.qoff
    End If


    If CalibrationStore.Database.Tables.Contains("Reset") Then 'è attivo
      ResetPictureBox.Image = My.Resources.qon
    Else
      ResetPictureBox.Image = My.Resources.qoff
    End If

    ' The picture starts as off, and only the SelectorVariableOffset column turns it on. This is
    ' the same test the click handler uses to choose between removing and adding the columns.
    AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff
    If CalibrationStore.Database.Tables.Contains("CalibrationTypes") Then
      If CalibrationStore.Database.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
        AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon
      End If
    End If

    If CalibrationStore.Database.Tables.Contains("CAN_Id_List") Then 'è attivo
      MultiDevicePictureBox.Image = My.Resources.qon
    Else
      MultiDevicePictureBox.Image = My.Resources.qoff
    End If

  End Sub

  ''' <summary>
  ''' Returns True only when ELFData exists, has an ArrayGroupingFlag column, has exactly one row,
  ''' and that cell converts to True; in every other case it returns False.
  ''' </summary>
  Public Function VerificaAttivazioneArrayGrouping() As Boolean
    VerificaAttivazioneArrayGrouping = False
    If CalibrationStore.Database.Tables.Contains("ELFData") Then
      If CalibrationStore.Database.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") Then
        If CalibrationStore.Database.Tables("ELFData").Rows.Count = 1 Then
          VerificaAttivazioneArrayGrouping = CBool(CalibrationStore.Database.Tables("ELFData").Rows(0)("ArrayGroupingFlag"))
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' If the table exists, message 68 asks for confirmation, using the label text as its parameter,
  ''' and a Yes removes the table. If the table does not exist, the user picks a template and the
  ''' table is added from it.
  ''' </summary>
  Private Sub DataloggerPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataloggerPictureBox.Click
    If CalibrationStore.Database.Tables.Contains("TabDatalogger") Then 'è attivo
      Dim SRes As MsgBoxResult
      Dim Parametri As String() = New String() {LabelDatalogger.Text}
      SRes = MessageHelper.ShowMessage(LanguageCatalog.Labels, LanguageCatalog.Messages, ProjectContext.Language, MsgBoxStyle.YesNo, 68, Parametri)
      If SRes = MsgBoxResult.Yes Then
        ' The table is removed first, then the change is flagged and logged. The grid and this
        ' form are refreshed last, so they read the data after the removal.
        CalibrationStore.Database.Tables.Remove("TabDatalogger")
        ArraySettings.NeedSaveGuid(True)
        ArraySettings.flagELFModificato = True
        ArraySettings.TestoModifiche &= vbCrLf & "TabDatalogger was removed"
        ArraySettings.AggiornaGrigliaDatalogger()

        VerificaAttivazioneFunzioniSpeciali()
      End If
    Else 'bisogna aggiungere la tabella
      Dim Template As String
      Dim ListaTemplate As List(Of String) = New List(Of String)

      ' Templates are searched in the templates folder under the installation directory, and only
      ' file names ending in dataloggertemplate.XML are listed.
      Template = GET_Directory_Installation_ECT("") & "\templates"
      CercaFileRicorsivo(Template, "*dataloggertemplate.XML", ListaTemplate)
      Dim frmLista As FrmListaStringhePlain = New FrmListaStringhePlain

      Carico_lingua_form(LanguageCatalog.Labels, ProjectContext.Language, frmLista, "frmListaStringhePlain", True)

      Dim TemplateChoosed As String = ""

      frmLista.Text = "Template"
      frmLista.My_CancelVisibility = False
      frmLista.My_MultiSelectFlag = False
      frmLista.My_RecordsCount = 0
      frmLista.My_Record = Nothing
      frmLista.My_List = New System.Data.DataTable
      frmLista.My_Rowfilter = ""
      frmLista.My_List.Columns.Clear()
      frmLista.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))

      Dim r As DataRow
      Dim FlagPrecedente As Boolean
      For i As Integer = 0 To ListaTemplate.Count - 1
        r = frmLista.My_List.NewRow()
        ' Each list entry shows the result of GetFileWithoutExt. The chosen entry is later turned
        ' back into a path by adding the templates folder in front and .XML at the end.
        r("Template") = GetFileWithoutExt(ListaTemplate.Item(i))
        frmLista.My_List.Rows.Add(r)
      Next

      frmLista.My_ColumnNameToSort = "Template"

      ' A one-by-two array in which only the cell at (0,1) is filled, with the single column name
      ' Template.
      frmLista.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
      frmLista.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template"

      frmLista.CaricaValori()

      ' The wait-form suppression flag is saved, set to True while the modal list is open, and
      ' then restored, so the caller's setting does not change.
      FlagPrecedente = FormState.Flag_non_Visualizzare_MyWaitForm
      FormState.Flag_non_Visualizzare_MyWaitForm = True
      frmLista.ShowDialog(SettingsRoot.AppContext.frmMain)
      FormState.Flag_non_Visualizzare_MyWaitForm = FlagPrecedente

      ' When no record is chosen, nothing is added, but the list form is disposed in either case.
      If frmLista.My_Record IsNot Nothing Then
        TemplateChoosed = GET_Directory_Installation_ECT("") & "\templates\" & frmLista.My_Record(0)("Template") & ".XML"
        AggiungiTabellaDaXML("TabDatalogger", TemplateChoosed)
        ArraySettings.AggiornaGrigliaDatalogger()
        VerificaAttivazioneFunzioniSpeciali()
      End If
      frmLista.Dispose()
    End If
  End Sub

  Private Sub LabelDatalogger_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelDatalogger.Click

  End Sub

  ''' <summary>
  ''' Adds to the caller's list the files in the top level of dirToScan whose names match filter. If
  ''' the folder is missing, GetFiles raises an exception to the caller.
  ''' </summary>
  Private Sub CercaFileRicorsivo(ByVal dirToScan As String, ByVal filter As String, ByRef Lista As List(Of String))
    'scan dir
    For Each currentFile As String In My.Computer.FileSystem.GetFiles(dirToScan, FileIO.SearchOption.SearchTopLevelOnly, filter)
      Lista.Add(currentFile.ToString)
    Next
  End Sub

  ''' <summary>
  ''' Loads the XML file into a temporary DataSet. If the named table is not in it, message 69 is
  ''' shown and nothing changes. Otherwise a copy of the table is added to the calibration database,
  ''' and the change is flagged and logged.
  ''' </summary>
  Public Sub AggiungiTabellaDaXML(ByVal nometabella As String, ByVal nomeXML As String)
    Dim TabellaAggiunta As Boolean = False
    Try
      Dim ELF_Data As New DataSet
      ELF_Data.ReadXml(nomeXML)
      If Not ELF_Data.Tables.Contains(nometabella) Then
        Dim Parametri As String() = New String() {nometabella}
        MessageHelper.ShowMessage(LanguageCatalog.Labels, LanguageCatalog.Messages, ProjectContext.Language, MsgBoxStyle.OkOnly, 69, Parametri)
        Exit Sub
      End If
      Dim dt As DataTable = New DataTable
      ' A copy is needed because a DataTable can belong to only one DataSet, and adding the table
      ' still owned by ELF_Data would throw.
      dt = ELF_Data.Tables(nometabella).Copy
      CalibrationStore.Database.Tables.Add(dt)
      ' The flag is set only after Add succeeds. If Add fails because a table with the same name
      ' already exists, the catch block does not remove that existing table.
      TabellaAggiunta = True

      CopyTables(ELF_Data.Tables(nometabella), CalibrationStore.Database.Tables(nometabella), "")
      ArraySettings.NeedSaveGuid(True)
      ArraySettings.flagELFModificato = True
      ArraySettings.TestoModifiche = ArraySettings.TestoModifiche & vbCrLf & nometabella & " was added"
    Catch ex As Exception
      If TabellaAggiunta AndAlso CalibrationStore.Database.Tables.Contains(nometabella) Then
        CalibrationStore.Database.Tables.Remove(nometabella)
      End If
      ' The error message starts with the table name, so the user can tell which feature failed.
      MsgBox(nometabella & ": " & ex.Message, MsgBoxStyle.Critical)
    End Try
  End Sub

	''' <summary>
	''' Turns array grouping on or off. Turning it on first adds the column to ELFData if it is
	''' missing. If ELFData does not exist, nothing changes and the picture stays off.
	''' </summary>
	Private Sub ArrayGroupPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ArrayGroupPictureBox.Click
		If Not VerificaAttivazioneArrayGrouping() Then
			If CalibrationStore.Database.Tables.Contains("ELFData") Then
				If Not CalibrationStore.Database.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") Then
					CalibrationStore.Database.Tables("ELFData").Columns.Add(AggiungiCampo("ArrayGroupingFlag", 1, Nothing))
				End If

				' The flag is written only when ELFData has at least one row.
				If CalibrationStore.Database.Tables("ELFData").Rows.Count > 0 Then
					CalibrationStore.Database.Tables("ELFData").Rows(0)("ArrayGroupingFlag") = True
				End If
				ArraySettings.NeedSaveGuid(True)
			End If
		Else
			' This branch runs only after the check returned True, which requires ELFData, the
			' column and exactly one row, so Rows(0) exists here.
			CalibrationStore.Database.Tables("ELFData").Rows(0)("ArrayGroupingFlag") = False
			ArraySettings.NeedSaveGuid(True)
		End If

		' The picture is read back from the data instead of being assumed. For example, if ELFData
		' has two rows, row 0 gets True, but the check needs exactly one row, so the picture stays
		' off.
		If VerificaAttivazioneArrayGrouping() Then
			ArrayGroupPictureBox.Image = My.Resources.qon
		Else
			ArrayGroupPictureBox.Image = My.Resources.qoff
		End If
	End Sub

  Private Sub ResetPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetPictureBox.Click

  End Sub

  Private Sub ResetDiagnosticaPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetDiagnosticaPictureBox.Click

  End Sub

  ''' <summary>
  ''' Adds or removes the three selector columns of CalibrationTypes as a group, and only the Offset
  ''' column decides which of the two happens. If the table is missing, the click does nothing.
  ''' </summary>
  Private Sub AutomaticDescriptorSelectorPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutomaticDescriptorSelectorPictureBox.Click
    If CalibrationStore.Database.Tables.Contains("CalibrationTypes") Then
      If CalibrationStore.Database.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
        Try
          ' Each removal has its own Try block, so a missing Size or Value column does not stop
          ' the other columns from being removed.
          CalibrationStore.Database.Tables("CalibrationTypes").Columns.Remove("SelectorVariableOffset")
        Catch ex As Exception
        End Try
        Try
          CalibrationStore.Database.Tables("CalibrationTypes").Columns.Remove("SelectorVariableSize")
        Catch ex As Exception
        End Try
        Try
          CalibrationStore.Database.Tables("CalibrationTypes").Columns.Remove("SelectorVariableValue")
        Catch ex As Exception
        End Try
        ArraySettings.NeedSaveGuid(True)
        AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff
      Else
        CalibrationStore.Database.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableOffset", 10, ""))
        CalibrationStore.Database.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableSize", 4, 0))
        CalibrationStore.Database.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableValue", 4, 0))
        ArraySettings.NeedSaveGuid(True)
        AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon
      End If
      Exit Sub
    Else
      Exit Sub
    End If
  End Sub

  Private Sub ADescSelector_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ADescSelector.Click

  End Sub

  ''' <summary>
  ''' When the automatic exit policy is active, the timer closes this form; any exception from Close
  ''' is ignored so the tick does not fail.
  ''' </summary>
  Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseTimer.Tick
    If ClosePolicy.UscitaAutomaticaDaApplicazione Then
      Try
        Me.Close()
      Catch ex As Exception
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Follows the same remove-or-add-from-template flow as the datalogger, using oscilloscope table,
  ''' templates and grid.
  ''' </summary>
  Private Sub OscilloscopePictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OscilloscopePictureBox.Click
    If CalibrationStore.Database.Tables.Contains("TabOscilloscope") Then 'è attivo
      Dim SRes As MsgBoxResult
      Dim Parametri As String() = New String() {LabelOscilloscope.Text}
      SRes = MessageHelper.ShowMessage(LanguageCatalog.Labels, LanguageCatalog.Messages, ProjectContext.Language, MsgBoxStyle.YesNo, 68, Parametri)
      If SRes = MsgBoxResult.Yes Then
        CalibrationStore.Database.Tables.Remove("TabOscilloscope")
        ArraySettings.NeedSaveGuid(True)
        ArraySettings.flagELFModificato = True
        ArraySettings.TestoModifiche &= vbCrLf & "TabOscilloscope was removed"
        ArraySettings.AggiornaGrigliaOscilloscopio()

        VerificaAttivazioneFunzioniSpeciali()
      End If
    Else 'bisogna aggiungere la tabella
      Dim Template As String
      Dim ListaTemplate As List(Of String) = New List(Of String)

      Template = GET_Directory_Installation_ECT("") & "\templates"
      CercaFileRicorsivo(Template, "*oscilloscopetemplate.XML", ListaTemplate)
      Dim frmLista As FrmListaStringhePlain = New FrmListaStringhePlain

      Carico_lingua_form(LanguageCatalog.Labels, ProjectContext.Language, frmLista, "frmListaStringhePlain", True)

      Dim TemplateChoosed As String = ""

      frmLista.Text = "Template"
      frmLista.My_CancelVisibility = False
      frmLista.My_MultiSelectFlag = False
      frmLista.My_RecordsCount = 0
      frmLista.My_Record = Nothing
      frmLista.My_List = New System.Data.DataTable
      frmLista.My_Rowfilter = ""
      frmLista.My_List.Columns.Clear()
      frmLista.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))

      Dim r As DataRow
      Dim FlagPrecedente As Boolean
      For i As Integer = 0 To ListaTemplate.Count - 1
        r = frmLista.My_List.NewRow()
        r("Template") = GetFileWithoutExt(ListaTemplate.Item(i))
        frmLista.My_List.Rows.Add(r)
      Next

      frmLista.My_ColumnNameToSort = "Template"

      frmLista.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
      frmLista.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template"

      frmLista.CaricaValori()

      FlagPrecedente = FormState.Flag_non_Visualizzare_MyWaitForm
      FormState.Flag_non_Visualizzare_MyWaitForm = True
      frmLista.ShowDialog(SettingsRoot.AppContext.frmMain)
      FormState.Flag_non_Visualizzare_MyWaitForm = FlagPrecedente

      If frmLista.My_Record IsNot Nothing Then
        TemplateChoosed = GET_Directory_Installation_ECT("") & "\templates\" & frmLista.My_Record(0)("Template") & ".XML"
        AggiungiTabellaDaXML("TabOscilloscope", TemplateChoosed)
        ArraySettings.AggiornaGrigliaOscilloscopio()
        VerificaAttivazioneFunzioniSpeciali()
      End If
      frmLista.Dispose()
    End If
    ' Runs on every path, including a declined removal or a dialog with no selection, so the wait
    ' form is always switched off.
    WaitFormHelper.ShowWaitFormOff()
  End Sub

  ''' <summary>
  ''' Removes CAN_Id_List if it exists. Otherwise it builds an empty CAN_Id_List with the structure
  ''' of CAN_Id, leaving out the two extended-flag columns.
  ''' </summary>
  Private Sub MultiDevicePictureBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MultiDevicePictureBox.Click
    If CalibrationStore.Database.Tables.Contains("CAN_Id_List") Then
      CalibrationStore.Database.Tables.Remove("CAN_Id_List")
      ArraySettings.NeedSaveGuid(True)
      ArraySettings.flagELFModificato = True
      ArraySettings.TestoModifiche &= vbCrLf & "CAN_Id_List was removed"
      MultiDevicePictureBox.Image = My.Resources.qoff
    Else
      Dim DTCanIdList As DataTable

      ' The table is copied so that its columns can be reused. It is renamed before Add, because
      ' the DataSet already holds a table named CAN_Id.
      DTCanIdList = CalibrationStore.Database.Tables("CAN_Id").Copy
      DTCanIdList.TableName = "CAN_Id_List"

      ' Clearing the rows makes the new list start empty while keeping the columns of CAN_Id.
      If DTCanIdList.Rows.Count > 0 Then DTCanIdList.Rows.Clear()
      If DTCanIdList.Columns.Contains("App_Extended_CAN_Id_Flag") Then DTCanIdList.Columns.Remove("App_Extended_CAN_Id_Flag")
      If DTCanIdList.Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then DTCanIdList.Columns.Remove("Kernel_Extended_CAN_Id_Flag")
      CalibrationStore.Database.Tables.Add(DTCanIdList)

      ArraySettings.NeedSaveGuid(True)
      MultiDevicePictureBox.Image = My.Resources.qon
    End If
  End Sub
End Class
End Namespace
