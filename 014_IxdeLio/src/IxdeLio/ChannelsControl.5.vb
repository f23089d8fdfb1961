' Edits the channel table of the open device in the editor. It keeps the table in step with the
' channel grid, reloads the current channel from its saved device file, and pulls graph limits
' back to the channel range. It also renumbers channels after a sort by column, converts a typed
' default value through a scale converter, and links channels to groups. The handlers share the
' "Channels" table of DeviceDataSet, the current index IndiceRecordCanaleCorrenteBase0, the
' changed flag and the bindingEnabled gate, which most handlers check before acting. Edits follow
' one order: control values go into the DataRow through RiportaValoriControlliSuDataRow, then the
' changed flag is set, then the channel buttons and CheckAllPropertiesModify are refreshed.
Imports GallaNor
Imports CalneZa
Imports IxdeLio.ModuliDati
Imports IxdeLio.ModuliAzione
Imports IxdeLio.ModuliGenerici
Imports IxdeLio.ModuliMenu

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' The current channel is reloaded from its device file only when nothing is pending and
  ''' DeviceDataSet has no changes, so unsaved edits are never overwritten. The file is read into a
  ''' separate DataSet. Then the single row whose TabAdr equals TabAdrCanaleCorrente is copied over
  ''' the matching row in memory.
  ''' </summary>
  Public Sub UpdateChannel(ByVal ownerform As Form)
    ' Or is not short-circuiting, so both HasPendingModifications and HasChanges are always
    ' evaluated.
    If HasPendingModifications() Or DeviceDataSet.HasChanges Then Exit Sub
    Dim HHSet As New DataSet
    Dim ritrasmissioneSenzadomandare As Boolean
    If IO.File.Exists(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice)) Then
      If SharedVars.ECTDevicesXMLClassObj.MyReadXML_device_MACRO(frmDeviceEditor, SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, _
                                                 HHSet, SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), ritrasmissioneSenzadomandare, 0, _
                                                 False, False, 0, 0, Not (DeviceOpeningExistingMode), False, False, False) Then ' legge da disco il dataset
        If HHSet.Tables.Contains("Channels") Then
          Dim MemTab As DataTable = HHSet.Tables("Channels")
          ' Str puts a leading space before a non-negative number, for example "TabAdr= 5", and
          ' the filter expression accepts this.
          Dim rows() As DataRow = MemTab.Select("TabAdr=" & Str(TabAdrCanaleCorrente)) ' legge le eventuali modifiche salvate nel dataset
          ' When no row or more than one row matches, the in-memory table is left as it is.
          If rows.Length = 1 Then
            ' The in-memory row is found by its TabAdr value, not by its position, so the table is
            ' scanned row by row.
            For MYRecCount As Integer = 0 To DeviceDataSet.Tables("Channels").Rows.Count - 1
              If CInt(DeviceDataSet.Tables("Channels").Rows(MYRecCount).Item("TabAdr")) = TabAdrCanaleCorrente Then
                CopiaDataRow(rows(0), DeviceDataSet.Tables("Channels").Rows(MYRecCount)) ' aggiorna le eventuali modifiche
                ' AcceptChanges, together with the cleared flag, keeps the reload from counting as
                ' a user edit, and leaves HasChanges False so the next call is not blocked at the
                ' top.
                DeviceDataSet.AcceptChanges()
                SetChangedflag(False)
                ' The channel is redrawn only when its TabAdr equals the current row index.
                If TabAdrCanaleCorrente = IndiceRecordCanaleCorrenteBase0 Then VisualizzaCanale(TabAdrCanaleCorrente, False)
                Exit For
              End If
            Next
          End If
        End If
      End If
    End If
  End Sub

  Private Sub ModalitaVisualizzazione_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    ImpostaModalitaVisualizzazione(LeggiModalitaVisualizzazione())
  End Sub

  Private Sub CHANNELS_ALL_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles CHANNELS_ALL.CellBeginEdit
    Dim Griglia As DataGridView = CHANNELS_ALL
    PreparaModificaCella(Griglia)
    CHANNELS_ALL = Griglia
  End Sub

  ''' <summary>
  ''' Grid edits are copied into the bound DataRow and mark the control as changed. Check box cells
  ''' also make the save buttons unavailable and redraw the channel, while other cells only refresh
  ''' the channel buttons. CheckAllPropertiesModify runs last, so it sees the final state.
  ''' </summary>
  Private Sub CHANNELS_ALL_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CHANNELS_ALL.CellEndEdit
    If bindingEnabled Then
      RiportaValoriControlliSuDataRow(CHANNELS_ALL)
      SetChangedflag(True)
      ' The test compares the exact runtime type name, so a cell type derived from
      ' DataGridViewCheckBoxCell takes the Else branch.
      If CType(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex).GetType.Name = "DataGridViewCheckBoxCell" Then
        frmDeviceEditor.MakeSaveButtonsAvailable(False)
        VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, True)
      Else
        PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)
      End If
      CheckAllPropertiesModify(CHANNELS_ALL)
    End If
  End Sub

  Private Sub CHANNELS_ALL_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CHANNELS_ALL.KeyDown
    If bindingEnabled Then GridKeyDown(CHANNELS_ALL, e)
  End Sub

  ''' <summary>
  ''' Moving to another grid row shows the channel at that row's grid index.
  ''' </summary>
  Private Sub CHANNELS_ALL_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CHANNELS_ALL.RowEnter
    If bindingEnabled Then VisualizzaCanale(e.RowIndex)
  End Sub

