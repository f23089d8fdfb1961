Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The device's channel edits not yet confirmed, which the channels panel tests before it adds or deletes.</summary>
Module DB

    Public Class StatoModifiche
        ''' <summary>Set while an add or delete runs.</summary>
        Public ModificheNonConfermate As Boolean
        ''' <summary>Channels may be deleted anywhere in the list (else only the last one).</summary>
        Public CanaliCambiatiNonConfermati As Boolean
    End Class

    Private ReadOnly Stato As New StatoModifiche

    Public Function GetDBO() As StatoModifiche
        Return Stato
    End Function

End Module

''' <summary>Rows of the device's Channels table.</summary>
Module ChannelsFunctions

    ''' <summary>A channel appended to the table with the values given (each column the table has); gives its index.</summary>
    Public Function NewRowChannels(ByVal tabella As DataTable, ByVal factoryName As String, ByVal address As String, ByVal varName As String, ByVal descrizione As String, ByVal unit As String,
                                   ByVal type As Integer, ByVal nByte As Integer, ByVal scalingID As String, ByVal format As String, ByVal min As Double, ByVal valoreDefault As Double,
                                   ByVal groupID As String, ByVal minGraph As Double, ByVal max As Double, ByVal signed As Boolean, ByVal elfVarType As Integer, ByVal exportable As Boolean,
                                   ByVal note As String, ByVal ramFactory As Boolean, ByVal logger As Boolean, ByVal asap3 As Boolean, ByVal validato As Boolean) As Integer
        Dim riga As DataRow = tabella.NewRow
        Dim valori As New Dictionary(Of String, Object) From {
            {"FactoryName", factoryName}, {"Address", address}, {"VarNameL0", varName}, {"DescL0", descrizione}, {"Unit", unit}, {"Type", type},
            {"NByte", nByte}, {"Channel_ScalingID", scalingID}, {"Format", format}, {"Min", min}, {"Default", valoreDefault}, {"GroupID", groupID},
            {"MinGraph", minGraph}, {"Max", max}, {"MaxGraph", max}, {"Signed", signed}, {"ELFVarType", elfVarType}, {"Exportable", exportable}, {"Notes", note},
            {"TabAdr", tabella.Rows.Count}}
        For Each valore As KeyValuePair(Of String, Object) In valori
            If tabella.Columns.Contains(valore.Key) Then riga(valore.Key) = valore.Value
        Next
        tabella.Rows.Add(riga)
        Return tabella.Rows.Count - 1
    End Function

    ''' <summary>The channel at indice deleted.</summary>
    Public Sub DeleteChannel(ByVal indice As Integer)
        Dim tabella As DataTable = DeviceDataSet.Tables("Channels")
        If indice >= 0 AndAlso indice < tabella.Rows.Count Then tabella.Rows(indice).Delete()
        SetChangedflag(True)
    End Sub

    ''' <summary>The first channel made current.</summary>
    Public Sub SelezionaPrimaCella()
        If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then GetChannelsControl().VisualizzaCanale(0)
    End Sub

    ''' <summary>The panel's delete allowed anywhere (True) or on the last channel only.</summary>
    Public Sub AggiornaStatoCanali(ByVal cambiatiNonConfermati As Boolean)
        GetDBO().CanaliCambiatiNonConfermati = cambiatiNonConfermati
    End Sub

End Module

''' <summary>The views that show channels, brought up to date after the channels changed.</summary>
Module ChannelsSync

    ''' <summary>The virtual channels panel, which reads the channels, shown again.</summary>
    Public Sub AggiornaCanaliEsterni()
        If GetVirtualChannelsControl() IsNot Nothing Then GetVirtualChannelsControl().Refresh()
    End Sub

    ''' <summary>The channels grid drawn again.</summary>
    Public Sub AggiornaVisualizzazione()
        GetChannelsControl().CHANNELS_ALL.Refresh()
    End Sub

End Module

