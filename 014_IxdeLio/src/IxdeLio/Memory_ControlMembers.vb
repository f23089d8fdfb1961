Namespace IxdeLio
Partial Public Class Memory_Control

    ''' <summary>
    ''' A memory-map record is shown only to a user whom the interface's permission key allows (DorroLio.XMLClass reads
    ''' the key through the communication server); without the connection or the right, False.
    ''' </summary>
    Private Function ConnectionAvailableAndUserAbletoDoProgramming() As Boolean
        Using chiave As New DorroLio.XMLClass
            Return chiave.UtenteAbilitato
        End Using
    End Function

    ''' <summary>Whether the learn parameters are offered: nothing in the editor enables them.</summary>
    Private VersioneEnabledLearn As Boolean

    ''' <summary>The current record shown again as the MemoryMap table holds it now.</summary>
    Private Sub ReSyncMemoryMap()
        If MemoryMapNavigator.BindingSource IsNot Nothing Then MemoryMapNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>The navigator's data source read again: True when the table's columns changed.</summary>
    Private Sub Settaggio_cambiamento_data_source(ByVal colonneCambiate As Boolean)
        If MemoryMapNavigator.BindingSource IsNot Nothing Then MemoryMapNavigator.BindingSource.ResetBindings(colonneCambiate)
    End Sub

End Class
End Namespace