#Region " Menu "

  ''' <summary>
  ''' Works in two passes over the selected cells. The first pass collects each grid row whose
  ''' channel qualifies and whose MinGraph or MaxGraph differs from Min or Max. After the user
  ''' confirms, the second pass copies Min into MinGraph and Max into MaxGraph.
  ''' </summary>
  Public Sub RiscalaAlMassimoCanali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim Title As String() = {""}
    ' Values on screen are flushed into the DataRow first, so the comparisons below use what the
    ' user sees.
    RiportaValoriControlliSuDataRow(CHANNELS_ALL)

    Dim Msg As String = ""
    Dim DeviceReportRiscalato As New List(Of Integer)
    For SelectedCellCount As Integer = 0 To CHANNELS_ALL.SelectedCells.Count - 1
      Dim RowIndex As Integer = CHANNELS_ALL.SelectedCells(SelectedCellCount).RowIndex
      ' Several selected cells can share a row, and this check keeps each collected row listed
      ' once.
      If Not DeviceReportRiscalato.Contains(RowIndex) Then
        Dim CanRowG1 As DataRow = CType(CHANNELS_ALL.Rows(RowIndex).DataBoundItem, DataRowView).Row
        ' Bits 8–15 of Type are taken by dividing by 256 without remainder, masking to 8 bits
        ' and scaling back up. For example, Type 300 gives 300 \ 256 = 1, then 256, so that row
        ' matches the Case below.
        Select Case ((CType(CanRowG1("Type"), Integer) \ 256) And 255) * 256
          ' Only types whose bits 8–15 are 0 or 1 qualify. For example, Type 600 gives 600 \ 256 =
          ' 2, then 512, so that row is skipped.
          Case 0, 256
            ' Aggiorna canale Analogico normale
            If CByte(CanRowG1("ELFVarType")) <> 3 Then
              ' A difference in either limit is enough to collect the row.
              If DoubleNonNull(CanRowG1, "MinGraph") <> DoubleNonNull(CanRowG1, "Min") Or DoubleNonNull(CanRowG1, "MaxGraph") <> DoubleNonNull(CanRowG1, "Max") Then
                DeviceReportRiscalato.Add(RowIndex)
                Msg &= StringaNonNull(CanRowG1, "FactoryName")
              End If
            End If
        End Select
      End If
    Next
    Msg &= vbCrLf

    If DeviceReportRiscalato.Count = 0 Then
      ' Message 151 is shown when no selected row needs rescaling.
      Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 151, Title)
    Else
      ' The one-element array carries the row count into message 150 as text, so 3 rows become
      ' "3".
      ReDim Title(0)
      Title(0) = DeviceReportRiscalato.Count
      ' DefaultButton2 makes No the default answer, so pressing Enter does not rescale.
      If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 150, Title) = MsgBoxResult.Yes Then

        ' While the rows change, the loading state is set and the grid is hidden. Both are
        ' restored further down, and the previous loading value is put back rather than simply
        ' False.
        Dim OldCaricamentoInCorso As Boolean = ImpostaCaricamentoInCorso(True)
        CHANNELS_ALL.Visible = False
        CHANNELS_ALL.Refresh()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        DeviceReportRiscalato.Sort()

        Dim ModifiedAll As Boolean = False
        For RowCount As Integer = DeviceReportRiscalato.Count - 1 To 0 Step -1
          Dim RowIndex As Integer = CInt(DeviceReportRiscalato.Item(RowCount))
          Dim CanRowG1 As DataRow = CType(CHANNELS_ALL.Rows(RowIndex).DataBoundItem, DataRowView).Row
          Dim Modified As Boolean = False
          ' Each limit is written only when it differs, so Modified records a real change.
          If DoubleNonNull(CanRowG1, "MinGraph") <> DoubleNonNull(CanRowG1, "Min") Then
            CanRowG1("MinGraph") = CanRowG1("Min")
            Modified = True
          End If
          If DoubleNonNull(CanRowG1, "MaxGraph") <> DoubleNonNull(CanRowG1, "Max") Then
            CanRowG1("MaxGraph") = CanRowG1("Max")
            Modified = True
          End If
          If Modified Then
            ModifiedAll = True
          End If
        Next

        If ModifiedAll Then
          ' AcceptChanges commits the new limits in the table's own change tracking, so the
          ' unsaved state is recorded only through SetChangedflag(True).
          DeviceDataSet.Tables("Channels").AcceptChanges()
          SetChangedflag(True)
          PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)
        End If
        Windows.Forms.Cursor.Current = Cursors.Default

        ImpostaCaricamentoInCorso(OldCaricamentoInCorso)
        CHANNELS_ALL.Visible = True
        CheckAllPropertiesModify(CHANNELS_ALL)

        ' The current channel is redrawn in place without changing the selection.
        Dim temp As Integer
        temp = IndiceRecordCanaleCorrenteBase0 ' salva l'indice del canale corrente
        VisualizzaCanale(temp, False)

      End If
    End If

  End Sub

#End Region

  ''' <summary>
  ''' When the control becomes visible, loading mode is switched off before the current channel is
  ''' drawn.
  ''' </summary>
  Private Sub ChannelsControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not bindingEnabled Then Exit Sub
    If CType(sender, ChannelsControl).Visible Then
      If VariabiliLocali.CaricamentoInCorso Then ImpostaCaricamentoInCorso(False)
      VisualizzaCanale(GetChannelsControl().IndiceRecordCanaleCorrenteBase0, True)
    End If
  End Sub

  Private Sub CHANNELS_ALL_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHANNELS_ALL.VisibleChanged
    If bindingEnabled Then
      If Me.Visible Then
        ' The grid layout is adjusted before the current row's channel is shown.
        AdattaGriglia(CHANNELS_ALL, Me)
        If CHANNELS_ALL.CurrentRow IsNot Nothing Then VisualizzaCanale(CHANNELS_ALL.CurrentRow.Index)
      End If
    End If
  End Sub

  Private Sub RICERCATO_Channel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RICERCATO_Channel.Click
    If bindingEnabled Then
    End If
  End Sub

  ''' <summary>
  ''' When FindScalingID returns True, ScalingID is copied back into the caller's Value and shown in
  ''' item 20 of ChannelsBar. When it returns False, both stay unchanged.
  ''' </summary>
  Public Sub Search_Scaling_Code(ByRef Value As String)
    If Not bindingEnabled Then Exit Sub
    Dim ScalingID As String = Value
    If FindScalingID(ScalingID) Then
      ' aggiorna il campo EditMemoBox
      Value = ScalingID
      Dim Control As ValnoTix.EditSelectRowControl = Nothing
      GetChannelsControl().ChannelsBar.ChangeItem(20, Control, Value, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
    End If
  End Sub

#Region " Canale Menu "

  Private Sub MODIFICAScaling_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Edit_Scaling_Code()
  End Sub

  ''' <summary>
  ''' Switches to the scalings tab, then searches the scalings binding list for the ID equal to the
  ''' current channel's Channel_ScalingID and moves the binding position to it. The tab switches
  ''' even when no ID matches, and then the position stays where it was.
  ''' </summary>
  Public Sub Edit_Scaling_Code()
    If Not bindingEnabled Then Exit Sub
    frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageScalings") ' passa subito alla scheda degli scaling
    For RowCount As Integer = 0 To GetScalingsControl().ScalingsNavigator.BindingSource.Count - 1 ' ricerca dello scaling
      Dim Riga As DataRow = CType(GetScalingsControl().ScalingsNavigator.BindingSource.List(RowCount), DataRowView).Row
      If CStr(Riga("ID")) = StringaNonNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0), "Channel_ScalingID") Then
        GetScalingsControl().ScalingsNavigator.BindingSource.Position = RowCount
        Exit For
      End If
    Next
  End Sub

