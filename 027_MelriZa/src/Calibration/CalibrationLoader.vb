' Fills a caller-supplied CalibrationInfoType with everything needed to work on one editable
' calibration table of a named device. It does this by resolving the device and its database,
' selecting that category's memory-map rows and reading the chosen table's start address, byte
' length, page size and download settings. When the table requires a protection word, it also
' derives that word's address and checks it. DeviceParametersOk is cleared first and set only when
' every step succeeds, so any early exit leaves the structure marked as incomplete. StoredCount
' and StoredText are module-level state shared with other code.
Namespace Calibration
Module CalibrationLoader
    'Carica array indirizzo assoluto e lunghezza in byte della tabella selezionata
    Public StoredCount As Integer
    Public StoredText As String

    Public Sub LoadCalibrationInfo(ByVal inizializza_dati As Boolean,
                              ByVal windowindex As Integer,
                              ByVal NomeDevice As String,
                              ByVal DescriptorCategory As Integer,
                              ByVal selected_table As Integer,
                              ByRef CalibrationInfoType As CalneZa.CalibrationInfoType,
                              ByVal DatabaseName As String)
        Dim MsgRetValue As MsgBoxResult
        Dim IndirizzoAssolutoAppoggioWW As Int64
        Dim deviceindex As Integer
        Dim Filename As String
        Dim TBase As Long
        Dim Exists As Boolean
        Dim dati_documento() As System.Data.DataRow
        Dim downloadRows() As System.Data.DataRow
        Dim uploadRows() As System.Data.DataRow
        Dim editableRows() As System.Data.DataRow
        Dim exportableRows() As System.Data.DataRow
        Dim Database_encrypted As Boolean

        Filename = ""
        TBase = My.Computer.Clock.TickCount
        ' Cleared before any check so that each Exit Sub below leaves the result flagged as
        ' unusable; callers should test this flag before using the other fields.
        CalibrationInfoType.DeviceParametersOk = False

        ' A negative index means the device name is not in the catalog, so nothing else is filled
        ' in.
        deviceindex = AppContext.AppContext.DeviceCatalog.GetDevice_MainIndex(NomeDevice)
        If deviceindex < 0 Then Exit Sub
        'Sistema path e nome del dbase selezionato come sorgente dati.
        If MelriZaCommonModule.FormStates(windowindex).setCurrentDtb(AppContext.AppContext.MainForm,
                                  AppContext.AppContext.RemoteDeviceManager,
                                  NomeDevice,
                                  AppContext.AppContext.DeviceCatalog
                                  ) = False Then Exit Sub

        ' Filename starts as an empty string and is passed last to the properties call; whatever
        ' it holds afterwards becomes Devicename and is the key used by every later ECTCommObj
        ' call.
        Exists = False
        Call TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog,
                                                   AppContext.AppContext.Devices(0).ECTCommObj,
                                                   ClientHelpers.ClientUtilityModule.DeviceKeyList,
                                                   MelriZaCommonModule.IsGridVisible,
                                                   Exists,
                                                   True,
                                                   True,
                                                   MelriZaCommonModule.FormStates(windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset,
                                                   MelriZaCommonModule.FormStates(windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted,
                                                   NomeDevice, Filename)
        ' The device's key in the ECU node, which the callers look the device up by.
        CalibrationInfoType.Devicename = Filename
        AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MelriZaCommonModule.IsGridVisible, Filename, True, True)
        CalibrationInfoType.ContenutoCampoPerAperturaMappa = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoGetPassSt(MelriZaCommonModule.FormStates(windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
        CalibrationInfoType.ContenutoCampoMapDcp = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(MelriZaCommonModule.FormStates(windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
        CalibrationInfoType.DescriptorCategory = DescriptorCategory

        ' Rows of the MemoryMap table whose CalibrationType equals the category, sorted by
        ' Counter. Str puts a leading space before a non-negative number, so category 3 gives the
        ' filter "CalibrationType= 3", which the DataTable expression parser accepts.
        dati_documento = MelriZaCommonModule.FormStates(windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationInfoType.DescriptorCategory), "Counter ASC")
        ' The four arrays start empty rather than Nothing, so the split call and the Length test
        ' below always have an array to work on.
        downloadRows = New System.Data.DataRow(-1) {}
        uploadRows = New System.Data.DataRow(-1) {}
        editableRows = New System.Data.DataRow(-1) {}
        exportableRows = New System.Data.DataRow(-1) {}
        Call AppContext.AppContext.DeviceCatalog.RicavaInsiemi_download_upload_editable_exportable(dati_documento, CalibrationInfoType.DescriptorCategory, downloadRows, uploadRows, editableRows, exportableRows)

        If (editableRows.Length = 0) Then Exit Sub

        'Carica vettore indirizzi assoluti
        CalibrationInfoType.IndirizzoAssolutoInizioTab1 = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(inizializza_dati, Filename, dati_documento(0), "XA_AMMStartAddress")
        If Not CalibrationInfoType.IndirizzoAssolutoInizioTab1.IsOK Then
            Exit Sub
        End If

        ' selected_table is 1-based and is used as index selected_table - 1. With 3 editable rows
        ' and selected_table = 4, message 31 is shown with " 4" as its parameter, and the method
        ' leaves.
        If (editableRows.Length < selected_table) Then
            Dim messageParameters() As String = {Str(selected_table)}
            MsgRetValue = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 31, messageParameters)
            Exit Sub
        End If

        'Lettura Dimensione pagina e numero di bytes da scaricare in un solo colpo
        CalibrationInfoType.DD_PageSize = DorroLio.ZenbeDor.PageSizeFromOpenedDatabase(editableRows(selected_table - 1), "", Database_encrypted)
        ' PausaFlag receives whatever Database_encrypted holds after the page-size call.
        CalibrationInfoType.PausaFlag = Database_encrypted
        CalibrationInfoType.MaxDownloadBuffer = CInt(editableRows(selected_table - 1).Item("MaxDownloadBuffer"))
        ' The ReadOnly column is optional in the database; when it is absent, the table is treated
        ' as writable.
        If editableRows(selected_table - 1).Table.Columns.Contains("ReadOnly") Then
            CalibrationInfoType.ReadOnlyFlag = CType(editableRows(selected_table - 1).Item("ReadOnly"), Boolean)
        Else
            CalibrationInfoType.ReadOnlyFlag = False
        End If
        CalibrationInfoType.DD_ByteUpdateDelay = DorroLio.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(editableRows(selected_table - 1), "")
        CalibrationInfoType.IndirizzoAssolutoInizioTabSelezionata = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(inizializza_dati, Filename, editableRows(selected_table - 1), "XA_AMMStartAddress")
        If Not CalibrationInfoType.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
            Exit Sub
        End If

        ' On success, num_bytes_tabella holds the table length computed from the start, stop and
        ' size fields; on failure, the method leaves.
        If Not AppContext.AppContext.Devices(0).ECTCommObj.GetLunghezzaTabella(
                                                                                                            inizializza_dati,
                                                                                                            editableRows(selected_table - 1),
                                                                                                            Filename,
                                                                                                            "XA_AMMStartAddress",
                                                                                                            "XA_AMMStopAddress",
                                                                                                            "XAV_SizeValue",
                                                                                                            CalibrationInfoType.num_bytes_tabella) Then Exit Sub

        'Check parola Write Only------------------------------------------------------------------
        CalibrationInfoType.Parola_richiesta = AppContext.AppContext.Devices(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(editableRows(selected_table - 1), Filename, CalneZa.EvneZa.ContenutoCampoStpp(CalibrationInfoType.ContenutoCampoMapDcp), Not (CalibrationInfoType.ContenutoCampoPerAperturaMappa = ""), CalibrationInfoType.IndirizzoAssolutoWwTab1)
        If CalibrationInfoType.Parola_richiesta Then
            If Not CalibrationInfoType.IndirizzoAssolutoWwTab1.IsOK Then
                Dim messageParameters(-1) As String
                MsgRetValue = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 32, messageParameters)
                Exit Sub
            End If
            ' The selected table's write word keeps the same distance below its start address as
            ' table 1's. For example, with table 1 at 0x8000 and its word at 0x7F00, the offset is
            ' 0x100, so a table starting at 0x8400 gets its word at 0x8300.
            IndirizzoAssolutoAppoggioWW = CType(CalibrationInfoType.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue(), Int64) - CType(CalibrationInfoType.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue(), Int64)
            ' A start address below the offset would give a negative result, which ToUInt64 cannot
            ' hold, so the address is reset with Initialize instead.
            If (CType(CalibrationInfoType.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), Decimal) < IndirizzoAssolutoAppoggioWW) Then
                CalibrationInfoType.IndirizzoAssolutoWwTabSelezionata.Initialize()
            Else
                Call CalibrationInfoType.IndirizzoAssolutoWwTabSelezionata.SetAddress(Convert.ToUInt64(CType(CalibrationInfoType.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), Decimal) - IndirizzoAssolutoAppoggioWW))
            End If
        End If

        CalibrationInfoType.Parola_Ok = False
        ' When no word is required, access is granted outright. Otherwise, access depends on the
        ' check at the derived write-word address, which can also set reset.
        If CalibrationInfoType.Parola_richiesta Then
            Dim first_check_attivation As Boolean
            Dim reset As Boolean
            first_check_attivation = False
            reset = False

            If AppContext.AppContext.GridFilterService.Check_Parola_Tabelle(DirectCast(AppContext.AppContext.MainForm, Form).Text,
                               MelriZaCommonModule.IsGridVisible,
                               AppContext.AppContext.Devices(0).ECTCommObj,
                               Filename,
                               CalibrationInfoType.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue(),
                               selected_table,
                               AppContext.AppContext.LanguageData,
                               MelriZaCommonModule.OperatorName,
                               False,
                               first_check_attivation,
                               reset) Then
                CalibrationInfoType.Parola_Ok = True
                Dim enable_reset As Boolean
                ' The map is opened only after a successful check, with the table number narrowed
                ' to Short.
                enable_reset = AppContext.AppContext.Devices(0).ECTCommObj.ApriMappa(Filename, CalibrationInfoType.ContenutoCampoPerAperturaMappa, CShort(selected_table), inizializza_dati)

                ' When the check reports a reset, other windows are told that the password for
                ' this category and table has changed.
                If reset Then
                    CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(CalibrationInfoType.DescriptorCategory, selected_table, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName)
                End If
            Else
                CalibrationInfoType.Parola_Ok = False
            End If
        Else
            CalibrationInfoType.Parola_Ok = True
        End If
        ' This flag is set even when Parola_Ok is False, so it reports only that the parameters
        ' were found, not that access was granted.
        CalibrationInfoType.DeviceParametersOk = True ' qui metto a true perchè a questo livello tutte le info sono disponibili


    End Sub

End Module
End Namespace
