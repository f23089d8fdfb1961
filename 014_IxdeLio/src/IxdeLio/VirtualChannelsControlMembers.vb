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
