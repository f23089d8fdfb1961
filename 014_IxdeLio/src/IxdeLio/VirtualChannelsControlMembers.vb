Namespace IxdeLio
Partial Public Class VirtualChannelsControl

    ''' <summary>Whether the other panels' tables may be changed while this panel edits (True by default).</summary>
    Private modificheAltreTabelle As Boolean = True

    ''' <summary>Sets whether the other tables may be changed; gives back the previous setting.</summary>
    Private Function IMPOSTA_EDITA_TABELLE(ByVal abilita As Boolean) As Boolean
        IMPOSTA_EDITA_TABELLE = modificheAltreTabelle
        modificheAltreTabelle = abilita
    End Function

    ''' <summary>The grid and navigator shown on the device's VirtualChannels table.</summary>
    Private Sub Carica_RIGHE_DATAGRAND_ORDINABILE(ByVal griglia As DataGridView)
        If Not DeviceDataSet.Tables.Contains("VirtualChannels") Then Exit Sub
        CollegaNavigatore(VirtualChannelsNavigator, "VirtualChannels")
        If griglia.DataSource IsNot VirtualChannelsNavigator.BindingSource Then griglia.DataSource = VirtualChannelsNavigator.BindingSource
    End Sub

    ''' <summary>Virtual channel indice (base 0) made current in the navigator and the grid.</summary>
    Private Sub Record_Corrente(ByVal indice As Integer, ByVal ricarica As Boolean)
        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
        If indice < 0 OrElse indice >= VirtualChannelsNavigator.BindingSource.Count Then Exit Sub
        IndiceRecordCanaleVirtualeCorrenteBase0 = indice
        VirtualChannelsNavigator.BindingSource.Position = indice
        If ricarica Then VirtualChannelsNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>The grid's columns sized to their contents.</summary>
    Private Sub DIM_REALE_TABELLEBase()
        VIRTUALCHANNELS_ALL.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

    ''' <summary>The grid's first three columns kept in sight while it scrolls sideways.</summary>
    Private Sub seleziona_dimensioni_datagrand_3colonne_sinistra()
        For Each colonna As DataGridViewColumn In VIRTUALCHANNELS_ALL.Columns
            colonna.Frozen = colonna.DisplayIndex < 3
        Next
    End Sub

    ''' <summary>The virtual channel at indice deleted.</summary>
    Private Sub ELIMINA_CANALE_VIRTUALE(ByVal indice As Integer)
        Dim tabella As DataTable = DeviceDataSet.Tables("VirtualChannels")
        If indice >= 0 AndAlso indice < tabella.Rows.Count Then tabella.Rows(indice).Delete() : SetChangedflag(True)
    End Sub

    ''' <summary>The grid's context menu.</summary>
    Private Sub INIT_CONTEXT_MENUS(ByVal pannello As VirtualChannelsControl)
        pannello.VIRTUALCHANNELS_ALL.ContextMenuStrip = pannello.ContextMenuStrip_Channel
    End Sub

    ''' <summary>The value on the ECU: the editor talks to no ECU, so nothing is read.</summary>
    Private Sub LEGGI_VALORE_ONLINE()
    End Sub

    ''' <summary>ok: the virtual channel's scaling is one of the device's (or none is named).</summary>
    Private Sub CONTROLLA_SCALATURE_from_Obj(ByVal avanzata As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByRef ok As Boolean)
        Dim id As String = CalneZa.StringModule.StringaNonNull(riga, "VirtualChannel_ScalingID")
        ok = id = "" OrElse FindScalingID(id)
    End Sub

    Private Sub Call_LeggiPropertyInDeviceEditorCSectionGridView(ByVal avanzata As Boolean, ByVal riga As DataRow, ByRef ok As Boolean)
        CONTROLLA_SCALATURE_from_Obj(avanzata, riga, riga.Table.DataSet, ok)
    End Sub

    Private Sub CONTROLLA_READ_X1_e_CTRLS_from_Obj(ByVal avanzata As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByRef ok As Boolean)
        Dim scalaturaOk As Boolean
        CONTROLLA_SCALATURE_from_Obj(avanzata, riga, dati, scalaturaOk)
        ok = ok AndAlso scalaturaOk
    End Sub

    ''' <summary>The time of the reload (data takes it).</summary>
    Private Function buttobase(ByRef data As Date) As String
        data = Date.Now
        Return data.ToString
    End Function

    ''' <summary>The grid shown again on table tabella.</summary>
    Private Sub AGGIORNA_GRIGLIA_DATI(ByVal tempo As String, ByVal domanda As Boolean, ByVal report As Boolean, ByVal tabella As String, ByVal ricarica As Boolean, ByVal segna As Boolean)
        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
        If ricarica Then VirtualChannelsNavigator.BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>The import's report shown in a box its text can be copied from.</summary>
    Private Sub Imposta_Fastreport_Testo_2_realize(ByVal testo As String)
        MostraMessageBoxConPossibiltaDiCopiareTestoErrore(testo)
    End Sub

    ''' <summary>The current virtual channel's texts (in the languages) shown again.</summary>
    Private Sub Form_Build_IMPOSTAZIONI_LINGUA_and_Recipes()
        Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, True)
    End Sub

    ''' <summary>The grid's headers in the language chosen.</summary>
    Private Sub Tabs_Translation(ByVal avanzata As Boolean)
        For Each colonna As DataGridViewColumn In VIRTUALCHANNELS_ALL.Columns
            colonna.HeaderText = NomeCampoTradotto("VirtualChannels", colonna.DataPropertyName)
        Next
    End Sub

    Private Sub DIM_REALE_TABELLE_IMPOSTAZIONI_LINGUA()
        DIM_REALE_TABELLEBase()
    End Sub

    ''' <summary>A cell's edit allowed as the device list allows the device's.</summary>
    Private Sub PREPARA_MODIFICA_GRIGLIA(ByVal griglia As DataGridView)
        griglia.ReadOnly = Not ModificaAbilitata
    End Sub

    ''' <summary>The grid's current row made the current virtual channel; False when there is none.</summary>
    Private Function PULISCI_se_record_due_volte() As Boolean
        IndiceRecordCanaleVirtualeCorrenteBase0 = INDICE_RIGA_CORRENTE_GRIGLIA(VIRTUALCHANNELS_ALL)
        Return IndiceRecordCanaleVirtualeCorrenteBase0 >= 0
    End Function

    ''' <summary>A check box's edit written into the virtual channel at once.</summary>
    Private Sub Copy_data_from_recipeES(ByVal corrente As Boolean)
        If corrente AndAlso VirtualChannelsNavigator.BindingSource IsNot Nothing Then VirtualChannelsNavigator.BindingSource.EndEdit()
    End Sub

    ''' <summary>The current virtual channel's groups shown again.</summary>
    Private Sub ELABORA_RECUPERA_TUTTI_I_collegamenti_CON_Spostamento_RECUPERI()
        ModifyVarGroupLink(VirtualChannelsNavigator, VIRTUALCHANNELS_Groups, "", "")
    End Sub

    ''' <summary>Delete removes the current virtual channel, as the navigator's delete does.</summary>
    Private Sub axcontext_DataGridView1_KeyDown(ByVal griglia As DataGridView, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Delete AndAlso Not griglia.IsCurrentCellInEditMode AndAlso VirtualChannelsNavigator_DeleteItem.Enabled Then VirtualChannelsNavigator_DeleteItem.PerformClick() : e.Handled = True
    End Sub

    ''' <summary>The grid's row of the current virtual channel selected.</summary>
    Private Sub sincronizza_selezione_griglia_indice_corrente(ByVal griglia As DataGridView, ByVal pannello As VirtualChannelsControl)
        Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, False)
        If IndiceRecordCanaleVirtualeCorrenteBase0 >= 0 AndAlso IndiceRecordCanaleVirtualeCorrenteBase0 < griglia.Rows.Count AndAlso griglia.Columns.Count > 0 Then griglia.CurrentCell = griglia(griglia.FirstDisplayedScrollingColumnIndex, IndiceRecordCanaleVirtualeCorrenteBase0)
    End Sub

    ''' <summary>A cell drawn as the grid draws it.</summary>
    Private Sub SwitchVisualizationGrid(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
        e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
        e.Handled = True
    End Sub

    ''' <summary>The grid shown on the device's virtual channels when the device loads.</summary>
    Private Sub Campi_ScalingsBase()
        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
    End Sub

    ''' <summary>A check box's click written into the row at once.</summary>
    Private Sub OnDataGridViewMouseClick(ByVal griglia As DataGridView, ByVal e As DataGridViewCellMouseEventArgs)
        If griglia.IsCurrentCellDirty Then griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

End Class

Partial Module CommonModule

    ''' <summary>The grid's first row selected and scrolled into sight.</summary>
    Public Sub Select_and_Scroll_first_Row(ByVal griglia As DataGridView)
        If griglia.Rows.Count = 0 OrElse griglia.Columns.Count = 0 Then Exit Sub
        griglia.CurrentCell = griglia(griglia.FirstDisplayedScrollingColumnIndex, 0)
        griglia.FirstDisplayedScrollingRowIndex = 0
    End Sub

    ''' <summary>The index of the grid's current row (-1 when none).</summary>
    Public Function INDICE_RIGA_CORRENTE_GRIGLIA(ByVal griglia As DataGridView) As Integer
        Return If(griglia.CurrentRow Is Nothing, -1, griglia.CurrentRow.Index)
    End Function

End Module
End Namespace
