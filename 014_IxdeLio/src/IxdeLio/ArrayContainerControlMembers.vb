Imports CalneZa
Imports CalneZa.StringModule
Imports CalneZa.DataSetUtilitiesModule
Namespace IxdeLio
Partial Public Class ArrayContainerControl

    ''' <summary>The type lists of each array kind (the menu file's CalibrationObjectType rows, FilterTable).</summary>
    Private _dsTipiVariabileArray, _dsTipiArray1D, _dsTipiArray2D, _dsTipiArrayHibrid As DataTable

    ''' <summary>The type code of an array's record (its Type column).</summary>
    Private Function GetIDType_DataRow(ByVal riga As DataRow) As Integer
        Return CInt(riga("Type"))
    End Function

    ''' <summary>
    ''' The panel's refresh guard and lock (set while it rewrites its fields from a record), the grid's refresh after an
    ''' equispaced change, and the device's memory areas an array's address must fall in.
    ''' </summary>
    Private NotInheritable Class EditorGeneral
        Public Shared StopCambiaRecord As Boolean
        Private Shared Blocco As Boolean

        ''' <summary>Sets the lock and gives back its value before.</summary>
        Public Shared Function ImpostaBlocco(ByVal valore As Boolean) As Boolean
            Dim prima As Boolean = Blocco
            Blocco = valore
            Return prima
        End Function

        Public Shared Sub RefreshGridLBArray(ByVal tutte As Boolean)
            For Each pannello As ArrayContainerControl In {GetCalibrationSharedAxesControl(), GetCalibrationCurvesControl(), GetCalibrationMapsControl(), GetCalibrationCuboidsControl()}
                If pannello IsNot Nothing Then pannello.ARRAY_ALL.Invalidate()
            Next
        End Sub

        ''' <summary>A memory area of the device: its ID, first and last address.</summary>
        Public Structure EntryPoint_Data
            Public ident_name As String
            Public Start_addr_4Hex As Long
            Public End_addr_4Hex As Long
        End Structure

        ''' <summary>The device's memory areas (MemoryMap: ID, XA_AMMStartAddress, XA_AMMStopAddress).</summary>
        Public Shared Sub GetEntryPointRecords(ByVal aree As List(Of EntryPoint_Data))
            For Each riga As DataRow In DeviceDataSet.Tables("MemoryMap").Rows
                If riga.RowState = DataRowState.Deleted Then Continue For
                aree.Add(New EntryPoint_Data With {.ident_name = StringaNonNull(riga, "ID"),
                         .Start_addr_4Hex = CLng(ValTollerante_EsaDecSeparatori(StringaNonNull(riga, "XA_AMMStartAddress"), False)),
                         .End_addr_4Hex = CLng(ValTollerante_EsaDecSeparatori(StringaNonNull(riga, "XA_AMMStopAddress"), False))})
            Next
        End Sub
    End Class

    ''' <summary>Whether an ASAP3 file is being read into the device (the editor reads none).</summary>
    Private NotInheritable Class DeviceGlobals
        Public Shared ReadingAsap3File As Boolean
    End Class

    ''' <summary>
    ''' The shared device server's switches: the editor works on the device file alone (no server file version, no
    ''' validation tools of the server), so the server steps below stay off.
    ''' </summary>
    Private NotInheritable Class Variabili_globali
        Public Shared RemoteUEFileVersionSupported As Boolean
        Public Shared EnableValidationTools As Boolean
    End Class

    ''' <summary>Stand-in of the shared device server's label and field sync (no server in the editor): nothing to send.</summary>
    Private Function SetAutomatedLabelsOnDBChange(ByRef ultimoAggiornamento As Date) As String
        ultimoAggiornamento = Date.Now
        Return ""
    End Function

    Private Sub ProcessSelectFromAutomatedLabelDBList(ByVal elenco As String, ByVal a As Boolean, ByVal b As Boolean, ByVal nomeTabella As String, ByVal c As Boolean, ByVal d As Boolean)
    End Sub

    Private NotInheritable Class DBManage
        Public Shared Sub GDB_Convert_step1()
        End Sub
        Public Shared Sub GDB_Convert_step2()
        End Sub
    End Class

    Private NotInheritable Class RemoteUESharedDeviceSQL
        Public Shared Sub Import_from_DB_details()
        End Sub
        Public Shared Sub UpDateDBFieldsFromServer(ByVal versione As Boolean)
        End Sub
    End Class

    ''' <summary>The editor programs no device and works on its file (offline): the bar's edits are written into the record.</summary>
    Private Const PROGRAMMING_MODE As Boolean = False
    Private Const DISCONNETTI_SOFT As Boolean = True

    ''' <summary>Set while code writes the type box, so its change is not written back into the record.</summary>
    Private FLAG_PROGRAMMATICALLY_ENTERED_DATA As Boolean

    ''' <summary>The bar's fields filled from the navigator's record, and its groups shown.</summary>
    Private Sub popola_campi_vettore(ByVal navigatore As BindingNavigator, ByVal gruppi As DataGridView)
        Dim riga As DataRow = CType(navigatore.BindingSource.Current, DataRowView).Row
        Dim testi As New Dictionary(Of Integer, String) From {{0, "FactoryName"}, {3, "OffsetByte"}, {5, "NByte"}, {12, "NByteSingleValue"},
            {15, "VarNameL" & Trim(Str(SharedVars.extern_Selected_Language))}, {16, "DescL" & Trim(Str(SharedVars.extern_Selected_Language))}, {17, "ASAPName"}, {70, "Notes"}}
        For Each voce As KeyValuePair(Of Integer, String) In testi
            If riga.Table.Columns.Contains(voce.Value) Then ArrayBar.ChangeItem(voce.Key, , StringaNonNull(riga, voce.Value))
        Next
        Dim scelte As New Dictionary(Of Integer, String) From {{7, "UseMaxSize"}, {8, "Signed"}, {9, "Float"}, {18, "ASAP3UsesELFAddress"}, {60, "Exportable"}, {61, "Open"}}
        For Each voce As KeyValuePair(Of Integer, String) In scelte
            If riga.Table.Columns.Contains(voce.Value) Then ArrayBar.ChangeItem(voce.Key, , StringaNonNull(riga, voce.Value) = "True")
        Next
        ModifyVarGroupLink(navigatore, gruppi, "", "")
    End Sub

    ''' <summary>A breakpoint's edit limits marked when they are narrower than its range (Min, Max).</summary>
    Private Sub HighlightChangedField(ByVal bp As BpControl)
        Dim vista As DataRowView = bp.GetBindingSource
        If vista Is Nothing OrElse Not vista.Row.Table.Columns.Contains(bp.PrefissoCalibrations & "MinEdit") Then Exit Sub
        Dim riga As DataRow = vista.Row
        Dim p As String = bp.PrefissoCalibrations
        bp.BpBar.ChangeItem(22, , , , , , , If(DoubleNonNull(riga, p & "MinEdit") <> DoubleNonNull(riga, p & "Min"), Color.LightYellow, bp.BpBar.EnabledControlBackColor))
        bp.BpBar.ChangeItem(25, , , , , , , If(DoubleNonNull(riga, p & "MaxEdit") <> DoubleNonNull(riga, p & "Max"), Color.LightYellow, bp.BpBar.EnabledControlBackColor))
    End Sub

    ''' <summary>A breakpoint's count field on its record's count.</summary>
    Private Sub SpinEditChangedField(ByVal bp As BpControl)
        Dim vista As DataRowView = bp.GetBindingSource
        If vista Is Nothing OrElse Not vista.Row.Table.Columns.Contains(bp.PrefissoCalibrations & "Count") Then Exit Sub
        bp.BpBar.ChangeItem(91, , StringaNonNull(vista.Row, bp.PrefissoCalibrations & "Count"))
    End Sub

    ''' <summary>The values band's format and unit on its record's.</summary>
    Private Sub VarTypeChangedField(ByVal bp As BpControl)
        Dim vista As DataRowView = bp.GetBindingSource
        If vista Is Nothing Then Exit Sub
        If vista.Row.Table.Columns.Contains(bp.PrefissoCalibrations & "Format") Then bp.BpBar.ChangeItem(33, , StringaNonNull(vista.Row, bp.PrefissoCalibrations & "Format"))
        If vista.Row.Table.Columns.Contains(bp.PrefissoCalibrations & "Unit") Then bp.BpBar.ChangeItem(34, , StringaNonNull(vista.Row, bp.PrefissoCalibrations & "Unit"))
    End Sub

    ''' <summary>The panel's type box on its current record's type code (two digits), not written back.</summary>
    Private Sub ComboTypeChangedField(ByVal pannello As ArrayContainerControl, ByVal tabella As DataTable)
        If pannello.MyNavigator.BindingSource Is Nothing OrElse pannello.MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
        pannello.FLAG_PROGRAMMATICALLY_ENTERED_DATA = True
        pannello.ArrayTypeJocker.Text = CStr(GetIDType_DataRow(CType(pannello.MyNavigator.BindingSource.Current, DataRowView).Row)).PadLeft(2, "0"c)
        pannello.FLAG_PROGRAMMATICALLY_ENTERED_DATA = False
    End Sub

    ''' <summary>A breakpoint's bar shown again after its record's type changed.</summary>
    Private Sub MostraVariabiliModificabili(ByVal bp As BpControl)
        bp.BpBar.PropertyControlRefresh()
    End Sub

    ''' <summary>A breakpoint's reference channel (a variable of the device) checked again.</summary>
    Private Sub DataGridVariabili_Utilizzo(ByVal bp As BpControl)
        bp.TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
    End Sub

    Private Sub RefreshNavigator()
        If MyNavigator.BindingSource IsNot Nothing Then MyNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>The delete button usable while the panel has records.</summary>
    Private Sub CheckEliminaRecord(ByVal riga As DataRow)
        Array_Navigator_Elimina.Enabled = MyNavigator.BindingSource IsNot Nothing AndAlso MyNavigator.BindingSource.Count > 0
    End Sub

    ''' <summary>The panel's arrays checked against the device's ELF: a name the ELF does not hold marks the row.</summary>
    Private Sub ValidaRecordArray(ByVal griglia As DataGridView)
        If ElfClassObject Is Nothing Then Exit Sub
        For Each riga As DataRow In DeviceDataSet.Tables(NomeTabella).Rows
            If riga.RowState = DataRowState.Deleted Then Continue For
            riga.ClearErrors()
            If Not ElfClassObject.VariableMap.ContainsKey(StringaNonNull(riga, "FactoryName")) Then riga.SetColumnError("FactoryName", "ELF")
        Next
        griglia.Invalidate()
    End Sub

    Private Sub ValidaMultipleLookupNoOCU(ByVal griglia As DataGridView)
        ValidaRecordArray(griglia)
    End Sub

    Private Sub ValidazioneMappe(ByVal griglia As DataGridView)
        ValidaRecordArray(griglia)
    End Sub

    Private Sub CheckValidoCuboid(ByVal griglia As DataGridView)
        ValidaRecordArray(griglia)
    End Sub

    ''' <summary>The grid's columns set up: not sorted by a click (the table's order is the device's).</summary>
    Private Sub InizializzaDgv(ByVal pannello As ArrayContainerControl)
        For Each colonna As DataGridViewColumn In pannello.ARRAY_ALL.Columns
            colonna.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    ''' <summary>The grid's edit committed before the record is written from the bar.</summary>
    Private Sub EnableEventsOnCustomDgv(ByVal griglia As DataGridView)
        If griglia.IsCurrentCellDirty Then griglia.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>An equispaced array's breakpoints are not edited one by one: their count only (the bar's breakpoint bands follow).</summary>
    Private Sub GestisciEquispaced(ByVal aggiorna As Boolean)
        If aggiorna Then ArrayBPXCOUNTChanged()
    End Sub

    ''' <summary>The current record's row in the grid drawn bold.</summary>
    Private Sub SettaFontARecord()
        For Each riga As DataGridViewRow In ARRAY_ALL.Rows
            riga.DefaultCellStyle.Font = If(riga.Index = MyNavigator.BindingSource.Position, New Font(ARRAY_ALL.Font, FontStyle.Bold), Nothing)
        Next
    End Sub

    Private Sub AbilitaEventi_DGV_Array(ByVal griglia As DataGridView)
        griglia.Invalidate()
    End Sub

    ''' <summary>A record written from the bar: its limits follow its scalings again.</summary>
    Private Sub ControllaRecordArray(ByVal riga As DataRow)
        RicalcolaLimitiRiga(riga)
    End Sub

    ''' <summary>The type typed in the type box written into the record (its Type), the device marked changed.</summary>
    Private Sub ImpostaNomeCodificaGLOBALE_Da_testo(ByVal riga As DataRow, ByVal casella As TextBox, ByVal a As Boolean, ByVal b As String, ByVal c As Boolean, ByVal d As Boolean)
        Dim tipo As Integer = CInt(Val(casella.Text))
        If GetIDType_DataRow(riga) <> tipo Then riga("Type") = tipo : SetChangedflag(True)
    End Sub

    ''' <summary>The grid's edit ended (committed) before its rows change.</summary>
    Private Sub CancellaEventualeCellaCorrenteGriglia(ByVal griglia As DataGridView)
        EnableEventsOnCustomDgv(griglia)
        griglia.EndEdit()
    End Sub

    ''' <summary>The records' changes committed into the device's table and shown.</summary>
    Private Sub Aggiorna_Contenuto_Database()
        If MyNavigator.BindingSource IsNot Nothing Then MyNavigator.BindingSource.EndEdit()
        ARRAY_ALL.Invalidate()
    End Sub

    ''' <summary>The grid's columns fitted to what they show.</summary>
    Private Sub RiempiCombo(ByVal griglia As DataGridView)
        griglia.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

    Private Sub BindChildToMaster_i(ByVal navigatore As BindingNavigator, ByVal tabella As DataTable)
        If navigatore IsNot Nothing Then CollegaNavigatore(navigatore, tabella.TableName)
    End Sub

    Private Function Navigator_CURVE() As BindingNavigator
        Return GetCalibrationCurvesControl().MyNavigator
    End Function

    Private Function Navigator_MAP() As BindingNavigator
        Return GetCalibrationMapsControl().MyNavigator
    End Function

    Private Function Navigator_CUBOID() As BindingNavigator
        Return GetCalibrationCuboidsControl().MyNavigator
    End Function

    Private Function Navigator_SharedAxes() As BindingNavigator
        Return GetCalibrationSharedAxesControl().MyNavigator
    End Function

    ''' <summary>The grid's current cell on the navigator's record before it is edited.</summary>
    Private Sub PreparaCellaGrigliaPerEdit(ByVal griglia As DataGridView)
        If griglia.CurrentRow IsNot Nothing AndAlso MyNavigator.BindingSource.Position <> griglia.CurrentRow.Index Then MyNavigator.BindingSource.Position = griglia.CurrentRow.Index
    End Sub

    ''' <summary>The grid's rows follow the navigator (the record is shown on the bar) unless a bar edit is being written.</summary>
    Private Function CheckSemaforo_Ritorno() As Boolean
        Return Not EditorGeneral.StopCambiaRecord
    End Function

    ''' <summary>A check box edited in the grid: its record committed and, when the rows follow the navigator, shown.</summary>
    Private Sub CheckSemaforo(ByVal segue As Boolean)
        Aggiorna_Contenuto_Database()
        If segue Then CambiaRecordSecco()
    End Sub

    ''' <summary>The arrays' size fields worked out again after a grid edit.</summary>
    Private Sub SRB()
        RicalcolaSize()
    End Sub

    ''' <summary>Ctrl+C copies the selected cells, Delete deletes the selected arrays.</summary>
    Private Sub ClipBoardGestione_Array_Start(ByVal griglia As DataGridView, ByVal e As KeyEventArgs)
        If e.Control AndAlso e.KeyCode = Keys.C AndAlso griglia.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
            Clipboard.SetDataObject(griglia.GetClipboardContent())
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete AndAlso Not griglia.IsCurrentCellInEditMode Then
            EliminaArray()
            e.Handled = True
        End If
    End Sub

    ''' <summary>The current array's settings (its scaling, limit, format and unit columns of each part) given to the other selected arrays.</summary>
    Private Sub InheritanceArray(ByVal nomeTabella As String, ByVal griglia As DataGridView)
        If MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
        Dim origine As DataRow = CType(MyNavigator.BindingSource.Current, DataRowView).Row
        Dim parti As String() = {"ScalingID", "FormulaID", "Min", "Max", "MinEdit", "MaxEdit", "Format", "Unit"}
        For Each rigaGriglia As DataGridViewRow In griglia.SelectedRows
            Dim destinazione As DataRow = CType(rigaGriglia.DataBoundItem, DataRowView).Row
            If destinazione Is origine Then Continue For
            For Each colonna As DataColumn In origine.Table.Columns
                If parti.Any(Function(p) colonna.ColumnName.EndsWith("_" & p)) AndAlso Not Object.Equals(destinazione(colonna), origine(colonna)) Then destinazione(colonna) = origine(colonna) : SetChangedflag(True)
            Next
        Next
    End Sub

    ''' <summary>The export offered while the panel has records.</summary>
    Private Function IsExportAllowed() As Boolean
        Return MyNavigator.BindingSource IsNot Nothing AndAlso MyNavigator.BindingSource.Count > 0
    End Function

    ''' <summary>The tool tip balloon of the grid: shown while set.</summary>
    Private ToolTipBalloonAttivato As Boolean

    ''' <summary>The grid's cell tool tips on or off; gives back whether they were on.</summary>
    Private Function GCSE_ChangeCurrentToolTip(ByVal attivo As Boolean) As Boolean
        Dim prima As Boolean = ARRAY_ALL.ShowCellToolTips
        ARRAY_ALL.ShowCellToolTips = attivo
        ToolTipBalloonAttivato = attivo
        Return prima
    End Function

    ''' <summary>The grid's columns of the parts the array kind does not have (BreakPoint2_ for a curve …) hidden.</summary>
    Private Sub NascondiColonnePrefisso(ByVal griglia As DataGridView, ByVal pannello As ArrayContainerControl)
        For Each colonna As DataGridViewColumn In griglia.Columns
            For n As Integer = 1 To 3
                If colonna.DataPropertyName.StartsWith("BreakPoint" & n & "_") Then colonna.Visible = n <= _codTipo OrElse (_codTipo = 0 AndAlso n = 1)
            Next
        Next
    End Sub

    ''' <summary>Arrays of another device added: the ELF variables picked from the editor's ELF.</summary>
    Private Sub CompleteWithDevice(ByVal nomeTabella As String)
        ScegliVariabiliElf(nomeTabella, FindForm())
        CambiaRecordSecco()
    End Sub

    ''' <summary>The property timer of the initial formulas (the bar's refresh), paused while a table is sorted.</summary>
    Private NotInheritable Class FormuleIniziali
        Public Shared ReadOnly TimerProprieta As New Timer
    End Class

    ''' <summary>The grid shown on the sorted table.</summary>
    Private Sub PopolaGrigliaArray()
        MyNavigator.BindingSource.ResetBindings(False)
    End Sub

    Private Sub PopolaGrigliaCurve()
        PopolaGrigliaArray()
    End Sub

    Private Sub PopolaGrigliaMap()
        PopolaGrigliaArray()
    End Sub



    ''' <summary>A shared axis used by the record's part (prefisso): its breakpoint count shown on the band.</summary>
    Private Sub RecuperaValoriAssiMixati(ByVal riga As DataRow, ByVal prefisso As String)
        If riga.Table.Columns.Contains(prefisso & "Count") Then ArrayBPXCOUNTChanged()
    End Sub

    ''' <summary>The bands shown again after the array's equispaced switch was turned off.</summary>
    Private Sub ArrayBar1IsClicked()
        ArrayBPXCOUNTChanged()
    End Sub

    ''' <summary>A new array in the table for the current calibration type (each field its default), made current; the device is marked changed.</summary>
    Private Sub Aggiungi_ARRAY(ByVal nomeTabella As String)
        Dim riga As DataRow = DeviceDataSet.Tables(nomeTabella).NewRow
        RiempiCampiVuoti(riga)
        If riga.Table.Columns.Contains("CalibrationTypeID") Then riga("CalibrationTypeID") = CurrentCalibrationTypeID
        DeviceDataSet.Tables(nomeTabella).Rows.Add(riga)
        MyNavigator.BindingSource.Position = MyNavigator.BindingSource.Count - 1
        SetChangedflag(True)
        BindArrayGroups(Me, True)
        CambiaRecordSecco()
    End Sub

    ''' <summary>The device's groups offered for linking.</summary>
    Private Sub AdattaGridRigheAllaComboBox(ByVal griglia As DataGridView)
        If DeviceDataSet.Tables.Contains("Groups") Then griglia.DataSource = DeviceDataSet.Tables("Groups")
    End Sub

    ''' <summary>The groups part of the panel usable while it has arrays of the current calibration type.</summary>
    Private Sub BindArrayGroups(ByVal pannello As ArrayContainerControl, ByVal ciSonoArray As Boolean)
        pannello.GroupBox_Gruppi.Enabled = ciSonoArray
    End Sub

End Class
End Namespace

Namespace My
    ''' <summary>The device's EEPROM layout: a Duplexa 87x keeps an array's position type in its ELFVarType (no device of the editor says it is one).</summary>
    Friend NotInheritable Class ClassEprom
        Public Shared IsDuplexa87x As Boolean
    End Class

    ''' <summary>The record-change guard of the array bands: set on the first call of a refresh, the nested ones see it.</summary>
    Friend NotInheritable Class MySupport
        Private Shared PrimaChiamata As Boolean

        ''' <summary>Sets the guard and gives back its value before.</summary>
        Public Shared Function ExChangeRow_PrimaChiamata(ByVal valore As Boolean) As Boolean
            Dim prima As Boolean = PrimaChiamata
            PrimaChiamata = valore
            Return prima
        End Function
    End Class
End Namespace
