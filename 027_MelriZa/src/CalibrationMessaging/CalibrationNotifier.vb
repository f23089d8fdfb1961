' Carries notifications between this process and other application windows found by fixed window
' names, and updates this process's calibration and display forms when another process reports
' edited calibration data. Each sending routine looks the target handle up on every call and sends
' only when it is non-zero. Language changes are posted with PostMessageA, the other notices go
' through SuperSendMessage, and SendCalibrationDataToMainMenu packs a structure plus modified-byte
' entries into one copied buffer. RefreshChangedCalibrationControls and
' SyncCalibrationTickAndIndex instead walk MelriZaCommonModule.FormStates and the ControlCache
' entry at the same index, refreshing or resyncing controls that match the incoming
' PassaggioDatiEditazioneCalibrazione.
Imports MelriZa

Namespace CalibrationMessaging
''' <summary>
''' Module members are shared process-wide, and the handlers below read and change form and control
''' state held in MelriZaCommonModule rather than keeping their own copy.
''' </summary>
Module CalibrationNotifier
    Public LastStatusText As String
    Public NotificationCounter As Long
    ''' <summary>
    ''' Win32 PostMessage queues the message and returns without waiting for the target window to
    ''' process it, so SendLanguageChange does not wait on the receiving process; its return value
    ''' is ignored.
    ''' </summary>
    Declare Ansi Function PostMessageA Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As IntPtr
    ''' <summary>
    ''' Returns the same window name that SendLanguageChange looks up for case 3, so the two stay
    ''' consistent only while both literals match.
    ''' </summary>
    Public Function GetDisplayManagerWindowName() As String 'creazione stringa nome SharedWindowMessageManager
        Return "ELVENO_ECTDN_DISPLAY_MSG_MANAGER"
    End Function
    ''' <summary>
    ''' Looks the main-menu manager window up on every call and forwards b unchanged as lParam, with
    ''' wParam fixed at 3.
    ''' </summary>
    Public Sub NotifyMainMenu(b As Integer)
        Dim hWnd As IntPtr
        ' Any error in the lookup or the send is ignored and execution continues, so a missing or
        ' closing target never raises to the caller.
        On Error Resume Next
        hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If hWnd <> 0 Then
            CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY, 3, b)
        End If
    End Sub
    ''' <summary>
    ''' Same lookup and send as NotifyMainMenu but with the window-state message id; a failure is
    ''' caught and discarded as a whole instead of being skipped line by line.
    ''' </summary>
    Public Sub NotifyMainMenuWindowState(b As Integer)
        Try
            Dim hWnd As IntPtr
            hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
            If hWnd.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_NOTIFY_WINDOWSTATE, 3, b)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' b selects the receiving window: 2, 3, 4 and 5 each map to one manager window, and any other
    ''' value sends nothing. Every case posts the same message, with
    ''' MelriZaCommonModule.ThresholdLevel as wParam and 0 as lParam; b itself is not changed.
    ''' </summary>
    Sub SendLanguageChange(ByRef b As Short)
        Dim hWnd As IntPtr
        Select Case b
            Case 2
                hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
                If hWnd <> 0 Then
                    PostMessageA(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_LANGUAGE, MelriZaCommonModule.ThresholdLevel, 0)
                End If
            Case 3
                hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER")
                If hWnd <> 0 Then
                    PostMessageA(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_LANGUAGE, MelriZaCommonModule.ThresholdLevel, 0)
                End If
            Case 4
                hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
                If hWnd <> 0 Then
                    PostMessageA(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_LANGUAGE, MelriZaCommonModule.ThresholdLevel, 0)
                End If
            Case 5
                hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER")
                If hWnd <> 0 Then
                    PostMessageA(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_LANGUAGE, MelriZaCommonModule.ThresholdLevel, 0)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reacts to a report that a range of device memory changed. For each loaded form that matches
    ''' the report, it finds updatable controls whose own memory range touches the changed range and
    ''' reloads or re-reads them. Controls whose object GUID equals the sender's are skipped.
    ''' </summary>
    Public Sub RefreshChangedCalibrationControls(ByVal b As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

        Dim deviceName As String = ""
        Dim descriptor As String = ""
        Dim calibrationIndex As Integer, calibrationType As Integer
        Dim changedStart As Int64, changedSize As Integer

        ' Nothing is refreshed unless the grid is visible; the same flag is also passed to
        ' FullAddressProperty and VariableDesignedSize further down.
        If Not MelriZaCommonModule.IsGridVisible Then Exit Sub

        ' The passed character fields become strings that are trimmed and upper-cased, so the
        ' device name comparison below ignores padding and case.
        deviceName = New String(b.FullDeviceNameWithMultiIDAndElf)
        deviceName = deviceName.Trim.ToUpper
        descriptor = New String(b.Descriptor)
        descriptor = descriptor.Trim.ToUpper
        calibrationIndex = b.CalibrationIndex1based
        calibrationType = b.CalibrationType

        Dim objectGuid As String
        objectGuid = New String(b.ECTObjectGUID)
        objectGuid = objectGuid.Trim

        ' changedStart and changedSize define the changed byte range, whose last byte is
        ' changedStart + changedSize - 1; for example, start 4114 and size 8 end at 4121.
        changedStart = CType(b.ChangedMemoryAreaStartAddress, Long)
        changedSize = b.ChangedMemoryAreaSize

        Dim index As Short
        ' FormStates and ControlCache are read with the same index, so a form's controls must sit
        ' at ControlCache(index).
        For index = 0 To CType(UBound(MelriZaCommonModule.FormStates), Short)

            If MelriZaCommonModule.FormStates(index).Loaded Then
                Select Case MelriZaCommonModule.FormStates(index).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' The form's device file name, without folder or extension and trimmed and
                        ' upper-cased, must equal deviceName. Then DescriptorCategory must equal
                        ' the report's CalibrationIndex1based, and Calibration1BasedIndex must
                        ' equal its CalibrationType.
                        If IO.Path.GetFileNameWithoutExtension(MelriZaCommonModule.FormStates(index).Base.DeviceCompleFileName_full).Trim.ToUpper = deviceName Then
                            If MelriZaCommonModule.FormStates(index).Base.DescriptorCategory = calibrationIndex Then
                                If MelriZaCommonModule.FormStates(index).Base.Calibration1BasedIndex = calibrationType Then
                                    For Each c As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(index).Values
                                        If c.CtrlAggiornabile Then
                                            Dim controlType As Short
                                            controlType = c.tipo
                                            Select Case controlType
                                                ' Types 104 and 105 compare the form's own
                                                ' calibration GUID with the sender's, while type 103
                                                ' below uses the control's own GUID.
                                                Case 104, 105
                                                    Dim controlGuid As String
                                                    controlGuid = New String(MelriZaCommonModule.FormStates(index).CalibrazionePassaggio.ECTObjectGUID)
                                                    controlGuid = controlGuid.Trim
                                                    ' Equal GUIDs mean the change came from this same
                                                    ' object, so that object is left alone.
                                                    If controlGuid <> objectGuid Then
                                                        Dim LeggiDatiArrayElementValuesDataRow As DataRow = MelriZaCommonModule.FormStates(index).CalibrationArrayElementValuesDataRow

                                                        Dim FormDisplayModeIniz As UInt64 = MelriZaCommonModule.FormStates(index).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue

                                                        Dim OffsetString As String = CStr(LeggiDatiArrayElementValuesDataRow.Item("OffsetByte"))
                                                        Dim trovatoDummy As Boolean = False
                                                        ' The element's absolute start is the selected
                                                        ' table's start address plus the OffsetByte text
                                                        ' parsed by ValTollerante_EsaDecSeparatori, and its
                                                        ' end adds NByte - 1. For example, table start 4096,
                                                        ' OffsetByte 16 and NByte 4 give the range 4112 to
                                                        ' 4115.
                                                        Dim OffsetIniziale As UInt32 = CType(FormDisplayModeIniz + CType(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(OffsetString, trovatoDummy), UInt32), UInt32)
                                                        Dim IIniz As UInt32 = CType(OffsetIniziale, Long)
                                                        Dim IFin As UInt32 = CType(IIniz + CType(LeggiDatiArrayElementValuesDataRow.Item("NByte"), Integer) - CType(1, Long), UInt32)
                                                        LeggiDatiArrayElementValuesDataRow = Nothing
                                                        ' Only the first and the last changed byte are
                                                        ' tested against IIniz..IFin through IsBetween. With
                                                        ' the example numbers, start 4114 lies in
                                                        ' 4112..4115, so the array is refreshed.
                                                        If (DialogService.MessageBoxHelper.IsBetween(IIniz, changedStart, IFin) Or DialogService.MessageBoxHelper.IsBetween(IIniz, (changedStart + changedSize - 1), IFin)) Then
                                                            Dim trovato As Boolean
                                                            ' The array controller is fetched by the control's
                                                            ' window index and collection key; when trovato
                                                            ' comes back False, nothing is refreshed.
                                                            Dim Tabella_Array As Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(c.windowindex).GetCalibrationArray(c.MyKeyInCollection, trovato)
                                                            If trovato Then
                                                                ' A table at minimum stability is raised to medium
                                                                ' before reloading. If it is back at minimum after
                                                                ' refreshdacentralina, the control's LatestReadTime
                                                                ' is stamped with the current tick count.
                                                                If Tabella_Array.Stability = CalneZa.ECTConst.ArrayStabilitylevels.minima Then
                                                                    Tabella_Array.Stability = CalneZa.ECTConst.ArrayStabilitylevels.media
                                                                End If
                                                                Dim RicalcoliArrayDouble As Boolean = False
                                                                ' These flags are set before refreshdacentralina
                                                                ' runs, so the reload sees a first run with no
                                                                ' layout reset; the title from GetWindowTitle is
                                                                ' passed as the command string.
                                                                c.CalibrationArray_First_Run = True
                                                                c.CalibrationArray_Reset_Layout = False
                                                                Dim CommandString As String
                                                                CommandString = App.DeviceStatus.CalibrationTools.GetWindowTitle(c)
                                                                Tabella_Array.refreshdacentralina(CommandString, RicalcoliArrayDouble)
                                                                If Tabella_Array.Stability = CalneZa.ECTConst.ArrayStabilitylevels.minima Then
                                                                    c.LatestReadTime = Environment.TickCount
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Case 103
                                                    Dim controlGuid As String
                                                    controlGuid = New String(c.CalibrazionePassaggio.ECTObjectGUID)
                                                    controlGuid = controlGuid.Trim
                                                    If controlGuid <> objectGuid Then
                                                        Dim LeggiDatiArrayElementValuesDataRow As DataRow = MelriZaCommonModule.FormStates(index).CalibrationArrayElementValuesDataRow
                                                        ' For type 103 the range comes from the variable's
                                                        ' own address and designed size instead of a table
                                                        ' row. A match switches the control to continuous
                                                        ' reading and clears RisultatoUltimaLettura.
                                                        Dim IIniz As UInt64 = c.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue
                                                        Dim IFin As UInt64 = CType(c.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue + c.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) - 1, UInt64)
                                                        LeggiDatiArrayElementValuesDataRow = Nothing
                                                        If (DialogService.MessageBoxHelper.IsBetween(IIniz, changedStart, IFin) Or DialogService.MessageBoxHelper.IsBetween(IIniz, (changedStart + changedSize - 1), IFin)) Then
                                                            c.SettaLetturaContinua()
                                                            c.RisultatoUltimaLettura = False
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    ' Display forms are not filtered by device name. Only type 6 controls with
                    ' StoreMapVisibility set are checked, and only when the report's
                    ' CalibrationType is 1.
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                        For Each c As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(index).Values
                            If c.CtrlAggiornabile Then
                                If c.tipo = 6 Then
                                    Dim controlGuid As String
                                    controlGuid = New String(c.CalibrazionePassaggio.ECTObjectGUID)
                                    controlGuid = controlGuid.Trim
                                    If controlGuid <> objectGuid Then
                                        If c.StoreMapVisibility And calibrationType = 1 Then
                                            Dim trovatoPotenziometro As Boolean
                                            Dim tabella As Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(index).FindPotentiometer(c.MyKeyInCollection, trovatoPotenziometro)
                                            ' A DataRow_Size of 0 skips the control. Otherwise the
                                            ' range starts at iniziotabella + DataRow_OffsetByte
                                            ' and ends DataRow_Size - 1 bytes further on.
                                            If tabella.DataRow_Size > 0 Then
                                                Dim IIniz As UInt64 = CType(tabella.iniziotabella + tabella.DataRow_OffsetByte, UInt64)
                                                Dim IFin As UInt64 = CType((IIniz + tabella.DataRow_Size) - 1, UInt64)
                                                If (DialogService.MessageBoxHelper.IsBetween(IIniz, changedStart, IFin) Or DialogService.MessageBoxHelper.IsBetween(IIniz, (changedStart + changedSize - 1), IFin)) Then
                                                    ' The loaded flag is cleared before
                                                    ' UpdatePotentiometerTable, so afterwards it is True
                                                    ' only if that call set it again. The knob range is
                                                    ' recalculated either way.
                                                    tabella.tabellaCollegatacaricataCorrettamente = False
                                                    PotentiometerCalibration.CalibrationTableTools.UpdatePotentiometerTable(False, c, CType(1100, Short), True, False)
                                                    App.KnobControl.KnobController.RecalculateKnobRange(index, c)
                                                    ' The last edited data and row/column are reset only
                                                    ' after a successful reload; if the reload fails,
                                                    ' they are kept.
                                                    If tabella.tabellaCollegatacaricataCorrettamente Then
                                                        tabella.lastdato1 = "no"
                                                        tabella.lastdato2 = "no"
                                                        tabella.ultimaRigaModificata = 0
                                                        tabella.ultimaColonnaModificata = 0
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                End Select
            End If
        Next

    End Sub


    ''' <summary>
    ''' Asks the device editor process to reload, forwarding b as lParam; as in NotifyMainMenu,
    ''' errors are ignored.
    ''' </summary>
    Public Sub NotifyDeviceEditorReload(b As Integer)
        Dim hWnd As IntPtr
        On Error Resume Next
        hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER")
        If hWnd <> 0 Then
            CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE, 3, b)
        End If
    End Sub

    ''' <summary>
    ''' Sends the calibration structure plus an optional list of modified bytes to the main-menu
    ''' window as one copied buffer. The structure's bytes come first, followed by one packed entry
    ''' per modified byte, and the message carries wParam + 3.
    ''' </summary>
    Public Sub SendCalibrationDataToMainMenu(DatiTx As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal wParam As Integer, Optional modifiedBytes As CalneZa.EvneZa.ModifiedByteInfo() = Nothing)
        Dim MyDati_as_text As String, infoText As String
        infoText = CType(wParam, String)
        infoText = infoText + "; "
        infoText = infoText + New String(DatiTx.ECTObjectGUID).Trim
        infoText = infoText + "; "
        infoText = infoText + New String(DatiTx.FullDeviceNameWithMultiIDAndElf).Trim
        infoText = infoText + "; "
        infoText = infoText + New String(DatiTx.Descriptor).Trim
        MyDati_as_text = infoText
        Dim hWnd As IntPtr
        hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
        If hWnd.ToInt32 <> 0 Then
            Dim dataAsText(DatiTx.StructureSize) As Byte
            dataAsText = DatiTx.ToByteArray
            Dim copyData As CalneZa.MessageModule.COPYDATASTRUCT
            copyData = New CalneZa.MessageModule.COPYDATASTRUCT
            Dim extraBytes() As Byte = New Byte() {}
            Dim extraSize As Int32 = 0
            If modifiedBytes IsNot Nothing Then
                If modifiedBytes.Length > 0 Then
                    ' The extra area size is the entry count times Len of the first element, so
                    ' each packed entry must fit in exactly that many bytes.
                    extraSize = modifiedBytes.Length * Len(modifiedBytes(0))
                End If
            End If
            If modifiedBytes IsNot Nothing Then
                If modifiedBytes.Length > 0 Then
                    ReDim extraBytes(extraSize - 1)
                    Dim position As Integer = 0
                    Dim offsetBytes As Byte()
                    ' Each entry is written as the offset's bytes from BitConverter, then
                    ' valueBefore, then valueAfter. With a 4-byte offset, three entries fill 18
                    ' bytes starting at positions 0, 6 and 12.
                    For i As Integer = 0 To modifiedBytes.Length - 1
                        offsetBytes = BitConverter.GetBytes(modifiedBytes(i).offset)
                        offsetBytes.CopyTo(extraBytes, position)
                        position += Len(modifiedBytes(i).offset)
                        extraBytes(position) = modifiedBytes(i).valueBefore
                        position += 1
                        extraBytes(position) = modifiedBytes(i).valueAfter
                        position += 1
                    Next
                End If
            End If
            ' The unmanaged buffer holds StructureSize + extraSize bytes. The bytes from
            ' ToByteArray go to the front, and the extra entries follow, starting at
            ' dataAsText.Length.
            Dim dataPointer As IntPtr = Runtime.InteropServices.Marshal.AllocCoTaskMem(DatiTx.StructureSize + extraSize)
            Dim allBytes(DatiTx.StructureSize + extraSize - 1) As Byte
            Array.Copy(dataAsText, allBytes, dataAsText.Length)
            If modifiedBytes IsNot Nothing Then
                Array.Copy(extraBytes, 0, allBytes, dataAsText.Length, extraBytes.Length)
            End If
            Runtime.InteropServices.Marshal.Copy(allBytes, 0, dataPointer, DatiTx.StructureSize + extraSize)
            copyData.cbData = DatiTx.StructureSize + extraSize
            copyData.dwData = IntPtr.Zero
            copyData.lpData = dataPointer
            ' The buffer is freed as soon as SuperSendMessageCopy returns, so the receiver must be
            ' done with lpData by then.
            CalneZa.MessageModule.SuperSendMessageCopy(hWnd, 74, wParam + 3, copyData)
            Runtime.InteropServices.Marshal.FreeCoTaskMem(dataPointer)
        End If
    End Sub
    'Fine x modifica manuale stringa calibrazione
    'Inizio per cambio stato edit
    Public Sub SyncCalibrationTickAndIndex(ByVal b As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
        ' Copies StartTick and Index from b into each stored calibration record that
        ' UguaglianzaDatiEditazioneCalibrazione reports as equal. For calibration forms that is
        ' the form's own record; for display forms it is the record of each updatable type 6
        ' control.
        Dim index As Short
        For index = 0 To CType(UBound(MelriZaCommonModule.FormStates), Short)
            If MelriZaCommonModule.FormStates(index).Loaded Then
                Select Case MelriZaCommonModule.FormStates(index).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        Dim isSame As Boolean = CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(MelriZaCommonModule.FormStates(index).CalibrazionePassaggio, b)
                        If isSame Then
                            MelriZaCommonModule.FormStates(index).CalibrazionePassaggio.StartTick = b.StartTick
                            MelriZaCommonModule.FormStates(index).CalibrazionePassaggio.Index = b.Index
                        End If
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                        For Each c As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(index).Values
                            If c.CtrlAggiornabile Then
                                Dim controlType As Short
                                controlType = c.tipo
                                Select Case controlType
                                    Case 6
                                        Dim isSame As Boolean = CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(c.CalibrazionePassaggio, b)
                                        If isSame Then
                                            c.CalibrazionePassaggio.StartTick = b.StartTick
                                            c.CalibrazionePassaggio.Index = b.Index
                                        End If
                                End Select
                            End If
                        Next
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' notifyValue is never assigned, so lParam is always 0 and the message id alone tells the
    ''' calibration window what changed. Errors are written with SuperDebugPrint and not rethrown.
    ''' </summary>
    Public Sub NotifyCalibrationGraphicParametersChanged()
        Dim hWnd As IntPtr
        Dim notifyValue As Integer
        Try
            hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If hWnd.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED, 3, notifyValue)
            End If
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as NotifyCalibrationGraphicParametersChanged, using the breakpoint-visibility
    ''' message id with lParam 0.
    ''' </summary>
    Public Sub NotifyCalibrationBpVisibilityChanged()
        Dim hWnd As IntPtr
        Dim notifyValue As Integer
        Try
            hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If hWnd.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, 3, notifyValue)
            End If
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern again, with the dynamic edit point message id and lParam 0.
    ''' </summary>
    Public Sub NotifyCalibrationDynamicEditPointChanged()
        Dim hWnd As IntPtr
        Dim notifyValue As Integer
        Try
            hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If hWnd.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, 3, notifyValue)
            End If
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern again, with the confirmations-changed message id and lParam 0; errors go to
    ''' SuperDebugPrint.
    ''' </summary>
    Public Sub NotifyCalibrationConfirmationsChanged()
        Dim hWnd As IntPtr
        Dim notifyValue As Integer
        Try
            hWnd = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER")
            If hWnd.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(hWnd, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED, 3, notifyValue)
            End If
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

End Module
End Namespace
