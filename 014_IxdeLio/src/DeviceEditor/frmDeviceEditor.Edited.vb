Namespace DeviceEditor
''' <summary>
''' The Save and Validate buttons, offered while the device has changes to save: the data set's own
''' or those CommonModule's changed flag holds (fixes made while loading, edits the panels report).
''' </summary>
Partial Friend Class frmDeviceEditor

    ''' <summary>What the load fixed, one line each.</summary>
    Private DataModification As String = ""

    Public Sub AziendaDeviceModified(ByVal modified As Boolean)
        SetChangedflag(modified)
    End Sub

    ''' <summary>Save and Validate are offered while changes are pending, unless locked.</summary>
    Public Sub MakeSaveButtonsAvailable(ByVal locked As Boolean)
        Dim pending As Boolean = HasPendingModifications() OrElse (DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.HasChanges)
        salvaToolStripMenuItem.Enabled = pending AndAlso Not locked
        validaIstantaneo.Enabled = pending AndAlso Not locked
    End Sub

    ''' <summary>The device's description (TabCan.Descrizione) as shown or edited; the device changed when it differs.</summary>
    Public Sub TitoloModificaDes(ByVal descrizione As String)
        Dim row As DataRow = DeviceDataSet.Tables("TabCan").Rows(0)
        If CalneZa.StringModule.StringaNonNull(row, "Descrizione") = descrizione Then Exit Sub
        row("Descrizione") = descrizione
        AziendaDeviceModified(True)
    End Sub

    ''' <summary>A row of a device table changed by a panel: the device changed, Save offered.</summary>
    Public Sub SetEditedFromRow(ByVal row As DataRow)
        AziendaDeviceModified(True)
        MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>The window's and the panels' handlers run (True) or stand still while the code fills the controls.</summary>
    Public Sub SetEventsEnabled(ByVal enabled As Boolean)
        StartupModule.ApplicationReady = enabled
        CommonModule1.vLockSuMod = Not enabled
    End Sub

End Class
End Namespace
