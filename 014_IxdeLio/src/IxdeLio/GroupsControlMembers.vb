Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>An object of a group: its name, descriptor (calibration type), table, and channel address or byte offset.</summary>
Public Class DatiRicerca
    Public GrupponeOutput As String
    Public AttributoOutput As String
    Public NomeParentTable As String
    Public OffsetTable As Integer
    Public OffsetLogico As Integer
End Class

''' <summary>The message and label numbers of the groups panel's boxes in the editor's menu file.</summary>
Friend Enum DictionaryMessageEditor As Short
    MSG1 = 1
    MSG8 = 8
    MSG13 = 13
End Enum

Friend Enum DictionaryCommonLabels As Short
    MSG_GROUPS02 = 2
    MSG_GROUPS03 = 3
End Enum

Partial Public Class GroupsControl

    ''' <summary>Whether unused groups were deleted, and which, in this session.</summary>
    Private NeedToBeSavedDBSet As Boolean
    Private LOGGING_STRING As String = ""
    ''' <summary>Set while the notes box is filled by the code.</summary>
    Private IsExecuted As Boolean
    ''' <summary>The grid's current cell kept across a refresh.</summary>
    Private cellaCorrente As Point = New Point(-1, -1)

    ''' <summary>The groups grid and navigator on the Groups table, its columns set for the language; the ID label and Visible box on the current group.</summary>
    Private Sub CaricaImpostazioniDataGrid()
        If Not DeviceDataSet.Tables.Contains("Groups") Then Exit Sub
        CollegaNavigatore(GroupsNavigator, "Groups")
        If GROUP_DATAGRID.DataSource IsNot GroupsNavigator.BindingSource Then GROUP_DATAGRID.DataSource = GroupsNavigator.BindingSource
        If GROUP_ID.DataBindings.Count = 0 Then GROUP_ID.DataBindings.Add("Text", GroupsNavigator.BindingSource, "ID")
        If GROUP_VISIBLE.DataBindings.Count = 0 Then GROUP_VISIBLE.DataBindings.Add("Checked", GroupsNavigator.BindingSource, "Visible", True, DataSourceUpdateMode.Never, False)
        SistemaAspettoTabellaGruppi()
    End Sub

    Private Sub AggiornaVisualizzazioneDati()
        If GroupsNavigator.BindingSource IsNot Nothing Then GroupsNavigator.BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>The window's Save offered again after a change of the groups.</summary>
    Private Sub OpzioniSalvaStruttura()
        frmDeviceEditor.MakeSaveButtonsAvailable(False)
    End Sub

    Private Sub gestioneeditdadatagrid(ByVal griglia As DataGridView)
        cellaCorrente = If(griglia.CurrentCell Is Nothing, New Point(-1, -1), griglia.CurrentCellAddress)
    End Sub

    Private Sub gestioneeditdadatagrid2(ByVal griglia As DataGridView)
        If cellaCorrente.Y >= 0 AndAlso cellaCorrente.Y < griglia.RowCount AndAlso cellaCorrente.X < griglia.ColumnCount Then griglia.CurrentCell = griglia(cellaCorrente.X, cellaCorrente.Y)
    End Sub

    ''' <summary>Enter ends the edit of the grid's cell.</summary>
    Private Sub gestionecaricadatonelgriglia(ByVal griglia As DataGridView, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then griglia.EndEdit()
    End Sub

    Private Sub AdattaDimensioni(ByVal colonna As DataGridViewColumn, ByVal c As DataGridViewColumn)
        c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
    End Sub

    ''' <summary>Each channel and calibration object whose GroupID list (IDs separated by ;) holds idGruppo, in successivi.</summary>
    Private Sub OttieniInformazioniCollegamento(ByVal idGruppo As String, ByVal successivi As List(Of DatiRicerca), ByVal precedenti As List(Of DatiRicerca), ByVal perEliminare As Boolean)
        OggettiDeiGruppi(Function(gruppi) Array.IndexOf(gruppi, idGruppo.ToUpper) >= 0, successivi)
    End Sub

    ''' <summary>Each channel and calibration object that is in no group.</summary>
    Private Sub OttieniOggettiSenzaGruppi(ByVal lista As List(Of DatiRicerca))
        OggettiDeiGruppi(Function(gruppi) gruppi.Length = 0, lista)
    End Sub

    Private Function GruppoUtilizzato(ByVal dati As DataSet, ByVal idGruppo As String) As Boolean
        Dim lista As New List(Of DatiRicerca)
        OttieniInformazioniCollegamento(idGruppo, lista, Nothing, True)
        Return lista.Count > 0
    End Function

    Private Sub OggettiDeiGruppi(ByVal scelto As Func(Of String(), Boolean), ByVal lista As List(Of DatiRicerca))
        For Each tabella As DataTable In DeviceDataSet.Tables
            If tabella.TableName = "Groups" OrElse Not tabella.Columns.Contains("GroupID") OrElse Not tabella.Columns.Contains("FactoryName") Then Continue For
            For Each riga As DataRow In tabella.Rows
                If riga.RowState = DataRowState.Deleted Then Continue For
                ' Channels have no CalibrationTypeID, TabAdr or OffsetByte: those read as empty.
                If scelto(StringaNonNull(riga, "GroupID").ToUpper.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)) Then
                    lista.Add(New DatiRicerca With {.GrupponeOutput = StringaNonNull(riga, "FactoryName"), .AttributoOutput = CampoOVuoto(riga, "CalibrationTypeID"), .NomeParentTable = tabella.TableName,
                        .OffsetTable = CInt(Val(CampoOVuoto(riga, "TabAdr"))), .OffsetLogico = CInt(Val(CampoOVuoto(riga, "OffsetByte")))})
                End If
            Next
        Next
    End Sub

End Class
End Namespace
