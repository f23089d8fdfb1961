' Resolves the address range and fill byte for an S-record save from the device memory map, and
' keeps a directory tree, an address combo box and the main form's file watcher pointing at the
' same folder. The range lookup reads the device XML into a temporary DataSet and takes the first
' memory-map row whose ID matches the block. It builds one candidate range from the configured
' maximum size and, if needed, a second from the file length, and asks the user to pick only when
' there are two. Folder navigation from the tree, the combo box or the Enter key goes through one
' guarded routine that refreshes the file lists and retargets the watcher through the address
' validation. The remaining handlers persist grid sort order, set key icons on send and save
' buttons from encryption and key access state, split command table rows evenly among visible
' buttons, and show per-item tooltips.
#Region " Imports "

Imports DorroLio.EvmeLor
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports GallaNor.EditorTextObject
Imports RemoteDeviceManagementInterface
Imports System.IO
Imports DorroLio
Imports ECTSCLibrary
Imports ECTSCLibrary2
Imports ExpandableGridView
Imports GallaNor.GridModuleAC2
Imports CalneZa
Imports CalneZa.StringModule
Imports TalvaLor
Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.Controls
Imports PriteVia
Imports JalriRia
Imports DeviceSelection
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports ControlHelper
Imports MessageTexts

#End Region

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl



    ''' <summary>
    ''' Returns True only when a range was settled, either directly or by a choice in the dialog;
    ''' Start, End___ and FillByte then hold it. Start may already be overwritten when False is
    ''' returned. premutoESC is only ever set to True, when the dialog is dismissed without a
    ''' record, so the caller must clear it first. When IntervalloConosciuto is True the file length
    ''' replaces the maximum size, so only one candidate exists and no dialog is shown.
    ''' </summary>
    Private Function TryLoadSRecordRange(ByVal areaName As String, ByVal blocco As String, ByVal IntervalloConosciuto As Boolean, ByVal FileLenght As Integer, ByRef Start As UInt64, ByRef End___ As UInt64, ByRef FillByte As Byte, ByRef premutoESC As Boolean) As Boolean


        Dim flgErrore As Boolean
        Dim esitoMemoria As Boolean
        Dim riceviSubdataset As Boolean = False
        Dim strSubDataset As String = areaName

        Dim c_Applicazione As DataSet = New DataSet
        With Me
            Dim subdatasetRicevuto As Boolean


            Dim gestione_Read_Xml_device_macro As Boolean


            ' Loads the device description for the area into c_Applicazione. When this returns
            ' False the function skips everything, disposes the DataSet and returns False.
            gestione_Read_Xml_device_macro = StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, _
                                                                                   StartupModule.RemoteDeviceManager, _
                                                                                   StartupModule.DeviceAlterMode, _
                                                                                   c_Applicazione, _
                                                                                   strSubDataset, _
                                                                                   esitoMemoria, _
                                                                                   0, _
                                                                                   False, _
                                                                                   False, _
                                                                                   0, _
                                                                                   0, _
                                                                                   True, _
                                                                                   subdatasetRicevuto, _
                                                                                   False, _
                                                                                   False)


            If gestione_Read_Xml_device_macro Then
                Dim Mappa_directory As String = ""
                ' Mappa_directory is filled here and then passed to the start-address lookup
                ' below.
                DevicePropertyLoader.LoadDeviceProperties(c_Applicazione, subdatasetRicevuto, areaName, Mappa_directory)
                Dim memroy_map As DataTable = c_Applicazione.Tables("MemoryMap")

                ' DataTable.Select expression: the block name is upper-cased and each single quote
                ' doubled so that it stays inside the quoted literal.
                Dim myRowFilter As String = "ID = '" & blocco.ToUpper.Replace("'", "''") & "'"
                Dim drCh As DataRow() = memroy_map.Select(myRowFilter)
                Dim intFile As New List(Of ProgrammingConstants.SRecordRange)

                Dim Intervallo As ProgrammingConstants.SRecordRange
                Dim currentrow As Integer = 0
                Dim numCorreggi As Integer = 0
                ' Proceeds only when a row matches and all three S-record columns exist; otherwise
                ' the function returns False. Only the first matching row, index 0, is used.
                If Not (drCh.Length = 0 Or Not memroy_map.Columns.Contains("SRecordStartAddress") Or Not memroy_map.Columns.Contains("SRecordMaxSize") Or Not memroy_map.Columns.Contains("SRecordFill")) Then
                    currentrow = 0
                    Dim lungh_mem As UInt64
                    Dim controllo_Disp_flash As AddressS = StartupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(MainFormController._isDeviceMode, Mappa_directory, drCh(currentrow), "SRecordStartAddress")

                    Start = controllo_Disp_flash.ReadOnlyAddressValue
                    Dim maxSize As String = StringaNonNull(drCh(currentrow), "SRecordMaxSize")

                    ' The maximum-size text is parsed by the same tolerant helper that later reads
                    ' the fill byte and the values the user picks.
                    lungh_mem = CULng(ValTollerante_EsaDecSeparatori(maxSize, False))
                    If IntervalloConosciuto Then
                        lungh_mem = CULng(FileLenght)
                    End If
                    Dim filler As String = StringaNonNull(drCh(currentrow), "SRecordFill")
                    ' A zero length or an empty fill value sets flgErrore, so no range is
                    ' reported.
                    If Start >= 0 And lungh_mem > 0 And filler <> "" Then

                        ' The end address is inclusive. For example, Start 0x8000 with length
                        ' 0x1000 gives End 0x8FFF.
                        End___ = Convert.ToUInt64(Start + lungh_mem - 1)



                        Intervallo = New ProgrammingConstants.SRecordRange
                        Intervallo.RecordId = currentrow + 1
                        Intervallo.StartAddress = Start
                        Intervallo.EndAddress = End___
                        Intervallo.FillByte = filler
                        ' Each candidate carries a localized source label, and the dialog shows it
                        ' so the user can tell the maximum-size range from the file-size range.
                        Intervallo.SourceDescription = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE", Nothing)

                        Dim rowInterv As ProgrammingConstants.SRecordRange = Intervallo
                        numCorreggi += 1
                        intFile.Add(rowInterv)

                        ' A second candidate covering only the file is added when the sizes
                        ' differ. With max size 0x1000, file length 0x800 and Start 0x8000, the
                        ' ranges are 0x8000..0x8FFF and 0x8000..0x87FF.
                        If lungh_mem <> FileLenght Then
                            End___ = Convert.ToUInt64(Start + FileLenght - 1)


                            Intervallo = New ProgrammingConstants.SRecordRange
                            Intervallo.RecordId = currentrow + 1
                            Intervallo.StartAddress = Start
                            Intervallo.EndAddress = End___
                            Intervallo.FillByte = filler
                            Intervallo.SourceDescription = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE", Nothing)
                            rowInterv = Intervallo
                            numCorreggi += 1
                            intFile.Add(rowInterv)
                        End If




                    Else
                        flgErrore = True
                    End If
                    If Not flgErrore Then
                        ' One candidate is taken directly. Its fill text is converted to a byte
                        ' here, whereas in the dialog path it comes from the selected row.
                        If intFile.Count = 1 Then
                            Start = intFile(0).StartAddress
                            End___ = intFile(0).EndAddress
                            FillByte = CByte(ValTollerante_EsaDecSeparatori(intFile(0).FillByte, False))
                            riceviSubdataset = True
                        Else

                            ' With two candidates, a single-select list dialog is filled with one
                            ' row per range.
                            Dim riceviIndirizziPerSalvataggio As New CalneZa.FrmListaStringhePlain

                            Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, riceviIndirizziPerSalvataggio, "frmListaStringhePlain", False)
                            riceviIndirizziPerSalvataggio.SearchVisible = False
                            riceviIndirizziPerSalvataggio.My_MultiSelectFlag = False
                            riceviIndirizziPerSalvataggio.My_RecordsCount = 0
                            riceviIndirizziPerSalvataggio.My_Record = Nothing
                            riceviIndirizziPerSalvataggio.My_List = New DataTable


                            riceviIndirizziPerSalvataggio.My_Rowfilter = ""

                            riceviIndirizziPerSalvataggio.My_List.Columns.Add(AggiungiCampo("Start", PROGRAMMER_ID_LDAS32, Nothing))
                            riceviIndirizziPerSalvataggio.My_List.Columns.Add(AggiungiCampo("End", PROGRAMMER_ID_LDAS32, Nothing))
                            riceviIndirizziPerSalvataggio.My_List.Columns.Add(AggiungiCampo("Source", PROGRAMMER_ID_LDAS32, Nothing))
                            riceviIndirizziPerSalvataggio.My_List.Columns.Add(AggiungiCampo("FillByte", PROGRAMMER_ID_LDAS32, Nothing))
                            riceviIndirizziPerSalvataggio.Text = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "RANGELIST_TITLE", Nothing)

                            Dim row As DataRow

                            For IndiceIntervallo As Integer = 0 To intFile.Count - 1

                                row = riceviIndirizziPerSalvataggio.My_List.NewRow
                                ' Addresses are written as "0x" plus hex digits. These same
                                ' strings are parsed back once a row is selected, so this format
                                ' is what the parser receives.
                                row("Start") = "0x" & Hex(intFile(IndiceIntervallo).StartAddress)
                                row("End") = "0x" & Hex(intFile(IndiceIntervallo).EndAddress)
                                row("FillByte") = intFile(IndiceIntervallo).FillByte
                                row("Source") = intFile(IndiceIntervallo).SourceDescription


                                riceviIndirizziPerSalvataggio.My_List.Rows.Add(row)
                            Next IndiceIntervallo
                            ' A 3 by 2 array: column (i,0) holds the table column name and (i,1)
                            ' its localized header. FillByte is not listed, but it stays in the
                            ' table and is read back after selection.
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(0, 0) = ("Start")
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS", Nothing)
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(1, 0) = ("End")
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(1, 1) = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS", Nothing)
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(2, 0) = ("Source")
                            riceviIndirizziPerSalvataggio.My_ColumnNamesToShowInTheVariableList(2, 1) = DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE", Nothing)

                            riceviIndirizziPerSalvataggio.CaricaValori()

                            ' The connection flag is forced to True only while the modal dialog is
                            ' open. Its previous value is put back afterwards.
                            Dim storeclosing As Boolean = StartupModule.IsServerConnected

                            StartupModule.IsServerConnected = True
                            riceviIndirizziPerSalvataggio.ShowDialog(AppForms.AppContext.MainFormContainer.frmMDI)

                            StartupModule.IsServerConnected = storeclosing

                            ' A null My_Record means nothing was chosen and counts as an escape.
                            ' The outputs keep the single-row values assigned above.
                            If riceviIndirizziPerSalvataggio.My_Record Is Nothing Then
                                premutoESC = True
                                riceviSubdataset = False

                                riceviIndirizziPerSalvataggio.Dispose()
                            Else
                                ' Only the first selected record is used, because multi-select was
                                ' turned off earlier.
                                Start = CULng(ValTollerante_EsaDecSeparatori(CStr(riceviIndirizziPerSalvataggio.My_Record(0)("Start")), False))
                                End___ = CULng(ValTollerante_EsaDecSeparatori(CStr(riceviIndirizziPerSalvataggio.My_Record(0)("End")), False))
                                FillByte = CByte(ValTollerante_EsaDecSeparatori(CStr(riceviIndirizziPerSalvataggio.My_Record(0)("FillByte")), False))
                                riceviSubdataset = True
                                riceviIndirizziPerSalvataggio.Dispose()
                            End If

                        End If
                    End If

                End If

            End If

        End With
        ' The temporary DataSet is disposed on every normal path, whatever the outcome.
        c_Applicazione.Dispose()
        Return riceviSubdataset

    End Function






    ''' <summary>
    ''' Shared handler for both calibration grids. After each sort, the sorted grid's sort settings
    ''' are saved under _dataFolder.
    ''' </summary>
    Private Sub SaveGridLayout(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainCalibrationList.Sorted, SetupCalibrationList.Sorted
        Dim lista As DataGridView = CType(sender, DataGridView)
        DeviceGridHelper.SaveSortSettings(_dataFolder, lista)
    End Sub

    ''' <summary>
    ''' Same persistence for the binary file list, which is referenced directly instead of through
    ''' sender.
    ''' </summary>
    Private Sub SaveListBinLayout(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaBin.Sorted
        DeviceGridHelper.SaveSortSettings(_dataFolder, ListaBin)
    End Sub

#Region " Gestione della tastiera su richiesta "



    Private Sub OnGridBeforeExpand(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        CalneZa.MessageModule.MessageBoxHelper.HandleBeforeExpand(sender, e)
    End Sub

    ''' <summary>
    ''' Activating a tree cell navigates to the path the tree currently reports as selected.
    ''' </summary>
    Private Sub OnGridCellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated

        NavigateToDirectory(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
    End Sub


    ''' <summary>
    ''' The tree's Enabled state doubles as a re-entrancy guard. While a navigation runs the tree is
    ''' disabled, so a nested call, for example from events raised by the refresh, does nothing.
    ''' </summary>
    Private Sub NavigateToDirectory(ByVal percorso_selezionato As String)
        If TreeDirectoryControl.Enabled Then
            TreeDirectoryControl.Enabled = False
            indirizzo.Text = percorso_selezionato


            ' Validation runs before the file lists are refreshed, so the watcher is already
            ' re-pointed at the new folder when the lists reload.
            validazione_indirizzo()
            RefreshFileLists(percorso_selezionato)

            UpdateTransferView(False)

            ' The tree is collapsed and re-enabled only after the view update, and that
            ' re-enabling is what allows the next navigation.
            CalneZa.MessageModule.MessageBoxHelper.CollapseAll(TreeDirectoryControl)
            TreeDirectoryControl.Enabled = True
            ' A failed focus attempt is only logged and does not undo the navigation.
            Try
                TreeDirectoryControl.Focus()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

        End If



    End Sub

#End Region
#Region " Gestione messaggio di indirezzo non reperibile "
    ''' <summary>
    ''' On Enter, a typed path that exists and can be selected in the tree triggers a full
    ''' navigation. In every case the address is then revalidated, so an unknown path turns the box
    ''' red.
    ''' </summary>
    Private Sub OnAddressKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles indirizzo.KeyDown

        If indirizzo.Enabled Then
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                If Directory.Exists(indirizzo.Text) Then
                    If CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, indirizzo.Text) Then
                        NavigateToDirectory(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))


                    End If
                End If
                validazione_indirizzo()
            End If
        End If

    End Sub

    ''' <summary>
    ''' When focus leaves, unconfirmed typed text is replaced by the tree's path, compared
    ''' case-insensitively, so the box never keeps a path that differs from the tree.
    ''' </summary>
    Private Sub SyncAddressWithTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.LostFocus
        If indirizzo.Enabled Then
            If indirizzo.Text.ToUpper <> CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
                indirizzo.Text = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)
                validazione_indirizzo()
            End If
        End If
    End Sub

    Private Sub OnAddressValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.Validated
        If indirizzo.Enabled Then
            validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' The address counts as valid only when it equals the tree path, ignoring case. A match paints
    ''' the box white, re-points the shared file watcher and returns True. A mismatch paints it red,
    ''' leaves the watcher unchanged and returns False.
    ''' </summary>
    Public Function validazione_indirizzo() As Boolean
        If indirizzo.Text.ToUpper = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = Color.White
            ' Events are switched off while Path changes and back on afterwards, so the watcher
            ' then reports only for the new folder.
            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False

            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().Path = CalneZa.ProcessAndWindowModule.LocalProgramPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = True

            Return True
        Else
            indirizzo.BackColor = Color.Red
            Return False
        End If
    End Function


#End Region


    Private Sub OnToolbarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles info.ItemClicked
        ' Items with an empty tooltip text are ignored. Any other clicked item is passed on for
        ' confirmation and device scanning.
        If e.ClickedItem.ToolTipText <> "" Then

            MainFormController.ConfirmAndScanDevices(e.ClickedItem)

        End If

    End Sub





#Region "Properties ---------------------------------------------------------"






#End Region
    ''' <summary>
    ''' An index of 0 removes the image and any other value sets the key icon. The image is assigned
    ''' only when its state actually changes.
    ''' </summary>
    Private Sub SetButtonKeyIcon(ByVal e As Button, ByVal paramImageIndex As Integer)
        If paramImageIndex = 0 Then
            If Not e.Image Is Nothing Then
                e.Image = Nothing
            End If
        Else
            If e.Image Is Nothing Then

                e.Image = My.Resources.key_icon
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same rule as SetButtonKeyIcon, but for DotNetBar ButtonX controls.
    ''' </summary>
    Private Sub SetButtonXKeyIcon(ByVal e As DevComponents.DotNetBar.ButtonX, ByVal paramImageIndex As Integer)
        If paramImageIndex = 0 Then
            If Not e.Image Is Nothing Then
                e.Image = Nothing
            End If
        Else
            If e.Image Is Nothing Then

                e.Image = My.Resources.key_icon
            End If
        End If
    End Sub
    ''' <summary>
    ''' Key icons appear only when encryption is visible (value 1), key access is held, option one
    ''' is off and CrpOutputEnabled is 0; in any other case all six buttons lose the icon.
    ''' Separately, the method records in IsEnabledOptionFour whether at least one send/save pair is
    ''' usable.
    ''' </summary>
    Private Sub UpdateCommandButtonsVisibility()
        Dim pulsanteAbilitato As Boolean = False

        If StartupModule.EncryptionVisible = 1 And MainFormController._hasKeyAccess Then

            ' In this branch the firmware pair always gets the icon. The calibration pairs get it
            ' only when their save button is enabled, and for main calibration only when that save
            ' button is also visible.
            If Not ProgrammingConstants.IsEnabledOptionOne And StartupModule.CrpOutputEnabled = 0 Then
                SetButtonXKeyIcon(TrasmettiFirmware, 1)
                SetButtonXKeyIcon(SalvaBinNk, 1)
                If TrasmettiFirmware.Visible And SalvaBinNk.Visible Then
                    pulsanteAbilitato = True
                End If

                If SaveMainCalibrationNK.Visible And SaveMainCalibrationNK.Enabled Then
                    SetButtonXKeyIcon(SendMainCalibration, 1)
                    SetButtonXKeyIcon(SaveMainCalibrationNK, 1)
                    If SendMainCalibration.Visible Then
                        pulsanteAbilitato = True
                    End If
                Else
                    SetButtonXKeyIcon(SendMainCalibration, 0)
                    SetButtonXKeyIcon(SaveMainCalibrationNK, 0)
                End If


                '' Setup Calibration
                If SendSetupCalibration.Visible And SaveSetupCalibrationNK.Enabled Then
                    SetButtonXKeyIcon(SendSetupCalibration, 1)
                    SetButtonXKeyIcon(SaveSetupCalibrationNK, 1)

                    If SaveSetupCalibrationNK.Visible Then
                        pulsanteAbilitato = True
                    End If
                Else
                    SetButtonXKeyIcon(SendSetupCalibration, 0)
                    SetButtonXKeyIcon(SaveSetupCalibrationNK, 0)
                End If


            Else

                ' Here icons are cleared, but the pair checks are repeated exactly as above, so
                ' IsEnabledOptionFour does not depend on whether icons are shown.
                SetButtonXKeyIcon(TrasmettiFirmware, 0)
                SetButtonXKeyIcon(SalvaBinNk, 0)

                SetButtonXKeyIcon(SendMainCalibration, 0)
                SetButtonXKeyIcon(SaveMainCalibrationNK, 0)

                SetButtonXKeyIcon(SendSetupCalibration, 0)
                SetButtonXKeyIcon(SaveSetupCalibrationNK, 0)

                If TrasmettiFirmware.Visible And SalvaBinNk.Visible Then
                    pulsanteAbilitato = True
                End If

                If SaveMainCalibrationNK.Visible And SaveMainCalibrationNK.Enabled Then
                    If SendMainCalibration.Visible Then
                        pulsanteAbilitato = True
                    End If
                End If

                '' Setup Calibration

                If SendSetupCalibration.Visible And SaveSetupCalibrationNK.Enabled Then
                    If SaveSetupCalibrationNK.Visible Then
                        pulsanteAbilitato = True
                    End If
                End If
            End If


        Else
            ' Without encryption visibility or key access, pulsanteAbilitato stays False, so
            ' IsEnabledOptionFour ends up False.
            SetButtonXKeyIcon(TrasmettiFirmware, 0)
            SetButtonXKeyIcon(SalvaBinNk, 0)

            SetButtonXKeyIcon(SendMainCalibration, 0)
            SetButtonXKeyIcon(SaveMainCalibrationNK, 0)

            SetButtonXKeyIcon(SendSetupCalibration, 0)
            SetButtonXKeyIcon(SaveSetupCalibrationNK, 0)

        End If


        ProgrammingConstants.IsEnabledOptionFour = pulsanteAbilitato

    End Sub

    ''' <summary>
    ''' Recomputes icons and the flag only while MyTimer is running; otherwise the change is
    ''' ignored.
    ''' </summary>
    Private Sub OnCommandPanelEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If MyTimer.Enabled Then
            UpdateCommandButtonsVisibility()
        End If
    End Sub

    ''' <summary>
    ''' Each of the three command tables gets equal percentage rows for its visible buttons, and
    ''' hidden buttons' rows get height 0. With 3 of the 5 binary buttons visible, each visible row
    ''' gets CInt(100 / 3) = 33. Row indexes must follow the button order used here.
    ''' </summary>
    Private Sub LayoutCommandRows()
        Dim cont As Integer = 0
        If TrasmettiFirmware.Visible Then
            cont += 1
        End If


        If TrasmettiBinario.Visible Then
            cont += 1
        End If


        If TrasmettiEntrambi.Visible Then
            cont += 1
        End If
        If SalvaBinNk.Visible Then
            cont += 1
        End If
        If SalvaSRecord_B.Visible Then
            cont += 1
        End If
        ' A count of zero is raised to 1, so that 100 / 0 never reaches CInt. When no button is
        ' visible, every row is set to 0 anyway.
        If cont = 0 Then
            cont = 1
        End If
        Dim cellHeight As Integer = CInt(100 / cont)
        If TrasmettiFirmware.Visible Then
            Me.ComandiBINLayout.RowStyles(0).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiBINLayout.RowStyles(0).Height = cellHeight
        Else
            Me.ComandiBINLayout.RowStyles(0).Height = 0
        End If



        If TrasmettiBinario.Visible Then
            Me.ComandiBINLayout.RowStyles(1).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiBINLayout.RowStyles(1).Height = cellHeight
        Else
            Me.ComandiBINLayout.RowStyles(1).Height = 0
        End If

        If TrasmettiEntrambi.Visible Then

            Me.ComandiBINLayout.RowStyles(2).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiBINLayout.RowStyles(2).Height = cellHeight
        Else
            Me.ComandiBINLayout.RowStyles(2).Height = 0
        End If

        If SalvaBinNk.Visible Then

            Me.ComandiBINLayout.RowStyles(3).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiBINLayout.RowStyles(3).Height = cellHeight
        Else
            Me.ComandiBINLayout.RowStyles(3).Height = 0
        End If

        If SalvaSRecord_B.Visible Then


            Me.ComandiBINLayout.RowStyles(4).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiBINLayout.RowStyles(4).Height = cellHeight


        Else
            Me.ComandiBINLayout.RowStyles(4).Height = 0
        End If
        ' The counter is reset before counting each table's buttons, so every table splits its own
        ' 100 percent.
        cont = 0
        If SendMainCalibration.Visible Then
            cont += 1
        End If
        If SaveMainCalibrationNK.Visible Then
            cont += 1
        End If
        If SaveMainCalibrationSRecord.Visible Then
            cont += 1
        End If
        If cont = 0 Then
            cont = 1
        End If
        cellHeight = CInt(100 / cont)

        If SendMainCalibration.Visible Then
            Me.ComandiTabLayout.RowStyles(0).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiTabLayout.RowStyles(0).Height = cellHeight
        Else
            Me.ComandiTabLayout.RowStyles(0).Height = 0
        End If

        If SaveMainCalibrationNK.Visible Then

            Me.ComandiTabLayout.RowStyles(1).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiTabLayout.RowStyles(1).Height = cellHeight
        Else
            Me.ComandiTabLayout.RowStyles(1).Height = 0
        End If

        If SaveMainCalibrationSRecord.Visible Then

            Me.ComandiTabLayout.RowStyles(2).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiTabLayout.RowStyles(2).Height = cellHeight
        Else
            Me.ComandiTabLayout.RowStyles(2).Height = 0
        End If
        cont = 0

        If SendSetupCalibration.Visible Then
            cont += 1
        End If
        If SaveSetupCalibrationNK.Visible Then
            cont += 1
        End If

        If SaveSetupCalibrationSRecord.Visible Then
            cont += 1
        End If
        If cont = 0 Then
            cont = 1
        End If
        cellHeight = CInt(100 / cont)

        If SendSetupCalibration.Visible Then
            Me.ComandiSetupTabLayout.RowStyles(0).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles(0).Height = cellHeight
        Else
            Me.ComandiSetupTabLayout.RowStyles(0).Height = 0
        End If

        If SaveSetupCalibrationNK.Visible Then

            Me.ComandiSetupTabLayout.RowStyles(1).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles(1).Height = cellHeight
        Else
            Me.ComandiSetupTabLayout.RowStyles(1).Height = 0
        End If


        If SaveSetupCalibrationSRecord.Visible Then



            Me.ComandiSetupTabLayout.RowStyles(2).SizeType = System.Windows.Forms.SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles(2).Height = cellHeight


        Else
            Me.ComandiSetupTabLayout.RowStyles(2).Height = 0
        End If
    End Sub

    ''' <summary>
    ''' Rows are recomputed on every paint, so a change in button visibility takes effect at the
    ''' next repaint.
    ''' </summary>
    Private Sub OnLayoutPaint(sender As Object, e As PaintEventArgs)

        LayoutCommandRows()


    End Sub

    ''' <summary>
    ''' Appends the first shortcut of each button in parentheses. Each call appends again, so it
    ''' must run only once, and each button is expected to have at least one shortcut.
    ''' </summary>
    Private Sub AppendShortcutTexts()
        TrasmettiFirmware.Text = TrasmettiFirmware.Text + " (" + TrasmettiFirmware.Shortcuts.Item(0).ToString() + ")"
        TrasmettiBinario.Text = TrasmettiBinario.Text + " (" + TrasmettiBinario.Shortcuts.Item(0).ToString() + ")"
        TrasmettiEntrambi.Text = TrasmettiEntrambi.Text + " (" + TrasmettiEntrambi.Shortcuts.Item(0).ToString() + ")"

        SendMainCalibration.Text = SendMainCalibration.Text + " (" + SendMainCalibration.Shortcuts.Item(0).ToString() + ")"
        SendSetupCalibration.Text = SendSetupCalibration.Text + " (" + SendSetupCalibration.Shortcuts.Item(0).ToString() + ")"
    End Sub


    Public Sub TreeDirectoryControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        CalneZa.MessageModule.MessageBoxHelper.HandleTreeKeyDown(sender, e)
    End Sub


    ''' <summary>
    ''' When the tree becomes visible, it is moved to the path in the address box. Whether that
    ''' selection succeeds is ignored.
    ''' </summary>
    Private Sub SyncTreeToAddress(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If TreeDirectoryControl.Visible Then
            CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, indirizzo.Text)
        End If
    End Sub


    ''' <summary>
    ''' Handles a combo-box pick like an Enter press: an existing folder that can be selected in the
    ''' tree triggers navigation, and validation then always recolors the box. A null selection
    ''' converts to Nothing, and Directory.Exists returns False for it.
    ''' </summary>
    Private Sub OnAddressComboSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.SelectedValueChanged

        If indirizzo.Enabled Then

            Dim selecteditem As String = CStr(CType(sender, System.Windows.Forms.ComboBox).SelectedItem)


            If Directory.Exists(selecteditem) Then
                If CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, selecteditem) Then
                    NavigateToDirectory(selecteditem)


                End If
            End If
            validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' The item under the mouse is looked up by index in _destinationTabNames, so that list must
    ''' stay parallel to the list box items. The tooltip is set only when its text differs, and it
    ''' is hidden when no valid item is under the pointer. Any exception is swallowed.
    ''' </summary>
    Private Sub ShowToolTipForItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDestTab.MouseMove
        Try

            Dim mylist As ListBox = CType(sender, ListBox)
            Dim currentIndex As Integer = -1
            If _destinationTabNames.Count >= 0 Then
                ' Index lookup is skipped when ItemHeight is zero. The index then stays at -1,
                ' which leads to the tooltip being hidden.
                If mylist.ItemHeight <> 0 Then

                    currentIndex = mylist.IndexFromPoint(New Point(e.X, e.Y))
                End If


                If currentIndex >= 0 And currentIndex < _destinationTabNames.Count Then

                    If ToolTip1.GetToolTip(mylist) <> _destinationTabNames(currentIndex) Then
                        ToolTip1.SetToolTip(mylist, _destinationTabNames(currentIndex))

                    End If
                Else
                    ToolTip1.Hide(mylist)
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

End Class

End Namespace
