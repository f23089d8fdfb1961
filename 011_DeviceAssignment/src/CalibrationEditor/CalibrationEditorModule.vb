' Keeps a registry of calibrations that other clients are editing on a connected device, plus a
' menu of them, and writes edits back to the device. RegisterEdit, UpdateSession and
' UnregisterEdit keep the shared EditSessions list current as edit notifications arrive. Each
' session records which client GUIDs are still editing and an undo history of byte changes. Undo,
' redo, export-to-file and write-back read the device's XML database and lock the first device's
' comm object before touching device memory. RefreshMenu and RebuildSessionMenu keep one menu
' entry per session, matched by GetMenuKey tags, in step with the list.
Imports CalneZa
Imports ToolSettings

Namespace CalibrationEditor
    Partial Module CalibrationEditorModule
        ''' <summary>
        ''' Pairs a calibration edit payload with a target and its list of changed bytes; the byte
        ''' list is private and reached only through SetModifiedBytes and GetModifiedBytes.
        ''' </summary>
        Public Class PendingChange
            Public CalibrationData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
            Public Target As CalibrationTarget

            ''' <summary>
            ''' Holds whatever array SetModifiedBytes last received; the constructor makes it an
            ''' empty array so a fresh instance returns zero elements rather than Nothing.
            ''' </summary>
            Private modifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo

            Public Sub New()
                ' An upper bound of -1 gives a zero-length array, so callers can read Length
                ' without a null check.
                ReDim Preserve modifiedBytes(-1)
            End Sub

            ''' <summary>
            ''' Stores the caller's array reference as is, so later changes the caller makes to that
            ''' array show through GetModifiedBytes.
            ''' </summary>
            Public Sub SetModifiedBytes(ByVal e As CalneZa.EvneZa.ModifiedByteInfo())
                modifiedBytes = e
            End Sub

            Public Function GetModifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo()
                Return modifiedBytes
            End Function
        End Class

        ''' <summary>
        ''' When True, AskSaveFilePath adds the XML variants (.TABX, .LRNX, .ECFX) to the save
        ''' dialog filter next to the plain formats.
        ''' </summary>
        Public UseXmlFormats As Boolean = True

        ''' <summary>
        ''' One undo/redo step: the set of bytes changed by one edit, each with the value before and
        ''' after. ApplyHistoryStep reads valueBefore to undo and valueAfter to redo.
        ''' </summary>
        Public Class ByteSnapshot
            Private bytes As CalneZa.EvneZa.ModifiedByteInfo()

            Public Sub New(ByVal g As CalneZa.EvneZa.ModifiedByteInfo())
                bytes = g
            End Sub

            Public Function ReadModifiedBytes() As CalneZa.EvneZa.ModifiedByteInfo()
                Return bytes
            End Function
        End Class

        Public PendingChanges As New List(Of PendingChange)
        ''' <summary>
        ''' Shared list of open edit sessions. Every lookup goes through
        ''' UguaglianzaDatiEditazioneCalibrazione or GetMenuKey, and removals are done one at a
        ''' time, leaving the loop right after each removal so no enumeration runs over a changed
        ''' list.
        ''' </summary>
        Public EditSessions As New List(Of CalibrationEditSession)

        ''' <summary>
        ''' State for one calibration (device, type and 1-based index) being edited: the latest edit
        ''' payload, the clients still editing it, a dirty flag, an undo history and RTF notes.
        ''' </summary>
        Public Class CalibrationEditSession
            ''' <summary>
            ''' Latest payload for this calibration; UpdateSession overwrites its fields on each
            ''' change, and its device name, type and index form the menu key.
            ''' </summary>
            Friend EditedCalibration As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione

            ''' <summary>
            ''' Set by UpdateSession when any change arrives and cleared by ResetSessionChanges;
            ''' RestoreDevicePassword writes the session back to the device first when it is True.
            ''' </summary>
            Friend IsDirty As Boolean
            ''' <summary>
            ''' Notes text shown in the external RTF editor; starts empty and is replaced only when
            ''' the user saves a changed text there.
            ''' </summary>
            Friend RtfNotes As String
            ''' <summary>
            ''' Snapshots in edit order. UndoPosition counts how many are applied: entries below it
            ''' can be undone, entries from it up to Count can be redone, so 0 &lt;= UndoPosition
            ''' &lt;= Count.
            ''' </summary>
            Friend UndoHistory As List(Of ByteSnapshot)
            Friend UndoPosition As Integer

            ''' <summary>
            ''' Four lists, indexes 0 to 3, one per ECTModifierClientID, each holding the GUID
            ''' strings of edits still open from that client. Client ID 1 is filtered out before any
            ''' list is touched.
            ''' </summary>
            Friend ClientGuids(3) As List(Of String)

            'utile per sapere quante correzioni in sospeso ci sono in totale nelle liste
            Public Function GetPendingCount() As Integer
                ' Lists 0 and 1 are not counted, so a session that only holds GUIDs there reports
                ' zero and can be closed and removed.
                Return ClientGuids(2).Count + ClientGuids(3).Count
            End Function

            ''' <summary>
            ''' Runs only once no client holds a pending edit. It first pushes unsaved changes to
            ''' the device, then rereads the device database and clears the calibration password
            ''' with an empty string.
            ''' </summary>
            Public Sub RestoreDevicePassword()
                If GetPendingCount() = 0 Then
                    If IsDirty Then
                        ' Writing has to happen before the password is cleared below, because
                        ' WriteSessionToDevice may need the password check in
                        ' CheckCalibrationAddress.
                        WriteSessionToDevice(My.Forms.MainWindow)
                    End If

                    ' FullDeviceName is a character array; trimming it and adding ".XML" builds
                    ' the file name that GetDevice_Index looks up.
                    Dim devName As String = New String(Me.EditedCalibration.FullDeviceName)
                    devName = devName.Trim & ".XML"
                    Dim idx As Integer = AppState.SharedData.GetDevice_Index(devName)
                    Dim BaseName As String = AppState.SharedData.GetDevice_BaseName(idx)

                    Dim d As New System.Data.DataSet
                    Dim AppendItemDbByMemMap As Boolean
                    Dim deviceReadFlag As Boolean
                    ' Loads the device database into d; if that fails, the method stops without
                    ' clearing the password.
                    If Not (AppState.SharedData.MyReadXML_device_MACRO(My.Forms.MainWindow, AppState.RemoteManager, d, idx, deviceReadFlag, 0, False, False, 0, 0, True, AppendItemDbByMemMap, False, False)) Then Return

                    Dim checkDeviceParameters As Boolean = False
                    ' Refreshes the device properties from the newly loaded dataset so that the
                    ' base name and addressing used next match this device.
                    TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppState.SharedData, AppState.Devices(0).ECTCommObj, AppState.DeviceConnection, False, checkDeviceParameters, False, False, d, AppendItemDbByMemMap, BaseName, idx)

                    ' An empty password is passed for this calibration index on the first device's
                    ' comm object.
                    AppState.CalibrationTools.SetCommonPassword(AppState.Devices(0).ECTCommObj, BaseName, Me.EditedCalibration.CalibrationIndex1based, "")
                End If

            End Sub

            ''' <summary>
            ''' Pushes the finished session to the device: for a type 1 calibration it first checks
            ''' the address and password, then offers to rename the table's version string, and for
            ''' type 3 it offers an ECU version reset. The form parameter is not used; all prompts
            ''' go to the main window.
            ''' </summary>
            Public Sub WriteSessionToDevice(ByVal f As Form)
                Dim devName As String = New String(Me.EditedCalibration.FullDeviceName)
                devName = devName.Trim & ".XML"
                Dim idx As Integer = AppState.SharedData.GetDevice_Index(devName)
                Dim BaseName As String = AppState.SharedData.GetDevice_BaseName(idx)

                Dim d As New System.Data.DataSet
                Dim AppendItemDbByMemMap As Boolean
                Dim deviceReadFlag As Boolean
                If Not (AppState.SharedData.MyReadXML_device_MACRO(My.Forms.MainWindow, AppState.RemoteManager, d, idx, deviceReadFlag, 0, False, False, 0, 0, True, AppendItemDbByMemMap, False, False)) Then Return

                Dim checkDeviceParameters As Boolean = False
                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppState.SharedData, AppState.Devices(0).ECTCommObj, AppState.DeviceConnection, False, checkDeviceParameters, False, False, d, AppendItemDbByMemMap, BaseName, idx)

                ' Device work needs a live connection; without one, only the dataset is disposed.
                If AppState.TryConnect() Then
                    ' A return of 1 means this client now holds the comm lock. The Finally below
                    ' releases it on every path through the block, including exceptions.
                    If AppState.Devices(0).ECTCommObj.SCO_Client_LockForMe = 1 Then
                        Try
                        Dim adrsTabStatic As New CalneZa.AddressS
                        ' The static table start address must resolve before anything is read or
                        ' written; when IsOK is False the method just unlocks and returns.
                        adrsTabStatic = AppState.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, BaseName, True)
                        If adrsTabStatic.IsOK Then
                            Dim tabsAddressAbs As UInt64
                            Dim tabsSize As Integer
                            ' Gets the absolute address and length of the table's version string
                            ' (descriptor row Type=50); both are zero when the row is missing,
                            ' which skips the rename step.
                            LoadCalibrationAddress(d, BaseName, tabsAddressAbs, tabsSize)
                            Dim ret As MsgBoxResult
                            Dim SendCalNow As Boolean = False
                            ' Type 1 needs the address and password check to pass before sending;
                            ' all other types go straight on.
                            Select Case Me.EditedCalibration.CalibrationType
                                Case 1
                                    SendCalNow = CalibrationEditorModule.CheckCalibrationAddress(d, BaseName, Me.EditedCalibration.CalibrationStartAddress, Me.EditedCalibration.CalibrationIndex1based, Me.EditedCalibration.CalibrationType)
                                Case Else
                                    SendCalNow = True
                            End Select
                            If SendCalNow Then
                                ' A zero size means no version-string row was found, so the rename
                                ' prompt is skipped.
                                If tabsSize > 0 Then
                                    Dim tabsContent As String = CalibrationEditorModule.ReadCanVersionString(BaseName, tabsAddressAbs, tabsSize)

                                    Dim tabName As String = ""
                                    Dim tabVersion As String = ""
                                    Dim tabDate As String = ""
                                    ' Splits the raw version string into name, version and date;
                                    ' only the name is used here.
                                    CalneZa.BriraLix.IsolaPartiNomeTabella(tabsContent, tabName, tabVersion, tabDate)
                                    Dim tabNameWithVer As String = ""
                                    tabNameWithVer = vbNewLine & tabName
                                    ' Message 41 asks whether to write a new table name, with the
                                    ' current name in parentheses.
                                    ret = AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo, 41, New String() {" (" & tabName & ")"})
                                    If ret = MsgBoxResult.Yes Then
                                        ' Lets the user edit the name and writes it, with a
                                        ' timestamp when it fits, into the version-string area,
                                        ' using the calibration's per-byte delay.
                                        CalibrationEditorModule.PromptAndWriteString(BaseName, tabName, tabsAddressAbs, tabsSize, Me.EditedCalibration.DD_ByteUpdateDelay)
                                    End If
                                End If
                                ' Type 3 calibrations also get the ECU version-address reset
                                ' prompt, whether or not the name step ran.
                                If Me.EditedCalibration.CalibrationType = 3 Then
                                    CalibrationEditorModule.ResetEcuVersionAddress(My.Forms.MainWindow, d, idx, BaseName)
                                End If
                            End If
                        End If
                        Finally
                        AppState.Devices(0).ECTCommObj.SCO_Client_UnLockForMe()
                        End Try
                    Else
                        ' Message 79 is shown when another client holds the comm lock.
                        AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 79, New String() {})
                    End If
                    ' Runs after any attempt once connected, whether or not the lock was obtained.
                    AppState.UpdateConnectionStatus(True)
                End If
                ' The dataset is created fresh on each call, so it is disposed here; on the early
                ' Return above it is not.
                d.Dispose()
            End Sub

            ''' <summary>
            ''' Finds the checksum descriptor row (Type=10) for this calibration's descriptor and
            ''' copies its offset, length and subtype into the ByRef object. It returns True only
            ''' when exactly one row matches; otherwise it sets the object to Nothing, which
            ''' ExportCalibrationToFile tests.
            ''' </summary>
            Public Function LoadCalibrationDescriptor(ByVal d As DataSet, ByVal devBaseName As String, ByRef DescrittoreSelezionato As OggettoDescrittoreClass) As Boolean
                Dim Descr As String = New String(EditedCalibration.Descriptor)
                Descr = Descr.Trim
                LoadCalibrationDescriptor = False
                Dim useValidated As Boolean = False
                ' On ELF-oriented devices whose database has a Validated column in
                ' CalibrationTypes, only validated rows are kept. Otherwise validation is ignored.
                If AppState.Devices(0).ECTCommObj.DevIDVAR(devBaseName).ElfOriented Then
                    If d.Tables.Contains("CalibrationTypes") Then
                        If d.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                            useValidated = True
                        End If
                    End If
                End If
                Dim FiltroChk As String = "Type=10 AND CalibrationTypeID='" & Descr & "'"
                If useValidated Then
                    FiltroChk = FiltroChk & " And (Validated=true)"
                End If
                ' The filter is checked against CalibrationValues, not CalibrationTypes; only the
                ' Validated column's presence is taken from CalibrationTypes.
                Dim ra() As DataRow = d.Tables("CalibrationValues").Select(FiltroChk)
                ' Zero or several matches both count as failure, so a duplicate descriptor row
                ' makes the lookup fail.
                If ra.Length = 1 Then
                    DescrittoreSelezionato.byte_inizio.QByte = CInt(ra(0)("OffsetByte"))
                    DescrittoreSelezionato.lunghezza_in_bytes.QByte = CInt(ra(0)("NByte"))
                    DescrittoreSelezionato.SubType = CUShort(ra(0)("SubType"))
                    LoadCalibrationDescriptor = True
                Else
                    ' Replaces the caller's object with Nothing so the caller can tell a failed
                    ' lookup apart from a zeroed descriptor.
                    DescrittoreSelezionato = Nothing
                End If
            End Function

            ''' <summary>
            ''' Locates the version-string row (Type=50) for this calibration and returns its
            ''' absolute address and length through the ByRef arguments. It uses the same Validated
            ''' rule as LoadCalibrationDescriptor and leaves both at zero unless exactly one row
            ''' matches.
            ''' </summary>
            Public Sub LoadCalibrationAddress(ByVal d As DataSet, ByVal BaseName As String, ByRef indirizzoAbsRd As UInt64, ByRef sizeRd As Integer)
                indirizzoAbsRd = 0
                sizeRd = 0
                Dim ra() As DataRow
                Dim useValidated As Boolean = False
                If AppState.Devices(0).ECTCommObj.DevIDVAR(BaseName).ElfOriented Then
                    If d.Tables.Contains("CalibrationTypes") Then
                        If d.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                            useValidated = True
                        End If
                    End If
                End If

                Dim Descr As String = New String(EditedCalibration.Descriptor)
                Descr = Descr.Trim
                Dim s As String = "(CalibrationTypeID='" & Descr & "') And (Type=" & 50 & ")"
                If useValidated Then
                    s = s & " And (Validated=true)"
                End If
                ra = d.Tables("CalibrationValues").Select(s)
                If ra.Length = 1 Then
                    ' OffsetByte is relative to the calibration start: with a start of 0x8000 and
                    ' OffsetByte 0x20, the string is read at 0x8020.
                    indirizzoAbsRd = EditedCalibration.CalibrationStartAddress + CULng(ra(0)("OffsetByte"))
                    sizeRd = CInt(ra(0)("NByte"))
                End If
            End Sub

            ''' <summary>
            ''' Builds the "DEVICE,TypeName,Index" string that serves as the Tag and label of this
            ''' session's menu items. Device names are upper-cased, so two payloads differing only
            ''' in name case give the same key.
            ''' </summary>
            Public Function GetMenuKey() As String
                Dim devnameOk As String = New String(EditedCalibration.FullDeviceName)
                devnameOk = devnameOk.Trim.ToUpper
                Dim tipoCalOk As String = CalneZa.ECTCalibrationMethods.CalibrationTypeName(EditedCalibration.CalibrationType)
                Dim indiceCalibrazione As String = EditedCalibration.CalibrationIndex1based
                Return devnameOk & "," & tipoCalOk & "," & indiceCalibrazione
            End Function

            ''' <summary>
            ''' Undoes (findChanges True) or redoes (False) one history step on the device. It reads
            ''' the byte range covering the step's changes, overlays the old or new values, and lets
            ''' CalibrationTools write only the bytes that differ. Then it moves UndoPosition,
            ''' refreshes the menu and republishes the session.
            ''' </summary>
            Public Sub ApplyHistoryStep(ByVal findChanges As Boolean)
                Dim devName As String = New String(Me.EditedCalibration.FullDeviceName)
                devName = devName.Trim & ".XML"
                Dim idx As Integer = AppState.SharedData.GetDevice_Index(devName)
                Dim BaseName As String = AppState.SharedData.GetDevice_BaseName(idx)

                Dim d As New System.Data.DataSet
                Dim AppendItemDbByMemMap As Boolean
                Dim deviceReadFlag As Boolean
                If Not (AppState.SharedData.MyReadXML_device_MACRO(My.Forms.MainWindow, AppState.RemoteManager, d, idx, deviceReadFlag, 0, False, False, 0, 0, True, AppendItemDbByMemMap, False, False)) Then Return

                Dim checkDeviceParameters As Boolean = False
                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppState.SharedData, AppState.Devices(0).ECTCommObj, AppState.DeviceConnection, False, checkDeviceParameters, False, False, d, AppendItemDbByMemMap, BaseName, idx)

                If AppState.TryConnect() Then
                    If AppState.Devices(0).ECTCommObj.SCO_Client_LockForMe = 1 Then
                        Dim adrsTabStatic As New CalneZa.AddressS
                        adrsTabStatic = AppState.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, BaseName, True)
                        If adrsTabStatic.IsOK Then
                            ' The calibration address and password check must pass before anything
                            ' is written; otherwise only a debug line is printed.
                            If CalibrationEditorModule.CheckCalibrationAddress(d, BaseName, Me.EditedCalibration.CalibrationStartAddress, EditedCalibration.CalibrationIndex1based, EditedCalibration.CalibrationType) Then
                                ' startAddr begins at the largest value and endAddr at zero, so
                                ' the first changed byte sets both and later ones widen the range.
                                Dim startAddr As UInt32 = UInt32.MaxValue
                                Dim endAddr As UInt32 = 0
                                If findChanges Then
                                    ' Undo needs at least one applied step; the entry undone is
                                    ' the one just below UndoPosition.
                                    If Me.UndoPosition > 0 Then
                                        ' Device write access is enabled for the read-modify-write
                                        ' below and disabled again after it, whether or not the
                                        ' read succeeds.
                                        AppState.Devices(0).ECTCommObj.SCO_EnWren()
                                        Dim ar() As CalneZa.EvneZa.ModifiedByteInfo
                                        ar = Me.UndoHistory(Me.UndoPosition - 1).ReadModifiedBytes()
                                        Dim soloLeggiSenzaScrivere As Boolean = False
                                        Dim cdx As Integer
                                        ' Finds the absolute span covering every changed byte. For
                                        ' example, with a calibration start of 0x1000 and offsets
                                        ' 5, 9 and 7, startAddr becomes 0x1005 and endAddr 0x1009.
                                        For cdx = 0 To ar.Length - 1
                                            Dim c As CalneZa.EvneZa.ModifiedByteInfo
                                            c = ar(cdx)
                                            If startAddr > CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset) Then
                                                startAddr = CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset)
                                            End If
                                            If endAddr < CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset) Then
                                                endAddr = CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset)
                                            End If
                                        Next
                                        ' Inclusive byte count: with the example span 0x1005 to
                                        ' 0x1009, nc is 5.
                                        Dim nc As Integer = endAddr - startAddr + 1
                                        ' Declared with nc + 1 slots because ReadMemoryBlock fills
                                        ' a base-1 array; slot 0 is unused.
                                        Dim datiDalEcu(nc) As Byte
                                        Dim procedureOk As Boolean = CalibrationEditorModule.ReadMemoryBlock(BaseName, startAddr, nc, True, datiDalEcu)
                                        If procedureOk Then
                                            Dim datiDaScrivere(nc) As Byte
                                            ' Starts the target image as an exact copy of the
                                            ' device bytes, so only the history bytes changed
                                            ' below differ from it.
                                            Array.Copy(datiDalEcu, 1, datiDaScrivere, 1, nc)
                                            Dim cdx2 As Integer
                                            For cdx2 = 0 To ar.Length - 1
                                                Dim c As CalneZa.EvneZa.ModifiedByteInfo
                                                c = ar(cdx2)
                                                Dim absAddr As Long = Me.EditedCalibration.CalibrationStartAddress + c.offset
                                                Dim relativeAddr As Integer = absAddr - startAddr
                                                ' relativeAddr is the byte's distance from
                                                ' startAddr, and 1 + relativeAddr is its slot in the
                                                ' base-1 array. With offset 9 in the example,
                                                ' relativeAddr is 4 and the value goes to slot 5.
                                                If relativeAddr >= 0 And relativeAddr < datiDaScrivere.Length Then
                                                    datiDaScrivere(1 + relativeAddr) = c.valueBefore
                                                End If
                                            Next

                                            ' Describes the target for CalibrationTools: the
                                            ' device, the calibration's start address, and the
                                            ' paging and per-byte delay used when writing.
                                            Dim cali As New CalneZa.CalibrationInfoType()
                                            cali.Devicename = BaseName
                                            cali.IndirizzoAssolutoInizioTabSelezionata.SetAddress(Me.EditedCalibration.CalibrationStartAddress)

                                            cali.DD_ByteUpdateDelay = Me.EditedCalibration.DD_ByteUpdateDelay
                                            cali.DD_PageSize = Me.EditedCalibration.DD_PageSize

                                            ' Empty or placeholder arguments for InizializzaDati;
                                            ' RecuperaDatiModificati later fills them with what
                                            ' was written.
                                            Dim af(-1) As CalneZa.EvneZa.ModifiedByteInfo
                                            Array.Resize(af, 0)
                                            Dim ByteCambiati As New TalvaLor.ContenutoArray(0)
                                            Dim Buffer(0, 0) As Byte
                                            Dim CambiamentoStampato As Boolean

                                            'formato binario
                                            AppState.CalibrationTools.InizializzaDati(0, cali, af, AppState.Devices(0).ECTCommObj, AppState.SharedData, Nothing, Nothing, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, AppState.ErrorReporter, ByteCambiati, Buffer, CambiamentoStampato, AppState.Devices(0).ECTCommObj.DevIDVAR(BaseName).LSBMSB)

                                            ' The first argument is the span's offset within the
                                            ' calibration, for example 0x1005 - 0x1000 = 5.
                                            ' Passing both the target and the current device bytes
                                            ' lets the tool write only the positions that differ.
                                            AppState.CalibrationTools.ScritturaDellePartiDiverse(startAddr - Me.EditedCalibration.CalibrationStartAddress, nc, datiDaScrivere, datiDalEcu, 1)

                                            ' Fetches the tool's record of changed bytes; the
                                            ' results are not used further in this method.
                                            AppState.CalibrationTools.RecuperaDatiModificati(ByteCambiati, Buffer, CambiamentoStampato, af)

                                            If Not (soloLeggiSenzaScrivere) Then
                                                ' Moves the undo cursor down one step and refreshes
                                                ' the undo/redo counts in the menu.
                                                Me.UndoPosition -= 1
                                                CalibrationEditorModule.RebuildSessionMenu(Me)
                                                Me.EditedCalibration.ChangedMemoryAreaStartAddress = startAddr
                                                Me.EditedCalibration.ChangedMemoryAreaSize = (endAddr - startAddr) + 1
                                                ' Marks the published payload with client ID 1 and a
                                                ' new GUID; RegisterEdit, UnregisterEdit and
                                                ' UpdateSession skip payloads with ID 1.
                                                Me.EditedCalibration.ECTModifierClientID = 1
                                                Me.EditedCalibration.ECTObjectGUID = System.Guid.NewGuid.ToString
                                                SessionNotifier.NotifySessionChanged(Me)
                                            End If
                                        End If
                                        ' Disables the write access enabled before the read.
                                        AppState.Devices(0).ECTCommObj.SCO_DisWren()
                                    End If
                                Else
                                    ' Redo needs a step at or above UndoPosition; that step's
                                    ' valueAfter bytes are reapplied.
                                    If Me.UndoPosition < Me.UndoHistory.Count Then
                                        AppState.Devices(0).ECTCommObj.SCO_EnWren()
                                        Dim ar() As CalneZa.EvneZa.ModifiedByteInfo
                                        ar = Me.UndoHistory(Me.UndoPosition).ReadModifiedBytes()
                                        Dim soloLeggiSenzaScrivere As Boolean = False
                                        Dim cdx As Integer
                                        For cdx = 0 To ar.Length - 1
                                            Dim c As CalneZa.EvneZa.ModifiedByteInfo
                                            c = ar(cdx)
                                            If startAddr > CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset) Then
                                                startAddr = CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset)
                                            End If
                                            If endAddr < CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset) Then
                                                endAddr = CUInt(Me.EditedCalibration.CalibrationStartAddress + c.offset)
                                            End If
                                        Next
                                        Dim nc As Integer = endAddr - startAddr + 1
                                        Dim datiDalEcu(nc) As Byte
                                        Dim procedureOk As Boolean = CalibrationEditorModule.ReadMemoryBlock(BaseName, startAddr, nc, True, datiDalEcu)
                                        If procedureOk Then
                                            ' Same length as nc + 1, so the base-1 layout matches
                                            ' the undo path.
                                            Dim datiDaScrivere(CInt(endAddr - startAddr) + 1) As Byte
                                            Array.Copy(datiDalEcu, 1, datiDaScrivere, 1, nc)
                                            Dim cdx2 As Integer
                                            For cdx2 = 0 To ar.Length - 1
                                                Dim c As CalneZa.EvneZa.ModifiedByteInfo
                                                c = ar(cdx2)
                                                Dim absAddr As Long = Me.EditedCalibration.CalibrationStartAddress + c.offset
                                                Dim relativeAddr As Integer = absAddr - startAddr
                                                If relativeAddr >= 0 And relativeAddr < datiDaScrivere.Length Then
                                                    ' Redo writes the values the edit produced, the
                                                    ' mirror of the valueBefore used by undo.
                                                    datiDaScrivere(1 + relativeAddr) = c.valueAfter
                                                End If
                                            Next

                                            Dim cali As New CalneZa.CalibrationInfoType()
                                            cali.Devicename = BaseName
                                            cali.IndirizzoAssolutoInizioTabSelezionata.SetAddress(Me.EditedCalibration.CalibrationStartAddress)

                                            cali.DD_ByteUpdateDelay = Me.EditedCalibration.DD_ByteUpdateDelay
                                            cali.DD_PageSize = Me.EditedCalibration.DD_PageSize

                                            Dim af(-1) As CalneZa.EvneZa.ModifiedByteInfo
                                            Array.Resize(af, 0)
                                            Dim ByteCambiati As New TalvaLor.ContenutoArray(0)
                                            Dim Buffer(0, 0) As Byte
                                            Dim CambiamentoStampato As Boolean

                                            'formato binario
                                            AppState.CalibrationTools.InizializzaDati(0, cali, af, AppState.Devices(0).ECTCommObj, AppState.SharedData, Nothing, Nothing, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, AppState.ErrorReporter, ByteCambiati, Buffer, CambiamentoStampato, AppState.Devices(0).ECTCommObj.DevIDVAR(BaseName).LSBMSB)

                                            AppState.CalibrationTools.ScritturaDellePartiDiverse(startAddr - Me.EditedCalibration.CalibrationStartAddress, nc, datiDaScrivere, datiDalEcu, 1)

                                            AppState.CalibrationTools.RecuperaDatiModificati(ByteCambiati, Buffer, CambiamentoStampato, af)

                                            If Not (soloLeggiSenzaScrivere) Then
                                                ' After a successful redo the cursor sits past the
                                                ' reapplied step, so it can be undone next.
                                                Me.UndoPosition += 1
                                                CalibrationEditorModule.RebuildSessionMenu(Me)
                                                Me.EditedCalibration.ChangedMemoryAreaStartAddress = startAddr
                                                Me.EditedCalibration.ChangedMemoryAreaSize = (endAddr - startAddr) + 1
                                                Me.EditedCalibration.ECTModifierClientID = 1
                                                Me.EditedCalibration.ECTObjectGUID = System.Guid.NewGuid.ToString
                                                SessionNotifier.NotifySessionChanged(Me)
                                            End If
                                        End If
                                        AppState.Devices(0).ECTCommObj.SCO_DisWren()
                                    End If
                                End If
                            Else
                                ' Reached when CheckCalibrationAddress returns False for the undo
                                ' or redo target.
                                CalneZa.CommonModuleAC.SuperDebugPrint("non sbloccata")
                            End If
                        End If
                        AppState.Devices(0).ECTCommObj.SCO_Client_UnLockForMe()
                    Else
                        AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 79, New String() {})
                    End If
                    AppState.UpdateConnectionStatus(True)
                End If
                d.Dispose()
            End Sub

            ''' <summary>
            ''' Reads the whole calibration from the device and saves it to a file the user picks.
            ''' It optionally stamps the file name into the table header and, if the stored checksum
            ''' differs from the computed one, offers to fix it and save again. It then offers to
            ''' edit the RTF notes.
            ''' </summary>
            Public Sub ExportCalibrationToFile()

                Dim devName As String = New String(Me.EditedCalibration.FullDeviceName)
                devName = devName.Trim & ".XML"
                Dim idx As Integer = AppState.SharedData.GetDevice_Index(devName)
                Dim BaseName As String = AppState.SharedData.GetDevice_BaseName(idx)

                Dim d As New System.Data.DataSet
                Dim AppendItemDbByMemMap As Boolean
                Dim deviceReadFlag As Boolean
                If Not (AppState.SharedData.MyReadXML_device_MACRO(My.Forms.MainWindow, AppState.RemoteManager, d, idx, deviceReadFlag, 0, False, False, 0, 0, True, AppendItemDbByMemMap, False, False)) Then Return

                Dim checkDeviceParameters As Boolean = False
                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppState.SharedData, AppState.Devices(0).ECTCommObj, AppState.DeviceConnection, False, checkDeviceParameters, False, False, d, AppendItemDbByMemMap, BaseName, idx)

                If AppState.TryConnect() Then
                    Dim adrsTabStatic As New CalneZa.AddressS
                    adrsTabStatic = AppState.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, BaseName, True)
                    If adrsTabStatic.IsOK Then
                        Dim indirizzoAbsRd As UInt64
                        Dim sizeRd As Integer
                        ' The version string's address and size feed the default file name, the
                        ' name-length limit and the optional header update.
                        LoadCalibrationAddress(d, BaseName, indirizzoAbsRd, sizeRd)

                        If CalibrationEditorModule.CheckCalibrationAddress(d, BaseName, Me.EditedCalibration.CalibrationStartAddress, Me.EditedCalibration.CalibrationIndex1based, Me.EditedCalibration.CalibrationType) Then
                            Dim buffer(-1) As Byte
                            ' buffer comes back 0-based with CalibrationSize bytes; a zero size
                            ' returns True with buffer left empty.
                            Dim readOK As Boolean = CalibrationEditorModule.ReadCalibrationBytes(BaseName, Me.EditedCalibration.CalibrationStartAddress, Me.EditedCalibration.CalibrationSize, buffer)
                            If readOK Then
                                Dim tabsContent As String = CalibrationEditorModule.ReadCanVersionString(BaseName, indirizzoAbsRd, sizeRd)

                                Dim tabName As String = ""
                                Dim tabVersion As String = ""
                                Dim tabDate As String = ""
                                CalneZa.BriraLix.IsolaPartiNomeTabella(tabsContent, tabName, tabVersion, tabDate)

                                ' Type 1 defaults to .TABX and type 3 to .ECFX; every other type,
                                ' type 2 included, keeps .TAB.
                                Dim tabExt As String = ".TAB"
                                Select Case Me.EditedCalibration.CalibrationType
                                    Case 1
                                        tabExt = ".TABX"
                                    Case 3
                                        tabExt = ".ECFX"
                                End Select

                                Dim fileToOpen As String = ""
                                Dim fileMetaVersion As Integer = 0

                                ' Returns "" when the user cancels, which skips the whole save
                                ' branch.
                                fileToOpen = AskSaveFilePath(tabName, tabExt, sizeRd)
                                If fileToOpen <> "" Then
                                    ' Lets the UI repaint after the dialog closes before the
                                    ' longer steps that follow.
                                    System.Windows.Forms.Application.DoEvents()
                                    Dim minFileType As Integer = 0
                                    Dim aaf5 As Boolean = False
                                    Dim askLoadExeCustomAddressingFileType As Integer = -1
                                    ' Maps Motorola S-record extensions to record kinds 0, 1 and 2
                                    ' (S19, S28, S37); any other extension leaves -1 and skips the
                                    ' address-space dialog.
                                    Dim fileExt2 As String = UCase("." & CalneZa.FileModule.GetExtension(fileToOpen))
                                    Select Case fileExt2
                                        Case ".S19"
                                            askLoadExeCustomAddressingFileType = 0
                                        Case ".S28"
                                            askLoadExeCustomAddressingFileType = 1
                                        Case ".S37"
                                            askLoadExeCustomAddressingFileType = 2
                                    End Select
                                    If askLoadExeCustomAddressingFileType >= 0 Then
                                        ' 65536 is 2^16 and 16777216 is 2^24. A start address
                                        ' above either raises the minimum record kind, so a start
                                        ' of 0x20000 forces at least kind 1 even if the user chose
                                        ' .S19.
                                        If Me.EditedCalibration.CalibrationStartAddress > 65536 Then
                                            minFileType = 1
                                        End If
                                        If Me.EditedCalibration.CalibrationStartAddress > 16777216 Then
                                            minFileType = 2
                                        End If
                                        If askLoadExeCustomAddressingFileType < minFileType Then
                                            askLoadExeCustomAddressingFileType = minFileType
                                        End If
                                        ' Lets the user confirm the record kind, with minFileType
                                        ' as the lower limit. The value it returns is later passed
                                        ' to SalvaBuffer as fileMetaVersion + 2, and it sets aaf5
                                        ' when a custom binary format is chosen.
                                        fileMetaVersion = DorroLio.EFIDbModule.CustomAddressSpace(ResourceStrings.AppTitle, AppState.Language, askLoadExeCustomAddressingFileType, minFileType, aaf5)
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                    ' A custom binary choice clears the path so nothing is saved
                                    ' here; OpenInRtfEditor is not called on this path.
                                    If aaf5 Then
                                        fileToOpen = "" 'siamo in lab e si è scelta un file binario custom
                                    Else
                                        Dim appendToDb As Boolean
                                        'ora però dobbiamo appendere la mappa nel caso in cui si sta giocando con un file binario associato
                                        If AppState.AppendMapMode = 1 And Me.EditedCalibration.CalibrationType <> 2 And sizeRd > 0 Then
                                            appendToDb = True
                                            If AppState.AskBeforeAppend = 1 Then
                                                Dim ret As MsgBoxResult
                                                ret = AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 91, New String() {vbNewLine & CalneZa.FileModule.GetFileWithoutExt(fileToOpen)})
                                                appendToDb = (ret = MsgBoxResult.Yes)
                                            End If
                                            If appendToDb Then
                                                Dim c_Calibration_ElfObject_TabName As String = ""
                                                Dim c_Calibration_ElfObject_TabVers As String = ""
                                                Dim c_Calibration_ElfObject_TabDate As String = ""
                                                ' Writes the file name (without extension) into the
                                                ' version-string area of the buffer, limited to
                                                ' sizeRd bytes at indirizzoAbsRd; the three name
                                                ' parts it returns are not used here.
                                                CalneZa.ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(CalneZa.FileModule.GetFileWithoutExt(fileToOpen), sizeRd, indirizzoAbsRd, buffer, c_Calibration_ElfObject_TabName, c_Calibration_ElfObject_TabVers, c_Calibration_ElfObject_TabDate)
                                            End If
                                        Else
                                            appendToDb = False
                                        End If

                                        Dim IsHexNumber As Boolean = False
                                        ' Rows of MemoryMap for this type are taken in table order
                                        ' and indexed by the 1-based calibration index, so index 2
                                        ' reads the second row. With too few rows, IsHexNumber
                                        ' stays False.
                                        Dim r() As DataRow = d.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(Me.EditedCalibration.CalibrationType)))
                                        If r.Length >= Me.EditedCalibration.CalibrationIndex1based Then
                                            IsHexNumber = CBool(r(EditedCalibration.CalibrationIndex1based - 1)("Binary_Format"))
                                        End If

                                        Dim cFRAZZA As String = ""
                                        ' cFRAZZA receives the failure text that message 225
                                        ' shows. A failed save clears the path, so the notes step
                                        ' is skipped as well.
                                        If Not (TalvaLor.CalibrationModule.SalvaBuffer(EditedCalibration.CalibrationStartAddress, fileToOpen, buffer, fileMetaVersion + 2, IsHexNumber, devName, New String(EditedCalibration.Descriptor).Trim, cFRAZZA)) Then
                                            AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 225, New String() {cFRAZZA})
                                            fileToOpen = ""
                                        Else
                                            FileOpener.AddToRecent(fileToOpen)
                                        End If

                                        Dim k As New OggettoDescrittoreClass
                                        ' Fills k with the checksum position, length and type, or
                                        ' sets it to Nothing, which skips the whole checksum
                                        ' check.
                                        LoadCalibrationDescriptor(d, BaseName, k)
                                        Dim cs1(-1) As Byte
                                        If Not (k Is Nothing) Then
                                            Dim cse As New CheckSumProvider.CheckSum()
                                            Dim CheckSum_Chk1_ok As Boolean
                                            Dim cke As Integer
                                            ' Computes the checksum of the kind in SubType over
                                            ' the buffer from byte_inizio; cke receives a code
                                            ' shown in message 95 on failure.
                                            CheckSum_Chk1_ok = cse.CalculateCheckSum(CType(k.SubType, CheckSumProvider.CheckSum.CheckSumTypeId), buffer, k.byte_inizio.QByte, cs1, cke)

                                            If CheckSum_Chk1_ok Then
                                                Dim cke_buf As Integer = 0
                                                If cs1.Length = 2 Then
                                                    ' Two checksum bytes are read low byte first: bytes
                                                    ' {0x34, 0x12} give 0x34 + 0x12 * 256 = 4660. Other
                                                    ' lengths leave the value at 0.
                                                    cke_buf = cs1(0) + (cs1(1) * 256)
                                                End If
                                                ' Byte order is flipped on devices whose LSBMSB flag
                                                ' is False; cke_buf was taken before this flip,
                                                ' cke_tab below is taken after the stored bytes are
                                                ' flipped.
                                                If Not (AppState.Devices(0).ECTCommObj.DevIDVAR(BaseName).LSBMSB) Then
                                                    Array.Reverse(cs1)
                                                End If
                                                Dim cs2(UBound(cs1)) As Byte
                                                ' Reads the checksum bytes already stored in the
                                                ' buffer, sized like cs1, from the descriptor's
                                                ' position and length.
                                                Call CalneZa.ECTCalibrationMethods.LeggiCheckSumBufferTabella(buffer, cs2, k.lunghezza_in_bytes.QByte, k.byte_inizio.QByte)
                                                If Not (AppState.Devices(0).ECTCommObj.DevIDVAR(BaseName).LSBMSB) Then
                                                    Array.Reverse(cs2)
                                                End If
                                                Dim cke_tab As Integer = 0
                                                If cs2.Length = 2 Then
                                                    cke_tab = cs2(0) + (cs2(1) * 256)
                                                End If
                                                ' Only a mismatch leads to message 92, which
                                                ' defaults to No; matching values leave the saved
                                                ' file as it is.
                                                Dim ProceedAggiornaCKEITAB As Boolean = (cke_buf <> cke_tab)
                                                If ProceedAggiornaCKEITAB Then
                                                    Dim ret As MsgBoxResult
                                                    ret = AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 92, New String() {vbNewLine & CalneZa.FileModule.GetFileWithoutExt(fileToOpen)})
                                                    ProceedAggiornaCKEITAB = (ret = MsgBoxResult.Yes)
                                                End If
                                                If ProceedAggiornaCKEITAB Then
                                                    ' Writes the computed checksum into the buffer and
                                                    ' saves again, so on success the file is written
                                                    ' twice and added to the recent list twice.
                                                    CalneZa.ECTCalibrationMethods.AggiornaCheckSumBufferTabella(buffer, cs1, k.lunghezza_in_bytes.QByte, k.byte_inizio.QByte)
                                                    cFRAZZA = ""
                                                    If Not (TalvaLor.CalibrationModule.SalvaBuffer(EditedCalibration.CalibrationStartAddress, fileToOpen, buffer, fileMetaVersion + 2, IsHexNumber, devName, New String(EditedCalibration.Descriptor).Trim, cFRAZZA)) Then
                                                        AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 225, New String() {cFRAZZA})
                                                        fileToOpen = ""
                                                    Else
                                                        FileOpener.AddToRecent(fileToOpen)
                                                    End If
                                                End If
                                            Else
                                                ' Message 95 reports a checksum that could not be
                                                ' computed, with the code from CalculateCheckSum.
                                                AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.Critical, 95, New String() {CStr(cke)})
                                            End If
                                        End If
                                        ' After a failed save the path is "", which has no
                                        ' extension, so OpenInRtfEditor returns at once.
                                        OpenInRtfEditor(fileToOpen)
                                    End If
                                Else
                                    System.Windows.Forms.Application.DoEvents()
                                End If
                            End If
                        End If
                    End If
                    AppState.UpdateConnectionStatus(True)
                End If
                d.Dispose()
            End Sub

            ''' <summary>
            ''' For XML calibration files, lets the user edit the session's RTF notes in the
            ''' external MelvaFen tool. The notes are written to a temporary .RTF, the tool runs on
            ''' it, and changed text is stored base64-encoded in the Notes column of the file's CDFA
            ''' table. Other extensions return with no effect.
            ''' </summary>
            Public Sub OpenInRtfEditor(ByVal fileToOpen As String)
                Dim fileExt As String = System.IO.Path.GetExtension(fileToOpen)
                ' The match is case-sensitive, so a file saved as ".tabx" is skipped.
                Select Case fileExt
                    Case ".TABX", ".ECFX", ".LRNX"
                    Case Else
                        Exit Sub
                End Select
                Dim p As String = CalneZa.EvneZa.Directory_Base_ECT()
                p = p & "\Bin\MelvaFen.exe"
                ' Nothing happens unless the tool exists under the ECT base directory's Bin folder
                ' and the user answers Yes to message 230.
                If IO.File.Exists(p) Then
                    Dim asd As MsgBoxResult = 0
                    asd = AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 230, Nothing)
                    If asd = MsgBoxResult.Yes Then
                        'carico i dati dal file
                        Dim dss As New DataSet
                        ' The file is read in full before the tool runs; the first row of its CDFA
                        ' table receives the notes.
                        dss.ReadXml(fileToOpen)
                        Dim c As DataTable = dss.Tables.Item("CDFA")

                        'mi inventa un file vuoto dentro /temp
                        Dim tempFileName As String = ""
                        Try
                            ' GetTempFileName creates an empty file. It is deleted and only its
                            ' unique name is reused with an .RTF extension. If any step throws,
                            ' tempFileName may stay "" and the edit is skipped.
                            tempFileName = System.IO.Path.GetTempFileName
                            System.IO.File.Delete(tempFileName)
                            tempFileName = System.IO.Path.GetDirectoryName(tempFileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(tempFileName) & ".RTF"
                        Catch ex As Exception
                        End Try
                        If tempFileName <> "" Then
                            Try
                                ' Seeds the temporary file with the current notes so the tool
                                ' opens on them.
                                IO.File.WriteAllText(tempFileName, Me.RtfNotes)
                                CalneZa.ProcessAndWindowModule.ExecProcess(CalneZa.EvneZa.Directory_Base_ECT() & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & tempFileName & """", True)
                                ' The result is read back right after ExecProcess returns, and the
                                ' temporary file is deleted.
                                Dim s2 As String = System.IO.File.ReadAllText(tempFileName)
                                System.IO.File.Delete(tempFileName)
                                ' Unchanged text leaves the calibration file untouched.
                                If s2 <> Me.RtfNotes Then
                                    Dim rwX As DataRow = c.Rows.Item(0)
                                    ' Text is converted to code page 1252 bytes, then base64, so
                                    ' only ASCII characters go into the XML.
                                    rwX.Item("Notes") = System.Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(s2)) 'go base64 per aggirare problemi encoding file
                                    ' WriteSchema keeps the table schema in the rewritten file so
                                    ' the columns read back with their types.
                                    dss.WriteXml(fileToOpen, System.Data.XmlWriteMode.WriteSchema)
                                    Me.RtfNotes = s2
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        dss.Dispose()
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Shows the save dialog until the user picks a valid file name or cancels, and returns
            ''' the chosen path or "". Unless the type is 2 or n is 0, the name is capped at n
            ''' characters; it may use only letters, digits, space, '-' and '_'. A dialog that is
            ''' not cancelled stores its folder for next time.
            ''' </summary>
            Public Function AskSaveFilePath(ByVal TabName As String, ByVal Extension As String, ByVal n As Integer) As String
                AskSaveFilePath = ""
                Dim nrw As Integer = n

                ' The suggested name is fitted to n characters: with n = 8, "MYTABLE12345" becomes
                ' "MYTABLE1" and "ABC" stays "ABC" after trimming the padding.
                If EditedCalibration.CalibrationType = 2 Or n = 0 Then
                    TabName = ""
                Else
                    TabName = Trim(Left(TabName & Space(nrw), nrw))
                End If
                ' Opens in the folder saved in the "Editor"/"Path" setting by the last run of this
                ' dialog.
                Dim p As String = AppState.SharedData.Carica_Settaggi(AppState.RemoteManager, AppState.SettingsFile, "Editor", "Path", False)
                ' Seeds the dialog with the fitted name; SalvaFile writes the chosen path back
                ' through this ByRef function result.
                AskSaveFilePath = TabName

                Dim typeAndSubType As String = ""
                Select Case EditedCalibration.CalibrationType
                    Case 1
                        typeAndSubType = "Main calibration file (*.TAB)|*.TAB"
                        If CalibrationEditorModule.UseXmlFormats Then
                            typeAndSubType = typeAndSubType & "|XML Main calibration file (*.TABX)|*.TABX"
                        End If
                    Case 2
                        typeAndSubType = "Learn calibration file (*.LRN)|*.LRN"
                        If CalibrationEditorModule.UseXmlFormats Then
                            typeAndSubType = typeAndSubType & "|XML Learn calibration file (*.LRNX)|*.LRNX"
                        End If
                    Case 3
                        typeAndSubType = "Setup calibration file (*.ECF)|*.ECF"
                        If CalibrationEditorModule.UseXmlFormats Then
                            typeAndSubType = typeAndSubType & "|XML Setup calibration file (*.ECFX)|*.ECFX"
                        End If
                End Select

                ' The extra filters for other binary and S-record formats follow the type-specific
                ' ones, so the type-specific filter comes first.
                typeAndSubType = typeAndSubType & CalneZa.ECTConst.filtroAltreCalibrazioniBin
                typeAndSubType = typeAndSubType & CalneZa.ECTConst.filtroAltreCalibrazioniSxx_Save

                Dim DialogTitle As String = ""
                If EditedCalibration.CalibrationType = 2 Or n = 0 Then
                    DialogTitle = ResourceStrings.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE")
                Else
                    ' When the length is capped, the title shows the allowed range, such as "
                    ' (1->8)" for n = 8.
                    DialogTitle = ResourceStrings.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & " (1->" & Trim(Str(nrw)) & ")"
                End If
                Dim TabNameTrim As String
                ' Each rejected name reopens the dialog from the folder just used; only cancel,
                ' refusing an overwrite or a valid name ends the loop.
                Do
                    ' Cancelling returns "" without saving the folder setting.
                    If Not CalneZa.DialogModule.SalvaFile(My.Forms.MainWindow, AskSaveFilePath, DialogTitle, TabName, Replace(Extension, ".", ""), typeAndSubType, p, False) Then Return ""

                    TabNameTrim = CalneZa.FileModule.GetFileWithoutExt(AskSaveFilePath)
                    p = System.IO.Path.GetDirectoryName(AskSaveFilePath)
                    Dim nameOk As Boolean
                    ' Type 2 and n = 0 only need a non-empty name; other types also need at most n
                    ' characters.
                    If (EditedCalibration.CalibrationType = 2 Or n = 0) Then
                        nameOk = Len(TabNameTrim) > 0
                    Else
                        nameOk = Len(TabNameTrim) > 0 And Len(TabNameTrim) <= nrw
                    End If
                    If nameOk Then
                        ' The name passes when caratteri_proibiti returns False for this set of
                        ' allowed characters; otherwise the dialog opens again.
                        If Not (CalneZa.StringModule.caratteri_proibiti(TabNameTrim, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_")) Then
                            ' An existing file is overwritten only after a Yes to message 25,
                            ' which defaults to No; No returns "".
                            If IO.File.Exists(AskSaveFilePath) Then
                                If AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, New String() {AskSaveFilePath}) <> MsgBoxResult.Yes Then
                                    Return ""
                                End If
                                Exit Do
                            Else
                                Exit Do
                            End If
                        End If
                    End If
                Loop
                ' Saves the chosen folder as the default for the next call.
                AppState.SharedData.Salva_Settaggi(AppState.RemoteManager, AppState.SettingsFile, "Editor", "Path", p, False, False)

                Return AskSaveFilePath
            End Function

            ''' <summary>
            ''' Creates all four per-client GUID lists and an empty history, so callers can index
            ''' ClientGuids and UndoHistory without null checks.
            ''' </summary>
            Public Sub New()
                For cdx As Integer = 0 To ClientGuids.Length - 1
                    ClientGuids(cdx) = New List(Of String)
                Next
                UndoHistory = New List(Of ByteSnapshot)
                UndoPosition = 0
                Me.IsDirty = False
                Me.RtfNotes = ""
            End Sub
        End Class

        ''' <summary>
        ''' Returns the smallest Index from 1 to 1000 not held by any session, so freed numbers are
        ''' reused: with indexes 1, 2 and 4 in use it returns 3. If all 1000 are taken, the loop
        ''' ends and the function returns 0.
        ''' </summary>
        Public Function FindFreeIndex() As Integer
            Dim n As Integer
            n = 1
            Do
                Dim exist As Boolean = False
                Dim itm As CalibrationEditSession = Nothing
                For Each itm In EditSessions
                    If itm.EditedCalibration.Index = n Then exist = True : Exit For
                Next
                If Not (exist) Then
                    Return n
                End If
                n = n + 1
            Loop While n <= 1000
        End Function

        ''' <summary>
        ''' Records that a client has opened a calibration for editing. The client's GUID is added
        ''' to the matching session, or a new session is created with a start tick and a free index,
        ''' and the menu is refreshed.
        ''' </summary>
        Public Sub RegisterEdit(ByVal CA As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
            If CA.ECTModifierClientID = 1 Then
                'questo ECT ha modificato il metadata, quindi sistemo tutto alla prossima send_all
                Exit Sub
            End If

            Dim s As String = ""
            ' Assigning the number 1000 to a string gives "1000"; the debug line reads "1000;
            ' GUID; device; descriptor".
            s = 1000
            s = s & "; " & New String(CA.ECTObjectGUID).Trim
            s = s & "; " & New String(CA.FullDeviceName).Trim
            s = s & "; " & New String(CA.Descriptor).Trim
            CalneZa.MessageModule.SendDebugMessage(1, s)

            ' Payloads without a device name or with calibration index 0 are logged but not
            ' tracked.
            If New String(CA.FullDeviceName).Trim = "" Or CA.CalibrationIndex1based = 0 Then Exit Sub

            Dim openCalib As Boolean = False
            Dim itm As CalibrationEditorModule.CalibrationEditSession = Nothing
            For Each itm In CalibrationEditorModule.EditSessions
                ' Sessions are matched by UguaglianzaDatiEditazioneCalibrazione, not by menu key;
                ' the first match takes the GUID.
                Dim d As Boolean = CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(itm.EditedCalibration, CA)
                If d Then
                    ' Duplicates are not added, so registering the same GUID twice leaves one
                    ' entry and does not inflate GetPendingCount.
                    If Not (itm.ClientGuids(CA.ECTModifierClientID).Contains(New String(CA.ECTObjectGUID))) Then
                        itm.ClientGuids(CA.ECTModifierClientID).Add(New String(CA.ECTObjectGUID))
                    End If
                    ' The notification fires for each registration, including repeats for a known
                    ' session.
                    SessionNotifier.NotifySessionOpened(itm)
                    openCalib = True
                    Exit For
                End If
            Next

            If Not (openCalib) Then
                Dim v As New CalibrationEditorModule.CalibrationEditSession
                v.EditedCalibration = CA
                ' The session keeps the caller's payload object as its EditedCalibration, so
                ' StartTick and Index are written into that same object.
                v.EditedCalibration.StartTick = My.Computer.Clock.TickCount
                v.EditedCalibration.Index = FindFreeIndex()
                v.ClientGuids(CA.ECTModifierClientID).Add(New String(CA.ECTObjectGUID))
                CalibrationEditorModule.EditSessions.Add(v)
                SessionNotifier.NotifySessionOpened(v)
                Dim s2 As String = BuildMessage(v, "MSG100")
                TraceMessage(s2)
            Else
                ' After a match the loop has already added the GUID, so this second check finds it
                ' present and adds nothing.
                If Not (itm.ClientGuids(CA.ECTModifierClientID).Contains(New String(CA.ECTObjectGUID))) Then
                    itm.ClientGuids(CA.ECTModifierClientID).Add(New String(CA.ECTObjectGUID))
                End If
            End If

            ' Runs on every tracked registration so a new session gets its menu entry at once.
            RefreshMenu()

        End Sub

        ''' <summary>
        ''' Fills the named MsgBox text template with device name, type name, descriptor and 1-based
        ''' index, in that order.
        ''' </summary>
        Public Function BuildMessage(ByVal v As CalibrationEditorModule.CalibrationEditSession, ByVal msg As String) As String
            Dim FNF_s() As String = {New String(v.EditedCalibration.FullDeviceName).Trim, CalneZa.ECTCalibrationMethods.CalibrationTypeName(v.EditedCalibration.CalibrationType), New String(v.EditedCalibration.Descriptor).Trim, CStr(v.EditedCalibration.CalibrationIndex1based).Trim}
            Dim ret As String = AppState.GetMessageText("MsgBox", msg, FNF_s)
            Return ret
        End Function

        Private Sub TraceMessage(ByVal msg As String)
        End Sub

        ''' <summary>
        ''' Makes the menu match EditSessions: it hides the menu when no session exists and shows it
        ''' when at least one does, then removes stale entries and adds missing ones. Matching is by
        ''' GetMenuKey against each item's Tag.
        ''' </summary>
        Public Sub RefreshMenu()
            If EditSessions.Count = 0 Then
                If AppState.CalibrationMenuVisible Then
                    AppState.CalibrationMenuVisible = False
                    My.Forms.MainWindow.CalibrationsBeingEdited.Visible = False
                    My.Forms.MainWindow.Refresh()
                    AppState.RefreshLayout(My.Forms.MainWindow)
                End If
                My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.Clear()
            Else
                If Not (AppState.CalibrationMenuVisible) Then
                    AppState.CalibrationMenuVisible = True
                    My.Forms.MainWindow.CalibrationsBeingEdited.Visible = True
                    My.Forms.MainWindow.Refresh()
                    AppState.RefreshLayout(My.Forms.MainWindow)
                End If

                'tolgo le voci di menu delle calibrazioni non più in editazione
                Dim cdx As Integer
                ' At most one stale entry is removed per call, because the loop exits right after
                ' a removal; that exit also keeps the changed item count from being indexed past
                ' its end.
                For cdx = 0 To My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.Count - 1
                    Dim tg As String = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx), ToolStripMenuItem).Tag
                    Dim itemFound As Boolean = False
                    For Each itm As CalibrationEditSession In EditSessions
                        Dim CalName As String = itm.GetMenuKey
                        If CalName = tg Then
                            itemFound = True
                            Exit For
                        End If
                    Next
                    If Not (itemFound) Then
                        My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.RemoveAt(cdx)
                        Exit For
                    End If
                Next

                'aggiungo le voci di menu delle calibrazioni nuove
                For Each itm As CalibrationEditSession In EditSessions
                    Dim CalName As String = itm.GetMenuKey
                    Dim itemFound As Boolean = False
                    For cdx2 As Integer = 0 To My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.Count - 1
                        Dim tg As String = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).Tag
                        If tg = CalName Then
                            itemFound = True
                            Exit For
                        End If
                    Next
                    If Not (itemFound) Then
                        Dim mi As New ToolStripMenuItem
                        ' The label is the key followed by the pending count in brackets, such as
                        ' "KEY[2]". The count is set only when the item is created.
                        mi.Text = CalName & "[" & CStr(itm.GetPendingCount()).Trim & "]"
                        mi.Tag = CalName
                        mi.ToolTipText = mi.Tag
                        mi.Visible = True
                        mi.BackColor = Color.Gold
                        My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.Add(mi)
                        RebuildSessionMenu(itm)
                    End If
                Next
            End If
            AppState.RefreshToolbar()
        End Sub

        ''' <summary>
        ''' Records that a client has closed an edit. Its GUID is dropped from the matching session,
        ''' the password is restored unless skipPasswordRestore is True, and the session is removed
        ''' once no pending GUIDs remain. Only the first matching session is touched.
        ''' </summary>
        Public Sub UnregisterEdit(ByVal CA As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal skipPasswordRestore As Boolean)
            If CA.ECTModifierClientID = 1 Then
                Exit Sub
            End If

            Dim s As String
            If Not (skipPasswordRestore) Then
                ' The debug prefix tells the two modes apart: "1100" when the password is
                ' restored, "1150" when that step is skipped.
                s = 1100
            Else
                s = 1150
            End If
            s = s & "; " & New String(CA.ECTObjectGUID).Trim
            s = s & "; " & New String(CA.FullDeviceName).Trim
            s = s & "; " & New String(CA.Descriptor).Trim
            CalneZa.MessageModule.SendDebugMessage(1, s)

            If New String(CA.FullDeviceName).Trim = "" Or CA.CalibrationIndex1based = 0 Then Exit Sub

            For Each itm As CalibrationEditSession In EditSessions
                If CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(itm.EditedCalibration, CA) Then
                    If itm.ClientGuids(CA.ECTModifierClientID).Contains(New String(CA.ECTObjectGUID)) Then
                        itm.ClientGuids(CA.ECTModifierClientID).Remove(New String(CA.ECTObjectGUID))
                    End If
                    If Not (skipPasswordRestore) Then
                        ' RestoreDevicePassword does nothing while other GUIDs remain in lists 2
                        ' or 3, so only the last departing client triggers the write-back and
                        ' password reset.
                        itm.RestoreDevicePassword()
                    End If
                    If itm.GetPendingCount() = 0 Then
                        TraceMessage(BuildMessage(itm, "MSG101"))
                        ' Removing inside For Each is followed at once by Exit For, so the
                        ' enumerator is never advanced over the changed list.
                        EditSessions.Remove(itm)
                    End If
                    Exit For
                End If
            Next

            RefreshMenu()
        End Sub

        ''' <summary>
        ''' Drops every pending GUID of one client ID from all sessions, restoring passwords and
        ''' removing sessions left with nothing pending.
        ''' </summary>
        Public Sub ClearClientEdits(ByVal clientId As Integer)
            Dim f As Boolean = False
            ' Each removal restarts the scan from the start, since the list changed under the For
            ' Each; the loop ends after a full pass removes nothing.
            Do
                f = False
                For Each itm As CalibrationEditSession In EditSessions
                    If itm.ClientGuids(clientId).Count > 0 Then
                        itm.ClientGuids(clientId).Clear()
                        itm.RestoreDevicePassword()
                        If itm.GetPendingCount() = 0 Then
                            TraceMessage(BuildMessage(itm, "MSG101"))
                            EditSessions.Remove(itm)
                            RefreshMenu()
                            f = True
                            Exit For
                        End If
                    End If
                Next
            Loop While f
        End Sub

        ''' <summary>
        ''' Marks every matching session clean and discards its whole undo history, then rebuilds
        ''' its submenu so the undo and redo items disappear. Unlike UnregisterEdit, it keeps
        ''' scanning after a match.
        ''' </summary>
        Public Sub ResetSessionChanges(ByVal CA As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
            If New String(CA.FullDeviceName).Trim = "" Or CA.CalibrationIndex1based = 0 Then Exit Sub

            For Each itm As CalibrationEditSession In EditSessions
                If CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(itm.EditedCalibration, CA) Then
                    If itm.IsDirty Then
                        itm.IsDirty = False
                    End If
                    itm.UndoHistory.Clear()
                    itm.UndoPosition = 0
                    RebuildSessionMenu(itm)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Menu handler: finds the session whose key equals the clicked item's Tag and undoes one
        ''' step. No match does nothing.
        ''' </summary>
        Public Sub OnUndoClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim tg As String = CType(sender, ToolStripMenuItem).Tag
            For cdx As Integer = 0 To EditSessions.Count - 1
                Dim itm As CalibrationEditSession = EditSessions(cdx)
                Dim CalName As String = itm.GetMenuKey
                If CalName = tg Then
                    itm.ApplyHistoryStep(True)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Menu handler for the save item: exports the session whose key matches the clicked item's
        ''' Tag.
        ''' </summary>
        Public Sub OnSessionOpenClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim tg As String = CType(sender, ToolStripMenuItem).Tag
            Dim selected As CalibrationEditSession = Nothing
            For cdx As Integer = 0 To EditSessions.Count - 1
                Dim itm As CalibrationEditSession = EditSessions(cdx)
                Dim CalName As String = itm.GetMenuKey
                If CalName = tg Then
                    selected = itm
                    Exit For
                End If
            Next
            If selected Is Nothing Then Return
            selected.ExportCalibrationToFile()
        End Sub

        ''' <summary>
        ''' Reads datasize bytes through ReadMemoryBlock and returns them in a 0-based array. With
        ''' datasize 0 it returns True and leaves buffer as the caller passed it.
        ''' </summary>
        Public Function ReadCalibrationBytes(ByVal devBaseName As String, ByVal startAddress As UInt64, ByVal datasize As Integer, ByRef buffer() As Byte) As Boolean
            Dim readOk As Boolean
            If datasize = 0 Then
                readOk = True
            Else
                Dim datiLetti(datasize) As Byte
                readOk = ReadMemoryBlock(devBaseName, startAddress, datasize, True, datiLetti)
                ReDim buffer(datasize - 1)
                ' Shifts from base 1 to base 0: for datasize 4, slots 1 to 4 of datiLetti become
                ' buffer(0) to buffer(3).
                Array.ConstrainedCopy(datiLetti, 1, buffer, 0, datasize)
            End If
            Return readOk
        End Function

        ''' <summary>
        ''' Menu handler: finds the session whose key equals the clicked item's Tag and redoes one
        ''' step.
        ''' </summary>
        Public Sub OnRedoClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim tg As String = CType(sender, ToolStripMenuItem).Tag
            For cdx As Integer = 0 To EditSessions.Count - 1
                Dim itm As CalibrationEditSession = EditSessions(cdx)
                Dim CalName As String = itm.GetMenuKey
                If CalName = tg Then
                    itm.ApplyHistoryStep(False)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds or updates the submenu of one session's menu entry. The layout is save item at
        ''' index 0, then, only when the history has entries, a separator at 1, undo at 2 and redo
        ''' at 3. Undo and redo show their counts and are disabled when nothing can be undone or
        ''' redone.
        ''' </summary>
        Public Sub RebuildSessionMenu(ByVal iem As CalibrationEditorModule.CalibrationEditSession)
            ' Item visibility follows the connection: connected shows the items and refreshes the
            ' status, disconnected hides them.
            Dim connected As Boolean = AppState.TryConnect()
            If connected Then
                UndoMenuSettings.SetItemsVisible(True)
                AppState.UpdateConnectionStatus(connected)
            Else
                UndoMenuSettings.ItemsVisible = False
            End If

            'riconnetto l'evento che abilita o disabilita la voce dl menu in base al nome del tab selezionato

            Dim itemFound As Boolean = False
            Dim cdx2 As Integer
            ' After the loop cdx2 holds the matching entry's position, used for the rest of the
            ' method; without a match the method returns.
            For cdx2 = 0 To My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems.Count - 1
                Dim tg As String
                tg = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).Tag
                Dim CalName As String
                CalName = iem.GetMenuKey
                If CalName = tg Then
                    itemFound = True
                    Exit For
                End If
            Next

            If Not (itemFound) Then
                Exit Sub
            End If

            ' These fixed positions are the submenu layout that the undo and redo paths below rely
            ' on.
            Dim ii_SAVECALIBRATION As Integer
            Dim ii_CHECKBOX As Integer
            Dim ii_UNDO As Integer
            Dim ii_REDO As Integer
            ii_SAVECALIBRATION = 0
            ii_CHECKBOX = 1
            ii_UNDO = 2

            ii_REDO = 3

            ' The save item and its click handler are added only when the submenu is empty, so the
            ' handler is attached once per entry.
            If CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Count = 0 Then

                'aggiungo le voci di menu vuote se necessario
                CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Add(ResourceStrings.GetMenuText("MainMenuForm", "BARMENU_SAVECALIBRATION", Nothing))
                CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_SAVECALIBRATION).Tag = iem.GetMenuKey
                CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_SAVECALIBRATION).Visible = UndoMenuSettings.ItemsVisible

                AddHandler CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_SAVECALIBRATION).Click, AddressOf OnSessionOpenClick
            Else
                CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_SAVECALIBRATION).Visible = UndoMenuSettings.ItemsVisible
            End If

            ' With no history the undo cursor is forced to 0 and the redo, undo and separator
            ' items are removed from the highest index down, so earlier positions stay valid.
            ' Exceptions during removal are ignored.
            If iem.UndoHistory.Count = 0 Then
                iem.UndoPosition = 0

                Try
                    If CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Count > ii_REDO Then
                        CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.RemoveAt(ii_REDO)
                    End If
                    If CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Count > ii_UNDO Then
                        CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.RemoveAt(ii_UNDO)
                    End If
                    If CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Count > ii_CHECKBOX Then
                        CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.RemoveAt(ii_CHECKBOX)
                    End If
                Catch ex As Exception
                End Try
            Else
                'separatore fra la voce di salvataggio e undo..evito di aggiungerlo più volte...
                If CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Count = 1 Then 'aggiungo separatore, elemento undo, elemento redo

                    ' Runs only when just the save item exists, so the separator and handlers are
                    ' added once; later calls only change the texts below.
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Add(New ToolStripSeparator())

                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_CHECKBOX).Visible = UndoMenuSettings.ItemsVisible
                    ' The undo label shows how many steps can be undone, that is UndoPosition.
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Add("undo: " & iem.UndoPosition)
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Tag = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).Tag
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).ToolTipText = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Tag
                    AddHandler CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Click, AddressOf OnUndoClick

                    ' "&" binds more loosely than "-", so Count - UndoPosition is computed first:
                    ' with 5 entries and position 3 the label reads "redo: 2".
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems.Add("redo: " & iem.UndoHistory.Count - iem.UndoPosition)

                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Tag = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).Tag
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).ToolTipText = CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Tag
                    AddHandler CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Click, AddressOf OnRedoClick

                Else
                    ' Existing items are updated in place; their Tag and handlers were set when
                    ' they were created.
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_CHECKBOX).Visible = UndoMenuSettings.ItemsVisible
                    'voce number 2 del sottomenu è undo
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Text = "undo: " & iem.UndoPosition
                    'voce number 3 del sottomenu è redo
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Text = "redo: " & iem.UndoHistory.Count - iem.UndoPosition
                End If

                ' Undo is disabled at position 0, where no applied step remains.
                If iem.UndoPosition = 0 Then
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Enabled = False
                Else
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_UNDO).Enabled = True
                End If

                ' Redo is disabled when the cursor is at the end of the history.
                If iem.UndoHistory.Count - iem.UndoPosition = 0 Then
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Enabled = False
                Else
                    CType(My.Forms.MainWindow.CalibrationsBeingEdited.DropDownItems(cdx2), ToolStripMenuItem).DropDownItems(ii_REDO).Enabled = True
                End If

            End If

        End Sub

        ''' <summary>
        ''' Applies a change notification to the matching session. It marks the session dirty,
        ''' records the client's GUID, adds a history step when f is not Nothing, copies the payload
        ''' fields and republishes the session. A notification with no matching session is ignored.
        ''' </summary>
        Public Sub UpdateSession(ByVal e As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal f() As CalneZa.EvneZa.ModifiedByteInfo)
            If e.ECTModifierClientID = 1 Then
                'questo ECT ha modificato il metadata, quindi sistemo tutto alla prossima send_all
                Exit Sub
            End If

            If New String(e.FullDeviceName).Trim = "" Or e.CalibrationIndex1based = 0 Then Exit Sub

            Dim openCalib As Boolean = False
            Dim itm As CalibrationEditorModule.CalibrationEditSession = Nothing
            For Each itm In CalibrationEditorModule.EditSessions
                Dim d As Boolean = CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(itm.EditedCalibration, e)
                If d Then
                    itm.IsDirty = True

                    If Not (itm.ClientGuids(e.ECTModifierClientID).Contains(New String(e.ECTObjectGUID))) Then
                        itm.ClientGuids(e.ECTModifierClientID).Add(New String(e.ECTObjectGUID))
                    End If

                    ' A Nothing byte list updates the payload without adding a history step.
                    If Not (f Is Nothing) Then
                        ' A new edit discards the redo tail. At position 0 the whole history goes;
                        ' with Count 3 and position 1, RemoveRange(1, 2) keeps only the first
                        ' entry.
                        If itm.UndoPosition = 0 Then
                            itm.UndoHistory.Clear()
                        Else
                            If itm.UndoHistory.Count > itm.UndoPosition Then
                                itm.UndoHistory.RemoveRange(itm.UndoPosition, itm.UndoHistory.Count - itm.UndoPosition)
                            End If
                        End If
                        Dim cam As New CalibrationEditorModule.ByteSnapshot(f)
                        itm.UndoHistory.Add(cam)
                        ' The cursor moves to the end, so the new step is the next undo and redo
                        ' is empty.
                        itm.UndoPosition = itm.UndoHistory.Count

                        RebuildSessionMenu(itm)
                    End If

                    ' Fields are copied one by one into the stored payload. Index and StartTick
                    ' are left as they are, so the menu key and the session's identity stay the
                    ' same.
                    itm.EditedCalibration.ECTObjectGUID = e.ECTObjectGUID
                    itm.EditedCalibration.ChangedMemoryAreaStartAddress = e.ChangedMemoryAreaStartAddress
                    itm.EditedCalibration.ChangedMemoryAreaSize = e.ChangedMemoryAreaSize
                    itm.EditedCalibration.FullDeviceName = e.FullDeviceName
                    itm.EditedCalibration.CalibrationType = e.CalibrationType
                    itm.EditedCalibration.Descriptor = e.Descriptor
                    itm.EditedCalibration.CalibrationIndex1based = e.CalibrationIndex1based

                    itm.EditedCalibration.CalibrationStartAddress = e.CalibrationStartAddress
                    itm.EditedCalibration.CalibrationSize = e.CalibrationSize

                    itm.EditedCalibration.DD_ByteUpdateDelay = e.DD_ByteUpdateDelay
                    itm.EditedCalibration.DD_PageSize = e.DD_PageSize

                    itm.EditedCalibration.ECTModifierClientID = e.ECTModifierClientID

                    SessionNotifier.NotifySessionChanged(itm)
                    openCalib = True
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clears lists 2 and 3 of every session, restores each device password (now allowed, since
        ''' the pending count is zero) and empties EditSessions. The menu is not refreshed here.
        ''' </summary>
        Public Sub ClearAllSessions()
            Dim f As Boolean = False
            Do
                f = False
                ' Each pass handles and removes only the first session, then restarts, so the list
                ' is never enumerated after a change; the loop ends once it is empty.
                For Each one As CalibrationEditorModule.CalibrationEditSession In CalibrationEditorModule.EditSessions
                    one.ClientGuids(2).Clear()
                    one.ClientGuids(3).Clear()
                    one.RestoreDevicePassword()
                    CalibrationEditorModule.EditSessions.Remove(one)
                    f = True
                    Exit For
                Next
            Loop While f
        End Sub

        ''' <summary>
        ''' Reads datasize bytes from device memory into DatiLetti as a base-1 array (slot 0
        ''' unused), in fixed-size segments. It returns False on a zero or negative size, on a
        ''' failed device call, or when a segment returns a length other than the one asked for; on
        ''' failure DatiLetti is not reassigned.
        ''' </summary>
        Public Function ReadMemoryBlock(ByVal devBaseName As String, ByVal startAddress As UInt64, ByVal datasize As Integer, ByVal leggiDaDispositivoSeVero As Boolean, ByRef DatiLetti() As Byte) As Boolean
            'crea un array grande quanto la richiesta, legge e replica i dati chiamando la IO function
            Dim deviceRequestSize As Integer
            ' Requests over 4096 bytes go out as one segment; smaller ones are split into 128-byte
            ' pieces.
            If datasize > 4096 Then
                deviceRequestSize = datasize
            Else
                deviceRequestSize = 128
            End If

            Dim rcs() As Byte
            Dim procedureOk As Boolean
            Dim ln_ReadEffective As Integer
            Dim totalRead As Integer
            Dim readBuffer(-1) As Byte

            ReadMemoryBlock = False
            ReDim rcs(1)
            If deviceRequestSize = 0 Then Exit Function
            If startAddress < 0 Or datasize <= 0 Then Exit Function
            Dim segmentSize As Integer
            segmentSize = deviceRequestSize
            Dim nSegments As Integer
            Dim lastSegmentSize As Integer
            Dim i As Integer

            ' Int truncates: for datasize 300 with 128-byte segments, nSegments is 2 and
            ' lastSegmentSize is 300 - 256 = 44.
            nSegments = CInt(Int(datasize / segmentSize))
            lastSegmentSize = datasize - (segmentSize * nSegments)

            Dim readCounter As Integer

            ReDim rcs(datasize)
            For i = 1 To nSegments
                ' The device call fills readBuffer base-1 and returns 1 on success; readBuffer is
                ' replaced on each call.
                procedureOk = AppState.Devices(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(leggiDaDispositivoSeVero, devBaseName, startAddress, segmentSize, readBuffer) = 1
                If procedureOk Then
                    ln_ReadEffective = UBound(readBuffer, 1)
                    ' UBound of a base-1 buffer equals its byte count, so a short or long reply
                    ' ends the read as a failure.
                    If ln_ReadEffective <> segmentSize Then
                        procedureOk = False
                        GoTo jumper
                    Else
                        ' Appends the segment after the bytes already read; the address moves
                        ' forward by one segment.
                        Array.ConstrainedCopy(readBuffer, 1, rcs, totalRead + 1, ln_ReadEffective)
                        totalRead = totalRead + ln_ReadEffective
                        startAddress = startAddress + segmentSize
                        readCounter = i * segmentSize
                    End If
                Else
                    GoTo jumper
                End If
            Next
            If lastSegmentSize > 0 Then
                procedureOk = AppState.Devices(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(leggiDaDispositivoSeVero, devBaseName, startAddress, lastSegmentSize, readBuffer) = 1
                If procedureOk Then
                    ln_ReadEffective = UBound(readBuffer, 1)
                    If ln_ReadEffective <> lastSegmentSize Then
                        procedureOk = False
                        GoTo jumper
                    Else
                        Array.ConstrainedCopy(readBuffer, 1, rcs, totalRead + 1, ln_ReadEffective)
                        totalRead = totalRead + ln_ReadEffective
                    End If
                Else
                    GoTo jumper
                End If
            End If

            ' The output is sized only after every segment succeeded, with totalRead + 1 slots for
            ' base-1 use.
            ReDim DatiLetti(totalRead)
            Array.ConstrainedCopy(rcs, 1, DatiLetti, 1, totalRead)

' Every failure jumps here and returns the last procedureOk, which is False on those paths.
jumper:
            ReadMemoryBlock = procedureOk

        End Function

        ''' <summary>
        ''' Checks that the calibration may be written. An empty password field in the database
        ''' passes at once. Otherwise it converts the ECU start address into the address the
        ''' password check expects, using the offset between the table-init string and the table
        ''' start for this type, and runs CheckPasswordAndApply with messages off.
        ''' </summary>
        Public Function CheckCalibrationAddress(ByVal m As DataSet, ByVal devBaseName As String, ByVal indirizzo_iniziale_ecu As UInt64, ByVal tabindex As Integer, ByVal type As Integer) As Boolean
            Dim id As String
            id = AppState.Devices(0).ECTCommObj.ContenutoCampoGetPassSt(m)
            Dim cstpp As String
            cstpp = AppState.Devices(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(m)

            Dim ret As Integer

            CheckCalibrationAddress = True
            If id = "" Then
            Else
                'trovo l'indirizzo di inizializzazione tab
                Dim adrs_init_tabstring As New CalneZa.AddressS
                ' Message 32 is shown and False returned when the table-init address cannot be
                ' resolved.
                adrs_init_tabstring = AppState.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, devBaseName, "", "", CalneZa.EvneZa.ContenutoCampoStpp(cstpp), ret)
                If Not (adrs_init_tabstring.IsOK) Then
                    AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 32, New String() {})
                    Return False
                Else
                    'prima di tutto, recupero dalla necessaria tabella del database i necessari dati statici
                    Dim rw_() As DataRow
                    ' Only the first MemoryMap row of this calibration type supplies the table
                    ' start address.
                    rw_ = m.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(type)))

                    Dim Adrs_inizioTAB As New CalneZa.AddressS 'cerco l'indirizzo dell'inizio tab
                    If rw_.Length > 0 Then
                        Adrs_inizioTAB = AppState.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(True, devBaseName, rw_(0), "XA_AMMStartAddress")
                    End If

                    Dim segm_size As Long
                    ' Distance from the table-init string to the table start. If the table starts
                    ' at 0x9000 and the string at 0x8000, segm_size is 0x1000, and an ECU start of
                    ' 0x9400 maps to 0x8400.
                    segm_size = CLng(Adrs_inizioTAB.ReadOnlyAddressValue) - CLng(adrs_init_tabstring.ReadOnlyAddressValue)

                    Dim adrs_calib As New CalneZa.AddressS
                    ' A start address below the distance would go negative, so the address is
                    ' initialised instead.
                    If indirizzo_iniziale_ecu < segm_size Then
                        adrs_calib.Initialize()
                    Else
                        adrs_calib.SetAddress(indirizzo_iniziale_ecu - segm_size)
                    End If
                    ' Messages are suppressed so the undo, redo and export paths can call this
                    ' check without prompts.
                    Return CheckPasswordAndApply(devBaseName, type, tabindex, id, adrs_calib, False)
                End If
            End If
        End Function

        ''' <summary>
        ''' Checks the table password for one calibration index and, when it passes, opens the map
        ''' with that password. A blank device name or password returns True at once. If the check
        ''' reports that the password changed, other windows are notified.
        ''' </summary>
        Public Function CheckPasswordAndApply(ByVal devBaseName As String, ByVal type As Integer, ByVal cindex As Integer, ByVal password As String, ByVal Adrs_calib As CalneZa.AddressS, Optional ByVal showMessages As Boolean = True) As Boolean
            Dim suppressUselessMessage As Boolean
            If devBaseName = "" Then Return True
            CheckPasswordAndApply = True
            If password = "" Then Exit Function
            ' Index 0 is treated as the first calibration, so both 0 and 1 check index 1.
            If cindex = 0 Then cindex = 1

            Dim passwordChanged As Boolean
            passwordChanged = False
            If AppState.CalibrationTools.Check_Parola_Tabelle(My.Forms.MainWindow.Text, True, AppState.Devices(0).ECTCommObj, devBaseName, Adrs_calib.ReadOnlyAddressValue, CShort(cindex), ResourceStrings.TextDatabase, AppState.Language, showMessages, suppressUselessMessage, passwordChanged) Then
                ' After a passed check, the result is ApriMappa's return, so a failed open still
                ' yields False.
                CheckPasswordAndApply = AppState.Devices(0).ECTCommObj.ApriMappa(devBaseName, password, cindex, True) 'associo
                If passwordChanged Then
                    ' Passes the calibration type and index to the main menu window when the check
                    ' reports a changed password.
                    CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(type, cindex, WindowMessenger.GetMainMenuWindowName())
                End If
            Else
                CheckPasswordAndApply = False
            End If
        End Function

        ''' <summary>
        ''' Offers a reset through the address in XA_ResetECUAddress of the first exportable type 3
        ''' row. After a Yes to message 78 it writes 0x10 there, reads back after 100 ms, reports
        ''' message 76 or 77, and writes 0. Without the column, an exportable row or a non-empty
        ''' value it returns silently.
        ''' </summary>
        Public Sub ResetEcuVersionAddress(ByVal fp As Form, ByVal m As DataSet, ByVal idx As Integer, ByVal devBaseName As String)
            Dim v As DataTable = m.Tables("MemoryMap")
            Dim resetColumn As String = "XA_ResetECUAddress"
            If Not (v.Columns.Contains(resetColumn)) Then Exit Sub

            Dim al() As DataRow
            ' Type 3 rows in ascending Counter order, so dao(0) below is the lowest-counter
            ' exportable row.
            al = m.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC")
            Dim bao() As DataRow = New DataRow() {} 'lettura
            Dim cbX() As DataRow = New DataRow() {} 'scrittura
            Dim dao() As DataRow = New DataRow() {} 'esportazione
            Dim nao() As DataRow = New DataRow() {} 'import
            ' Sorts the rows into read, write, export and import sets; only the export set is
            ' used.
            AppState.SharedData.ricavaInsiemi_download_upload_editable_exportable(al, 3, bao, cbX, dao, nao)
            If dao.Length = 0 OrElse IsDBNull(dao(0).Item(resetColumn)) OrElse CStr(dao(0).Item(resetColumn)) = "" Then Exit Sub
            ' Any answer other than Yes skips the reset; the work is in the Else branch.
            If AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.YesNo, 78, New String() {}) <> MsgBoxResult.Yes Then
            Else
                Dim ctw As New TalvaLor.CtrlWinClass()
                Dim temp4 As Integer
                ' Resolves the address text to an absolute address; temp4 receives the variable's
                ' size.
                ctw.VarAddressAndSize.VarSource.FullAddressProperty(True) = AppState.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, devBaseName, "", "", CStr(dao(0).Item(resetColumn)), temp4)

                If Not (ctw.VarAddressAndSize.VarSource.FullAddressProperty(True).IsOK) Then
                    ' An unresolved address shows the detailed communication error for the reset
                    ' address and writes nothing.
                    AppState.Devices(0).ECTCommObj.MessaggioProblemaComunicazione(devBaseName, ResourceStrings.TextDatabase, AppState.ErrorReporter, CalneZa.EvneZa.VoceDiDatabaseMenu(ResourceStrings.TextDatabase, "CommunicationErrorMessages", "DETAILED_ERROR_Reset_Address", AppState.Language, Nothing), False)
                Else
                    ctw.VarAddressAndSize.VarSource.VariableDesignedSize(True) = temp4

                    ctw.DbMisBasePuro_set(devBaseName)
                    Dim ECUValueA As UInt32 = &H10
                    AppState.Devices(0).ECTCommObj.WriteCAN_numero_versioni(devBaseName, ctw.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, ECUValueA, ctw.VarAddressAndSize.VarSource.VariableDesignedSize(True), AppState.Devices(0).ECTCommObj.DevIDVAR(devBaseName).LSBMSB)
                    CalneZa.TimeModule.msPause(100)
                    Dim replyBytes(-1) As Byte
                    Dim tempn As Integer
                    Dim readAddress As UInt64
                    Dim readOk As Boolean = AppState.Devices(0).ECTCommObj.SCO_ReadDataCAN(True, devBaseName, ctw.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, ctw.VarAddressAndSize.VarSource.VariableDesignedSize(True), tempn, readAddress, replyBytes)

                    ' Success is judged by the reply byte at index 2 equalling the written value
                    ' plus 0x80, here 0x10 + 0x80 = 0x90. A reply of two bytes or fewer counts as
                    ' failure.
                    If replyBytes.Length > 2 AndAlso CLng(replyBytes(2)) = CLng(ECUValueA + &H80&) Then
                        AppState.ShowMessage(fp, ResourceStrings.TextDatabase, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 76, New String() {})
                    Else
                        AppState.ShowMessage(fp, ResourceStrings.TextDatabase, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 77, New String() {})
                    End If
                    ' The variable is set back to 0 after either message.
                    ECUValueA = 0
                    AppState.Devices(0).ECTCommObj.WriteCAN_numero_versioni(devBaseName, ctw.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, ECUValueA, ctw.VarAddressAndSize.VarSource.VariableDesignedSize(True), AppState.Devices(0).ECTCommObj.DevIDVAR(devBaseName).LSBMSB)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads datasize bytes from the device's version area and turns each into a character with
        ''' Chr. It returns "" unless the device reports exactly datasize bytes read; the bytes
        ''' arrive base-1, so slots 1 to datasize are used.
        ''' </summary>
        Public Function ReadCanVersionString(ByVal devBaseName As String, ByVal startAddressAbs As UInt64, ByVal datasize As Integer) As String
            Dim ret As String
            ret = ""
            Dim c(-1) As Byte
            Dim isError As Boolean
            If AppState.Devices(0).ECTCommObj.SCO_ReadCAN_versioni(True, devBaseName, startAddressAbs, datasize, c, isError) = datasize Then
                For cdx As Integer = 1 To datasize
                    ret = ret & Chr(c(cdx))
                Next
            End If
            Return ret
        End Function

        ''' <summary>
        ''' Writes a 0-based buffer to the version area in pieces of up to maxPL bytes, waiting
        ''' byteUpdateDelay per byte. It then reads the range back for up to 500 ms and returns True
        ''' only when a read matches every byte.
        ''' </summary>
        Public Function WriteAndVerifyBytes(ByVal devBaseName As String, ByVal initAssAddr As UInt64, ByVal Buffer() As Byte, ByVal datasize As Integer, ByVal maxPL As Integer, ByVal byteUpdateDelay As Integer) As Boolean
            WriteAndVerifyBytes = True
            ' Pieces are capped at 8 bytes per write.
            If maxPL > 8 Then maxPL = 8
            Dim asa As UInt64

            asa = initAssAddr
            Dim da As Integer
            Dim c As Integer
            Dim n As Integer
            Dim writeBuffer() As Byte

            ' A buffer that fits in one piece is copied to a base-1 write buffer and sent in one
            ' write.
            If datasize <= maxPL Then
                ReDim writeBuffer(datasize)
                For da = 1 To datasize
                    writeBuffer(da) = Buffer(da - 1)
                Next
                AppState.Devices(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(devBaseName, asa, writeBuffer, 1, datasize)
                CalneZa.TimeModule.msPause(CShort(byteUpdateDelay) * datasize)
            Else
                'n=8 per potenze di 2, equivale a scrittura parallela a n byte
                Select Case maxPL

                    ' Only piece sizes 2, 4 and 8 are split into chunks. For datasize 10 with
                    ' maxPL 4, writes of 4, 4 and 2 bytes go to offsets 0, 4 and 8.
                    Case 2, 4, 8
                        Dim writtenOffset As Integer = 0
                        da = 0 'byte letto
                        While da < datasize
                            ReDim writeBuffer(maxPL)
                            c = maxPL
                            ' The last chunk is shortened to the bytes left, but the pause still
                            ' assumes a full maxPL chunk.
                            If (da + c) > datasize Then c = datasize - da
                            For n = 1 To c
                                da += 1
                                writeBuffer(n) = Buffer(da - 1)
                            Next
                            AppState.Devices(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(devBaseName, asa + writtenOffset, writeBuffer, 1, c)
                            writtenOffset += c
                            CalneZa.TimeModule.msPause(CShort(byteUpdateDelay) * maxPL)
                        End While
                    ' Any other piece size above the data length writes one byte per call at
                    ' consecutive addresses.
                    Case Else
                        ReDim writeBuffer(1)
                        For da = 1 To datasize
                            writeBuffer(1) = Buffer(da - 1)
                            AppState.Devices(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(devBaseName, asa + (da - 1), writeBuffer, 1, 1)
                            CalneZa.TimeModule.msPause(CShort(byteUpdateDelay))
                        Next
                End Select
            End If
            ' An extra delay after the last write gives the device time to finish before the first
            ' read-back.
            CalneZa.TimeModule.msPause(CShort(byteUpdateDelay))

            Dim ecuClock As Double
            ecuClock = My.Computer.Clock.TickCount
            Dim n2 As Integer = 0
            Dim parallelasingola As Boolean
            Dim riletti() As Byte
            Dim isError As Boolean
            ' Rereads until all bytes match or 500 ms of tick count have passed; a short read
            ' counts as a mismatch and is retried.
            Do
                n2 += 1
                parallelasingola = True
                Dim nRd As Integer
                ReDim riletti(-1)
                nRd = AppState.Devices(0).ECTCommObj.SCO_ReadCAN_versioni(True, devBaseName, initAssAddr, datasize, riletti, isError)
                If nRd = datasize Then
                    For n = 1 To datasize
                        ' riletti is base-1 and Buffer base-0, so slot n is compared with Buffer(n
                        ' - 1).
                        If riletti(n) <> Buffer(n - 1) Then
                            parallelasingola = False
                            Exit For
                        End If
                    Next
                Else
                    parallelasingola = False
                End If
                If parallelasingola Then
                    Exit Do
                End If
            Loop While (My.Computer.Clock.TickCount - ecuClock) < 500

            Return parallelasingola
        End Function

        ''' <summary>
        ''' Asks for a new table name and writes it, padded with spaces to datasize, into the
        ''' version area. The date and time are added at the end when at least 17 bytes are left
        ''' after the name. It first tries a 4-byte write with verify, then falls back to single
        ''' bytes and stops at the first byte that fails to verify.
        ''' </summary>
        Public Sub PromptAndWriteString(ByVal devBaseName As String, ByVal tabName As String, ByVal address As UInt64, ByVal datasize As Integer, ByVal byteUpdateDelay As Integer)
            Dim lStr As String
            Dim itsOK As Boolean
            Dim dateTimeStr As String = ""
            Dim asString1b As String = ""
            Dim asString As String = ""

            asString = tabName
            asString1b = asString
            ' The input is trimmed to datasize before each prompt. The loop ends on a name of 1 to
            ' datasize characters, or when itsOK comes back True.
            Do
                If Len(asString1b) > datasize Then
                    asString1b = Left(asString1b, datasize)
                End If
                asString1b = Trim(AppState.InputText(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, 4, New String() {" 1->" & Trim(Str(datasize))}, asString1b, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", itsOK, False))
                If (Len(asString1b) > 0 And Len(asString1b) <= datasize) Or itsOK Then Exit Do
            Loop

            ' Writing happens only for a non-blank name with itsOK False; a True itsOK ends the
            ' method without writing.
            If (Trim(asString1b) <> "" And Not (itsOK)) Then
                Dim g As String
                Dim orastring As String
                g = CalneZa.StringModule.DataMeseGiornoAnno()
                orastring = Format(CDate(TimeString), "HH:mm")
                dateTimeStr = g & " " & orastring
                If asString1b.Length > datasize Then
                    asString1b.Substring(0, datasize)
                End If
                ' When the name leaves room, it is padded to datasize minus the timestamp length
                ' and the timestamp fills the rest, so the string is exactly datasize long.
                ' Otherwise the name alone is padded to datasize.
                If (datasize - 17) >= asString1b.Length Then 'il datasize può essere tale da non coprire la mia stringa...in quel caso ciccia
                    lStr = asString1b.PadRight(datasize - Len(dateTimeStr)) & dateTimeStr
                Else
                    lStr = asString1b.PadRight(datasize)
                    dateTimeStr = ""
                    orastring = ""
                    g = ""
                End If

                ' Write access is enabled for both the block write and the byte-by-byte fallback,
                ' and disabled at the end.
                AppState.Devices(0).ECTCommObj.SCO_EnWren()

                Dim iBtEyKs_Array() As Byte
                ReDim iBtEyKs_Array(datasize)

                ' Each character's code becomes one byte of the 0-based buffer; the extra last
                ' slot of the array is not written.
                For dbyte As Integer = 0 To datasize - 1
                    iBtEyKs_Array(dbyte) = CByte(Asc(Mid(lStr, dbyte + 1, 1)))
                Next

                ' The first attempt writes the whole string in 4-byte pieces and verifies the full
                ' range.
                Dim writeInParallel_ok As Boolean = WriteAndVerifyBytes(devBaseName, address, iBtEyKs_Array, datasize, 4, byteUpdateDelay)
                If Not (writeInParallel_ok) Then
                    For dbyte As Integer = 1 To datasize
                        ' Slot 0 is reused as a one-byte buffer for the character at position
                        ' dbyte, written to address + (dbyte - 1).
                        iBtEyKs_Array(0) = CByte(Asc(Mid(lStr, dbyte, 1)))
                        Dim writePartialOK As Boolean = WriteAndVerifyBytes(devBaseName, (dbyte - 1) + address, iBtEyKs_Array, 1, 1, byteUpdateDelay)
                        If Not (writePartialOK) Then
                            ' The first byte that fails shows message 33 for the device and stops
                            ' the fallback.
                            ShowErrorMessage(devBaseName)
                            Exit For
                        End If
                    Next
                End If

                AppState.Devices(0).ECTCommObj.SCO_DisWren()
            End If

        End Sub

        ''' <summary>
        ''' Shows message 33 with the device base name as its only argument.
        ''' </summary>
        Public Sub ShowErrorMessage(ByVal devBaseName As String)

            Dim FNF_s() As String = {devBaseName}
            Dim ret As MsgBoxResult
            ret = AppState.ShowMessage(My.Forms.MainWindow, ResourceStrings.AppTitle, ResourceStrings.TextDatabase, AppState.Language, MsgBoxStyle.OkOnly, 33, FNF_s)

        End Sub

    End Module
End Namespace
