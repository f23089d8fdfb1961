Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The editor's state and helpers that its panels share.</summary>
Partial Module CommonModule

    ''' <summary>The descriptor (CalibrationTypes ID) the panels work on.</summary>
    Public CurrentCalibrationTypeID As String = ""

    ''' <summary>Set by a panel's change that the data set does not show (a row deleted and accepted, a setting); Save clears it.</summary>
    Public DeviceChanged As Boolean

    ''' <summary>Set when the editor closes: its dialogs' timers then close them.</summary>
    Public ChiusuraAutomatica As Boolean

    ''' <summary>Marks the device as changed (or saved, False).</summary>
    Public Sub SetChangedflag(ByVal modificato As Boolean)
        DeviceChanged = modificato
        DeviceEditor.frmDeviceEditor.MakeSaveButtonsAvailable(False)
    End Sub

    Public Function HasPendingModifications() As Boolean
        Return DeviceChanged
    End Function

    ''' <summary>The screen's scale against 96 dpi, by which the panels size their rows.</summary>
    Public ReadOnly Property ScaleFactor As Single
        Get
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiX / 96.0F
            End Using
        End Get
    End Property

    ''' <summary>The scalings' limits are managed when the device has a limits table.</summary>
    Public ReadOnly Property GestioneLimiti As Boolean
        Get
            Return DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.Tables.Contains("CalibrationLimits")
        End Get
    End Property

    ''' <summary>A panel or dialog of the editor given the editor's colours.</summary>
    Public Sub ImpostaControllo(ByVal controllo As Control)
        controllo.BackColor = SystemColors.Control
        controllo.ForeColor = SystemColors.ControlText
    End Sub

    ''' <summary>A navigator given its list when the window has not bound it yet.</summary>
    Public Sub ImpostaNavigator(ByVal navigatore As BindingNavigator)
        If navigatore.BindingSource Is Nothing Then navigatore.BindingSource = New BindingSource
    End Sub

    ''' <summary>A panel's navigator on table tabella of the device (unless it is on the device's data set already).</summary>
    Public Sub CollegaNavigatore(ByVal navigatore As BindingNavigator, ByVal tabella As String)
        If DeviceDataSet Is Nothing OrElse Not DeviceDataSet.Tables.Contains(tabella) Then Exit Sub
        If navigatore.BindingSource Is Nothing OrElse navigatore.BindingSource.DataSource IsNot DeviceDataSet Then navigatore.BindingSource = New BindingSource(DeviceDataSet, tabella)
    End Sub

    ''' <summary>
    ''' A scaling's ID made from its formula: its four numbers (a point as P, a minus as M) joined by "_", e.g. 1_0_0_1;
    ''' for a limits scaling (tipo 2) the limit type in front.
    ''' </summary>
    Public Function FORMULA_TEXT_ID_SCALING_get(ByVal tipo As Integer, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double, ByVal nome As String, ByVal limitType As Integer, ByVal limitMode As Integer, ByVal bpCount As Integer) As String
        If nome <> "" Then Return nome
        Dim parti As New List(Of String)
        If tipo = 2 Then parti.Add("L" & limitType)
        For Each numero As Double In New Double() {g1, o1, g2, o2}
            parti.Add(NUM_to_STRINGA_decimali_significativi(numero, 6, ".").Replace(".", "P").Replace("-", "M"))
        Next
        Return String.Join("_", parti)
    End Function

    ''' <summary>The grid scrolled to its current row when that row is out of sight.</summary>
    Public Sub CorreggiSelezioneVerticalScrollBarDataGridView(ByVal griglia As DataGridView)
        If griglia.CurrentRow Is Nothing OrElse griglia.CurrentRow.Displayed Then Exit Sub
        griglia.FirstDisplayedScrollingRowIndex = griglia.CurrentRow.Index
    End Sub

    ''' <summary>The lists of the editor's channels and scalings panels shown again from the data set, after a change of the scalings.</summary>
    Public Sub AggiornaEditor()
        GetChannelsControl().RiempiDataGridCanali()
        GetChannelsControl().ChannelsNavigator.BindingSource.ResetBindings(False)
        GetScalingsControl().AggiornaListaScaling()
    End Sub

    ''' <summary>The panels show the expert fields while the window's expert mode is on.</summary>
    Public ReadOnly Property ModalitaAvanzata As Boolean
        Get
            Return DeviceEditor.frmDeviceEditor.ExpertModeActive
        End Get
    End Property

    ''' <summary>Editing is allowed when the device list lets this device be changed.</summary>
    Public ReadOnly Property ModificaAbilitata As Boolean
        Get
            Return SharedVars.MyAlterParameter = EvmeLor.AlterDeviceEnum.CanAlterDevice
        End Get
    End Property

    ''' <summary>The ASAP3 names are shown while the suite's ASAP tool is enabled (the main menu's setting ASAPMenu/Enabled = 1).</summary>
    Public ReadOnly Property Asap3Abilitato As Boolean
        Get
            Dim trovato As Boolean
            Return SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAPMenu", "Enabled", trovato).Trim = "1"
        End Get
    End Property

    ''' <summary>The position of testo in lista (-1 when absent).</summary>
    Public Function GetIndexOfItemInList(ByVal testo As String, ByVal lista As List(Of String)) As Integer
        Return lista.IndexOf(testo)
    End Function

    ''' <summary>
    ''' The text valore written into column colonna of riga when scrivi and it changed (the device then marked changed);
    ''' a column of numbers takes only a number: else colore turns red, fuoriLimite is set and nothing is written.
    ''' </summary>
    Public Function InserisciValoreNelRecord(ByVal riga As DataRow, ByVal colonna As String, ByRef valore As String, ByVal scrivi As Boolean, ByRef colore As Color, ByRef fuoriLimite As Boolean, ByVal soloVerifica As Boolean, ByVal segnala As Boolean) As Boolean
        If riga Is Nothing OrElse Not riga.Table.Columns.Contains(colonna) Then Return False
        Dim tipo As Type = riga.Table.Columns(colonna).DataType
        Dim numero As Double
        fuoriLimite = tipo IsNot GetType(String) AndAlso tipo IsNot GetType(Boolean) AndAlso Not Double.TryParse(valore, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, numero)
        colore = If(fuoriLimite, Color.Red, SystemColors.WindowText)
        If fuoriLimite Then Return False
        If scrivi AndAlso Not soloVerifica AndAlso Convert.ToString(riga(colonna), Globalization.CultureInfo.InvariantCulture) <> valore Then
            riga(colonna) = If(tipo Is GetType(String) OrElse tipo Is GetType(Boolean), CObj(valore), Convert.ChangeType(numero, tipo))
            SetChangedflag(True)
        End If
        Return True
    End Function

    ''' <summary>The height of the panels' grid rows, scaled with the screen.</summary>
    Public ReadOnly Property AltezzaRigaDgv As Integer
        Get
            Return CInt(22 * ScaleFactor)
        End Get
    End Property

    ''' <summary>A column's name in the language chosen: text LABEL_CH_column (channels) or LABEL_C_column of the editor's menu, else the name itself.</summary>
    Public Function NomeCampoTradotto(ByVal tabella As String, ByVal colonna As String) As String
        Dim testo As String = GetLangItem("frmDeviceEditor", If(tabella = "Channels", "LABEL_CH_", "LABEL_C_") & colonna.ToUpper, Nothing)
        Return If(testo = "", colonna, testo)
    End Function

    ''' <summary>The inheritance source chosen last, offered again.</summary>
    Public ReadOnly NomiSorgentiEreditarieta As String() = {""}

    ''' <summary>Which fields of the table are inherited (column Inheritable of the device's table_FieldSettings), as the dialog left them.</summary>
    Public Sub SalvaImpostazioniCampi(ByVal campi As DataTable, ByVal tabella As String)
        Dim impostazioni As DataTable = DeviceDataSet.Tables(tabella & "_FieldSettings")
        For Each campo As DataRow In campi.Rows
            For Each riga As DataRow In impostazioni.Select("Name='" & CStr(campo("Name")).Replace("'", "''") & "'")
                If Not Equals(riga("Inheritable"), campo("Inheritable")) Then riga("Inheritable") = campo("Inheritable") : SetChangedflag(True)
            Next
        Next
    End Sub

    Public Function CampoEreditabile(ByVal tabella As String, ByVal colonna As String) As Boolean
        If Not DeviceDataSet.Tables.Contains(tabella & "_FieldSettings") Then Return False
        Dim righe As DataRow() = DeviceDataSet.Tables(tabella & "_FieldSettings").Select("Name='" & colonna.Replace("'", "''") & "'")
        Return righe.Length > 0 AndAlso StringaNonNull(righe(0), "Inheritable") = "True"
    End Function

    ''' <summary>
    ''' The current object of the navigator linked to group idAggiungi and unlinked from group idTogli (its GroupID list,
    ''' IDs in upper case separated by ;), and the grid of its groups shown again; empty IDs change nothing.
    ''' </summary>
    Public Sub ModifyVarGroupLink(ByVal navigatore As BindingNavigator, ByVal gruppi As DataGridView, ByVal idAggiungi As String, ByVal idTogli As String)
        If navigatore.BindingSource Is Nothing OrElse navigatore.BindingSource.Current Is Nothing Then Exit Sub
        Dim riga As DataRow = CType(navigatore.BindingSource.Current, DataRowView).Row
        If Not riga.Table.Columns.Contains("GroupID") Then Exit Sub
        Dim elenco As New List(Of String)(StringaNonNull(riga, "GroupID").ToUpper.Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
        If idAggiungi <> "" AndAlso Not elenco.Contains(idAggiungi.ToUpper) Then elenco.Add(idAggiungi.ToUpper)
        If idTogli <> "" Then elenco.Remove(idTogli.ToUpper)
        If String.Join(";", elenco) <> StringaNonNull(riga, "GroupID") Then riga("GroupID") = String.Join(";", elenco) : SetChangedflag(True)
        Dim collegati As New DataTable
        collegati.Columns.Add("ID", GetType(String))
        For Each id As String In elenco
            collegati.Rows.Add(id)
        Next
        gruppi.DataSource = collegati
    End Sub

    ''' <summary>True when a scaling has the ID given (letter case aside); id then takes its ID as written.</summary>
    Public Function FindScalingID(ByRef id As String) As Boolean
        For Each scalatura As DataRow In DeviceDataSet.Tables("CalibrationScalings").Rows
            If scalatura.RowState <> DataRowState.Deleted AndAlso String.Equals(StringaNonNull(scalatura, "ID"), id, StringComparison.OrdinalIgnoreCase) Then id = StringaNonNull(scalatura, "ID") : Return True
        Next
        Return False
    End Function

    ''' <summary>The oscilloscope flag of the variables is offered (where the device's tables have its column); no part of the suite sets it.</summary>
    Public COMPANY_007 As Boolean

    ''' <summary>The ASAP2 export is offered: the window's ASAP2 item and the objects' Exportable flag (the panels' ASAP2_version_5, ASAP2_EXPORT_ENABLED, Asap2files_visible).</summary>
    Public EnableAsap2 As Boolean = True

    ''' <summary>Records of another device added to table nomeTabella: the ELF variables picked from the editor's ELF (FrmELFSymbolsCheck, its changes panel on).</summary>
    Public Sub ScegliVariabiliElf(ByVal nomeTabella As String, ByVal proprietario As IWin32Window)
        FrmELFSymbolsCheck.CurrentTable = DeviceDataSet.Tables(nomeTabella)
        DbWorkingData.ElfSymbolsCheckState.ModIsActive = True
        Using elenco As New FrmELFSymbolsCheck
            elenco.ShowDialog(proprietario)
        End Using
    End Sub

End Module
End Namespace
