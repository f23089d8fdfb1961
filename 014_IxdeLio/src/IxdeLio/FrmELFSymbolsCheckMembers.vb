Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck

    ''' <summary>The type lists the form offers for each table (the menu file's CalibrationObjectType rows, FilterTable).</summary>
    Private DatasetFSC, PD1_DS, DatasetFSC_MAP, DatasetFSC_CUB As DataTable

    ''' <summary>The size in bytes of one element of the shown variable, which the portion slider steps by.</summary>
    Private NbyteSingleValueG As Integer

    ''' <summary>Whether the editor's ELF holds a variable of that name.</summary>
    Private Function IsFactoryNameInElfFile(ByVal nome As String) As Boolean
        Return ElfClassObject IsNot Nothing AndAlso ElfClassObject.VariableMap.ContainsKey(nome)
    End Function

    ''' <summary>
    ''' The Type an ELF variable added to a table takes: a channel's conversion (0 a number, 1024 a text, as AggiornaDatabase
    ''' sets them from the ELF's sign), a value's number (1), and the shared axes, curves and maps of 1-byte (char) or
    ''' 2-byte (int) elements (60 and 61, 2 and 4, 3 and 5, the type lists' IDs).
    ''' </summary>
    Private Enum PURTypes
        unknownContinuousPUR = 0
        FloatBigEndian_integerSingleValue = 0
        Channel_String_variable = 1024
        unknown_STATIC_STRUCTURE_PUR = 1
        SharedAxisTypeChar = 60
        SharedAxisTypeInt = 61
        EctSingleByte2DTableCurve = 2
        EctSingleByte2DTableCurveInt = 4
        EctSingleByte3DTableMap = 3
        EctSingleByte3DTableMapInt = 5
    End Enum

    ''' <summary>The Type the form gives a cuboid or another table's variable (nothing sets another).</summary>
    Private myObjectType As Integer

    ''' <summary>The list's search filter (its table's row filter) kept in the settings under the list's name (section ELFObjectList).</summary>
    Private Sub SalvaFiltroRicerca(ByVal nome As String, ByVal griglia As DataGridView)
        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", nome, CurrentTable.DefaultView.RowFilter, False, True)
    End Sub

    ''' <summary>The list's search filter saved under its name put back on the reloaded table.</summary>
    Private Sub ValidationList(ByVal nome As String, ByVal griglia As DataGridView)
        Dim trovato As Boolean
        Dim filtro As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ELFObjectList", nome, trovato)
        If Not trovato OrElse filtro = CurrentTable.DefaultView.RowFilter Then Exit Sub
        Try
            CurrentTable.DefaultView.RowFilter = filtro
        Catch ex As EvaluateException
            CurrentTable.DefaultView.RowFilter = ""
        End Try
    End Sub

    ''' <summary>The breakpoint counts' added values follow the counts where they are not fixed at 0 (see DisplayDimensions).</summary>
    Private Sub CalcResultCount()
        If BreakPoint1_CountPlusValue.Text <> "0" Then BreakPoint1_CountPlusValue.Text = BreakPoint1_Count.Value.ToString
        If BreakPoint2_CountPlusValue.Text <> "0" Then BreakPoint2_CountPlusValue.Text = BreakPoint2_Count.Value.ToString
    End Sub

    ''' <summary>The navigator on the grid's current row.</summary>
    Private Sub AggiornaIndicatori()
        If MyObjectsNavigator.BindingSource IsNot Nothing AndAlso CurrentRecordIndex < MyObjectsNavigator.BindingSource.Count Then MyObjectsNavigator.BindingSource.Position = CurrentRecordIndex
    End Sub

    ''' <summary>The type chosen in the list written into the current element.</summary>
    Private Sub AggiornaElementoConTipo()
        If MyObjectsNavigator.BindingSource.Current Is Nothing OrElse TYPES_LIST.SelectedValue Is Nothing Then Exit Sub
        Dim riga As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        If CInt(riga("Type")) <> CInt(TYPES_LIST.SelectedValue) Then riga("Type") = CInt(TYPES_LIST.SelectedValue)
    End Sub

    ''' <summary>The current element's counts and size shown again after its type or size changed.</summary>
    Private Sub AggiornaLFW()
        If MyObjectsNavigator.BindingSource.Current Is Nothing Then Exit Sub
        DisplayDimensions()
        DimensionsValueChanged()
    End Sub

    ''' <summary>The grid shown on the table again after rows were added (True: on the last one).</summary>
    Private Sub Leggo_Dati_DaTabella(ByVal ultima As Boolean)
        MyObjectsNavigator.BindingSource.ResetBindings(False)
        If ultima AndAlso MyObjectsNavigator.BindingSource.Count > 0 Then MyObjectsNavigator.BindingSource.Position = MyObjectsNavigator.BindingSource.Count - 1
    End Sub

    ''' <summary>The rows' change marks (up/down images, one a row) made again for the table's rows.</summary>
    Private Sub aggiornaTassoVariazione(ByVal azzera As Boolean)
        If azzera OrElse WaveTableUpImage Is Nothing Then
            ReDim WaveTableUpImage(CurrentTable.Rows.Count - 1)
            ReDim WaveTableDownImage(CurrentTable.Rows.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' An ELF variable (or an empty row the Add button asks for) added to the table as a row: its name (factory and ASAP names), address, element size,
    ''' size, type and ELF sign; the other fields take their defaults. Returns the new row's index.
    ''' </summary>
    Private Function CaricaRecord(ByVal tabella As DataTable, ByVal nome As String, ByVal indirizzo As String, ByVal nomeAsap As String, ByVal descrizione As String, ByVal unita As String,
                                  ByVal nByteSingleValue As Integer, ByVal nByte As Integer, ByVal formato As String, ByVal scalatura As String, ByVal tipo As Integer,
                                  ByVal minimo As Double, ByVal nomeElf As String, ByVal offset As Integer, ByVal conteggio As Integer, ByVal segno As Boolean, ByVal elfVarType As Byte,
                                  ByVal elf As Boolean, ByVal gruppo As String, ByVal strutturata As Object, ByVal struttura As Boolean, ByVal bloccata As Boolean, ByVal nascosta As Boolean) As Integer
        Dim riga As DataRow = tabella.NewRow
        Dim campi As New Dictionary(Of String, Object) From {{"FactoryName", nome}, {"Address", indirizzo}, {"ASAPName", nomeAsap}, {"NByteSingleValue", nByteSingleValue}, {"NByte", nByte}, {"Type", tipo}, {"ELFVarType", elfVarType}}
        For Each campo As KeyValuePair(Of String, Object) In campi
            If tabella.Columns.Contains(campo.Key) Then riga(campo.Key) = campo.Value
        Next
        RiempiCampiVuoti(riga)
        tabella.Rows.Add(riga)
        Return tabella.Rows.Count - 1
    End Function

    ''' <summary>The section the ELF symbols belong to (the editor has one).</summary>
    Private NotInheritable Class DataModule
        Public Shared CurrentSectionIndex As Integer
    End Class



    ''' <summary>How a row is checked: only checked, nothing rewritten.</summary>
    Private Enum Impostazioni
        SoloControllo
    End Enum

    ''' <summary>The table shown (the form's own), whose default storage type is the first of its type list.</summary>
    Private ReadOnly Property TabCorrente As FrmELFSymbolsCheck
        Get
            Return Me
        End Get
    End Property

    Private ReadOnly Property TipoSalvataggioPredefinito As Integer
        Get
            Dim vista As DataView = TryCast(TYPES_LIST.DataSource, DataView)
            If vista Is Nothing OrElse vista.Count = 0 Then Return 1
            Return CInt(vista(0)(TYPES_LIST.ValueMember))
        End Get
    End Property

    ''' <summary>A row's checks against the loaded ELF: a name the ELF does not hold is marked on the row; a row saved marks the device changed.</summary>
    Private NotInheritable Class GestoreDb
        Public Shared Sub VerificaCanale(ByVal modo As Impostazioni, ByVal riga As DataRow, ByVal riscrivi As Boolean, ByVal conosciuta As Boolean)
            riga.ClearErrors()
            If Not conosciuta Then riga.SetColumnError("FactoryName", "ELF")
        End Sub

        Public Shared Sub VerificaCalibrazione(ByVal riga As DataRow, ByVal riscrivi As Boolean, ByVal silenzioso As Boolean)
            riga.ClearErrors()
            If ElfClassObject Is Nothing OrElse Not ElfClassObject.VariableMap.ContainsKey(CStr(riga("FactoryName"))) Then riga.SetColumnError("FactoryName", "ELF")
        End Sub

        Public Shared Sub SalvaRiga(ByVal modificata As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByVal silenzioso As Boolean)
            riga.EndEdit()
            If modificata Then SetChangedflag(True)
        End Sub
    End Class

End Class
End Namespace
