Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>The channels panel's steps after channels were added from another device.</summary>
Module ChannelsModule

    ''' <summary>The device's ELF file (ELFData's ELFName) and its date (ELFDate).</summary>
    Public Function GetElfFileName(ByRef elfDate As Date) As String
        If Not DeviceDataSet.Tables.Contains("ELFData") OrElse DeviceDataSet.Tables("ELFData").Rows.Count = 0 Then Return ""
        Dim riga As DataRow = DeviceDataSet.Tables("ELFData").Rows(0)
        Date.TryParse(StringaNonNull(riga, "ELFDate"), elfDate)
        Return frmDeviceEditor.GetElfFullPath(StringaNonNull(riga, "ELFName"))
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

    ''' <summary>The import's ELF is read for its check (the window's load reads it so too).</summary>
    Public Const PermettiELFConAddressCheck As Boolean = True

    ''' <summary>The variable-name prefixes the ELF reading leaves out (the window's ELF settings).</summary>
    Public Function ValidationEmpty() As List(Of String)
        Return frmDeviceEditor.ExcludedPrefixesList()
    End Function

    ''' <summary>The ELF reading keeps only the window's address ranges.</summary>
    Public Function CaricaTutteILabelELFSalvandoliInValidation() As Boolean
        Return frmDeviceEditor.useIncludedAddresses.Checked
    End Function

    ''' <summary>The address ranges the ELF reading keeps (the window's ELF settings).</summary>
    Public Function DimensioniCaricamentoELFInElfValidation(ByVal errore As Boolean) As List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange)
        Return frmDeviceEditor.ParseIncludedAddressRanges(errore)
    End Function

    ''' <summary>The ELF that could not be read named to the user.</summary>
    Public Sub ElfCheckError(ByVal elfFile As String)
        MostraMessageBoxConPossibiltaDiCopiareTestoErrore(elfFile)
    End Sub

    ''' <summary>The grid's edit ended before rows are added to its table.</summary>
    Public Sub VariableCalibrationValueEndOfFillDataGridView(ByVal griglia As DataGridView)
        griglia.EndEdit()
    End Sub

    ''' <summary>The rows of table tabella take address, size and sign from the ELF read for the device (elfFile), where it holds their variable.</summary>
    Public Sub ValidateElfVariables(ByVal elfFile As String, ByVal domanda As Boolean, ByVal report As Boolean, ByVal tabella As String, ByVal soloCorrente As Boolean, ByVal segna As Boolean)
        If ElfClassObject Is Nothing OrElse Not ElfClassObject.ElfIsLoaded OrElse Not System.IO.File.Exists(elfFile) Then Exit Sub
        For Each riga As DataRow In DeviceDataSet.Tables(tabella).Rows
            If riga.RowState <> DataRowState.Deleted Then AggiornaSimboli(riga)
        Next
        If segna AndAlso DeviceDataSet.Tables(tabella).GetChanges IsNot Nothing Then SetChangedflag(True)
    End Sub

    ''' <summary>The channels grid's columns fitted to the channels added.</summary>
    Public Sub DimensionaPaginaSelezioneDevice()
        GetChannelsControl().CHANNELS_ALL.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

End Module
End Namespace
