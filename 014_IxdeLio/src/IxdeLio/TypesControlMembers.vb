Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class TypesControl

    ''' <summary>The panel shown on the device's descriptors when it loads, its handlers then active.</summary>
    Private Sub TypesControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If DeviceDataSet Is Nothing OrElse Not DeviceDataSet.Tables.Contains("CalibrationTypes") Then Exit Sub
        CollegaNavigatore(TypesNavigator, "CalibrationTypes")
        UserEnabled = True
        GestioneEventiAttiva = True
        AggiornaHeader()
    End Sub

    ''' <summary>
    ''' The descriptor's row shown in the panel: each field TYPE_x takes the row's column x, each selector box the column its
    ''' Tag names; the category's text follows.
    ''' </summary>
    Private Sub Aggiorna_visualizzazione_singolo_record(ByVal riga As DataRow)
        Dim eventi As Boolean = GestioneEventiAttiva
        GestioneEventiAttiva = False
        For Each campo As Control In New Control() {TYPE_CODE, TYPE_ADDRESS, TYPE_MAXSIZE, TYPE_VARIABLENAME, TYPE_CATEGORY, TYPE_NOTES, TextSelectorAddress, TextSelectorValue, TextSelectorSize}
            Dim colonna As String = If(campo.Name.StartsWith("TYPE_"), campo.Name.Substring(5), CStr(campo.Tag))
            If riga.Table.Columns.Contains(colonna) Then campo.Text = Convert.ToString(riga(colonna), Globalization.CultureInfo.InvariantCulture)
        Next
        GestioneEventiAttiva = eventi
    End Sub

    ''' <summary>The current descriptor shown in the panel.</summary>
    Private Sub AggiornaHeader()
        If TypesNavigator.BindingSource IsNot Nothing AndAlso TypesNavigator.BindingSource.Current IsNot Nothing Then Aggiorna_visualizzazione_singolo_record(CType(TypesNavigator.BindingSource.Current, DataRowView).Row)
    End Sub

    ''' <summary>The selector's offset, value and size checked against the descriptor.</summary>
    Private Sub ValidateNumericRangeControls()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
    End Sub

    ''' <summary>The maximum size box coloured when it holds no number.</summary>
    Private Sub ValidateCustomControls()
        If TypesNavigator.BindingSource IsNot Nothing AndAlso TypesNavigator.BindingSource.Current IsNot Nothing Then frmS.ValidaCampoScalatura(CType(TypesNavigator.BindingSource.Current, DataRowView).Row, TYPE_MAXSIZE, False, "", True, True)
    End Sub

    ''' <summary>The text starts with a hexadecimal digit.</summary>
    Private Function IsHexChar(ByVal testo As String) As Boolean
        Return testo <> "" AndAlso Uri.IsHexDigit(testo(0))
    End Function

    ''' <summary>An ELF variable's name without its array index and member, e.g. table of table[3].x.</summary>
    Private Function NomeBaseVariabile(ByVal nome As String) As String
        Dim fine As Integer = nome.IndexOfAny({"["c, "."c})
        Return If(fine < 0, nome, nome.Substring(0, fine))
    End Function

    ''' <summary>A descriptor added: read from a descriptor file into the device's tables (importa), or a new one under the name asked.</summary>
    Private Sub AddDescriptor(ByVal importa As Boolean)
        If importa Then
            Dim files(0) As String
            If Not CalneZa.DialogModule.ApriFile(frmDeviceEditor, files, Determina_titolo_filedialog(SharedVars, "OPEN_MIXEDDES_TITLE", "STANDARD_OPEN"), "", "DES", "") Then Exit Sub
            If Not ECTDescriptor.ImportaDescrittore(DeviceDataSet, files(0)) Then Exit Sub
        Else
            Dim annullato As Boolean
            Dim id As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 4, New String() {}, "", "", annullato, False)
            If annullato OrElse id = "" OrElse NomeErrato(id) OrElse DeviceDataSet.Tables("CalibrationTypes").Select("ID='" & id.Replace("'", "''") & "'").Length > 0 Then Exit Sub
            Dim riga As DataRow = DeviceDataSet.Tables("CalibrationTypes").NewRow
            riga("ID") = id
            DeviceDataSet.Tables("CalibrationTypes").Rows.Add(riga)
        End If
        SetChangedflag(True)
        If TypesNavigator.BindingSource IsNot Nothing Then TypesNavigator.BindingSource.Position = TypesNavigator.BindingSource.Count - 1
        AggiornaHeader()
    End Sub

    ''' <summary>The current descriptor deleted, with the objects that belong to it (their CalibrationTypeID), as a rename renames them.</summary>
    Private Sub DeleteDescriptor()
        If TypesNavigator.BindingSource Is Nothing OrElse TypesNavigator.BindingSource.Current Is Nothing Then Exit Sub
        Dim riga As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim filtro As String = "CalibrationTypeID='" & Convert.ToString(riga("ID")).Replace("'", "''") & "'"
        For Each tabella As DataTable In DeviceDataSet.Tables
            If tabella Is riga.Table OrElse Not tabella.Columns.Contains("CalibrationTypeID") Then Continue For
            For Each oggetto As DataRow In tabella.Select(filtro)
                oggetto.Delete()
            Next
        Next
        riga.Delete()
        SetChangedflag(True)
        AggiornaHeader()
    End Sub

    ''' <summary>The value written into the descriptor's column (a number column takes only a number); False when it is refused.</summary>
    Private Function AggiornaTabella_CalibrationTypes(ByVal riga As DataRow, ByVal colonna As String, ByVal valore As String, ByVal soloVerifica As Boolean, ByVal segnala As Boolean) As Boolean
        Dim colore As Color
        Dim rifiutato As Boolean
        Return InserisciValoreNelRecord(riga, colonna, valore, True, colore, rifiutato, soloVerifica, segnala)
    End Function

    ''' <summary>The descriptors' list shown again (after a rename).</summary>
    Private Sub Tabella_WorkingIndex_Aggiorna()
        If TypesNavigator.BindingSource IsNot Nothing Then TypesNavigator.BindingSource.ResetBindings(False)
    End Sub

End Class
End Namespace
