' Prepares the receive screen and the choices the user makes on it, all driven by the calibration
' kind in DeviceGridHelper.LastByteValue (1 main, 2 learn, 3 setup). The initialization routine
' locks the controls, fills the device grid and hides devices with nothing of that kind to
' download. It then restores the saved folder, device and slot from the user settings under the
' _addressText key, reads the selected device's file to list its slots, unlocks the controls and
' refreshes the settings and descriptor list. The other routines ask for a save path that suits
' the kind, and fill the descriptor list from a data set's CalibrationTypes table.
Imports System.IO
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary
Imports ECTSCLibrary2
Imports RemoteDeviceManagementInterface
Imports System.ComponentModel
Imports ExpandableGridView
Imports PriteVia
Imports DeviceGridUtilities
Imports DeviceSelection
Imports DeviceProgramming
Imports StatusBarUpdates
Imports App.Notifications


Namespace ZenteVex
Partial Public Class frmReceive
    Inherits UserControl

    Public Sub Gestione_frmReceive_inizializzazione()
        'INIZIALIZZAZIONE
        Dim fileFlag As Boolean

        ' The MD5 row gets a height of 50 only when the setting is exactly 1; any other value
        ' hides it with a height of 0.
        If StartupModule.Md5CheckCommandEnabled = 1 Then
            Read_MD5_Layout.RowStyles(1).Height = 50
        Else
            Read_MD5_Layout.RowStyles(1).Height = 0
        End If

        DongleStartup.CommandFlags.SetBusy(True)
        StatusBarUpdater.UpdateConnectionStatus()

        ' These controls stay locked while loading and are re-enabled near the end; the early exit
        ' when no device rows remain returns before that, so they stay disabled.
        ListaDevice.Enabled = False
        TreeDirectoryControl.Enabled = False
        indirizzo.Enabled = False
        ListaSourcetab.Enabled = False
        ReceiveCommand.Enabled = True
        'carica la listbox nel ListaDevice 
        'e poi la base dati
        Dim exp As String = ""
        Dim intero As Integer = 0
        ' Picks the single filter column for the grid load, e.g. kind 2 gives
        ' "DownloadableLearnCalibrationCount" with value 0; for any value outside 1 to 3, exp
        ' stays "" and intero 0.
        Select Case DeviceGridHelper.LastByteValue
            Case 1
                exp = "DownloadableMainCalibrationCount"
                intero = 0
            Case 2
                exp = "DownloadableLearnCalibrationCount"
                intero = 0
            Case 3
                exp = "DownloadableSetupCalibrationCount"
                intero = 0
        End Select

        StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, 0, DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), New String() {exp}, New Object() {intero}, False, Nothing)


        ' A device with ChildrenCount above zero is always shown. With zero or a negative count it
        ' is hidden when either its downloadable count or its descriptor count for the current
        ' kind is 0, e.g. kind 1 with 3 downloadable main calibrations but 0 main descriptors is
        ' hidden.
        For RICapogruppo As Integer = 0 To ListaDevice.Rows.Count - 1 Step +1
            Dim documentIndex As Integer
            Dim DownloadableMainCalibrationCount As Integer
            ' DeviceIndexColumn holds a row index into the Devices table, not the grid position,
            ' so that index is what the lookups use.
            documentIndex = CInt(CType(ListaDevice.Rows(RICapogruppo).Cells("DeviceIndexColumn"), DataGridViewCell).Value)
            DownloadableMainCalibrationCount = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(documentIndex)("ChildrenCount"))
            If (DownloadableMainCalibrationCount = 0) Or (DownloadableMainCalibrationCount < 0) Then

                ' For a kind outside 1 to 3, no case matches and a zero-children row keeps
                ' whatever visibility the grid load gave it.
                Select Case DeviceGridHelper.LastByteValue
                    Case 1
                        If StartupModule.SharedData.GetDevice_DownloadableMainCalibrationCount(documentIndex) = 0 Or StartupModule.SharedData.GetDevice_MainCalibrationDescriptorsCount(documentIndex) = 0 Then
                            ListaDevice.Rows(RICapogruppo).Visible = False
                        End If
                    Case 2
                        If StartupModule.SharedData.GetDevice_DownloadableLearnCalibrationCount(documentIndex) = 0 Or StartupModule.SharedData.GetDevice_LearnCalibrationDescriptorsCount(documentIndex) = 0 Then
                            ListaDevice.Rows(RICapogruppo).Visible = False
                        End If
                    Case 3
                        If StartupModule.SharedData.GetDevice_DownloadableSetupCalibrationCount(documentIndex) = 0 Or StartupModule.SharedData.GetDevice_SetupCalibrationDescriptorsCount(documentIndex) = 0 Then
                            ListaDevice.Rows(RICapogruppo).Visible = False
                        End If
                End Select

            Else
                ListaDevice.Rows(RICapogruppo).Visible = True
            End If
        Next RICapogruppo


        ' This runs after the visibility pass so it sees the final set of hidden rows; the scroll
        ' bar is corrected once the row set has changed.
        StartupModule.SharedData.EliminaNodiRigheInvisibili((ListaDevice))
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' With no rows left, Receive is disabled and the routine returns before restoring the
        ' folder or refreshing the settings and descriptors.
        If ApplicationContext.ConfigLocations.CountRows(Me.ListaDevice) = 0 Then
            'disabilita send
            ReceiveCommand.Enabled = False
            Exit Sub
        End If
        'carica l'indirizzo
        Dim parametro As String = ""

        ' The history list is only restored when a saved "Directory" also exists; each setting is
        ' re-read with a separate Carica_Settaggi call.
        If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "Directory") <> "" Then
            If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "DirectoryH") <> "" Then
                Dim listaDirectory As List(Of String)
                listaDirectory = ConnectionServices.ConnectionManager.StringaToStringList(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "DirectoryH"), "")
                ConnectionServices.ConnectionManager.FillPathHistory(indirizzo, listaDirectory)
            End If
            parametro = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "Directory")
            ' Paths of two characters or fewer, such as "c:", are skipped. A missing folder falls
            ' back to c:\, and any exception from selecting or validating is logged and swallowed.
            If Len(parametro) > 2 Then
                Try
                    If IO.Directory.Exists(parametro) = True Then
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, parametro)
                        indirizzo.Text = parametro
                    Else
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, "c:\")
                        indirizzo.Text = "c:\"
                    End If
                    Validazione_indirizzo()
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)

                End Try
            End If
        End If

        ' Reselects the device saved under the "Device" setting, so the block below uses that row
        ' if one ends up selected.
        ProgrammingConstants.SelectDeviceRow(ListaDevice, _addressText, "Device")

        If ListaDevice.SelectedRows.Count > 0 Then
            Dim riga As Integer
            Dim documentIndex As Integer
            Dim multiDeviceFile As Boolean
            riga = ListaDevice.SelectedRows(0).Index
            documentIndex = CInt(ListaDevice.Rows(riga).Cells("DeviceIndexColumn").Value)
            ' The file path may carry a multi-device ID, which is why the grid and row are passed
            ' rather than just the index.
            Dim FullFileName As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, riga)
            Dim ReceivedDataSet As New DataSet
            ' The slot list is rebuilt only when the read succeeds. Otherwise ListaSourcetab keeps
            ' its earlier items, while the data set is still disposed afterwards.
            If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ReceivedDataSet, FullFileName, fileFlag, 0, False, False, 0, 0, True, multiDeviceFile, False, False) = True Then
                Dim dummyDescription As String = ""

                DevicePropertyLoader.LoadDeviceProperties(ReceivedDataSet, multiDeviceFile, FullFileName, dummyDescription)

                Me.ListaSourcetab.Items.Clear()

                ' _entries is kept parallel to ListaSourcetab.Items: entry i holds the description
                ' for item i, so both are cleared and appended together.
                _entries.Clear()

                Dim Righe As DataRow()
                Dim Riga_to_select() As DataRow
                Dim Riga_to_upload() As DataRow
                Dim Riga_to_edit() As DataRow
                Dim Riga_to_export() As DataRow

                'selezionare le righe comprese tra i range di indici
                Righe = ReceivedDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(DeviceGridHelper.LastByteValue), "Counter ASC")

                Dim ListaTab As Integer
                Dim Numero As Integer
                Dim stringaa As String = ""
                Dim DA As String = ""
                ' ReDim to -1 gives empty arrays before the helper fills the four sets.
                ReDim Riga_to_select(-1)
                ReDim Riga_to_upload(-1)
                ReDim Riga_to_edit(-1)
                ReDim Riga_to_export(-1)
                ' Righe holds the MemoryMap rows of the current kind sorted by Counter; only the
                ' select set is used to build the slot list.
                StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(Righe, DeviceGridHelper.LastByteValue, Riga_to_select, Riga_to_upload, Riga_to_edit, Riga_to_export)

                Numero = Riga_to_select.Length

                ' One row yields "#1", the same as one loop pass. Zero rows leave both lists empty
                ' because the loop does not run.
                If Numero = 1 Then

                    DA = ""
                    stringaa = ""

                    Try
                        ' The column name comes from the language id, e.g. id 2 gives "DescL2"
                        ' after the Trim. A missing column is logged and DA stays "", so the item
                        ' and its entry are still added.
                        DA = StringaNonNull(Riga_to_select(0)("DescL" & Trim(Str(StartupModule.DefaultLanguageId))))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try

                    stringaa = "#" & Str(1).Trim
                    ListaSourcetab.Items.Add(stringaa)
                    _entries.Add(DA)

                Else
                    'caso normale
                    For ListaTab = 1 To Numero Step 1
                        DA = ""
                        stringaa = ""
                        Try
                            DA = StringaNonNull(Riga_to_select(ListaTab - 1)("DescL" & Trim(Str(StartupModule.DefaultLanguageId))))
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                        ' Labels are 1-based while the rows are 0-based: row 2 becomes "#3".
                        stringaa = "#" & Str(ListaTab).Trim
                        ListaSourcetab.Items.Add(stringaa)
                        _entries.Add(DA)

                    Next ListaTab
                End If
            End If
            ReceivedDataSet.Dispose()
        End If


        ' The second panel is hidden only when exactly one slot exists; zero or several slots keep
        ' it visible.
        ListeSplitContainer.Panel2Collapsed = ListaSourcetab.Items.Count = 1

        'Caricata impostazione salvata in precedenza per listaSourceTab
        Dim iii As String = Trim(Str(Val(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "listaSourceTab"))))
        ' An empty setting becomes Val("") = 0, i.e. "0", so item 0 gets checked. A saved "2"
        ' checks the third item only when at least three items exist, though ShowCheckedItem is
        ' called either way.
        If iii <> "" And iii <> "-1" Then
            If ListaSourcetab.Items.Count > 0 Then
                If ListaSourcetab.Items.Count > Val(iii) Then
                    ListaSourcetab.SetItemChecked(CInt(Val(iii)), True)
                End If
                CalneZa.MessageModule.MessageBoxHelper.ShowCheckedItem(ListaSourcetab)
            End If
        End If


        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        'SBLOCCO
        ListaDevice.Enabled = True
        TreeDirectoryControl.Enabled = True
        indirizzo.Enabled = True
        ListaSourcetab.Enabled = True

        ' The settings are refreshed before the descriptor list, after the controls are unlocked.
        Gestione_frmReceive_aggiorna_settaggi()
        Gestione_frmReceive_aggiorna_lista_descrittori()
    End Sub


    Public Function Chiedi_nome_file_calibrazione_ricevuta(ByVal NOME_IN_CENTRALINA As String, ByVal Estensione As String, ByVal estensione_des As String, ByVal LunghezzaMassima As Integer) As String
        Dim path As String = ""

        Dim ColonnaMaxLunghezzanomeROW1 As Integer
        ColonnaMaxLunghezzanomeROW1 = LunghezzaMassima

        ' For learn calibrations, or when no maximum is given, no name is proposed and no length
        ' limit applies. Otherwise the name is padded, cut to the maximum and trimmed, e.g.
        ' "ABCDEFGH" with 5 gives "ABCDE".
        If (DeviceGridHelper.LastByteValue = 2) Or (LunghezzaMassima = 0) Then
            NOME_IN_CENTRALINA = ""
        Else
            NOME_IN_CENTRALINA = Trim(Strings.Left(NOME_IN_CENTRALINA & Space(ColonnaMaxLunghezzanomeROW1), ColonnaMaxLunghezzanomeROW1))
        End If
        Dim Dir1 As String
        Dim NomeSottocartella As String
        ' The dialog starts in the folder currently selected in the tree.
        Dir1 = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))


        path = NOME_IN_CENTRALINA

        Dim Filtro As String = ""
        Dim TitoloPerSave As String

        ' The kind sets the file filter, and the XML variant is offered only once Initialized is
        ' True; other kinds get just the two shared filters appended below.
        Select Case DeviceGridHelper.LastByteValue
            Case 1
                Filtro = "Main calibration file (*.TAB)|*.TAB"

                If StartupModule.Initialized = True Then
                    Filtro &= "|XML Main calibration file (*.TABX)|*.TABX"
                End If

            Case 2
                Filtro = "Learn calibration file (*.LRN)|*.LRN"

                If StartupModule.Initialized = True Then
                    Filtro &= "|XML Learn calibration file (*.LRNX)|*.LRNX"
                End If

            Case 3
                Filtro = "Setup calibration file (*.ECF)|*.ECF"
                If StartupModule.Initialized = True Then
                    Filtro &= "|XML Setup calibration file (*.ECFX)|*.ECFX"
                End If

        End Select

        Filtro &= ECTConst.filtroAltreCalibrazioniBin
        Filtro &= ECTConst.filtroAltreCalibrazioniSxx_Save1

        ' The suggested extension is kept only if it appears in the filter text, with its dot
        ' removed: ".TAB" becomes "TAB". Contains is case-sensitive, so ".tab" becomes "".
        If Filtro.Contains(Estensione) = False Then
            Estensione = ""
        Else
            Estensione = Replace(Estensione, ".", "")
        End If

        If (DeviceGridHelper.LastByteValue = 2) Or (LunghezzaMassima = 0) Then
            TitoloPerSave = MessageTexts.DialogTexts.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & ""
        Else
            ' The title shows the allowed length range, e.g. " (1->8)" for a maximum of 8.
            TitoloPerSave = MessageTexts.DialogTexts.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & " (1->" & Trim(Str(ColonnaMaxLunghezzanomeROW1)) & ")"
        End If

        Dim lunghezzaValida As Boolean
        ' The dialog reopens until the base name is non-empty, within the limit when one applies,
        ' a valid Windows name, and free of characters outside letters, digits, space, hyphen and
        ' underscore. Cancelling returns "" at any point.
        Do
            If CalneZa.DialogModule.SalvaFile(AppForms.AppContext.MainFormContainer.frmMDI, path, TitoloPerSave, NOME_IN_CENTRALINA, Estensione, Filtro, Dir1, False) = False Then
                Return ""
            End If

            NomeSottocartella = GetFileWithoutExt(path)

            If (DeviceGridHelper.LastByteValue = 2) Or (LunghezzaMassima = 0) Then
                lunghezzaValida = Len(NomeSottocartella) > 0
            Else
                lunghezzaValida = Len(NomeSottocartella) > 0 And Len(NomeSottocartella) <= ColonnaMaxLunghezzanomeROW1
            End If
        Loop Until lunghezzaValida AndAlso (FilenameIsAValidWindowsFileName(NomeSottocartella) And Not StringModule.caratteri_proibiti(NomeSottocartella, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_"))


        ' For an existing file, message 25 asks whether to overwrite with No as the default; any
        ' answer but Yes returns "".
        If IO.File.Exists(path) = True Then
            Dim spath As String() = {path}
            If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, spath) <> MsgBoxResult.Yes Then
                Return ""
            End If
        End If

        ' Returns the full chosen path, which the callers treat as confirmed.
        Chiedi_nome_file_calibrazione_ricevuta = path
    End Function



    Public Sub CARICA_DESCRITTORI(ByVal db As DataSet, ByVal DeviceName As String, ByVal Categoria As Byte, ByVal calibration1basedindex As Integer)
        Dim ris As String
        DescriptorsList.Items.Clear()
        Dim RigaManuale() As DataRow
        ' Each category adds the IDs of the CalibrationTypes rows with the matching Category. A
        ' missing table or column is silently ignored, keeping any IDs already added, and other
        ' category values leave the list empty.
        Select Case Categoria
            Case 1 'calibration

                Try
                    RigaManuale = db.Tables("CalibrationTypes").Select("Category=1")
                    For Each curRow As DataRow In RigaManuale
                        DescriptorsList.Items.Add(curRow.Item("ID"))
                    Next
                Catch
                    'NOP
                End Try
            Case 2 'learn

                Try
                    RigaManuale = db.Tables("CalibrationTypes").Select("Category=2")
                    For Each curRow As DataRow In RigaManuale
                        DescriptorsList.Items.Add(curRow.Item("ID"))
                    Next
                Catch
                    'NOP
                End Try

            Case 3 'setup  
                Try
                    RigaManuale = db.Tables("CalibrationTypes").Select("Category=3")
                    For Each curRow As DataRow In RigaManuale
                        DescriptorsList.Items.Add(curRow.Item("ID"))
                    Next
                Catch
                    'NOP
                End Try


        End Select

        ' The descriptor panel is hidden when there is nothing to choose.
        ListeSplitContainer.Panel1Collapsed = (DescriptorsList.Items.Count = 0)

        ' The saved index is restored as for the slot list, but is also made the selected item, so
        ' an empty setting checks and selects item 0.
        ris = Trim(Str(Val(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "Descriptor"))))

        If ris <> "" And ris <> "-1" Then
            If DescriptorsList.Items.Count > 0 Then
                If DescriptorsList.Items.Count > Val(ris) Then
                    DescriptorsList.SetItemChecked(CInt(Val(ris)), True)
                    DescriptorsList.SelectedIndex = CInt(Val(ris))
                End If
                CalneZa.MessageModule.MessageBoxHelper.ShowCheckedItem(DescriptorsList)
            End If
        End If
    End Sub

End Class
End Namespace
