Namespace IxdeLio
Partial Public Class TypesControl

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

End Class
End Namespace
