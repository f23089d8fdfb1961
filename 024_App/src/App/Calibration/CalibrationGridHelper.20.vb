' Loads a device's calibration table into the editor, syncs that device's menu panel with the
' result, and recomputes conversions of descriptor objects whose scaling depends on values held in
' the calibration. LoadCalibration clears the device's table state and opens the file. Whatever
' the outcome, it then refreshes layout, toolbar, menus and, through UpdateNameDateFields, the
' name, date and title displays. RecalculateRelativeConversions reads the device macro data into a
' DataSet and builds a dictionary of formula variables from it. It then refreshes type-1 entries
' with values read for those objects and reruns the parent-based conversion for every non-absolute
' row. All state is per device, reached by IndiceDispositivo in
' AppState.CalibrationGlobals.Calibrations and CalibrationMenus.
Imports System.IO
Imports CalneZa

Namespace App.Calibration
    Partial Module CalibrationGridHelper

#Region "TABELLE E MAPPE"
        ' Ripristina il suo stato iniziale
        Public Function LoadCalibration(ByVal IndiceDispositivo As Integer,
                                        ByVal FlagResizeInterno As Boolean) As Boolean

            ' The result starts False and becomes True only after the open succeeds and every step
            ' of the success path has run.
            LoadCalibration = False

            ' Azzera le infos sulla tabella.
            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).MEMO_indice_oggetto_modificato = 0
            ' The reset runs before the open, so a failed open leaves the device with an empty
            ' file name, both loaded flags False and the modified flag cleared.
            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).file_tabella = ""
            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).CalibrazioneCaricata = False
            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).AlberoDescrittoreCaricato = False
            AppState.CalibrationGlobals.SetTableModified(IndiceDispositivo, False)
            ' The descriptor name already stored for the device decides what is opened;
            ' FlagResizeInterno is passed through unchanged and the last argument is empty.
            If CalibrationFiles.CalibrationLoader.OpenCalibrationFile(IndiceDispositivo, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).nome_descrittore, FlagResizeInterno, "") Then
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).CalibrationIndex.Text = "-"
                ' The panel shows only the file name, without folder or extension, so a selected
                ' device path ending in Motor.xml shows Motor.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DeviceName.Text = IO.Path.GetFileNameWithoutExtension(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Device_selezionato_fullPathDeviceName)
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DEVICESCELTO.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).INFOTABELLACARICATA.Visible = True
                ' Saving from this menu is enabled only when the loaded table is not marked
                ' NewToBeSaved.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).Savetofilemenu2.Enabled = Not AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).NewToBeSaved
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).Closemenu2.Visible = True
                ' Placement review, compare evaluation, tree refresh and workspace export happen
                ' only on success, so a failed open neither redraws objects nor writes the
                ' workspace.
                CalibrationGridEditor.BreakpointGridEditor.ReviewObjectPlacement(IndiceDispositivo, True, True)
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).ValutaCompare()
                ApplicationState.CalibrationWindowModule.RefreshDeviceTree(IndiceDispositivo)
                CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
                LoadCalibration = True
            Else
                LoadCalibration = False
            End If
            ' These steps run on both success and failure, so the layout, toolbar, input locks and
            ' menus always match the state left by the reset or by the open.
            SetLayoutMode(IndiceDispositivo, False)
            ' The toolbar is driven by the device's current indice_oggetto, whatever the open left
            ' it as.
            UpdateToolbarState(IndiceDispositivo, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).indice_oggetto)
            CalibrationFiles.CalibrationLoader.SetInputsReadOnly(IndiceDispositivo)
            MainMenuUi.MainMenuManager.UpdateMainMenuState()
            MainMenuUi.MainMenuManager.UpdateCalibrationMenus()
            ' Runs last so the title, size, descriptor and name/date displays read the final state
            ' set by everything above.
            UpdateNameDateFields(IndiceDispositivo)
        End Function

        ''' <summary>
        ''' Shows or hides the name/date group based on whether oggetto_NomeEData exists. The label
        ''' text and the warning icon are decided separately from HaOggettoNomeEdata and
        ''' IllegalNameAndDateField, so a hidden group can still receive text.
        ''' </summary>
        Public Sub UpdateNameDateFields(ByVal IndiceDispositivo As Integer)
            RefreshWindowTitle(IndiceDispositivo)
            CalibrationFiles.CalibrationLoader.UpdateSizeDisplays(IndiceDispositivo)
            CalibrationFiles.CalibrationLoader.UpdateDescriptorLabel(IndiceDispositivo)
            ' Aggiorna il nome e la data della calibrazione
            If AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).oggetto_NomeEData Is Nothing Then
                ' Nascondi le label.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_TITOLO.Visible = False
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_LABEL.Visible = False
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_TITOLO.Visible = False
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_LABEL.Visible = False
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).ModificaNomeEData.Visible = False
            Else
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_TITOLO.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_LABEL.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_TITOLO.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_LABEL.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).ModificaNomeEData.Visible = True
            End If
            ' Su OpenTable, normale e Reloading. Le disabilitazioni devono comprendere il caso IlegalNameAndDate.
            If (AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).HaOggettoNomeEdata And AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).IllegalNameAndDateField) Then
                ' The warning appears only when both flags are True. Its tooltip text is looked up
                ' in the settings and calibration datasets by the current language code and the
                ' key ILLEGALNAMEANDDATEFIELDCONTENT, and both labels are blanked instead of
                ' showing the stored values.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).IllegalName.Visible = True
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).ToolTipManager().SetToolTip(AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).IllegalName, (CalneZa.FormAndControlModule.Gestione_ToolTip(CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, "ILLEGALNAMEANDDATEFIELDCONTENT")))
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_LABEL.Text = ""
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_LABEL.Text = ""
            Else
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).IllegalName.Visible = False
                ' Clearing the tooltip on this branch stops an earlier warning from staying
                ' attached to the now hidden control.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).ToolTipManager().SetToolTip(AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).IllegalName, "")
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).NOME_LABEL.Text = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).NomeInCalibrazione
                ' The label is the formatted calibration date, one space, then the time string
                ' exactly as stored.
                AppState.CalibrationGlobals.CalibrationMenus(IndiceDispositivo).DATA_LABEL.Text = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).FormattaData(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).DataInCalibrazione) + " " + AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OraInCalibrazione
            End If
            ' Tab titles are updated after the labels so they reflect the same state.
            UpdateCalibTabTitles(IndiceDispositivo)
        End Sub

        ''' <summary>
        ''' Returns True if any conversion call below reports ConversionSent, otherwise False. When
        ''' the optional name is non-empty, the method returns False before touching any object
        ''' unless that name is a key among the formula variables read from the device.
        ''' </summary>
        Public Function RecalculateRelativeConversions(ByVal IndiceDispositivo As Integer,
                                                       Optional ByVal OggettoDestraEsageratoAlreadyTerminated As String = "") As Boolean
            RecalculateRelativeConversions = False
            Dim ConversionSent As Boolean
            Dim SQLOpenCondition As String = ""
            Dim DictionaryOfCalibrationValues As Dictionary(Of String, CalibrationValueStructureAndContent) = Nothing

            ' Set before the read and unconditionally, so the value holds even when the method
            ' returns early.
            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).IndiceOggettoLim(1) = -1

            Dim ds As New DataSet
            Dim device1_conn As DorroLio.EvmeLor
            Dim frm As System.Windows.Forms.Form
            Dim iRemoteDeviceInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
            Dim managementAction As DorroLio.EvmeLor.AlterDeviceEnum
            Dim device2_selezionato_fullPathDeviceName As String
            Dim MacroIndex As Integer = 0
            Dim ReadHistoryMacros As Boolean
            Dim BranchedOrEnd As Boolean
            Dim FlagSent As Boolean = False
            Dim OPRestartInBoot As Boolean = False
            Dim AddressCommon As Byte = 0
            Dim RangeIndex As Byte = 0
            Dim ReadOnlyRemove As Boolean

            device1_conn = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).CalibECTDevicesXMLClassObj
            frm = AppForms.AppRoot.MainForms.MainWindow
            iRemoteDeviceInterface = CalibrationEditor.ApplicationModule.RemoteDeviceManagement
            managementAction = CalibrationEditor.ApplicationModule.CurrentAlterDevice
            device2_selezionato_fullPathDeviceName = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Device_selezionato_fullPathDeviceName
            ReadHistoryMacros = False
            ' The flag handed to the read is the inverse of the editor's dirty state: True when
            ' there are no unsaved edits.
            ReadOnlyRemove = Not CalibrationEditor.ApplicationModule.IsDirty

            Dim SC1_SC2VisualizeDiagnostic As Boolean = False
            Dim JustOpenedOperationMonitor As Boolean = False

            ' The read fills ds. The other locals go in with fixed starting values (history macros
            ' off, macro index 0, address and range 0), and the final argument is False.
            If device1_conn.MyReadXML_device_MACRO(frm,
                                                   iRemoteDeviceInterface,
                                                   managementAction,
                                                   ds,
                                                   device2_selezionato_fullPathDeviceName,
                                                   ReadHistoryMacros,
                                                   MacroIndex,
                                                   FlagSent,
                                                   OPRestartInBoot,
                                                   AddressCommon,
                                                   RangeIndex,
                                                   ReadOnlyRemove,
                                                   SC1_SC2VisualizeDiagnostic,
                                                   JustOpenedOperationMonitor,
                                                   False) Then

                ' The dictionary is built only when the read succeeded and the data passes the
                ' version check. Otherwise it stays Nothing, the type-1 refresh is skipped, and
                ' Nothing is handed to every conversion call.
                If CalibrationFiles.CalibrationLoader.IsVersionCompatible(ds, False) Then

                    If (AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).BasicCalibrationInfo.CurrentDeviceIsEncrypted And ds.Tables("CalibrationValues").Columns.Contains("Open")) Then
                        SQLOpenCondition = " AND (Open = True)"
                    End If
                    ' Keys are object names as matched against FactoryName below, and the values
                    ' become the inputs for the parent-based conversions.
                    DictionaryOfCalibrationValues = New Dictionary(Of String, CalibrationValueStructureAndContent)

                    ' Memorizza i Valori delle Formule emerse nel .DDT
                    CalneZa.EvneZa.RicavaVariabiliFormule(ds, DictionaryOfCalibrationValues, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).nome_descrittore)

                End If
            End If
            ' ds is disposed once the formula variables have been extracted; nothing after this
            ' point reads it.
            ds.Dispose()

            ' With a name given, a missing dictionary or a dictionary without that key ends the
            ' method with False, and no object is refreshed or recomputed.
            If OggettoDestraEsageratoAlreadyTerminated <> "" Then
                If DictionaryOfCalibrationValues Is Nothing Then Return False ' Per forza
                If Not DictionaryOfCalibrationValues.ContainsKey(OggettoDestraEsageratoAlreadyTerminated) Then Return False ' Per forza
            End If

            ' Aggiorna con i valori della tabella di calibrazione per tutti gli oggetti che sono in formule.
            BranchedOrEnd = True
            ' Objects are 1-based, so indices run from 1 to num_oggetti inclusive; a count of 0
            ' skips the loop.
            Dim num_oggetti As Integer = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).num_oggetti
            Dim obi As Integer = 1
            Dim tipo As Int16
            While obi <= num_oggetti
                tipo = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi).tipo
                ' Only type-1 objects whose FactoryName is a formula variable are refreshed; every
                ' other type passes through untouched.
                Select Case tipo
                    Case 1
                        If DictionaryOfCalibrationValues IsNot Nothing AndAlso DictionaryOfCalibrationValues.ContainsKey(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi).FactoryName) Then
                            ' The buffer is four bytes so BitConverter can always read a Single or
                            ' a UInt32 from offset 0, whatever the object's width.
                            Dim ValoreDaTabellaAByte(3) As Byte
                            ' Legge il valore dell'oggetto 
                            AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Leggi_1_valore_per_oggetto(AppState2.CalibrationEditorModule.IsOnline, IndiceDispositivo, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi), ValoreDaTabellaAByte, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), BranchedOrEnd)
                            With DirectCast(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi), OggettoDescrittoreClass)
                                If (.FloatValue And .BytesSingolaVar = 4) Then
                                    ' Four-byte float objects are decoded as Single; every other
                                    ' width goes through the integer path.
                                    Dim Valore As Single = BitConverter.ToSingle(ValoreDaTabellaAByte, 0)
                                    ' Row 2's scaling turns the raw float into the engineering
                                    ' value.
                                    Dim ValoreEng As Double = .riga(2).Scaling.IngOrigToScaledIng_X_Single(Valore)
                                    DictionaryOfCalibrationValues(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi).FactoryName).Value = ValoreEng
                                Else
                                    Dim Valore As UInt32 = BitConverter.ToUInt32(ValoreDaTabellaAByte, 0)
                                    Dim ValoreEng As Double
                                    ' Widths of 2 or more pass the full UInt32 with the width and
                                    ' signedness. For width 1, a buffer of 200,0,0,0 on a
                                    ' little-endian host gives 200, which is narrowed to a Byte
                                    ' before scaling.
                                    If (.BytesSingolaVar >= 2) Then
                                        ValoreEng = .riga(2).Scaling.Bintoing_X(Valore, .BytesSingolaVar, .Signed)
                                    Else
                                        Dim ValoreByte As Byte = CByte(Valore)
                                        ValoreEng = .riga(2).Scaling.Bintoing_X(ValoreByte, .BytesSingolaVar, .Signed)
                                    End If
                                    ' The scaled engineering value is stored as is, so fractional
                                    ' and negative results are kept.
                                    DictionaryOfCalibrationValues(AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi).FactoryName).Value = ValoreEng
                                End If
                            End With
                        End If
                End Select
                obi = obi + 1
            End While

            ' The second pass starts only after every type-1 value has been refreshed, so each
            ' conversion sees the updated variables regardless of the order objects appear in.
            Dim num_oggetti1 As Integer = AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).num_oggetti
            obi = 1
            While obi <= num_oggetti1

                With AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi)
                    Select Case AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).OGGETTI_ARRAY(obi).tipo
                        ' Rows checked per type: 1, 9, 64, 72, 73 and 75 use row 2 only; 2, 4, 7,
                        ' 62 and 67 use rows 2 and 3; 3, 5, 8, 63, 65 and 68 use rows 2 to 4. A
                        ' row is recomputed only when its Assoluto is False.
                        Case 1, 9
                            If Not .riga(2).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 2, DictionaryOfCalibrationValues, ConversionSent)
                                ' The flag is checked after each call, and the result is never set
                                ' back to False, so one reported conversion is enough to make the
                                ' method return True.
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If

                        Case 64, 72
                            If Not .riga(2).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 2, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                        Case 2, 4, 7, 62, 67
                            If Not .riga(2).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 2, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                            ' Row 3 is handled on its own, so a relative row 3 is recomputed even
                            ' when row 2 is absolute.
                            If Not .riga(3).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 3, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                        Case 73, 75
                            If Not .riga(2).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 2, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                        Case 3, 5, 8, 63, 65, 68
                            If Not .riga(2).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 2, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                            If Not .riga(3).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 3, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                            ' Row 4 exists in these types alone; its check is independent of rows
                            ' 2 and 3.
                            If Not .riga(4).Assoluto Then
                                ' Cambiato con Calcola_conv_da_padre in modo che tenga conto del Padre
                                AppState.CalibrationGlobals.Calibrations(IndiceDispositivo).Calcola_conv_da_padre(IndiceDispositivo, obi, 4, DictionaryOfCalibrationValues, ConversionSent)
                                If ConversionSent Then RecalculateRelativeConversions = True
                            End If
                        ' Types 6, 66, 69, 70, 71 and 74, like any type not listed, recompute
                        ' nothing and leave the result unchanged.
                        Case 6
                        Case 66
                        Case 69
                        Case 70
                        Case 71
                        Case 74
                    End Select
                End With

                obi = obi + 1
            End While
            ' False here means no call reported a conversion, or no object needed one.
            Return RecalculateRelativeConversions
        End Function

#End Region

    End Module
End Namespace
