Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>An object that uses a scaling: its table, name, descriptor (calibration type), part (0 value, 1–3 breakpoints) and offset.</summary>
Public Class _RelatedScaling
    Public tableName As String
    Public factoryName As String
    Public Descriptor As String
    Public Dimension As Integer
    Public IndexDim1 As Integer
    Public ScalingOFFSET As Integer
End Class

Partial Public Class ScalingsControl

    ''' <summary>A device is open in the editor with its scalings table.</summary>
    Private ReadOnly Property IsProjectOpen As Boolean
        Get
            Return DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.Tables.Contains("CalibrationScalings")
        End Get
    End Property

    ''' <summary>The panel shown on the device's scalings: the navigator on the table, the ID label on the current scaling (its change shows the scaling).</summary>
    Private Sub ScalingsControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsProjectOpen Then Exit Sub
        CollegaNavigatore(ScalingsNavigator, "CalibrationScalings")
        If SCALING_ID.DataBindings.Count = 0 Then SCALING_ID.DataBindings.Add("Text", ScalingsNavigator.BindingSource, "ID")
        AbilitaPulsantiScaling()
        CaricaDatiScala()
    End Sub

    ''' <summary>False while the panel fills its fields from the row, so the handlers change nothing.</summary>
    Private editMode As Boolean = True

    ''' <summary>Blocks (True) or frees the handlers; gives back whether they were blocked.</summary>
    Private Function blockEvt(ByVal blocca As Boolean) As Boolean
        blockEvt = Not editMode
        editMode = Not blocca
    End Function

    ''' <summary>The scaling list shown again from the table, on the current scaling.</summary>
    Public Sub AggiornaListaScaling()
        If ScalingsNavigator.BindingSource IsNot Nothing Then ScalingsNavigator.BindingSource.ResetBindings(False)
        CaricaDatiScala()
    End Sub

    ''' <summary>A change to the scalings shown on the page and marked for saving.</summary>
    Private Sub schiudiTuttiIComandi()
        If saveContinuous Then SetChangedflag(True)
        AbilitaPulsantiScaling()
    End Sub

    ''' <summary>The scalings whose ID holds the search text (RICERCATO_Scaling) picked in turn.</summary>
    Private Sub Ricerca_ScalingDataGridRows()
        If RICERCATO_Scaling.Text <> "" Then GeneralControlFind(RICERCATO_Scaling.Text, ScalingsNavigator)
    End Sub

    ''' <summary>The scalings that no channel, virtual channel or calibration object uses, deleted.</summary>
    Private Sub RemoveUnusedScalings()
        For Each scalatura As DataRow In DeviceDataSet.Tables("CalibrationScalings").Select()
            Dim usi As New List(Of _RelatedScaling)
            GET_SCALING_related_objects(DeviceDataSet, CStr(scalatura("ID")), usi)
            If usi.Count = 0 Then scalatura.Delete() : saveContinuous = True
        Next
        schiudiTuttiIComandi()
        AggiornaListaScaling()
    End Sub

    ''' <summary>A channel's row changed by a panel: the device marked changed (the device's rows carry no checksum of their own).</summary>
    Private Sub UpdateChannelCheckSum(ByVal segna As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByVal accetta As Boolean)
        If segna AndAlso riga.RowState <> DataRowState.Unchanged Then SetChangedflag(True)
    End Sub

    Private Sub UpdateVirtualChannelCheckSum(ByVal segna As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByVal accetta As Boolean)
        UpdateChannelCheckSum(segna, riga, dati, accetta)
    End Sub

End Class

Partial Module CommonModule

    ''' <summary>Each object of the device that uses the scaling idScaling (channels, virtual channels, calibration objects).</summary>
    Public Sub GET_SCALING_related_objects(ByVal dati As DataSet, ByVal idScaling As String, ByVal lista As List(Of _RelatedScaling))
        For Each uso As KeyValuePair(Of DataRow, Integer) In OggettiCollegati(dati, "ScalingID", idScaling)
            Dim riga As DataRow = uso.Key
            ' Channels have no descriptor, virtual channels are named by their ID.
            Dim nome As String = CampoOVuoto(riga, If(uso.Value = 0, "FactoryName", "BreakPoint" & uso.Value & "_FactoryName"))
            lista.Add(New _RelatedScaling With {.tableName = riga.Table.TableName, .factoryName = If(nome = "", NomeOggetto(riga), nome), .Descriptor = CampoOVuoto(riga, "CalibrationTypeID"),
                .Dimension = uso.Value, .ScalingOFFSET = CInt(Val(CampoOVuoto(riga, "TabAdr"))), .IndexDim1 = CInt(Val(CampoOVuoto(riga, "OffsetByte")))})
        Next
    End Sub

    ''' <summary>A field of a record, or "" where its table lacks the column.</summary>
    Public Function CampoOVuoto(ByVal riga As DataRow, ByVal colonna As String) As String
        Return If(riga.Table.Columns.Contains(colonna), StringaNonNull(riga, colonna), "")
    End Function

    ''' <summary>An object's name: its FactoryName, or its ID where its table has no FactoryName (virtual channels).</summary>
    Public Function NomeOggetto(ByVal riga As DataRow) As String
        Return If(riga.Table.Columns.Contains("FactoryName"), StringaNonNull(riga, "FactoryName"), CampoOVuoto(riga, "ID"))
    End Function

    ''' <summary>True when table nomeTabella holds a row that fits filtro, the row whose ID is idEscluso left aside.</summary>
    Public Function uTrovaRecord(ByVal nomeTabella As String, ByVal filtro As String, ByVal chiave As String, ByVal idEscluso As String) As Boolean
        If Not DeviceDataSet.Tables.Contains(nomeTabella) Then Return False
        For Each riga As DataRow In DeviceDataSet.Tables(nomeTabella).Select(filtro)
            If idEscluso = "" OrElse StringaNonNull(riga, "ID") <> idEscluso Then Return True
        Next
        Return False
    End Function


    ''' <summary>The code in front of " -> " of the item chosen in a list (0 when none).</summary>
    Public Sub LeggiValoreLista(ByVal lista As ComboBox, ByRef codice As Integer)
        codice = If(lista.SelectedIndex < 0, 0, CInt(Val(Split(CStr(lista.SelectedItem), " -> ")(0))))
    End Sub

    ''' <summary>The next row of the navigator (after the current one, wrapping) whose text holds testo, made current.</summary>
    Public Sub GeneralControlFind(ByVal testo As String, ByVal navigatore As BindingNavigator)
        Dim fonte As BindingSource = navigatore.BindingSource
        If fonte Is Nothing OrElse fonte.Count = 0 OrElse testo = "" Then Exit Sub
        For passo As Integer = 1 To fonte.Count
            Dim posizione As Integer = (fonte.Position + passo) Mod fonte.Count
            For Each valore As Object In DirectCast(fonte(posizione), DataRowView).Row.ItemArray
                If CStr(If(valore Is DBNull.Value, "", valore)).IndexOf(testo, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    fonte.Position = posizione
                    Exit Sub
                End If
            Next
        Next
    End Sub

    ''' <summary>The search boxes take Enter as their own key.</summary>
    Public Sub Ricerca_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        If e.KeyCode = Keys.Enter Then e.IsInputKey = True
    End Sub

    Public ReadOnly Property RicercaToolTipText As String
        Get
            Return GetLangItem("frmDeviceEditor", "TXT35", Nothing)
        End Get
    End Property

End Module
End Namespace