#End Region

#Region " MapOrder "

  ''' <summary>
  ''' Sorts the channels by the clicked column after confirmation through message 5. A copy of the
  ''' table is sorted ascending by the column's DataPropertyName, and each TabAdr is rewritten to
  ''' its new position. The live table is then cleared and refilled from the copy. For example,
  ''' sorted rows with TabAdr 2, 0, 1 become 0, 1, 2.
  ''' </summary>
  Private Sub CHANNELS_ALL_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles CHANNELS_ALL.ColumnHeaderMouseClick
    If Not VariabiliLocali.OrdinamentoCanaliAbilitato Then Exit Sub
    If CHANNELS_ALL.Rows.Count = 0 Then Exit Sub
    Dim ColIndex As Integer = e.ColumnIndex
    Dim ColName As String = CHANNELS_ALL.Columns(ColIndex).DataPropertyName
    Dim Title As String() = {CHANNELS_ALL.Columns(ColIndex).HeaderText}
    Dim Rispo As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, Title)
    If Rispo = MsgBoxResult.No Then Exit Sub
    ' The editor form is disabled so that no input reaches the table while it is empty or
    ' half-filled.
    frmDeviceEditor.Enabled = False
    Dim key As DataTable = DeviceDataSet.Tables("Channels").Copy
        CopyTables(DeviceDataSet.Tables("Channels"), key, "")
    SortDataTable(key, ColName, " ASC")
    For KeyRecCount As Integer = 0 To key.Rows.Count - 1
      If CInt(key.Rows(KeyRecCount).Item("TabAdr")) <> KeyRecCount Then
        key.Rows(KeyRecCount).Item("TabAdr") = KeyRecCount
      End If
    Next
    ' The table is cleared and refilled, and then AcceptChanges marks the rows unchanged, so the
    ' reorder is recorded only through the changed flag.
    DeviceDataSet.Tables("Channels").Clear()
        CopyTables(key, DeviceDataSet.Tables("Channels"), "")
    SetChangedflag(True)
    DeviceDataSet.Tables("Channels").AcceptChanges()
    PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)
    frmDeviceEditor.Enabled = True
  End Sub

  Private Sub CHANNELS_ALL_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CHANNELS_ALL.CellEnter
  End Sub

  Private Sub CHANNELS_ALL_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles CHANNELS_ALL.CellPainting
    If Not bindingEnabled Then Exit Sub
    GridPaint(sender, e)
  End Sub

