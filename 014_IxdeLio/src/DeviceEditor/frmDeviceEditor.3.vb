' Lets the device editor form load a new ELF file into the current device, handle closing a
' project, and react to changes in bit rate, tab and group description. CaricaStrutturaAC asks for
' an ELF file and refuses one that another entry of the same device already uses. It then disables
' the UI, loads the ELF, rebuilds the project and channel structures and, when the ELF name or
' date changed, writes the device description and file and reloads the device list.
' ChiusuraProgetto is the closing counterpart: it offers to save, stores each control's dynamic
' fields, clears the data and disposes the ELF object. ElfClassObject and DeviceDataSet are shared
' across both paths.
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports GallaNor.CriptaModuleAC
Imports GallaNor.DebugModule
Imports GallaNor.Delimiters
Imports GallaNor.DeviceDataSource
Imports GallaNor.DeviceFeaturesModule
Imports GallaNor.DeviceSupportedFeaturesModule
Imports CalneZa.FileModule
Imports CalneZa.MessageModule
Imports GallaNor.SOTFuzzyModule
Imports GallaNor.Static_Strings
Imports CalneZa.TimeModule
Imports IxdeLio.EditorModule
Imports IxdeLio.EditorProjectModule
Imports DorroLio.Constants
Imports System.Windows.Forms
Imports DorroLio.VariabiliSuDatabase
Imports DorroLio
Imports GallaNor.LUTModule
Imports GallaNor.MapModule

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

#Region "Funzioni formali relative alla maschera"