''' <summary>The panels' search boxes; each panel's own handlers search as the user types.</summary>
Module RicercatoEvents

    Public Sub Set_Tool_On_RICERCATO(ByVal pannello As Control)
    End Sub

End Module

Partial Public Class ChannelsControl

    ''' <summary>The property bar's drop-down lists (data types, conversions, corrections, logger sizes), filled from the menu texts.</summary>
    Private ReadOnly ListaTipiDatoBase0 As New List(Of String)
    Private ReadOnly ListaConversioniBase0 As New List(Of String)
    Private ReadOnly ListaCorrezioniBase0 As New List(Of String)
    Private ReadOnly NByte_Channel_Preload As New List(Of String)

    ''' <summary>Cleared while the search filters the grid's rows.</summary>
    Private SearchIsEnabled As Boolean = True
    ''' <summary>The property bar's check boxes write into the channel.</summary>
    Private PropertyGridEventsEnabled As Boolean = True
    ''' <summary>Set while a change of the current channel must not run the groups' follow-up.</summary>
    Private DisabledChangeIndexEvent As Boolean

    ''' <summary>The current channel's index in the device's channel list (its TabAdr).</summary>
    Private ReadOnly Property TabAdrCanaleCorrente As Integer
        Get
            Return CInt(Val(StringaNonNull(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), "TabAdr")))
        End Get
    End Property

    ''' <summary>The current channel holds a floating-point value.</summary>
    Private Function TipoDatoInVirgolaMobile() As Boolean
        Return StringaNonNull(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), "Float") = "True"
    End Function

    ''' <summary>The ECU stores the most significant byte first (the device's Microchip MC_LSBMSB off).</summary>
    Private Function FormatoBigEndian() As Boolean
        Return DeviceDataSet.Tables.Contains("Microchip") AndAlso DeviceDataSet.Tables("Microchip").Rows.Count > 0 AndAlso StringaNonNull(DeviceDataSet.Tables("Microchip").Rows(0), "MC_LSBMSB") <> "True"
    End Function

    ''' <summary>The search box emptied.</summary>
    Private Sub ResetRicercato()
        RICERCATO_Channel.Text = ""
    End Sub

    ''' <summary>Set while channels take the fields of another (the inheritance dialog is open).</summary>
    Private EREDITARIETA_DALLA_GRIGLIA As Boolean
    Private AvoidSelectedIndexChanged As Boolean
    ''' <summary>The logger fields are offered when the device has its data logger table.</summary>
    Private Function LoggerModificabile() As Boolean
        Return DeviceDataSet.Tables.Contains("TabDatalogger")
    End Function

    ''' <summary>With an ELF, the channel's address, size and sign taken again from its ELF variable; aggiornati tells whether that changed it.</summary>
    Private Sub AllineaCampiELF(ByVal conElf As Boolean, ByVal riga As DataRow, ByRef aggiornati As Boolean)
        Dim prima As Object() = riga.ItemArray
        If conElf Then AggiornaSimboli(riga)
        aggiornati = Not prima.SequenceEqual(riga.ItemArray)
    End Sub

    ''' <summary>The grid's edit ended and written into the channel.</summary>
    Private Sub RiportaValoriControlliSuDataRow(ByVal griglia As DataGridView)
        griglia.EndEdit()
        If ChannelsNavigator.BindingSource IsNot Nothing Then ChannelsNavigator.BindingSource.EndEdit()
    End Sub

    ''' <summary>The grid's columns fitted to what they show.</summary>
    Private Sub AdattaGriglia(ByVal griglia As DataGridView, ByVal pannello As Control)
        griglia.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

    ''' <summary>The channels table holds changes not saved yet.</summary>
    Private Function VerificaModificheCanali() As Boolean
        Return DeviceDataSet.Tables("Channels").GetChanges() IsNot Nothing
    End Function

    ''' <summary>The device marked changed when its channels changed.</summary>
    Private Sub ImpostaModificheCanali(ByVal modificati As Boolean)
        If modificati Then SetChangedflag(True)
    End Sub

    ''' <summary>The channels' groups are handled when the device has a groups table.</summary>
    Private ReadOnly Property GruppiAbilitati As Boolean
        Get
            Return DeviceDataSet.Tables.Contains("Groups")
        End Get
    End Property

    ''' <summary>A value that is no number shown in red (the bar's text and back colours).</summary>
    Private Sub LimitaAlCampoNumerico(ByRef testo As String, ByRef colore As Color, ByRef sfondo As Color)
        Dim numero As Double
        If Not Double.TryParse(testo, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, numero) Then colore = Color.Red
    End Sub

    ''' <summary>The grid and the navigator shown on the device's Channels table.</summary>
    Public Sub RiempiDataGridCanali()
        CollegaNavigatore(ChannelsNavigator, "Channels")
        ChannelsNavigator.Enabled = ChannelsNavigator.BindingSource IsNot Nothing
        If CHANNELS_ALL.DataSource IsNot ChannelsNavigator.BindingSource Then CHANNELS_ALL.DataSource = ChannelsNavigator.BindingSource
    End Sub

    ''' <summary>The grid and the navigator shown again from the table.</summary>
    Private Sub AggiornaBindingCanali(ByVal ricarica As Boolean)
        RiempiDataGridCanali()
        If ricarica Then ChannelsNavigator.BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>Channel indice (base 0) made current: the navigator's position and the grid's row.</summary>
    Public Sub VisualizzaCanale(ByVal indice As Integer, Optional ByVal ricarica As Boolean = False)
        RiempiDataGridCanali()
        If indice < 0 OrElse indice >= ChannelsNavigator.BindingSource.Count Then Exit Sub
        IndiceRecordCanaleCorrenteBase0 = indice
        ChannelsNavigator.BindingSource.Position = indice
        If ricarica Then ChannelsNavigator.BindingSource.ResetCurrentItem()
        ' Only the row changes: the column stays the one the user chose.
        Dim cella As DataGridViewCell = CHANNELS_ALL.CurrentCell
        If indice < CHANNELS_ALL.Rows.Count AndAlso CHANNELS_ALL.Columns.Count > 0 AndAlso (cella Is Nothing OrElse cella.RowIndex <> indice) Then CHANNELS_ALL.CurrentCell = CHANNELS_ALL.Rows(indice).Cells(If(cella Is Nothing, CHANNELS_ALL.FirstDisplayedScrollingColumnIndex, cella.ColumnIndex))
        MostraCanaleSullaBarra(CType(ChannelsNavigator.BindingSource.Current, DataRowView).Row)
    End Sub

    ''' <summary>The bar's groups, as built by the constructor.</summary>
    Private BarGroups As Dictionary(Of Integer, ValnoTix.Types.propertyGroup)

    ''' <summary>The current channel's fields shown on the bar: each text, label and check box item from the row's column of its name.</summary>
    Private Sub MostraCanaleSullaBarra(ByVal riga As DataRow)
        If BarGroups Is Nothing Then Exit Sub
        For Each gruppo As ValnoTix.Types.propertyGroup In BarGroups.Values
            For Each item As KeyValuePair(Of Integer, ValnoTix.Types.propertyItem) In gruppo.ItemDictionary
                If Not riga.Table.Columns.Contains(item.Value.Name) Then Continue For
                Select Case item.Value.PropertyItemType
                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT, ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL
                        ChannelsBar.ChangeItem(item.Key, Nothing, StringaNonNull(riga, item.Value.Name))
                    Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX
                        ChannelsBar.ChangeItem(item.Key, Nothing, Not IsDBNull(riga(item.Value.Name)) AndAlso CBool(riga(item.Value.Name)))
                End Select
            Next
        Next
    End Sub

    ''' <summary>Suspends (True) or restores the grid's and navigator's change events; gives back whether they were suspended.</summary>
    Private Function SospendiEventiCanali(ByVal sospendi As Boolean) As Boolean
        SospendiEventiCanali = Not bindingEnabled
        bindingEnabled = Not sospendi
        If ChannelsNavigator.BindingSource IsNot Nothing Then ChannelsNavigator.BindingSource.RaiseListChangedEvents = Not sospendi
    End Function

    ''' <summary>The grid read-only while an add or delete runs.</summary>
    Private Sub DisabilitaModifiche(ByVal griglia As DataGridView)
        griglia.EndEdit()
        griglia.ReadOnly = True
    End Sub

    ''' <summary>The grid made editable again and the change of table tabella marked for saving.</summary>
    Private Sub UpdateRecord(ByVal aggiunto As Boolean, ByVal segna As Boolean, ByVal tabella As String, ByVal accetta As Boolean, ByVal modificabile As Boolean)
        CHANNELS_ALL.ReadOnly = Not modificabile
        If accetta Then DeviceDataSet.Tables(tabella).AcceptChanges()
        If segna OrElse DeviceDataSet.Tables(tabella).GetChanges IsNot Nothing Then SetChangedflag(True)
    End Sub

    ''' <summary>The first selected channel of the grid made current.</summary>
    Private Sub AggiornaSelezioneCanali()
        If CHANNELS_ALL.SelectedCells.Count > 0 Then VisualizzaCanale(CHANNELS_ALL.SelectedCells(0).RowIndex)
    End Sub

    ''' <summary>The grid's columns sized to their contents.</summary>
    Private Sub AggiornaColonneCanali()
        CHANNELS_ALL.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

    ''' <summary>The grid's headers in the language chosen.</summary>
    Private Sub AggiornaIntestazioniCanali()
        For Each colonna As DataGridViewColumn In CHANNELS_ALL.Columns
            colonna.HeaderText = NomeCampoTradotto("Channels", colonna.DataPropertyName)
        Next
    End Sub

    ''' <summary>The current channel's fields taken again from its ELF variable (the bar's command).</summary>
    Private Sub UpdateProprietàLocali()
        If IndiceRecordCanaleCorrenteBase0 < 0 Then Exit Sub
        Dim aggiornati As Boolean
        AllineaCampiELF(Using_ELF_For_Validation, DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), aggiornati)
        If aggiornati Then SetChangedflag(True) : VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, True)
    End Sub

    ''' <summary>The grid's pending edit ended before a channel's value is written from the bar.</summary>
    Private Sub ClearNeedListChild(ByVal griglia As DataGridView)
        griglia.EndEdit()
    End Sub

    ''' <summary>The current channel shown again from its row.</summary>
    Private Sub SD10s_CHANNELS_UPDATENEEDLIST(ByVal ricarica As Boolean)
        VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, ricarica)
    End Sub

    ''' <summary>The channels grid drawn again.</summary>
    Private Sub SD10s_CHANNELS_UPDATENEEDLIST_ALL(ByVal griglia As DataGridView)
        griglia.Refresh()
    End Sub

    ''' <summary>The device marked changed when its channels changed.</summary>
    Private Sub UpdateDB()
        ImpostaModificheCanali(VerificaModificheCanali())
    End Sub

    ''' <summary>The channel's text boxes shown again from its row.</summary>
    Private Sub RiempiCaselleTestoNonNumericheOCancellaENormalizzaCaselleTestoNumeriche()
        If ChannelsNavigator.BindingSource IsNot Nothing Then ChannelsNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>The groups the channel names added to the device's groups where it lacks them; cambiato tells whether that changed it.</summary>
    Private Sub GestisciItemGruppiParent_Code(ByVal abilitati As Boolean, ByVal riga As DataRow, ByRef cambiato As Boolean)
        If Not abilitati OrElse Not riga.Table.Columns.Contains("GroupID") Then Exit Sub
        Dim gruppi As DataTable = DeviceDataSet.Tables("Groups")
        For Each id As String In StringaNonNull(riga, "GroupID").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            If gruppi.Select("ID='" & id.Replace("'", "''") & "'").Length = 0 Then
                Dim nuovo As DataRow = gruppi.NewRow
                nuovo("ID") = id
                gruppi.Rows.Add(nuovo)
                cambiato = True
            End If
        Next
    End Sub

    ''' <summary>The channel's group list without repeats; cambiato tells whether that changed it.</summary>
    Private Sub GestisciItemGruppiChild_Code(ByVal abilitati As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByRef cambiato As Boolean)
        If Not abilitati OrElse Not riga.Table.Columns.Contains("GroupID") Then Exit Sub
        Dim tenuti As String = String.Join(";", StringaNonNull(riga, "GroupID").Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Distinct())
        If tenuti <> StringaNonNull(riga, "GroupID") Then riga("GroupID") = tenuti : cambiato = True
    End Sub

    ''' <summary>The channels grid drawn again.</summary>
    Private Sub AggiornaGraficoCanali()
        CHANNELS_ALL.Refresh()
    End Sub

    ''' <summary>The grid's check-box and combo edits written into the row at once; the device then marked changed.</summary>
    Private Sub CheckAllPropertiesModify(ByVal griglia As DataGridView)
        If griglia.IsCurrentCellDirty Then griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
        ImpostaModificheCanali(VerificaModificheCanali())
    End Sub

    Private Sub GridSaveLastCellCheckCheckBoxAndComboBox(ByVal griglia As DataGridView, ByVal e As DataGridViewCellMouseEventArgs)
        CheckAllPropertiesModify(griglia)
    End Sub

    ''' <summary>A cell's edit allowed as the device list allows the device's.</summary>
    Private Sub PreparaModificaCella(ByRef griglia As DataGridView)
        griglia.ReadOnly = Not ModificaAbilitata
    End Sub

    ''' <summary>Delete removes the current channel, as the navigator's delete does.</summary>
    Private Sub GridKeyDown(ByVal griglia As DataGridView, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Delete AndAlso Not griglia.IsCurrentCellInEditMode AndAlso ChannelsNavigator_DeleteItem.Enabled Then DeleteRowFromChannels() : e.Handled = True
    End Sub

    ''' <summary>A cell drawn as the grid draws it.</summary>
    Private Sub GridPaint(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs)
        e.Paint(e.ClipBounds, DataGridViewPaintParts.All)
        e.Handled = True
    End Sub

    ''' <summary>The default value converted in the scale's floating-point form (a floating-point channel) rather than as an integer of the channel's size.</summary>
    Private Function GetAllow100Per100() As Boolean
        Return TipoDatoInVirgolaMobile()
    End Function

    ''' <summary>The current channel is signed.</summary>
    Private Function SignedCheck100Per100() As Boolean
        Return StringaNonNull(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), "Signed") = "True"
    End Function

    ''' <summary>The dialogs the window opened closed before the current channel is rebuilt.</summary>
    Private Sub CloseAllToolWindows()
        For Each finestra As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Owner IsNot Nothing AndAlso f.Owner Is FindForm()).ToList()
            finestra.Close()
        Next
    End Sub

    ''' <summary>The grid's column headers shown or hidden, each click the other way.</summary>
    Private Function LeggiModalitaVisualizzazione() As Boolean
        Return Not CHANNELS_ALL.ColumnHeadersVisible
    End Function

    Private Sub ImpostaModalitaVisualizzazione(ByVal intestazioni As Boolean)
        CHANNELS_ALL.ColumnHeadersVisible = intestazioni
    End Sub

    ''' <summary>The default value's items are shown in the advanced mode.</summary>
    Private Function LivelloVisibilitaDefault() As Integer
        Return If(ModalitaAvanzata, 1, 0)
    End Function

    ''' <summary>The rows drawn again once channels were added.</summary>
    Private Sub AlarmsEndOfFill()
        CHANNELS_ALL.Refresh()
    End Sub

    ''' <summary>The channel's default value written as 0 when its row has none.</summary>
    Private Sub RiempiDefaultCanale()
        Dim riga As DataRow = DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)
        If riga.Table.Columns.Contains("Default") AndAlso IsDBNull(riga("Default")) Then riga("Default") = 0
    End Sub

    ''' <summary>The channel row checked again against the ELF after it took another channel's fields.</summary>
    Private Sub ValidatoDiConseguenzaAutomatica(ByVal automatica As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByVal segna As Boolean)
        If automatica AndAlso Using_ELF_For_Validation Then AggiornaSimboli(riga)
    End Sub

    Private Sub AggiornaStatoRigaCanale(ByVal riga As DataRow, ByVal aggiornati As Boolean)
        If aggiornati Then SetChangedflag(True)
    End Sub

    ''' <summary>The grid's change events suspended (True) or restored.</summary>
    Private Sub DisabilitaEventiGriglia(ByVal disabilita As Boolean)
        bindingEnabled = Not disabilita
    End Sub

    ''' <summary>The time of the check (data takes it).</summary>
    Private Function baseEndInit(ByRef data As Date) As String
        data = Date.Now
        Return data.ToString
    End Function

    ''' <summary>Table tabella's rows checked against the device's ELF and the grid shown again.</summary>
    Private Sub CaricaDB_SuCMemTable(ByVal tempo As String, ByVal domanda As Boolean, ByVal report As Boolean, ByVal tabella As String, ByVal ricarica As Boolean, ByVal segna As Boolean)
        Dim dataElf As Date
        If Using_ELF_For_Validation Then ChannelsModule.ValidateElfVariables(ChannelsModule.GetElfFileName(dataElf), domanda, report, tabella, False, segna)
        AggiornaBindingCanali(ricarica)
    End Sub

    ''' <summary>The grid's selected channel made current.</summary>
    Private Sub ScegliLaCategoriaCorrente_Code()
        AggiornaSelezioneCanali()
    End Sub

    ''' <summary>Around the links list: the grid's edit ended before it opens (dopo False), the channel shown again after it closes.</summary>
    Private Sub PreparaFormLink(ByVal conCanale As Boolean, ByVal dopo As Boolean)
        If Not dopo Then RiportaValoriControlliSuDataRow(CHANNELS_ALL) Else If conCanale Then VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, True)
    End Sub

End Class
End Namespace
