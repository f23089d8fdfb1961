' Loads one calibration object into the shared vector editor in VectorDisplayHost.DataManager and
' saves any changes back into the device's state. ConfirmAndEditTable and OpenTableEditor both
' take the same path: fetch the object's descriptor, set selchange_proibito, initialise the data
' manager, and check vettore_immutato. If the data changed, each one calls WriteCalibrationData,
' RecuperaDatiModificati and AppState.ApplyModifiedData, in that order. With simulation on, they
' then request the edited table bytes again. The other routines handle the tree,
' reference-calibration, animation-channel and clipboard work for the same device-indexed AppState
' arrays.
Imports CalneZa
Imports AppContext
Imports AppConstants
Imports MessageModule
Imports MainApp
Imports AppConfig
Imports CommunicationPolling
Imports CalibrationGrid
Imports CalibrationCompare

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' Edits the table for object ctrId and asks the user whether to keep the changes. It only acts
    ''' on objects whose tipondim is 1 or 2.
    ''' </summary>
    Public Sub ConfirmAndEditTable(ByVal ownerForm As Form, ByVal ActiveDeviceIndex As Integer, ByVal ctrId As Integer)
        ' Index 0 is never handled as an object, and an empty CalibrationParams slot ends the call
        ' before any descriptor lookup.
        If ctrId = 0 Then Exit Sub
        If AppState.CalibrationParams(ActiveDeviceIndex, ctrId) Is Nothing Then Exit Sub
        Dim codice_canale1 As Integer
        Dim codice_canale2 As Integer

        Dim Min As Double
        Dim Max As Double
        Dim [Default] As Double
        Dim MinPorta As Double
        Dim MaxPorta As Double
        Dim Scala As Double

        ' Only tipondim 1 and 2 go on to the table editor. Any other value leaves the window
        ' register and grid state untouched.
        Select Case AppState.CalibrationParams(ActiveDeviceIndex, ctrId).tipondim
            Case 1, 2
                'ok, procedo
            Case Else
                Exit Sub
        End Select
        Dim DescrittoreNodo As OggettoDescrittoreClass
        DescrittoreNodo = Nothing

        Dim CustomTitle As String = ""
        Dim FactoryName As String = ""
        Dim StoredInCalIniFile As String = ""

        Dim Bp1List As New List(Of EvneZa.GridBPsIndexes)
        Dim Bp2Min As Double
        Dim Bp2Max As Double
        Dim Bp2CustomTitle As String = ""
        Dim Bp2FactoryName As String = ""
        Dim Bp2StoredInCalIniFile As String = ""
        Dim Bp2Values(-1) As Double

        Dim Bp3CustomTitle As String = ""
        Dim Bp3FactoryName As String = ""
        Dim Bp3StoredInCalIniFile As String = ""
        Dim Bp3Values(-1) As Double

        ' The window register is initialised before GetObjectDescriptor, so the descriptor lookup
        ' runs against a freshly reset register.
        CalibrationGridCommands.InitializeWindowRegister(ActiveDeviceIndex)

        ' The descriptor and every ByRef value are filled in here. Of these, only DescrittoreNodo,
        ' with its Bp1Count and Bp2Count, is passed on below.
        If CalibrationGridCommands.GetObjectDescriptor(ActiveDeviceIndex, ctrId, DescrittoreNodo, -1, -1, codice_canale1, codice_canale2, Min, Max, [Default], MinPorta, MaxPorta, Scala, CustomTitle, FactoryName, StoredInCalIniFile, Bp1List, Bp2Min, Bp2Max, Bp2CustomTitle, Bp2FactoryName, Bp2StoredInCalIniFile, Bp2Values, Bp3CustomTitle, Bp3FactoryName, Bp3StoredInCalIniFile, Bp3Values) Then

            ' selchange_proibito stays True while the editor runs and is cleared again before the
            ' method returns, on both the changed and unchanged paths.
            AppState.GridStates(ActiveDeviceIndex).selchange_proibito = True

            Dim immutato As Boolean

            ' The read-only flag goes into InizializzaDati and RecuperaDatiModificati, and
            ' ApplyModifiedData may update it through ByRef.
            immutato = AppState.IsReadOnlySession(ActiveDeviceIndex)

            VectorDisplayHost.DataManager.InizializzaDati(ActiveDeviceIndex, _
                                          AppState.GridStates(ActiveDeviceIndex).Base, _
                                          AppState.GridStates(ActiveDeviceIndex).StepChangedBufferInfo, _
                                          AppState.CalibEditors(ActiveDeviceIndex).servernodeslist(0).ECTCommObj, _
                                          AppState.CalibEditors(ActiveDeviceIndex).CalibECTDevicesXMLClassObj, _
                                          CType(AppState.CalibEditors(ActiveDeviceIndex), Control), _
                                          DescrittoreNodo, _
                                          VectorDisplayHost.MessageCaptions, VectorDisplayHost.MessageTexts, AppState.LanguageIndex, AppState.UnitSettings, _
                                          VectorDisplayHost.VectorDisplayService, _
                                          AppState.ModifiedDataBuffer, immutato, _
                                          AppState.CalibEditors(ActiveDeviceIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(ActiveDeviceIndex).Base.Devicename).LSBMSB, _
                                          ByteOffsetLow, ByteOffsetHigh, _
                                          GetFirstBp2Visible(ActiveDeviceIndex, ctrId), GetFirstBp1Visible(ActiveDeviceIndex, ctrId), DescrittoreNodo.Bp2Count, DescrittoreNodo.Bp1Count, _
                                          AppState.GridStates(ActiveDeviceIndex).BPModificabileNelVettoreCorrente, _
                                          ByteOffsetSetup, _
                                          AppState.GridStates(ActiveDeviceIndex).SessionDataLocalCopy)

            If VectorDisplayHost.DataManager.vettore_immutato = False Then
                Dim res As MsgBoxResult
                Dim StringArgument(-1) As String
                ' Message 39 is a Yes/No prompt with no string arguments. Its answer decides
                ' whether the edits are written or rolled back.
                res = MessageBoxHelper.ShowMessage(AppShell.MainWindowHolder.frmMDI, VectorDisplayHost.MessageCaptions, VectorDisplayHost.MessageTexts, AppState.LanguageIndex, MsgBoxStyle.YesNo, 39, StringArgument)
                If res = MsgBoxResult.Yes Then
                    'I dati sono stati modificati: l'utente ha scelto di mantenere le modifiche
                    WriteCalibrationData(ownerForm, ActiveDeviceIndex, ctrId)

                Else
                    ' On No, the selected values go back to their defaults. RecuperaDatiModificati
                    ' still runs afterwards, so the buffers pick up the restored values.
                    VectorDisplayHost.DataManager.RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE()

                End If

                VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService, AppState.ModifiedDataBuffer, immutato, AppState.GridStates(ActiveDeviceIndex).StepChangedBufferInfo)

                ' Only a Yes answer commits the buffers into AppState and triggers the optional
                ' simulation read-back.
                If res = MsgBoxResult.Yes Then

                    AppState.ApplyModifiedData(ActiveDeviceIndex, immutato)

                    ' The request starts at the table's absolute start plus the object's
                    ' byte_inizio offset. For example, a table at 4096 with byte_inizio 16 gives a
                    ' request from 4112 for lunghezza_in_bytes bytes.
                    If AppConfiguration.SimulationEnabled And AppState.GridStates(ActiveDeviceIndex).Base.TabelType = 1 Then
                        SendTableDataRequest(ActiveDeviceIndex, AppState.GridStates(ActiveDeviceIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + AppState.CalibrationParams(ActiveDeviceIndex, ctrId).byte_inizio.QByte, AppState.CalibrationParams(ActiveDeviceIndex, ctrId).lunghezza_in_bytes.QByte)
                    End If

                End If

                ' The object's grid cell is redrawn whatever the user answered, because either
                ' path may have changed the displayed values.
                CalibrationGridCommands.RefreshObjectCell(ActiveDeviceIndex, ctrId, True)

            End If
            AppState.GridStates(ActiveDeviceIndex).selchange_proibito = False

        End If

    End Sub

    ''' <summary>
    ''' Opens the same editor without a confirmation prompt. Changes are written straight away, and
    ''' forceWrite makes the write happen even when nothing changed.
    ''' </summary>
    Public Sub OpenTableEditor(ByVal ownerForm As Form, ByVal deviceIndex As Integer, ByVal objectIndex As Integer, Optional ByVal forceWrite As Boolean = False)

        Dim descriptor As OggettoDescrittoreClass = Nothing
        ' Only the descriptor is kept from this call. The literals fill the ByRef slots with
        ' temporaries whose results are thrown away.
        If CalibrationGridCommands.GetObjectDescriptor(deviceIndex, objectIndex, descriptor, -1, -1, 0, 0, 0, 0, 0, 0, CDbl(0), 0, "", "", "", New List(Of EvneZa.GridBPsIndexes), 0, 0, "", "", "", New Double() {}, "", "", "", New Double() {}) Then

            AppState.GridStates(deviceIndex).selchange_proibito = True

            'Devo gestire o meno il limite della gestione dei BP?
            Dim bp1_count_correction As Integer
            Dim bp2_count_correction As Integer

            ' For tipondim 1 the first count is 1 and the second is Bp1Count. For tipondim 2 they
            ' are Bp2Count and Bp1Count. Any other type leaves both at 0.
            Select Case AppState.CalibrationParams(deviceIndex, objectIndex).tipondim
                Case 1

                    bp1_count_correction = 1
                    bp2_count_correction = AppState.CalibrationParams(deviceIndex, objectIndex).Bp1Count
                Case 2
                    bp1_count_correction = AppState.CalibrationParams(deviceIndex, objectIndex).Bp2Count
                    bp2_count_correction = AppState.CalibrationParams(deviceIndex, objectIndex).Bp1Count
            End Select

            Dim ConteggioOggetti As Integer
            Dim ConteggioBP As Integer

            ' The first visible breakpoints are only reused when the object is the one currently
            ' selected in the grid. Otherwise the editor starts at position 1, 1.
            If objectIndex = AppState.GridStates(deviceIndex).indice_oggetto Then
                ConteggioOggetti = GetFirstBp2Visible(deviceIndex, objectIndex)
                ConteggioBP = GetFirstBp1Visible(deviceIndex, objectIndex)
            Else
                ConteggioOggetti = 1
                ConteggioBP = 1
            End If
            Dim immutato As Boolean

            immutato = AppState.IsReadOnlySession(deviceIndex)

            VectorDisplayHost.DataManager.InizializzaDati(deviceIndex, _
                                       AppState.GridStates(deviceIndex).Base, _
                                       AppState.GridStates(deviceIndex).StepChangedBufferInfo, _
                                          AppState.CalibEditors(deviceIndex).servernodeslist(0).ECTCommObj, _
                                          AppState.CalibEditors(deviceIndex).CalibECTDevicesXMLClassObj, _
                                          CType(AppState.CalibEditors(deviceIndex), Control), _
                                          descriptor, _
                                          VectorDisplayHost.MessageCaptions, VectorDisplayHost.MessageTexts, AppState.LanguageIndex, AppState.UnitSettings, _
                                          VectorDisplayHost.VectorDisplayService, _
                                          AppState.ModifiedDataBuffer, immutato, _
                                          AppState.CalibEditors(deviceIndex).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(deviceIndex).Base.Devicename).LSBMSB, _
                                          ByteOffsetLow, ByteOffsetHigh, _
                                          ConteggioOggetti, ConteggioBP, bp1_count_correction, bp2_count_correction, _
                                          AppState.GridStates(deviceIndex).BPModificabileNelVettoreCorrente, _
                                          ByteOffsetSetup, _
                                          AppState.GridStates(deviceIndex).SessionDataLocalCopy)

            ' The write happens before RecuperaDatiModificati and ApplyModifiedData, the same
            ' order ConfirmAndEditTable uses on a Yes answer.
            If VectorDisplayHost.DataManager.vettore_immutato = False Or forceWrite = True Then

                WriteCalibrationData(ownerForm, deviceIndex, objectIndex)

                VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService, AppState.ModifiedDataBuffer, immutato, AppState.GridStates(deviceIndex).StepChangedBufferInfo)


                AppState.ApplyModifiedData(deviceIndex, immutato)


                If AppConfiguration.SimulationEnabled And AppState.GridStates(deviceIndex).Base.TabelType = 1 Then
                    SendTableDataRequest(deviceIndex, CUInt(AppState.GridStates(deviceIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + AppState.CalibrationParams(deviceIndex, objectIndex).byte_inizio.QByte), AppState.CalibrationParams(deviceIndex, objectIndex).lunghezza_in_bytes.QByte)
                End If

            End If
            AppState.GridStates(deviceIndex).selchange_proibito = False

        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless simulation is enabled. Otherwise it asks CalibrationProgressService to
    ''' send request code &amp;H514 for length bytes at address.
    ''' </summary>
    Public Sub SendTableDataRequest(ByVal deviceIndex As Integer, ByVal address As ULong, ByVal length As Integer)
        If AppConfiguration.SimulationEnabled Then
            CalibrationProgressService.SendRequest(deviceIndex, AppState.IsReadOnlySession(deviceIndex), &H514, address, length)
        End If
    End Sub

    ''' <summary>
    ''' For each place path stored on the object, finds the matching group node and refreshes the
    ''' comparison columns of that node's parent.
    ''' </summary>
    Public Sub ExpandTreePlaces(ByVal deviceIndex As Integer, ByVal objectIndex As Integer, ByVal expand As Boolean)
        For Each path_place As String In AppState.CalibrationParams(deviceIndex, objectIndex).Places
            Dim NodoOggettoDespositato As DevComponents.AdvTree.Node
            NodoOggettoDespositato = FindTreeNodeByPath(deviceIndex, path_place)
            CompareLogic.UpdateComparisonColumns(deviceIndex, NodoOggettoDespositato.Parent, False)
        Next

    End Sub

    ''' <summary>
    ''' Looks up a group node by the second ;-separated field of path. For "A;B;C" that field is
    ''' "B".
    ''' </summary>
    Public Function FindTreeNodeByPath(ByVal deviceIndex As Integer, ByVal path As String) As DevComponents.AdvTree.Node

        ' A path with no ";" has only one part, so reading parts(1) throws
        ' IndexOutOfRangeException.
        Dim parts() As String = Split(path, ";")
        Dim groupName As String = parts(1)

        ' Only the direct children of the first root node are searched, and the first node whose
        ' Text matches exactly is returned.
        For Each node As DevComponents.AdvTree.Node In AppState.CalibEditors(deviceIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes
            If node.Text = groupName Then Return node
        Next
        ' Nothing is returned when no group under the root has that text.
        Return Nothing
    End Function

    ''' <summary>
    ''' Goes through every device slot from 0 to UBound(AppState.GridStates). It clears the
    ''' reference calibration only where the form is loaded, ReferenceCalibrationType is False and a
    ''' reference is loaded.
    ''' </summary>
    Public Sub RefreshReferenceCalibrations()
        For i As Integer = 0 To UBound(AppState.GridStates)
            If AppState.GridStates(i).FormLoaded = True Then
                If AppState.GridStates(i).ReferenceCalibrationType = False Then

                    If AppState.GridStates(i).ReferenceCalibrationLoaded = True Then

                        CompareLogic.ClearReferenceCalibration(i)

                    End If
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Returns False for tipo 1, 6, 9, 12 to 20 and 22 to 30. Every other value returns True, so
    ''' 10, 11 and 21 count as editable.
    ''' </summary>
    Public Function IsEditableType(ByVal deviceIndex As Integer, ByVal objectIndex As Integer) As Boolean
        Select Case AppState.CalibrationParams(deviceIndex, objectIndex).tipo
            Case 1, 6, 9, 12 To 20, 22 To 30
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Only animation channels 1 and 2 have their custom title and factory name cleared.
    ''' </summary>
    Public Sub ClearAnimationChannelTitles(ByVal deviceIndex As Integer)

        AppState.GridStates(deviceIndex).CanaliAnimazioni(1).CustomTitle = ""
        AppState.GridStates(deviceIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.FactoryName = ""

        AppState.GridStates(deviceIndex).CanaliAnimazioni(2).CustomTitle = ""
        AppState.GridStates(deviceIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.FactoryName = ""

    End Sub

    ''' <summary>
    ''' Copies the grid selection to the clipboard without header text. It then rewrites the
    ''' clipboard as plain text with the decimal separator handled.
    ''' </summary>
    Public Sub CopyGridToClipboard(ByVal grid As DevComponents.DotNetBar.Controls.DataGridViewX)

        Try
            grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            Dim data_object As DataObject = grid.GetClipboardContent()

            Clipboard.SetDataObject(data_object)

            ' The copied text is read back so that SostituisciStringa can be applied with "." and
            ' SeparatoreDecimali. SetText then replaces the clipboard with plain text only.
            Dim st As String = Clipboard.GetText(TextDataFormat.Text)
            StringModule.SostituisciStringa(st, ".", StringModule.SeparatoreDecimali)
            Clipboard.SetText(st, TextDataFormat.Text)

        Catch ex As Exception
            ' Exceptions, such as an empty selection or a busy clipboard, are only printed through
            ' SuperDebugPrint. The caller gets no error.
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub
End Module
End Namespace