#End Region

  ''' <summary>
  ''' Turns the typed default into what the channel will actually store. The converter is built from
  ''' the G1, O1, G2 and O2 text boxes. Val reads them with "." as the decimal separator and returns
  ''' 0 when a text has no leading number. CanDatiDefault receives the stored form, value receives
  ''' the round-tripped engineering value, and bc turns red when the converter reports Required.
  ''' </summary>
  Private Sub ConvertiValoreDefault(ByRef value As String, ByRef fc As System.Drawing.Color, ByRef bc As System.Drawing.Color)
    If VariabiliLocali.CaricamentoInCorso Then Exit Sub
    Dim NByte As Integer
    ' The byte width is read from the current channel row, and it selects the conversion below.
    NByte = CInt(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0).Item("NByte"))
    Dim cc As ScaleConverter
    Try
      cc = New ScaleConverter(Val(CanDatiG1.Text), Val(CanDatiO1.Text), Val(CanDatiG2.Text), Val(CanDatiO2.Text), 1.0#, 0.0#, 1, 0, 0, 0, 0)
      If GetAllow100Per100() Then
        Dim Required As Boolean
        ' With floating storage, 4 bytes uses Single and 8 bytes uses Double. Any other width
        ' leaves both texts untouched and Required False.
        If NByte = 4 Then
          Dim tempValue As Single = cc.IngToIng_Scaled_to_Orig_X_Single(CSng(Val(value)), Required)
          Dim value_in_canale As Single = cc.IngOrigToScaledIng_X_Single(tempValue)
          CanDatiDefault.Text = NUM_to_STRINGA_decimali_significativi(tempValue, 10S, ".")
          value = NUM_to_STRINGA_decimali_significativi(value_in_canale, 10S, ".")
        ElseIf NByte = 8 Then
          Dim tempValue As Double = cc.IngToIng_Scaled_to_Orig_X_Double(CDbl(Val(value)), Required)
          Dim value_in_canale As Double = cc.IngOrigToScaledIng_X_Double(tempValue)
          CanDatiDefault.Text = NUM_to_STRINGA_decimali_significativi(tempValue, 10S, ".")
          value = NUM_to_STRINGA_decimali_significativi(value_in_canale, 10S, ".")
        End If
        If Required Then
          bc = Color.Red
        Else
          bc = CanDatiDefault.BackColor
        End If
      Else
        ' With integer storage, Ingtobin_X converts the value to a raw integer of NByte bytes,
        ' signed or unsigned. Bintoing_X converts that integer back, so value shows the value that
        ' the integer actually represents.
        Dim SignedOrUnsigned As Boolean
        SignedOrUnsigned = SignedCheck100Per100()
        Dim Temp1 As ULong
        Dim required As Boolean
        Temp1 = cc.Ingtobin_X(CDbl(Val(value)), NByte, SignedOrUnsigned, required)
        CanDatiDefault.Text = Trim(CStr(Temp1))
        fc = CanDatiDefault.ForeColor
        Dim value_in_canale As Double = cc.Bintoing_X(Temp1, NByte, SignedOrUnsigned)
        value = NUM_to_STRINGA_decimali_significativi(value_in_canale, 10S, ".")
        If required Then
          bc = Color.Red
        Else
          bc = CanDatiDefault.BackColor
        End If
      End If
    Catch
      bc = Color.Red
    End Try
  End Sub

  ''' <summary>
  ''' Reloads the grid display. Pending edits are flushed, the control is hidden and the tool
  ''' windows are closed. The previous index is then reselected, clamped to the last row, or set to
  ''' -1 when the table is empty. For example, index 10 with 8 rows shows row 7.
  ''' </summary>
  Private Sub ChannelsNavigator_TSSizeChecker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_TSSizeChecker.Click
    Dim IndexToReload As Integer = IndiceRecordCanaleCorrenteBase0
    RiportaValoriControlliSuDataRow(GetChannelsControl().CHANNELS_ALL)
    GetChannelsControl().Visible = False
    CloseAllToolWindows()
    If IndexToReload < DeviceDataSet.Tables("Channels").Rows.Count Then
      VisualizzaCanale(IndexToReload, False)
    ElseIf DeviceDataSet.Tables("Channels").Rows.Count > 0 Then
      VisualizzaCanale(DeviceDataSet.Tables("Channels").Rows.Count - 1, False)
    Else
      IndiceRecordCanaleCorrenteBase0 = -1
    End If
    PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)
    CheckAllPropertiesModify(GetChannelsControl().CHANNELS_ALL)
    CorreggiRappresentazioneVerticalScrollBarDataGridView(GetChannelsControl().CHANNELS_ALL)
    GetChannelsControl().Visible = True
  End Sub

#Region "Group"

  ''' <summary>
  ''' Links the channel to the one selected available group, unless a row with the same ID already
  ''' exists in CHANNELS_Groups. Grid values are flushed first, so ModifyVarGroupLink works on the
  ''' current data.
  ''' </summary>
  Private Sub CHANNELS_AggiungiLinkAGruppo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHANNELS_AggiungiLinkAGruppo.Click
    If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then
      If CHANNELS_AvailableGroups.Rows.Count > 0 Then
        If CHANNELS_AvailableGroups.SelectedRows.Count = 1 Then
          Dim ID_Group As String = CType(CHANNELS_AvailableGroups.SelectedRows(0).Cells("ID").Value, String)
          Dim found As Boolean
          For RowCount As Integer = 0 To CHANNELS_Groups.Rows.Count - 1
            If CType(CHANNELS_Groups.Rows(RowCount).Cells("ID").Value, String) = ID_Group Then
              found = True
              Exit For
            End If
          Next
          If found = False Then
            RiportaValoriControlliSuDataRow(CHANNELS_ALL)
            ModifyVarGroupLink(ChannelsNavigator, CHANNELS_Groups, ID_Group, "")
            ' The remove button is enabled only while a linked group row is selected.
            CHANNELS_eliminaLinkAGruppo.Enabled = CHANNELS_Groups.SelectedRows.Count > 0
            CheckAllPropertiesModify(CHANNELS_ALL)
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Removes the link to the group in the row of the first selected cell. The empty string in the
  ''' add position means nothing is added.
  ''' </summary>
  Private Sub CHANNELS_eliminaLinkAGruppo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHANNELS_eliminaLinkAGruppo.Click
    If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then
      If CHANNELS_Groups.Rows.Count > 0 Then
        If CHANNELS_Groups.SelectedCells.Count > 0 Then
          RiportaValoriControlliSuDataRow(CHANNELS_ALL)
          ModifyVarGroupLink(ChannelsNavigator, CHANNELS_Groups, "", CType(CHANNELS_Groups.Rows(CHANNELS_Groups.SelectedCells(0).RowIndex).Cells("ID").Value, String))
          CHANNELS_eliminaLinkAGruppo.Enabled = CHANNELS_Groups.SelectedRows.Count > 0
          CheckAllPropertiesModify(CHANNELS_ALL)
        End If
      End If
    End If
  End Sub
#End Region

  Private Sub CHANNELS_ALL_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles CHANNELS_ALL.CellMouseClick
    ' Every cell click is passed on to GridSaveLastCellCheckCheckBoxAndComboBox, with no
    ' bindingEnabled check.
    GridSaveLastCellCheckCheckBoxAndComboBox(CType(sender, DataGridView), e)
  End Sub

End Class
End Namespace
