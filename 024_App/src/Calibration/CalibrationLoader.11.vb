' Computes the correction between a calibration parameter's displayed value and its default, asks
' whether to save a modified calibration, and loads one caption per calibration table from the
' connected device. UpdateCorrectionValues reads the selected grid cell. It converts the displayed
' and default raw values with Bintoing_X, using the ParaDes values of one descriptor row, and
' fills the absolute and percentage correction fields. LoadCalibrationDescriptions picks a loader
' by default_Calibration_Type. For type 1, LoadMemoryMapDescriptions reads the device XML, checks
' the static table start address online, gathers the download rows of the MemoryMap table, and
' calls ReadDescriptorValue for each editable table to read its name string from the device. State
' is shared through AppState.GridStates(e), AppState.CalibEditors(e) and ByteReadFlags(e), and the
' last of these becomes the loader's result.
Imports System.Math

Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.CommonModuleAC

Imports AppContext

Namespace Calibration
Partial Module CalibrationLoader


    ''' <summary>
    ''' Recomputes the correction display of editor e from the selected grid cell. It returns at
    ''' once while Dentro_Grid_EnterCell is set for that grid, so nothing on screen changes during
    ''' that phase. Otherwise it converts both the shown value and the default to engineering units
    ''' with the descriptor row chosen by ResolveValueSlot.
    ''' </summary>
    Sub UpdateCorrectionValues(ByVal e As Integer)
        Dim defaultvalue As Double
        Dim FinalCalibrationValue As Double
        Dim defaultvalue_digital As Byte
        Dim defaultvalue_long As ULong
        Dim rawFinalvalue_digital As Byte
        Dim rawFinalvalue_long As ULong
        Dim correzioneabsolute As Double
        Dim correzionepercentuale As Double
        Dim indice_oggetto As Integer
        Dim currentItemRow As Integer
        Dim currentItemBoldRow As Integer
        Dim indice As Integer
        Dim object_descriptor As OggettoDescrittoreClass

        If AppState.GridStates(e).Dentro_Grid_EnterCell = True Then
            Exit Sub
        End If


        With AppState.CalibEditors(e).Grid_Filter
            ' GetCurrentCellBPsIndexes fills currentItemRow and currentItemBoldRow by reference.
            ' Both indexes feed ResolveValueSlot and the two vector lookups below.
            .GetCurrentCellBPsIndexes(currentItemRow, currentItemBoldRow)
        End With

        indice_oggetto = AppState.GridStates(e).indice_oggetto

        object_descriptor = AppState.CalibrationParams(e, indice_oggetto)

        ' indice picks the riga of the descriptor whose ParaDes1 to ParaDes4 drive both
        ' conversions and whose Format drives both displayed corrections.
        indice = ResolveValueSlot(e, indice_oggetto, currentItemRow, currentItemBoldRow)

        ' Descriptors with one byte per variable hold the raw vectors in Byte variables, and all
        ' others use ULong. Both paths pass BytesSingolaVar and Signed to Bintoing_X, so the
        ' conversion sees the raw width and sign.
        If object_descriptor.BytesSingolaVar = 1 Then
            ' Here the variable named defaultvalue_digital holds the displayed vector and becomes
            ' FinalCalibrationValue. The variable named rawFinalvalue_digital holds the default
            ' vector and becomes defaultvalue.
            defaultvalue_digital = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(e, currentItemRow, currentItemBoldRow)
            FinalCalibrationValue = Bintoing_X(defaultvalue_digital, object_descriptor.riga(indice).ParaDes1, object_descriptor.riga(indice).ParaDes2, object_descriptor.riga(indice).ParaDes3, object_descriptor.riga(indice).ParaDes4, object_descriptor.BytesSingolaVar, object_descriptor.Signed)

            rawFinalvalue_digital = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(e, currentItemRow, currentItemBoldRow)
            defaultvalue = Bintoing_X(rawFinalvalue_digital, object_descriptor.riga(indice).ParaDes1, object_descriptor.riga(indice).ParaDes2, object_descriptor.riga(indice).ParaDes3, object_descriptor.riga(indice).ParaDes4, object_descriptor.BytesSingolaVar, object_descriptor.Signed)

        Else
            ' The same pairing applies in the wide case: the displayed vector goes through
            ' defaultvalue_long into FinalCalibrationValue, and the default vector goes through
            ' rawFinalvalue_long into defaultvalue.
            defaultvalue_long = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_visualizzato(e, currentItemRow, currentItemBoldRow)
            FinalCalibrationValue = Bintoing_X(defaultvalue_long, object_descriptor.riga(indice).ParaDes1, object_descriptor.riga(indice).ParaDes2, object_descriptor.riga(indice).ParaDes3, object_descriptor.riga(indice).ParaDes4, object_descriptor.BytesSingolaVar, object_descriptor.Signed)

            rawFinalvalue_long = AppConstants.VectorDisplayHost.VectorDisplayService.get_vettore_default(e, currentItemRow, currentItemBoldRow)
            defaultvalue = Bintoing_X(rawFinalvalue_long, object_descriptor.riga(indice).ParaDes1, object_descriptor.riga(indice).ParaDes2, object_descriptor.riga(indice).ParaDes3, object_descriptor.riga(indice).ParaDes4, object_descriptor.BytesSingolaVar, object_descriptor.Signed)
        End If 'object_descriptor.BytesSingolaVar = 1

        ' Posso calcolare le correzioni

        If (AppState.CalibEditors(e).Grid_Filter.GetOnlyOneSelected() = True) Then
            ' This branch runs only when the grid reports a single selection. The percentage is
            ' relative to the default, so it is computed only when the default is nonzero. For
            ' example, a default of 2.0 and a final value of 2.5 give (2.5 - 2.0) / 2.0 * 100 =
            ' 25. With a zero default, the three percentage controls are hidden and the text is
            ' cleared instead of dividing by zero.
            If Abs(defaultvalue) > 0.0 Then
                correzionepercentuale = ((FinalCalibrationValue - defaultvalue) / defaultvalue) * 100.0 ' *100 perché percentuale
                AppState.CalibEditors(e).correzione_percentuale_valore.Text = FORMATTA_VALORE(correzionepercentuale, object_descriptor.riga(indice).Format)

                AppState.CalibEditors(e).correzione_percentuale_valore_separatore.Visible = True
                AppState.CalibEditors(e).correzione_percentuale_valore.Visible = True
                AppState.CalibEditors(e).correzione_percentuale_valore_etichetta.Visible = True
            Else
                ' Il valore di default e' nullo e quindi la calibrazione percentuale non e' calcolabile

                ' Non visualizzo neppure il valore percentuale, perché il valore è anomalo.

                AppState.CalibEditors(e).correzione_percentuale_valore_separatore.Visible = False
                AppState.CalibEditors(e).correzione_percentuale_valore.Visible = False
                AppState.CalibEditors(e).correzione_percentuale_valore_etichetta.Visible = False
                AppState.CalibEditors(e).correzione_percentuale_valore.Text = ""

            End If
            ' The absolute correction is the plain difference in engineering units, formatted with
            ' the same riga Format. In the example above it is 0.5. It is shown whether or not the
            ' percentage could be computed.
            correzioneabsolute = FinalCalibrationValue - defaultvalue
            AppState.CalibEditors(e).correzione_assoluta_valore.Text = FORMATTA_VALORE(correzioneabsolute, object_descriptor.riga(indice).Format)
            AppState.CalibEditors(e).correzione_assoluta_valore_separatore.Visible = True
            AppState.CalibEditors(e).correzione_assoluta_valore.Visible = True
            AppState.CalibEditors(e).correzione_assoluta_valore_etichetta.Visible = True

        Else
            ' Invalido le correzioni
            AppState.CalibEditors(e).correzione_assoluta_valore.Text = ""
            AppState.CalibEditors(e).correzione_percentuale_valore.Text = ""

            ' Without a single selection, both correction texts are blanked but all six controls
            ' are made visible. The labels therefore stay on screen with empty values, and any
            ' hiding done earlier by the zero-default case is undone.
            AppState.CalibEditors(e).correzione_percentuale_valore_separatore.Visible = True
            AppState.CalibEditors(e).correzione_percentuale_valore.Visible = True
            AppState.CalibEditors(e).correzione_percentuale_valore_etichetta.Visible = True
            AppState.CalibEditors(e).correzione_assoluta_valore_separatore.Visible = True
            AppState.CalibEditors(e).correzione_assoluta_valore.Visible = True
            AppState.CalibEditors(e).correzione_assoluta_valore_etichetta.Visible = True

        End If 'AppState.CalibEditors(e).Grid_Filter.GetOnlyOneSelected

        object_descriptor = Nothing

    End Sub

    ''' <summary>
    ''' Sets the absolute correction and direct input texts to "0" and empties the percentage text.
    ''' Control visibility is left as it was.
    ''' </summary>
    Sub ResetCorrectionFields(ByVal e As Integer)
        With AppState.CalibEditors(e)
            ' Lo reinizializzo comunque a zero
            .correzione_assoluta_valore.Text = "0"

            .correzione_percentuale_valore.Text = ""

            .Valore_input_diretto.Text = "0"
        End With
    End Sub


    ''' <summary>
    ''' Asks whether to save editor e's calibration only when all of these hold: a calibration is
    ''' loaded, it is not a reference calibration type, m is 0, and CalibrationModified is set. In
    ''' any other case nothing happens. A calibration not flagged NewToBeSaved is written to
    ''' file_tabella on Yes. One flagged NewToBeSaved goes through SaveCalibrationDialog instead.
    ''' Answering No in either case calls ResetProductDescription.
    ''' </summary>
    Sub PromptSaveCalibration(ByVal e As Integer, ByVal m As Integer)
        Dim show_result As MsgBoxResult

        If AppState.GridStates(e).CalibrazioneCaricata Then

            If AppState.GridStates(e).ReferenceCalibrationType = False Then

                If m = 0 Then

                    If AppState.CalibrationModified(e) Then


                        If AppState.GridStates(e).NewToBeSaved = False Then
                            Dim argument() As String = {}
                            ' Virtual calibrations show message 180 with an empty argument list.
                            ' Other calibrations show message 37 with the calibration name as its
                            ' single argument.
                            If AppState.GridStates(e).VirtualCalibration = True Then
                                show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.YesNo, 180, argument)
                            Else
                                argument = New String() {GetCalibrationName(e)}
                                show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.YesNo, 37, argument)
                            End If

                            If (show_result = MsgBoxResult.Yes) Then
                                SaveCalibrationTable(e, AppState.GridStates(e).file_tabella, False)

                            Else

                                ' Reinizializzo la descrizione del file prodotto
                                AppState.ResetProductDescription(e, False)
                            End If


                        Else


                            ' A calibration flagged NewToBeSaved always shows message 37 with its
                            ' name, whether virtual or not. On Yes it opens SaveCalibrationDialog
                            ' on the main MDI window rather than writing file_tabella directly.
                            Dim argument() As String = {GetCalibrationName(e)}
                            show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.YesNo, 37, argument)


                            If (show_result = MsgBoxResult.Yes) Then

                                SaveCalibrationDialog(MainApp.AppShell.MainWindowHolder.frmMDI, e, False)


                            Else

                                ' Reinizializzo la descrizione del file prodotto
                                AppState.ResetProductDescription(e, False)


                            End If

                        End If


                        ' myReset runs on the editor after the prompt whatever the answer, so both
                        ' the save path and the decline path end with the editor reset.
                        CalibrationCleanup.DeviceHelper.myReset(AppState.CalibEditors(e))


                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Passes the editor's CalibrationModified flag to Predisponi_Tabella together with the fixed
    ''' arguments 1100, 0 and 0.
    ''' </summary>
    Sub PrepareCalibrationTable(ByVal e As Integer, ByVal m As Boolean)
        CommunicationPolling.CalibrationProgressService.Predisponi_Tabella(e, AppState.CalibrationModified(e), 1100, 0, 0)
    End Sub

    ''' <summary>
    ''' Type 1 reads captions from the device memory map, while types 3 and 2 have their own
    ''' loaders. Any other type returns False and leaves m untouched.
    ''' </summary>
    Function LoadCalibrationDescriptions(ByVal e As Integer, ByRef m As List(Of String)) As Boolean

        If (AppState.GridStates(e).default_Calibration_Type = 1) Then
            Return LoadMemoryMapDescriptions(e, m)
        ElseIf AppState.GridStates(e).default_Calibration_Type = 3 Then
            Return LoadCalibrationDescriptions2(e, m)
        ElseIf AppState.GridStates(e).default_Calibration_Type = 2 Then
            Return LoadCalibrationDescriptionsType2(e, m)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Fills m with captions for the editable download tables of editor e and returns the final
    ''' value of ByteReadFlags(e). It returns False without device access when there are no editor
    ''' tables, the application is offline, or TabelType is 0. In the other case the editor is
    ''' disabled during device access and enabled again at myexit, which every later path reaches.
    ''' </summary>
    Function LoadMemoryMapDescriptions(ByVal e As Integer, ByRef m As List(Of String)) As Boolean
        Dim i As Integer
        Dim Password_string As String = ""
        Dim SCOPathName As String = ""
        Dim csi_content As String = ""
        Dim read_flag As Boolean

        Dim MyAddress_XA_AMMStartAddress As New AddressS
        Dim MyAddress_XA_STARTPasswordAreaETR As New AddressS
        Dim j As Integer
        Dim exportAreaPresent As Boolean

        Dim file_to_save As Boolean

        Dim exclusive_use As Boolean
        Dim semaphore_label As String = ""

        Dim offset As Long


        Dim file_specific_base_name As String = ""
        Dim file_specific_age_name As String = ""


        Dim result_message As String = ""


        Dim result_address_obj As AddressS


        exclusive_use = False

        file_to_save = False

        Dim error_present As Boolean = False



        UpdateEditableTableCount(e, 1)


        Dim number_of_tabelle_editor As Integer

        number_of_tabelle_editor = AppState.GridStates(e).Get_Numero_Tabelle_Editor

        LoadMemoryMapDescriptions = True

        ' m is cleared before the checks below, so callers see an empty list after the early False
        ' return as well.
        m.Clear()


        If number_of_tabelle_editor = 0 Or AppConfig.AppConfiguration.IsOnline = False Or AppState.GridStates(e).Base.TabelType = 0 Then

            LoadMemoryMapDescriptions = False

        Else

            AppState.CalibEditors(e).Enabled = False


            SCOPathName = AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(AppState.GridStates(e).device_selezionato_indiceDevice)

            Dim dataset_temp As New DataSet
            ' The device XML of the selected device is read into dataset_temp. If the read or
            ' ValidateDataSet fails, control drops to myexit with error_present still False, so
            ' the result is whatever ByteReadFlags(e) already held.
            If AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.DeviceManager, dataset_temp, AppState.GridStates(e).device_selezionato_indiceDevice, read_flag, 0, False, False, 0, 0, (AppConstants.VectorDisplayHost.SimulationMode = False), exclusive_use, False, False) = True Then
                If CalibrationIO.TableSession.ValidateDataSet(dataset_temp, False) = True Then
                    CanDeviceMap.CanDeviceSetup.ConfigureCanDevice(e, dataset_temp, exclusive_use, result_message, AppState.GridStates(e).device_selezionato_indiceDevice)


                    ' The static table start address is queried only online with TabelType 1. Any
                    ' other TabelType goes to myexit without an error. The device index used for
                    ' this search is stored in the grid state. A failed address read reports the
                    ' communication problem and exits, again without setting error_present.
                    If (AppConfig.AppConfiguration.IsOnline = True) And AppState.GridStates(e).Base.TabelType = 1 Then


                        result_address_obj = New AddressS
                        ' --- lettura1 --
                        result_address_obj = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppConfig.AppConfiguration.IsOnline, result_message, False)
                        AppState.GridStates(e).device_selezionato_indiceDevice_durante_ultima_ricerca_inizio_tabella_statica = AppState.GridStates(e).device_selezionato_indiceDevice

                        If result_address_obj.IsOK() = False Then
                            AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.MessaggioProblemaComunicazione(result_message, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.CurrentLanguage, "", False)
                            GoTo myexit
                        End If

                    Else
                        GoTo myexit
                    End If

                    ' The password and csi fields come from the opened dataset. Whether the
                    ' password is non-empty, and the Stpp value taken from csi, are later passed
                    ' to GetParolaFlagDaIndirizzoAssolutoInizioTab1.
                    Password_string = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ContenutoCampoGetPassSt(dataset_temp)
                    csi_content = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(dataset_temp)

                    Dim MemoryMapTableOutput_temp As DataTable
                    MemoryMapTableOutput_temp = dataset_temp.Tables("MemoryMap")
                    Dim mm_rows() As DataRow
                    ' Only MemoryMap rows with CalibrationType 1 are taken, sorted by Counter
                    ' ascending, so table numbering follows Counter.
                    ' ricavaInsiemi_download_upload_editable_exportable splits them into start,
                    ' eeprom, download and upload sets, and only the download set is used below.
                    mm_rows = dataset_temp.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(1)), "Counter ASC")

                    Dim row_inizio() As DataRow
                    ReDim row_inizio(-1)

                    Dim row_eeprom() As DataRow
                    ReDim row_eeprom(-1)

                    Dim row_download() As DataRow
                    ReDim row_download(-1)

                    Dim row_upload() As DataRow
                    ReDim row_upload(-1)

                    AppState.CalibEditors(e).CalibECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(mm_rows, 1, row_inizio, row_eeprom, row_download, row_upload)

                    ' Without download rows there is nothing to describe, and the function exits
                    ' without an error.
                    If row_download.Length = 0 Then GoTo myexit

                    ' CalibrationDescription1Based is indexed from 1, so download row i - 1 fills
                    ' slot i. The array grows with ReDim Preserve to upper bound i + 1 whenever
                    ' its length is not above i. For example, length 1 with i = 1 becomes indexes
                    ' 0 to 2. When the MemoryMap table has no DescL column for the current
                    ' language, the slot is set to "".
                    For i = 1 To row_download.Length

                        If AppState.GridStates(e).CalibrationDescription1Based.Length <= i Then
                            ReDim Preserve AppState.GridStates(e).CalibrationDescription1Based(i + 1)
                        End If

                        If dataset_temp.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(AppState.CurrentLanguage))) Then
                            AppState.GridStates(e).CalibrationDescription1Based(i) = CalneZa.StringModule.StringaNonNull(row_download(i - 1), "DescL" & Trim(Str(AppState.CurrentLanguage)))
                        Else
                            AppState.GridStates(e).CalibrationDescription1Based(i) = ""
                        End If
                    Next i


                    ' The AMM start address here comes from the first CalibrationType 1 row, not
                    ' from a download row. A failure shows message 94 with argument "1" and sets
                    ' error_present, which forces the result to False.
                    MyAddress_XA_AMMStartAddress = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.IsOnline, result_message, mm_rows(0), "XA_AMMStartAddress")

                    If Not MyAddress_XA_AMMStartAddress.IsOK Then
                        Dim argument() As String = {"1"}
                        Dim show_result As MsgBoxResult
                        show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.OkOnly, 94, argument)
                        error_present = True
                    Else

                        ' Presente nell'esportazione ?


                        exportAreaPresent = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(row_download(0), result_message, ContenutoCampoStpp(csi_content), Password_string <> "", MyAddress_XA_STARTPasswordAreaETR)

                        ' When the export area is present, its password area start must be valid,
                        ' and offset becomes the AMM start minus the password area start.
                        ' ReadDescriptorValue subtracts the same offset from each table's own AMM
                        ' start to find that table's password area. For example, 5000 and 4800
                        ' give an offset of 200, so a table starting at 6000 checks 5800. Without
                        ' an export area, offset stays 0.
                        If exportAreaPresent = True Then
                            If MyAddress_XA_STARTPasswordAreaETR.IsOK = False Then
                                Dim argument() As String = {"1"}
                                Dim show_result As MsgBoxResult
                                show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.OkOnly, 94, argument)
                                error_present = True
                                GoTo myexit
                            End If

                            offset = CLng(MyAddress_XA_AMMStartAddress.ReadOnlyAddressValue) - CLng(MyAddress_XA_STARTPasswordAreaETR.ReadOnlyAddressValue)
                        End If


                        ' With a single editor table, j is 0, which ReadDescriptorValue turns into
                        ' the default name "1" when no name length is available. With several
                        ' tables, j runs from 1 to the smaller of the table count and the download
                        ' row count.
                        If number_of_tabelle_editor = 1 Then
                            j = 0


                            If row_download.Length = 0 Then GoTo myexit
                            Dim download_row As DataRow = row_download(0)

                            Dim file_specific_caption As String = ""
                            ' Only rows whose Editable column is true are read from the device,
                            ' and a non-editable row gets an empty caption. A failed read shows
                            ' message 94 unless result_file_to_save was set. In both cases it
                            ' marks an error and leaves, so m keeps no caption for this table.
                            If CBool(download_row.Item("Editable")) Then
                                If Not ReadDescriptorValue(dataset_temp, MemoryMapTableOutput_temp, e, download_row, result_message, exportAreaPresent, offset, j, Password_string, file_specific_caption, file_specific_base_name, file_specific_age_name, semaphore_label, file_to_save) Then
                                    If file_to_save = False Then

                                        Dim argument() As String = {"1"}
                                        Dim show_result As MsgBoxResult
                                        show_result = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.OkOnly, 94, argument)
                                    End If


                                    error_present = True
                                    GoTo myexit
                                Else

                                    If file_specific_caption <> "" Then
                                        ByteReadFlags(e) = True
                                    End If

                                End If
                            Else
                                file_specific_caption = ""
                            End If

                            ' semaphore_label receives the full string read for the table and
                            ' takes precedence over the parsed caption. A row that yields neither
                            ' adds nothing, so m can hold fewer entries than there are tables.
                            If semaphore_label <> "" Then
                                m.Add(semaphore_label)
                            Else
                                If file_specific_caption <> "" Then
                                    m.Add(file_specific_caption)
                                End If
                            End If

                        Else

                            ' The loop stops at the first table whose read fails. Captions already
                            ' added for earlier tables stay in m, but error_present still forces
                            ' the result to False. For a non-editable row both strings are
                            ' cleared, so the previous table's label is not added twice.
                            For j = 1 To number_of_tabelle_editor
                                If j > row_download.Length Then
                                    Exit For
                                End If

                                Dim download_row As DataRow = row_download(j - 1)
                                Dim file_specific_caption As String = ""

                                If CBool(download_row.Item("Editable")) Then
                                    If Not ReadDescriptorValue(dataset_temp, MemoryMapTableOutput_temp, e, download_row, result_message, exportAreaPresent, offset, j, Password_string, file_specific_caption, file_specific_base_name, file_specific_age_name, semaphore_label, file_to_save) Then
                                        If file_to_save = False Then
                                            ' Here message 94 receives the failing table number j
                                            ' instead of "1".
                                            Dim argument() As String = {Trim(Str(j))}
                                            Dim show_result As MsgBoxResult = MessageModule.MessageBoxHelper.MsgBox(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppState.MessageCulture, MsgBoxStyle.OkOnly, 94, argument)
                                        End If


                                        error_present = True

                                        Exit For
                                    Else

                                        If file_specific_caption <> "" Then
                                            ByteReadFlags(e) = True
                                        End If

                                    End If
                                Else
                                    file_specific_caption = ""
                                    semaphore_label = ""
                                End If


                                If semaphore_label <> "" Then
                                    m.Add(semaphore_label)
                                Else
                                    If file_specific_caption <> "" Then
                                        m.Add(file_specific_caption)
                                    End If
                                End If
                            Next j
                        End If

                    End If

                End If
            End If


' Every path after the editor was disabled ends here: the dataset is disposed, an error clears
' ByteReadFlags(e), and that flag becomes the result in place of the True set at the start.
' Without an error, the result is True only if a non-empty caption set the flag here or it was
' already True.
myexit:

            dataset_temp.Dispose()


            If error_present = True Then
                ByteReadFlags(e) = False
            End If
            LoadMemoryMapDescriptions = ByteReadFlags(e)

            AppState.CalibEditors(e).Enabled = True

        End If
    End Function

    ''' <summary>
    ''' Reads one table's name string from the device and splits it with IsolaPartiNomeTabella into
    ''' caption, base name and age name. It finds the table's AMM start from download_row and, when
    ''' an export area exists, checks its password area first. It then reads the object descriptor
    ''' at that address and, from byte_inizio bytes past the start, reads lunghezza_in_bytes bytes.
    ''' It returns False on an address, password or conversion failure, or when ReadObjectDescriptor
    ''' sets result_file_to_save, which lets the caller tell that case apart.
    ''' </summary>
    Function ReadDescriptorValue(ByRef dataset As DataSet, ByVal MemoryMapTableOutput As DataTable, ByVal e As Integer, ByVal download_row As DataRow, ByVal result_message As String, ByVal exportAreaPresent As Boolean, ByVal offset As Long, ByVal j As Integer, ByVal Password_string As String, ByRef file_specific_caption As String, ByRef file_specific_base_name As String, ByRef file_specific_age_name As String, ByRef result_file_specific_caption_eeprom_info As String, ByRef result_file_to_save As Boolean) As Boolean

        Dim prossimo_indirizzo As ULong
        Dim stop_reading As Boolean
        Dim my_dim_upto_now As Integer
        result_file_to_save = False


        Dim MyAddress_XA_AMMStartAddress As New AddressS
        Dim MyAddress_XA_STARTPasswordAreaETR As New AddressS
        ReadDescriptorValue = True
        MyAddress_XA_AMMStartAddress = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.Get_XA_AMMStartAddress(AppConfig.AppConfiguration.IsOnline, result_message, download_row, "XA_AMMStartAddress")
        If MyAddress_XA_AMMStartAddress.IsOK = False Then
            ReadDescriptorValue = False
            GoTo myexit
        End If

        ' The password area sits at this table's AMM start minus the offset the caller derived
        ' from the first table. VerifyPasswordArea sets stop_reading to end the read with False.
        If exportAreaPresent = True Then
            MyAddress_XA_STARTPasswordAreaETR.SetAddress(MyAddress_XA_AMMStartAddress.ReadOnlyAddressValue - offset)
            Dim tracking_effettuato As Boolean = DeviceAccess.DeviceAccessor.VerifyPasswordArea(e, result_message, j, Password_string, MyAddress_XA_STARTPasswordAreaETR, stop_reading, True)
            If stop_reading = True Then
                ReadDescriptorValue = False
                GoTo myexit
            End If
        End If

        result_file_specific_caption_eeprom_info = ""


        Dim object_des As New OggettoDescrittoreClass

        ' If ReadObjectDescriptor fails, the length is taken as 0, which leads to the default
        ' numeric name below rather than a failure, unless result_file_to_save was set. CULng
        ' throws when the start plus byte_inizio is out of ULong range, and that case returns
        ' False.
        If DataReaders.MemoryBlockReader.ReadObjectDescriptor(dataset, 1, e, MyAddress_XA_AMMStartAddress, object_des, result_file_to_save) Then
            Try
                prossimo_indirizzo = CULng(MyAddress_XA_AMMStartAddress.ReadOnlyAddressValue + object_des.byte_inizio.QByte)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                prossimo_indirizzo = 0
                my_dim_upto_now = 0
                ReadDescriptorValue = False
                GoTo myexit
            End Try

            my_dim_upto_now = object_des.lunghezza_in_bytes.QByte
        Else
            my_dim_upto_now = 0
        End If

        ' A descriptor read that set result_file_to_save ends with False, and the caller then
        ' skips message 94 for this table.
        If result_file_to_save = True Then
            ReadDescriptorValue = False
            GoTo myexit
        End If

        ' With a positive length, the device string read decides the return value, and its text is
        ' split into caption parts even when that read returned False. Without a length, the table
        ' number becomes the name, with 1 when j is 0. For example, the third of several tables is
        ' named "3", since Trim removes the leading space Str adds.
        If my_dim_upto_now > 0 Then
            ReadDescriptorValue = AppState.CalibEditors(e).servernodeslist(0).ECTCommObj.SCO_ReadSWNAmeString(AppConfig.AppConfiguration.IsOnline, result_message, prossimo_indirizzo, my_dim_upto_now, result_file_specific_caption_eeprom_info)
            BriraLix.IsolaPartiNomeTabella(result_file_specific_caption_eeprom_info, file_specific_caption, file_specific_base_name, file_specific_age_name)
        Else
            ReadDescriptorValue = True
            ' bisogna specificare un nome file di default
            Dim numero_toe As Integer = j

            If numero_toe = 0 Then
                numero_toe = 1
            End If

            result_file_specific_caption_eeprom_info = Trim(Str(numero_toe))
            BriraLix.IsolaPartiNomeTabella(result_file_specific_caption_eeprom_info, file_specific_caption, file_specific_base_name, file_specific_age_name)

        End If

myexit:
    End Function
End Module
End Namespace
