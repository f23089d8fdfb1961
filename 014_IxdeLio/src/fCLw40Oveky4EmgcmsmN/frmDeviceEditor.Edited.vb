Namespace fCLw40Oveky4EmgcmsmN
''' <summary>
''' Whether the device has changes to save beside the data set's own (fixes made while loading,
''' edits the panels report), and the Save and Validate buttons that follow it.
''' </summary>
Partial Friend Class frmDeviceEditor

    Private DeviceModified As Boolean
    ''' <summary>What the load fixed, one line each.</summary>
    Private DataModification As String = ""

    Public Function HasPendingModifications() As Boolean
        Return DeviceModified
    End Function

    Public Sub AziendaDeviceModified(ByVal modified As Boolean)
        DeviceModified = modified
        MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>Save and Validate are offered while changes are pending, unless locked.</summary>
    Public Sub MakeSaveButtonsAvailable(ByVal locked As Boolean)
        Dim pending As Boolean = DeviceModified OrElse (DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.HasChanges)
        salvaToolStripMenuItem.Enabled = pending AndAlso Not locked
        validaIstantaneo.Enabled = pending AndAlso Not locked
    End Sub

    Public Sub SetEdited(Optional ByVal edited As Boolean = True)
        AziendaDeviceModified(edited)
    End Sub

    Public Sub SetEditedFromRow(ByVal row As DataRow)
        If row.RowState <> DataRowState.Unchanged Then AziendaDeviceModified(True)
    End Sub

End Class
End Namespace
