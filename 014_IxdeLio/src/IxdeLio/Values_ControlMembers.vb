Imports CalneZa
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class Values_Control

    ''' <summary>Set while the panel rewrites its fields from the current record: the record's own change events wait.</summary>
    Private flag_dataSetChanging As Boolean

    ''' <summary>Sets the flag above and gives back its value before.</summary>
    Private Function SetFlagDataSetChanging(ByVal valore As Boolean) As Boolean
        Dim prima As Boolean = flag_dataSetChanging
        flag_dataSetChanging = valore
        Return prima
    End Function

    ''' <summary>The scaling ID of a record of the values (its column prefisso &amp; ScalingID).</summary>
    Private Function ScalingIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "ScalingID")
    End Function

    ''' <summary>The formula ID of a record of the values (its column prefisso &amp; FormulaID).</summary>
    Private Function FormulaIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "FormulaID")
    End Function

    ''' <summary>The type code of a record of the values (its Type column).</summary>
    Private Function Leggi_Il_TypeCodeNumber(ByVal riga As DataRow) As Integer
        Return CInt(riga("Type"))
    End Function

    ''' <summary>The checksum subtype of a record of the values (its SubType column).</summary>
    Private Function Leggi_Il_SubTypeCodeNumber(ByVal riga As DataRow) As Integer
        Return CInt(riga("SubType"))
    End Function

    ''' <summary>The grid's cell being edited committed into its record.</summary>
    Private Sub ComunicaAValuesAll_COMMIT_IN_MODIFY(ByVal griglia As DataGridView)
        If griglia.IsCurrentCellDirty Then griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
        griglia.EndEdit()
    End Sub

    ''' <summary>
    ''' A new record of the table for the current calibration type (each field its default), made current; the device is
    ''' marked changed.
    ''' </summary>
    Private Sub AggiungiRecord(ByVal nomeTabella As String)
        Dim riga As DataRow = DeviceDataSet.Tables(nomeTabella).NewRow
        RiempiCampiVuoti(riga)
        If riga.Table.Columns.Contains("CalibrationTypeID") Then riga("CalibrationTypeID") = CurrentCalibrationTypeID
        DeviceDataSet.Tables(nomeTabella).Rows.Add(riga)
        Values_Navigator.BindingSource.Position = Values_Navigator.BindingSource.Count - 1
        SetChangedflag(True)
        CambiaRecordSecco()
    End Sub

    ''' <summary>The bar's Signed item (8): the current record's Signed column.</summary>
    Private Function TipoEncoding() As Boolean
        Return CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Signed"))
    End Function

    ''' <summary>The bar's Float item (9): the current record's Float column.</summary>
    Private Function TipoVar() As Boolean
        Return CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Float"))
    End Function

    ''' <summary>The panel's search box starts empty.</summary>
    Private Sub InitSearchControl(ByVal pannello As Control)
        RICERCATO_Value.Text = ""
    End Sub

    ''' <summary>The navigator's tool tip: today's day of the week (the day its records are edited on).</summary>
    Private Sub SetDayOfTheWeekToComponent(ByVal navigatore As BindingNavigator)
        navigatore.ShowItemToolTips = True
        navigatore.Items(0).ToolTipText = Date.Today.ToString("dddd")
    End Sub

    ''' <summary>The panel laid out again after a change of its records.</summary>
    Private Sub SetLayoutNeeded()
        VALUES_ALL.Invalidate()
        PerformLayout()
    End Sub

    ''' <summary>A record's change shown: the grid and panel laid out again.</summary>
    Private Sub RichiamaSalvataggioLayout()
        SetLayoutNeeded()
    End Sub

    ''' <summary>The cells marked changed (VerificaModificheGriglia) shown plain again.</summary>
    Private Sub SetAllColumnTypeModifiedToDefault(ByVal griglia As DataGridView)
        For Each riga As DataGridViewRow In griglia.Rows
            For Each cella As DataGridViewCell In riga.Cells
                If cella.HasStyle Then cella.Style.ForeColor = Color.Empty
            Next
        Next
    End Sub

    ''' <summary>The values checked against the device's ELF again (the window's validation).</summary>
    Private Sub Refresh_Validate_Values()
        If ElfClassObject Is Nothing Then Exit Sub
        For Each riga As DataRow In DeviceDataSet.Tables("CalibrationValues").Rows
            If riga.RowState = DataRowState.Deleted Then Continue For
            riga.ClearErrors()
            If Not ElfClassObject.VariableMap.ContainsKey(StringaNonNull(riga, "FactoryName")) Then riga.SetColumnError("FactoryName", "ELF")
        Next
        VALUES_ALL.Invalidate()
    End Sub


    ''' <summary>The panel made read-only (or editable again); gives back whether it was read-only.</summary>
    Private Function SetAllFormsUserControlsReadOnly(ByVal solaLettura As Boolean) As Boolean
        Dim prima As Boolean = VALUES_ALL.ReadOnly
        VALUES_ALL.ReadOnly = solaLettura
        ValuesBar.Enabled = Not solaLettura
        Return prima
    End Function

    ''' <summary>The record part of the panel shown only while values of the current calibration type remain.</summary>
    Private Sub NotificaCheStiAltAccorgendo(ByVal ciSonoValori As Boolean)
        MainSplitContainer.Visible = ciSonoValori
    End Sub

    ''' <summary>The values' filter (by name): nothing in the editor switches it on.</summary>
    Private NotInheritable Class DatabaseLogin
        Public Shared FiltroValuesAttivo As Boolean
    End Class

    ''' <summary>The name of the last value that has one.</summary>
    Private Function lastNotEmptyCalibrationValueInternalName(ByRef data As Date) As String
        Dim righe As DataRow() = DeviceDataSet.Tables("CalibrationValues").Select("FactoryName <> ''")
        If righe.Length = 0 Then Return ""
        Return StringaNonNull(righe(righe.Length - 1), "FactoryName")
    End Function

    ''' <summary>The values' list filtered again on the name given.</summary>
    Private Sub RilanciaFiltroSuDataTable(ByVal nome As String, ByVal esatto As Boolean, ByVal soloAttivi As Boolean, ByVal nomeTabella As String, ByVal tutti As Boolean, ByVal mantieniPosizione As Boolean)
        Values_Navigator.BindingSource.Filter = "CalibrationTypeID='" & CurrentCalibrationTypeID.Replace("'", "''") & "' AND FactoryName LIKE '" & nome.Replace("'", "''") & "*'"
    End Sub

    ''' <summary>The values' list read again from its table.</summary>
    Private Sub MakeCalibrationValueList()
        Values_Navigator.BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>The scaling lists of the values (the panel's own): the grid on the navigator's record, the scaling item usable as the filter allows.</summary>
    Private ReadOnly Property ListeCalibrazione As Values_Control
        Get
            Return Me
        End Get
    End Property

    Private Sub CompletaListaDaNavigatorePartendoDaIDVoluta()
        Setta_e_valuta_SelectSuSelectedCalibrationScaling()
    End Sub

    Private Sub AbilitaListaScaling(ByVal filtroAttivo As Boolean)
        ValuesBar.ChangeItem(20, , , , filtroAttivo)
    End Sub

    Private Sub MakeCalibrationValuesSELECTSCALINGControlList()
        CambiaRecordSecco()
    End Sub

    ''' <summary>The grid's current row on the navigator's record.</summary>
    Private Sub Setta_e_valuta_SelectSuSelectedCalibrationScaling()
        Dim posizione As Integer = Values_Navigator.BindingSource.Position
        If posizione >= 0 AndAlso posizione < VALUES_ALL.Rows.Count AndAlso VALUES_ALL.FirstDisplayedScrollingColumnIndex >= 0 Then VALUES_ALL.CurrentCell = VALUES_ALL.Rows(posizione).Cells(VALUES_ALL.FirstDisplayedScrollingColumnIndex)
    End Sub

    ''' <summary>The bar's increment (step) items usable or not; gives back whether they were.</summary>
    Private Function GestioneIncrizzamento(ByVal abilita As Boolean) As Boolean
        Dim prima As Boolean = Incrementabile
        Incrementabile = abilita
        Return prima
    End Function
    Private Incrementabile As Boolean

    ''' <summary>The extended role (the values' ASAP2 export flag): the interface's permission key's right, as the memory map reads it.</summary>
    Private NotInheritable Class Main
        Public Shared ReadOnly Property RoleExtendedEnabled As Boolean
            Get
                Using chiave As New DorroLio.XMLClass
                    Return chiave.UtenteAbilitato
                End Using
            End Get
        End Property
    End Class

    ''' <summary>The current record's change shown in the grid.</summary>
    Private Sub AggiornaStatoModifiche()
        VALUES_ALL.Invalidate()
    End Sub

    ''' <summary>The panel's record editor: the panel itself.</summary>
    Private ReadOnly Property EditorPanel As Control
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The bar's name item (0) on the current record's name.</summary>
    Private Sub AggiornaTitoloBarra()
        ValuesBar.ChangeItem(0, , StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "FactoryName"))
    End Sub

    ''' <summary>The navigator's current record's type code, as text.</summary>
    Private Sub LeggiTipo(ByVal navigatore As BindingNavigator, ByRef tipo As String)
        tipo = StringaNonNull(CType(navigatore.BindingSource.Current, DataRowView).Row, "Type")
    End Sub

    ''' <summary>A type code's name in the values' type list, else the code itself.</summary>
    Private Function ELFVarSizeToDBType(ByVal tipo As Integer) As String
        Dim indice As Integer = TypeIDList.IndexOf(tipo)
        If indice >= 0 AndAlso indice < TypeNameList.Count Then Return CStr(TypeNameList(indice))
        Return CStr(tipo)
    End Function

    ''' <summary>The bar's items 8 and 9 for the current record: its Signed and Float columns (a float's limits are the user's).</summary>
    Private Function CurrentRecordIsInteger() As Boolean
        Return TipoEncoding()
    End Function

    Private Function CurrentRecordInheritsLimits() As Boolean
        Return TipoVar()
    End Function

    ''' <summary>The bar's scaling items on the current record.</summary>
    Private Sub LoadingCore_MAIN(ByVal nomeTabella As String, ByVal navigatore As BindingNavigator, ByVal griglia As DataGridView, ByVal prefisso As String)
        UpdateValuesBarFromCurrentRecord()
    End Sub

    ''' <summary>The bar's scaling item light blue while the record's values follow a formula.</summary>
    Private Sub LoadingCore_SetFondoAzzurro(ByVal nomeTabella As String, ByVal navigatore As BindingNavigator, ByVal griglia As DataGridView, ByVal prefisso As String)
        If FormulaIDFromRow(CType(navigatore.BindingSource.Current, DataRowView).Row, prefisso) <> "" Then
            ValuesBar.ChangeItem(20, , , , , , , Color.LightBlue)
        Else
            ValuesBar.ChangeItem(20, , , , , , , ValuesBar.EnabledControlBackColor)
        End If
    End Sub

    ''' <summary>An address range of the device (a memory area: its ID, first and last address).</summary>
    Private Structure NEW_AndOnlyCode_LimitiDati
        Public Limiti As String
        Public Min As Long
        Public Max As Long
    End Structure

    ''' <summary>The ID of the memory area that holds the bootloader's values.</summary>
    Private Const s_IndirizziBootloader As String = "Bootloader"

    ''' <summary>The device's memory areas (MemoryMap: ID, XA_AMMStartAddress, XA_AMMStopAddress).</summary>
    Private Sub GetLimitiDBBootloader(ByVal limiti As List(Of NEW_AndOnlyCode_LimitiDati))
        For Each riga As DataRow In DeviceDataSet.Tables("MemoryMap").Rows
            If riga.RowState = DataRowState.Deleted Then Continue For
            limiti.Add(New NEW_AndOnlyCode_LimitiDati With {.Limiti = StringaNonNull(riga, "ID"),
                       .Min = CLng(ValTollerante_EsaDecSeparatori(StringaNonNull(riga, "XA_AMMStartAddress"), False)),
                       .Max = CLng(ValTollerante_EsaDecSeparatori(StringaNonNull(riga, "XA_AMMStopAddress"), False))})
        Next
    End Sub

    ''' <summary>The panel on the device's values (navigator and grid), on its first record, when it loads.</summary>
    Private Sub InizializzaEditor()
        CollegaNavigatore(Values_Navigator, "CalibrationValues")
        If VALUES_ALL.DataSource IsNot Values_Navigator.BindingSource Then VALUES_ALL.DataSource = Values_Navigator.BindingSource
        CambiaRecordSecco()
    End Sub

    ''' <summary>The current record's values before a grid edit, which VerificaModificheGriglia compares with.</summary>
    Private StatoRigaPrimaDellaModifica As Object()

    Private Sub SalvaStatoGriglia(ByVal griglia As DataGridView)
        Dim riga As DataRow = GetRigaCorrente()
        StatoRigaPrimaDellaModifica = If(riga Is Nothing, Nothing, CType(riga.ItemArray.Clone, Object()))
    End Sub

    ''' <summary>The cells of the current row whose value the edit changed marked blue.</summary>
    Private Sub VerificaModificheGriglia(ByVal griglia As DataGridView)
        Dim riga As DataRow = GetRigaCorrente()
        If riga Is Nothing OrElse StatoRigaPrimaDellaModifica Is Nothing OrElse griglia.CurrentRow Is Nothing Then Exit Sub
        For Each cella As DataGridViewCell In griglia.CurrentRow.Cells
            Dim colonna As String = griglia.Columns(cella.ColumnIndex).DataPropertyName
            If riga.Table.Columns.Contains(colonna) AndAlso Not Object.Equals(riga(colonna), StatoRigaPrimaDellaModifica(riga.Table.Columns(colonna).Ordinal)) Then cella.Style.ForeColor = Color.Blue
        Next
    End Sub

    ''' <summary>The record of the grid's current row.</summary>
    Private Function GetRigaCorrente() As DataRow
        If VALUES_ALL.CurrentRow Is Nothing OrElse VALUES_ALL.CurrentRow.DataBoundItem Is Nothing Then Return Nothing
        Return CType(VALUES_ALL.CurrentRow.DataBoundItem, DataRowView).Row
    End Function

    ''' <summary>A grid edit written into its record.</summary>
    Private Sub ApplicaModificheRiga(ByVal riga As DataRow)
        If riga IsNot Nothing Then riga.EndEdit()
    End Sub

    ''' <summary>The record's groups shown again.</summary>
    Private Sub AggiornaAlbero()
        ModifyVarGroupLink(Values_Navigator, Values_Groups, "", "")
    End Sub

    ''' <summary>A value's size checked again after it was changed outside the bar (the grid, another editor).</summary>
    Public Sub CambiaNbyteDaEditoreEsterno()
        If Values_Navigator.BindingSource.Current IsNot Nothing Then VerificaNByteSingleCalibrationValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
    End Sub

    Private Sub AggiornaColoriGriglia(ByVal griglia As DataGridView)
        ColorZeroAndScaledValuesDataGridView(griglia)
    End Sub

    ''' <summary>Delete in the grid deletes the selected values.</summary>
    Private Sub GestisciTastiGriglia(ByVal griglia As DataGridView, ByVal tasto As KeyEventArgs)
        If tasto.KeyCode = Keys.Delete AndAlso Not griglia.IsCurrentCellInEditMode Then
            EliminaValore()
            tasto.Handled = True
        End If
    End Sub

    ''' <summary>The current record's value settings (its Var_ columns) given to the other selected records.</summary>
    Private Sub EreditaValori(ByVal nomeTabella As String, ByVal griglia As DataGridView)
        Dim origine As DataRow = GetRigaCorrente()
        If origine Is Nothing Then Exit Sub
        For Each riga As DataGridViewRow In griglia.SelectedRows
            Dim destinazione As DataRow = CType(riga.DataBoundItem, DataRowView).Row
            If destinazione Is origine Then Continue For
            For Each colonna As DataColumn In origine.Table.Columns
                If colonna.ColumnName.StartsWith("Var_") AndAlso Not Object.Equals(destinazione(colonna), origine(colonna)) Then destinazione(colonna) = origine(colonna) : SetChangedflag(True)
            Next
        Next
    End Sub

    ''' <summary>The row's limits worked out again after its size or type changed.</summary>
    Private Sub Carica_DatiFω(ByVal riga As DataRow)
        RicalcolaLimitiRiga(riga)
    End Sub

    Private Sub CambioTipoFω()
        UpdateValuesBarFromCurrentRecord()
    End Sub

    ''' <summary>The shared axes are being prepared (nothing in the editor does it): the grid keeps its order.</summary>
    Private CommonPeparazioneAx As Boolean

    ''' <summary>The grid's columns sortable by a click (False) or not (True); gives back whether they were not.</summary>
    Private Function GrigliaNonOrdinata(ByVal nonOrdinata As Boolean) As Boolean
        Dim prima As Boolean = VALUES_ALL.Columns.Count > 0 AndAlso VALUES_ALL.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        For Each colonna As DataGridViewColumn In VALUES_ALL.Columns
            colonna.SortMode = If(nonOrdinata, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
        Next
        Return prima
    End Function

    ''' <summary>The delete button usable while the list has records.</summary>
    Private Sub AbilitaDisabilita_Elementi_DaFiltroRecord()
        Values_Pulsante_Elimina.Enabled = Values_Navigator.BindingSource IsNot Nothing AndAlso Values_Navigator.BindingSource.Count > 0
    End Sub

    ''' <summary>Whether any value is marked for export (its Exportable column).</summary>
    Private Function VerificaSePresenzaAlmenoUnParametroConComportamentoEsportaInFile() As Boolean
        Return DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Exportable") AndAlso DeviceDataSet.Tables("CalibrationValues").Select("Exportable = True").Length > 0
    End Function

    ''' <summary>The device's groups offered for linking.</summary>
    Private Sub FiltroCalibrationValuesGroup(ByVal griglia As DataGridView)
        If DeviceDataSet.Tables.Contains("Groups") Then griglia.DataSource = DeviceDataSet.Tables("Groups")
    End Sub

    ''' <summary>The grid's check-box columns editable in place, the others through the bar.</summary>
    Private Sub VariablesGrid_checkEnabledColumnValue(ByVal griglia As DataGridView, ByVal pannello As Control)
        For Each colonna As DataGridViewColumn In griglia.Columns
            colonna.ReadOnly = Not TypeOf colonna Is DataGridViewCheckBoxColumn
        Next
    End Sub

    ''' <summary>The values of another device added: the ELF variables picked from the editor's ELF.</summary>
    Private Sub CaricaParametriDaDispositivo(ByVal nomeTabella As String)
        ScegliVariabiliElf(nomeTabella, FindForm())
        CambiaRecordSecco()
    End Sub

    ''' <summary>The number of values shown beside the navigator.</summary>
    Private Sub VisualizzaNPartNumerToolstrip()
        ToolStripLabel1.Text = CStr(Values_Navigator.BindingSource.Count)
    End Sub

    ''' <summary>The values' order (ICalIndex, where the table has it) written again after a sort.</summary>
    Private Sub RinominaFigliICalIndexCalibrationValuesTabPages()
        Dim tabella As DataTable = DeviceDataSet.Tables("CalibrationValues")
        If Not tabella.Columns.Contains("ICalIndex") Then Exit Sub
        For i As Integer = 0 To tabella.Rows.Count - 1
            tabella.Rows(i)("ICalIndex") = i
        Next
    End Sub

    ''' <summary>The grid's context menu offered on a record; True when the grid has one current.</summary>
    Private Function VariablesGrid_Values_ShowContextMenuStrip() As Boolean
        VALUES_ALL.ContextMenuStrip = If(VALUES_ALL.CurrentRow Is Nothing, Nothing, ContextMenuStrip_Values)
        Return VALUES_ALL.CurrentRow IsNot Nothing
    End Function




    ''' <summary>The grid in the table's order (rows by parameter number), its sort dropped.</summary>
    Private Sub GrigliaOrdinataPerNumeroParametro(ByVal griglia As DataGridView)
        Values_Navigator.BindingSource.RemoveSort()
    End Sub

    Private Function GetCalibrationType(ByVal riga As DataRow) As Integer
        Return Leggi_Il_TypeCodeNumber(riga)
    End Function

    ''' <summary>A value whose size is 0 shown grey, one whose edit limits are narrower than its range shown blue.</summary>
    Private Sub ColorZeroAndScaledValuesDataGridView(ByVal griglia As DataGridView)
        For Each rigaGriglia As DataGridViewRow In griglia.Rows
            Dim vista As DataRowView = TryCast(rigaGriglia.DataBoundItem, DataRowView)
            If vista Is Nothing Then Continue For
            Dim riga As DataRow = vista.Row
            If CInt(Val(StringaNonNull(riga, "NByte"))) = 0 Then
                rigaGriglia.DefaultCellStyle.BackColor = Color.LightGray
            ElseIf DoubleNonNull(riga, "Var_MinEdit") <> DoubleNonNull(riga, "Var_Min") OrElse DoubleNonNull(riga, "Var_MaxEdit") <> DoubleNonNull(riga, "Var_Max") Then
                rigaGriglia.DefaultCellStyle.BackColor = Color.LightSteelBlue
            Else
                rigaGriglia.DefaultCellStyle.BackColor = Color.Empty
            End If
        Next
    End Sub

End Class
End Namespace