#Region "Caricamento della struttura AC"

    ''' <summary>
    ''' ShowTypeDefinition is not read in this body. The early exits at the empty file name and at
    ''' the duplicate check both happen before the form is disabled, so nothing needs to be restored
    ''' there.
    ''' </summary>
    Public Sub CaricaStrutturaAC( _
                                    ByVal [ShowTypeDefinition] As Boolean _
                                    )
        Dim ELFName As String = ""

        SelectElfFile("", ELFName)
        If ELFName = "" Then Exit Sub

        ' Automatic validation is forced on for every load from here, and the checkbox is synced
        ' so the UI matches the flag passed to LoadElfForValidation.
        EnableAutomaticValidation = True
        AutomaticValidationIsEnabled.Checked = EnableAutomaticValidation

        Dim DescAttuale As String = ""
        Dim ELFNameAttuale As String = ""
        Dim DataAttuale As String = ""
        Dim DataCurrElf As String = ""
        ' Both names are upper-cased so the comparison at the name check ignores case. For
        ' example, stored "motor_a" and file "C:\x\Motor_A.elf" give "MOTOR_A" on both sides.
        DescAttuale = UCase(CStr(DeviceDataSet.Tables("ELFData").Rows(0)("ELFName")))
        Try
            ' If ELFDate cannot be read as a string, for example a DBNull value, DataAttuale stays
            ' "". The date comparison later then differs and the new file date is written.
            DataAttuale = CStr(DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate"))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ELFNameAttuale = UCase(FileModule.GetFileWithoutExt([ELFName]))
        Try
            ' If the file date cannot be read, DataCurrElf stays "". Any stored date then counts
            ' as changed.
            DataCurrElf = DataFormattata(FileDateTime([ELFName]))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        If DescAttuale <> ELFNameAttuale Then
            ' Single quotes are doubled so names containing them stay valid inside the
            ' DataTable.Select filter. The filter matches another row (ID differs from
            ' extern_shared_IndiceDevice) of the same device with ChildrenCount -1 that already uses this
            ' ELF name.
            Dim SELECTION_STRING_ELF As String = "(DeviceName = '" & Replace(UCase(DeviceDataSet.DataSetName), "'", "''") & "') AND (ELFName = '" & Replace(ELFNameAttuale, "'", "''") & "')" & " AND (ChildrenCount = -1)" & " AND (ID <> " & Trim(Str(extern_shared_IndiceDevice)) & ")"
            ' A match means this ELF name is already taken by another top-level entry of the same
            ' device. Message 28 is shown and nothing is loaded.
            If SharedVars.ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Select(SELECTION_STRING_ELF).Length > 0 Then
                Dim args(0) As String
                args(0) = ""
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 28, args)
                Exit Sub
            End If
        End If

        '[Processo]
        Me.Enabled = False
        ' The form and its load controls stay disabled for the whole reload and are re-enabled at
        ' the end. This happens whether or not the ELF loaded.
        Me.Cursor = Cursors.WaitCursor
        ButtonElfOriented.Enabled = False
        ButtonLoadElf.Enabled = False
        CambiaVariabileID.Enabled = False
        Toolbarmain.Visible = False

        'se istanziato distruggi istanza ElfClass
        If ElfClassObject IsNot Nothing Then
            ' The previous ElfClass instance is disposed before a fresh one replaces it, so only
            ' one is alive at a time.
            ElfClassObject.Dispose()
            ElfClassObject = Nothing
        End If

        'messa a nuovo della classe Elf
        ElfClassObject = New IxdeLio.ElfClass

        'Caricamento classe elf 
        Dim ErrorString As String = ""
        Dim ErrorNumber As Long
        ' The returned Boolean alone decides whether any project or channel rebuilding happens. On
        ' False the method falls through to re-enable the UI.
        Dim resultBool As Boolean = ElfClassObject.LoadElfForValidation(EnableAutomaticValidation, [ELFName], ExcludedPrefixesList(), useIncludedAddresses.Checked, ParseIncludedAddressRanges(False), ElfData.GetElfCache(DeviceDataSet), "", 0, ErrorString, ErrorNumber)
        Dim UnitIndexAggiornato As Boolean

        If resultBool Then
            Call GestioneValidationElf([ELFName])
            ElfCaricato = True

            ' The stored ELF name and date are only updated, and the project only rebuilt, when
            ' SetActualElfFileName accepts the new name.
            If SetActualElfFileName(ELFNameAttuale, True) Then
                If DescAttuale <> ELFNameAttuale Then
                    DeviceDataSet.Tables("ELFData").Rows(0)("ELFName") = ELFNameAttuale
                    Call SetChangedflag(True)
                End If
                ' Either change sets the changed flag independently. A file with the same name but
                ' a newer date still marks the device as modified.
                If DataAttuale <> DataCurrElf Then
                    DeviceDataSet.Tables("ELFData").Rows(0)("ELFDate") = DataFormattata(FileDateTime([ELFName]))
                    Call SetChangedflag(True)
                End If
                Call AggiornaUnitIndex(DeviceNameSorgente_UnitIndex, UnitIndexAggiornato)

                'Restart MultiEdit
                Call SetMultiEdit(True)

                ' The project is loaded once before the curve, grid and channel reset. It is
                ' loaded again after the channel arrays are reset, resized and initialised.
                Call CaricaProgettoPerModificaWithAutoWeeding([ELFName], False, False, "", False, True)
                Call ElfImageReload()
                curva1 = ""
                Call ResetGridProperty()
                Call InitCurva()

                'Azzeramento struttura CH
                Call ResetCh()

                'Aggiornamento(resize) di NumeroCanali
                Call ReAllocateExternalData(True)

                'Azzeramento struttura CH
                Call InitChannel()

                ' This second load runs against the channel structures just rebuilt by ResetCh,
                ' ReAllocateExternalData and InitChannel.
                Call CaricaProgettoPerModificaWithAutoWeeding([ELFName], False, False, "", False, True)

                ' The database, the device file and the hardware are only touched when the ELF
                ' name or its date actually changed. A reload of the same unchanged file skips
                ' this block.
                If DescAttuale <> ELFNameAttuale Or DataAttuale <> DataCurrElf Then
                    '3) aggiornamento forzato descrizione su UnitInfoDataset
                    Call SharedVars.ECTDevicesXMLClassObj.SetDtbDescription(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, DeviceSettingsList(DeviceKey).SourceIDValue)
                    Call SharedVars.ECTDevicesXMLClassObj.SetDtbElfEstName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, ELFNameAttuale)
                    '4) aggiornamento descrizione su label apposita
                    DescrizioneDiTabCan.Text = DeviceSettingsList(DeviceKey).SourceIDValue
                    '5) invia in HW tale Desc x recupero in FW
                    Call SendSourceIDStringToDevice(DeviceSettingsList(DeviceKey).SourceIDValue)
                    Call SharedVars.ECTDevicesXMLClassObj.SetDtbDescription(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, DeviceSettingsList(DeviceKey).SourceIDValue)
                    Dim DeviceIsEncrypted As Boolean = False
                    Dim DeviceIsEncryptedRsa As Boolean
                    SharedVars.ECTDevicesXMLClassObj.GetDeviceIsEncrypted(extern_shared_IndiceDevice, DeviceIsEncrypted, DeviceIsEncryptedRsa)

                    ' The device XML is written with the encryption state read just above, so the
                    ' rewritten file keeps that setting.
                    SharedVars.ECTDevicesXMLClassObj.MyWriteXML_device_DeviceFileName(Me, SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceDataSet, SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(extern_shared_IndiceDevice), DeviceIsEncrypted, False, False, "", False, False)

                    '6) SQL solo x Descrizione; riassegnare SOLO x solo x Descrizione 
                    SharedVars.ECTDevicesXMLClassObj.LoadDeviceList(Me, SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, "IxdeLio2", False, False, False)
                    'ripristino extern_shared_IndiceDevice(geloso!!!)
                    For k As Integer = 0 To SharedVars.ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows.Count - 1
                        ' The first row with the same device name, the new ELF name and a negative
                        ' ChildrenCount becomes the current device. If no row matches,
                        ' extern_shared_IndiceDevice keeps its old value.
                        If UCase(CStr(SharedVars.ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(k)("DeviceName"))) = UCase(DeviceDataSet.DataSetName) Then
                            If UCase(CStr(SharedVars.ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(k)("ELFName"))) = ELFNameAttuale Then
                                If CInt(SharedVars.ECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(k)("ChildrenCount")) < 0 Then
                                    'aggiorna extern_shared_IndiceDevice e DeviceFileName
                                    extern_shared_IndiceDevice = k
                                    DeviceFileName = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(k)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' The XML has just been written, so the in-memory changes are accepted and the
                    ' changed flag cleared. Without this the form would still ask to save.
                    DeviceDataSet.AcceptChanges()
                    Call SetChangedflag(False)

                    '7) aggiornamento forzato DescToSHow
                    Call SetTitle(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice)

                    'aggiornamento Sourceid dopo cambio Label tab corrente
                    IxdeLio.EditorElaborazioneTabCanModule.DrawTabHead()

                    'VIRTUALCHANNELS_ALL
                    IxdeLio.EditorElaborazioneTabCanModule.DrawVirtualCheckListView()

                    'CHANNELS_ALL
                    GetChannelsControl().RiempiDataGridCanali()

                    ' The tab header, the virtual channel list, the channel grid and the values
                    ' list are redrawn in turn so they all show the new description and channel
                    ' layout.
                    IxdeLio.EditorElaborazioneTabCanModule.DrawValuesCheckListView()
                Else
                End If

                'refresh numero dei campi modificati 
                Call SetChangedFields()
            End If
        End If

        Me.Enabled = True
        Me.Cursor = Cursors.Default
        ButtonElfOriented.Enabled = True
        ButtonLoadElf.Enabled = True
        CambiaVariabileID.Enabled = True
        Toolbarmain.Visible = True
    End Sub

    Private Sub SalvaToolStripMenuItem_Click( _
    ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
     ) Handles salvaToolStripMenuItem.Click
        ' CurrentSaveProjectType selects the kind of save. The False argument is the same one used
        ' by other callers of SaveProject.
        Call SaveProject(False, CurrentSaveProjectType)
    End Sub


#End Region
#End Region

#Region "Gestione della variazione del BitRate"

    ''' <summary>
    ''' Both typing into and picking from the kernel bit rate box update the value. Either way the
    ''' save buttons are refreshed through MakeSaveButtonsAvailable(False).
    ''' </summary>
    Private Sub BitRateKer_TextChanged( _
        ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
         ) Handles BitRateKer.TextChanged
        Call UpdateKernelBitRate()
        Call MakeSaveButtonsAvailable(False)
    End Sub
    Private Sub BitRateKer_SelectedIndexChanged( _
        ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
         ) Handles BitRateKer.SelectedIndexChanged
        Call UpdateKernelBitRate()
        Call MakeSaveButtonsAvailable(False)
    End Sub
    ''' <summary>
    ''' The application bit rate follows the same pattern as the kernel one: both edit events update
    ''' it and refresh the save buttons.
    ''' </summary>
    Private Sub BitRateApp_TextChanged( _
        ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
         ) Handles BitRateApp.TextChanged
        Call UpdateApplicationBitRate()
        Call MakeSaveButtonsAvailable(False)
    End Sub
    Private Sub BitRateApp_SelectedIndexChanged( _
        ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
         ) Handles BitRateApp.SelectedIndexChanged
        Call UpdateApplicationBitRate()
        Call MakeSaveButtonsAvailable(False)
    End Sub

#End Region

#Region "Uscita dalla applicazione"

    Private Sub ListaDeviceCommand_Click( _
    ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
     ) Handles listadevicecommand.Click
        ' GRUPPO_AFFERENTE_MSGBOX is set before Close, so the closing code can tell this close
        ' came from the device list command.
        GRUPPO_AFFERENTE_MSGBOX = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False only when the user cancels the save prompt, leaving everything untouched.
    ''' Otherwise it always tears the project down and returns True.
    ''' </summary>
    Public Function ChiusuraProgetto( _
                            ) As Boolean

        ' Or, not OrElse, is used, so HasPendingModifications is evaluated even when the dataset
        ' already has changes.
        If DeviceDataSet.HasChanges() Or HasPendingModifications() Then
            If AskSaveProject() = MsgBoxResult.Cancel Then Return False
        End If

        ' The debug markers carry the tick count in seconds. For example, 123456 ms gives "
        ' 123.456", since Str adds a leading space for positive numbers.
        Call SendDebugMessage(3, "SAVESC0" & Str(My.Computer.Clock.TickCount / 1000))

        UserClick = True

        ' Each editor control may not exist, so its dynamic fields are only stored when the
        ' control is present.
        If GetCalibrationCurvesControl() IsNot Nothing Then Call Db_OperDynamicFields("Curves", GetCalibrationCurvesControl().ARRAY_ALL)
        If GetCalibrationMapsControl() IsNot Nothing Then Call Db_OperDynamicFields("Maps", GetCalibrationMapsControl().ARRAY_ALL)
        If GetCalibrationCuboidsControl() IsNot Nothing Then Call Db_OperDynamicFields("Cuboids", GetCalibrationCuboidsControl().ARRAY_ALL)
        If GetChannelsControl() IsNot Nothing Then Call Db_OperDynamicFields("Channels", GetChannelsControl().CHANNELS_ALL)
        If GetCalibrationValuesControl() IsNot Nothing Then Call Db_OperDynamicFields("Values", GetCalibrationValuesControl().VALUES_ALL)

        Call SendDebugMessage(3, "SAVESC1" & Str(My.Computer.Clock.TickCount / 1000))

        '*** reset ClearAll(); rimanda AcceptChanges() e Dispose() ***
        DeviceDataSet.AcceptChanges()
        ' AcceptChanges runs before Dispose, so the dataset is left with no pending changes when
        ' it is released.
        DeviceDataSet.Dispose()
        Call SetChangedflag(False)
        Call SendDebugMessage(3, "SAVESC2" & Str(My.Computer.Clock.TickCount / 1000))

        '***
        Call SendDebugMessage(3, "RESETN0" & Str(My.Computer.Clock.TickCount / 1000))
        ' The load-project event flag is reset before the per-section data is cleared, so the next
        ' project load starts from a known state.
        bIgnora_LoadProject_RaiseEvent = False
        Call ResetCurvesData()
        Call ResetMapsData()
        Call ResetCuboidsData()
        Call ResetChannelsData()
        Call ResetVirtualChannelsData()
        Call ResetValuesData()
        Call ResetGroupsData()
        Call SendDebugMessage(3, "RESETN1" & Str(My.Computer.Clock.TickCount / 1000))

        'dispose ElfClass
        If ElfClassObject IsNot Nothing Then
            ' The ELF object is released last, after every section that may refer to it has been
            ' reset.
            ElfClassObject.Dispose()
            ElfClassObject = Nothing
        End If
        Call SendDebugMessage(3, "DISPELF1" & Str(My.Computer.Clock.TickCount / 1000))

        Return True
    End Function

#End Region

#Region "Gestione dell'attributo 'changed' del ListViewItem"

    Private Sub ChannelItemChangedHandler(ByVal e As System.Object, ByVal m As System.EventArgs)
        ' The channel is updated only when a change was flagged and FromHandlerNotOking is not
        ' set. The flag is then cleared, so one change leads to one UpdateChannel call.
        If IxdeLio.EditorElaborazioneTabCanModule.ChannelItemChanged And Not FromHandlerNotOking Then
            GetChannelsControl().UpdateChannel(Me)
            IxdeLio.EditorElaborazioneTabCanModule.ChannelItemChanged = False
        End If
    End Sub

#End Region

#Region "Gestione del cambiamento di tab"

    Private Sub MainTabs_SelectedIndexChanged( _
       ByVal [e] As System.Object, ByVal [m] As System.EventArgs _
        ) Handles MainTabs.SelectedIndexChanged

        ' The sender is cast to TabControl, and the name of the selected page picks which view to
        ' refresh. The ELF and Groups pages, like unknown names, need no refresh here.
        Select Case DirectCast(e, System.Windows.Forms.TabControl).SelectedTab.Name
            Case "TabPageELF"
            Case "TabPageChannels"
                ' Each data page first rebuilds its view from its full array, then repaints its
                ' group bar.
                Call AggiornaVistaTab(GetChannelsControl().CHANNELS_ALL, Me)
                'grafica gruppi
                GetChannelsControl().ChannelsBar.PropertyControlRefresh()
            Case "TabPageVirtualChannels"
                Call AggiornaVistaTab(GetVirtualChannelsControl().VIRTUALCHANNELS_ALL, Me)
                'grafica gruppi
                GetVirtualChannelsControl().VirtualChannelsBar.PropertyControlRefresh()
            Case "TabPageCalibrations"
                Call AggiornaVistaTab(GetCalibrationValuesControl().VALUES_ALL, Me)
                'grafica gruppi
                GetCalibrationValuesControl().ValuesBar.PropertyControlRefresh()
            Case "TabPageGroups"

            Case Else
        End Select

    End Sub

#End Region

#Region "Direttive Relative alla visibilizzazione della panoramica caratteristiche"

    ''' <summary>
    ''' Adatta l'altezza della prima riga del contenitore alla visibilità della descrizione del gruppo.
    ''' </summary>
    Public Sub AdattaAltezzaGroupDesc( _
                )
        ' In VB, True converts to -1, so -Visible is 1 when the description is shown and 0 when
        ' hidden. The row is therefore 49 high or 0 high.
        ContenitorePrimaPagina.RowStyles.Item(0).Height = Math.Abs(-GroupDesc.Visible) * 49
    End Sub

#End Region

End Class
End Namespace
