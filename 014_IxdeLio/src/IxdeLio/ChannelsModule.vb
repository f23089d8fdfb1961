Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The channels panel's steps after channels were added from another device.</summary>
Module ChannelsModule

    ''' <summary>The device's ELF file (ELFData's ELFName) and its date (ELFDate).</summary>
    Public Function GetElfFileName(ByRef elfDate As Date) As String
        If Not DeviceDataSet.Tables.Contains("ELFData") OrElse DeviceDataSet.Tables("ELFData").Rows.Count = 0 Then Return ""
        Dim riga As DataRow = DeviceDataSet.Tables("ELFData").Rows(0)
        Date.TryParse(StringaNonNull(riga, "ELFDate"), elfDate)
        Return StringaNonNull(riga, "ELFName")
    End Function

    ''' <summary>The channels grid shown again with the channels added.</summary>
    Public Sub RefreshAfterInsert()
        OpenSpecificTable()
        GetChannelsControl().ChannelsNavigator.BindingSource.ResetBindings(False)
    End Sub

    Public Sub HoAppenaCreatoUnNuovoSetProduct()
        SetChangedflag(True)
    End Sub

    ''' <summary>The device list reads the device again when the editor ends.</summary>
    Public Sub UpdateDeviceList()
        EditorExitCode = DorroLio.IxdeLioExitCode.ReloadList
    End Sub

    ''' <summary>The window's Save offered for the change.</summary>
    Public Sub ViewPathModify(ByVal modificato As Boolean)
        If modificato Then frmDeviceEditor.MakeSaveButtonsAvailable(False)
    End Sub

    ''' <summary>The channel edits in progress ended when commit is set; gives back commit.</summary>
    Public Function DB_Module_Commit(ByVal commit As Boolean) As Boolean
        If commit AndAlso GetChannelsControl().ChannelsNavigator.BindingSource IsNot Nothing Then GetChannelsControl().ChannelsNavigator.BindingSource.EndEdit()
        Return commit
    End Function

    ''' <summary>The channels grid and navigator on the device's Channels table.</summary>
    Public Sub OpenSpecificTable()
        GetChannelsControl().RiempiDataGridCanali()
    End Sub

    ''' <summary>Channel indice made current.</summary>
    Public Sub CreateChannelById(ByVal indice As Integer, ByVal ricarica As Boolean)
        GetChannelsControl().VisualizzaCanale(indice, ricarica)
    End Sub

    ''' <summary>The grid's current channel shown in the panel.</summary>
    Public Sub CHANNELS2Form(ByVal griglia As DataGridView)
        If griglia.CurrentRow IsNot Nothing Then GetChannelsControl().VisualizzaCanale(griglia.CurrentRow.Index, True)
    End Sub

End Module
End Namespace
