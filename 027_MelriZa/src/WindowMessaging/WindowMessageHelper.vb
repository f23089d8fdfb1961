' Links the display process with its sibling processes and applies incoming calibration edits to
' the open display forms. Each notify or send helper finds a sibling's message-manager window by a
' fixed window name. It acts only when the handle is non-zero, then sends or posts a custom
' message carrying an integer payload. SendCalibrationCopyData packs an edit record and optional
' modified-byte triples into unmanaged memory for message 74. UpdateCalibrationArrays and
' UpdateCalibrationTick walk every loaded entry of DisplayFormGlobals.DisplayStates. Per
' communication mode, they refresh the controls whose memory overlaps a changed area, or copy tick
' and index into matching edit records.
Imports System.Runtime.InteropServices
Imports CalneZa
Imports TalvaLor
Imports DisplayFormRegistry
Imports AddressRangeUtils
Imports CalibrationKeyUtils
Imports PotentiometerUpdater
Imports CalibrationViewSync

Namespace WindowMessaging
Module WindowMessageHelper

    ''' <summary>
    ''' Uses the ANSI entry point and posts asynchronously, so callers do not wait for the target
    ''' window to handle the message. SetLastError lets Marshal.GetLastWin32Error report a failed
    ''' post. Callers in this module ignore the return value.
    ''' </summary>
    <DllImport("user32", EntryPoint:="PostMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Public Function PostMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
    End Function

    Public _lastMessageTick As Long
    Public _lastMessageText As String




    ''' <summary>
    ''' Returns the same window name that SendLanguageChange looks up for case 3.
    ''' </summary>
    Public Function GetDisplayMessageManagerName() As String

        GetDisplayMessageManagerName = "ELVENO_ECTDN_DISPLAY_MSG_MANAGER"
    End Function


    ''' <summary>
    ''' On Error Resume Next makes a failed lookup or send do nothing, with no report. The payload b
    ''' travels as lParam, with wParam fixed at 3.
    ''' </summary>
    Public Sub NotifyMainMenu(ByVal b As Integer)

        On Error Resume Next

        Dim ProcWHND As IntPtr = Nothing

        ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
        ' An IntPtr compared with Nothing is compared with IntPtr.Zero, so the send happens only
        ' when a window was found.
        If ProcWHND <> Nothing Then
            MessageModule.SuperSendMessage(ProcWHND, CommonModuleAC.WM_ECTDN_NOTIFY, 3, b)
        End If
    End Sub

    ''' <summary>
    ''' Follows the NotifyMainMenu pattern but sends the window-state message, and any exception is
    ''' swallowed by the empty Catch.
    ''' </summary>
    Public Sub NotifyMainMenuWindowState(ByVal b As Integer)

        Try
            Dim mptr As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
            If mptr.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(mptr, CommonModuleAC.WM_ECTDN_NOTIFY_WINDOWSTATE, 3, b)
            End If

        Catch
        End Try

    End Sub


    ''' <summary>
    ''' b picks the target process: 2 is calibration, 3 is display, 4 is device editor and 5 is
    ''' programmer. Any other value sends nothing. Each target gets the current LanguageId as wParam
    ''' and 0 as lParam. There is no error handler, so an exception from the lookup reaches the
    ''' caller.
    ''' </summary>
    Public Sub SendLanguageChange(ByRef b As Short)

        Dim ProcWHND As IntPtr = Nothing


        Select Case b


            Case 2

                ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
                If ProcWHND <> Nothing Then
                    PostMessage(ProcWHND, CommonModuleAC.WM_ECTDN_LANGUAGE, DisplayFormGlobals.LanguageId, 0)
                End If

            Case 3

                ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER", True)
                If ProcWHND <> Nothing Then
                    PostMessage(ProcWHND, CommonModuleAC.WM_ECTDN_LANGUAGE, DisplayFormGlobals.LanguageId, 0)
                End If

            Case 4

                ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER", True)
                If ProcWHND <> Nothing Then
                    PostMessage(ProcWHND, CommonModuleAC.WM_ECTDN_LANGUAGE, DisplayFormGlobals.LanguageId, 0)
                End If

            Case 5

                ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER", True)
                If ProcWHND <> Nothing Then
                    PostMessage(ProcWHND, CommonModuleAC.WM_ECTDN_LANGUAGE, DisplayFormGlobals.LanguageId, 0)
                End If


        End Select
    End Sub


    ''' <summary>
    ''' Applies an edit described by b to every loaded display state. Calibration-mode states are
    ''' narrowed by device file name, descriptor category and calibration index. Their updatable
    ''' array controls (tipo 104, 105) and point controls (tipo 103) are then refreshed if their
    ''' memory overlaps the changed area. Display-mode states reload the linked table of updatable
    ''' tipo 6 controls when the incoming type is 1.
    ''' </summary>
    Public Sub UpdateCalibrationArrays(ByVal b As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

        Dim nomedevice As String = ""
        Dim nomeDescriptor As String = ""
        Dim indice As Integer
        Dim tipo As Integer
        Dim GUID As String
        Dim indirizzo As UInt64
        Dim Size As Integer
        Dim i As Short

        ' Without the DB module nothing is refreshed, and the address lookups below that take
        ' DbModulePresent are never reached.
        If Not DisplayFormGlobals.DbModulePresent Then Exit Sub


        ' Device name and descriptor are trimmed and upper-cased so the comparison at the
        ' file-name check ignores case. The GUID is only trimmed, so GUID comparisons stay
        ' case-sensitive.
        nomedevice = CStr(b.FullDeviceNameWithMultiIDAndElf)
        nomedevice = nomedevice.Trim.ToUpper
        nomeDescriptor = CStr(b.Descriptor)
        nomeDescriptor = nomeDescriptor.Trim.ToUpper
        indice = b.CalibrationIndex1based
        tipo = b.CalibrationType
        GUID = CStr(b.ECTObjectGUID)
        GUID = GUID.Trim
        indirizzo = b.ChangedMemoryAreaStartAddress
        Size = b.ChangedMemoryAreaSize

        ' The same index i addresses DisplayStates, DisplayControls and, in display mode,
        ' DisplayForms, so these collections are kept in step.
        For i = 0 To UBound(DisplayFormGlobals.DisplayStates)
            If DisplayFormGlobals.DisplayStates(i).Loaded Then


                Select Case DisplayFormGlobals.DisplayStates(i).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                        ' The path and extension are dropped before comparing: a file name such as
                        ' "C:\dev\Abc.dat" yields "ABC".
                        If IO.Path.GetFileNameWithoutExtension(DisplayFormGlobals.DisplayStates(i).Base.DeviceCompleFileName_full).Trim.ToUpper = nomedevice Then

                            ' DescriptorCategory is compared with indice (CalibrationIndex1based),
                            ' and Calibration1BasedIndex with tipo (CalibrationType), exactly as
                            ' written.
                            If DisplayFormGlobals.DisplayStates(i).Base.DescriptorCategory = indice Then

                                If DisplayFormGlobals.DisplayStates(i).Base.Calibration1BasedIndex = tipo Then


                                    Dim cw As CtrlWinClass
                                    For Each cw In DisplayFormGlobals.DisplayControls(i).Values


                                        If cw.CtrlAggiornabile Then
                                            Select Case cw.tipo

                                                Case 104, 105

                                                    ' States whose own edit record carries the incoming
                                                    ' GUID are left untouched.
                                                    If CStr(DisplayFormGlobals.DisplayStates(i).CalibrazionePassaggio.ECTObjectGUID).Trim <> GUID Then

                                                        Dim ArrayDataRow As DataRow
                                                        ArrayDataRow = DisplayFormGlobals.DisplayStates(i).CalibrationArrayElementValuesDataRow
                                                        ' Table range is the selected table's absolute start
                                                        ' plus OffsetByte, parsed as hex or decimal, through
                                                        ' start plus NByte minus 1. Example: start &H1000,
                                                        ' offset &H20, NByte 16 gives &H1020 to &H102F.
                                                        Dim IndirizzoInizioTabella1 As UInt32 = CUInt(DisplayFormGlobals.DisplayStates(i).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CUInt(StringModule.ValTollerante_EsaDecSeparatori(CStr(ArrayDataRow("OffsetByte")), False)))
                                                        Dim IndirizzoFineTabella1e2 As UInt32 = CUInt(IndirizzoInizioTabella1) + CInt(ArrayDataRow("NByte")) - 1

                                                        ArrayDataRow = Nothing
                                                        ' Both the first changed byte (indirizzo) and the
                                                        ' last one (indirizzo + Size - 1) are tested against
                                                        ' the table range, and a hit on either triggers the
                                                        ' refresh. Example: a change at &H102A with Size 8
                                                        ' ends at &H1031, and its first byte falls in &H1020
                                                        ' to &H102F.
                                                        If (AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(CUInt(IndirizzoInizioTabella1), CLng(indirizzo), CUInt(IndirizzoFineTabella1e2)) Or _
                                                        AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(CUInt(IndirizzoInizioTabella1), CLng(indirizzo) + Size - 1, CUInt(IndirizzoFineTabella1e2))) Then

                                                            ' The owning form is found through cw.windowindex
                                                            ' here, not through i.
                                                            With DisplayFormGlobals.DisplayForms(cw.windowindex)

                                                                Dim bfound1 As Boolean
                                                                Dim ArrayPuntatore As MelriZa.Controllo_tipo_CalibrationArray = .GetCalibrationArray(cw.MyKeyInCollection, bfound1)


                                                                If bfound1 Then

                                                                    ' Lowering a coherent-current array to level 2
                                                                    ' before refreshing lets the check after
                                                                    ' refreshdacentralina tell whether this refresh
                                                                    ' restored coherence.
                                                                    If ArrayPuntatore.Stability = ECTConst.ArrayStabilitylevels.Mostrata_Tabella_Coerente_Corrente Then
                                                                        ArrayPuntatore.Stability = CType(2, ECTConst.ArrayStabilitylevels)
                                                                    End If

                                                                    Dim ContinueScanningAll As Boolean = False

                                                                    'faccio scattare il refresh per le colonne (simulo open form)
                                                                    cw.CalibrationArray_First_Run = True
                                                                    ' The column refresh is forced while the existing
                                                                    ' layout is kept.
                                                                    cw.CalibrationArray_Reset_Layout = False
                                                                    ArrayPuntatore.refreshdacentralina(CalibrationKeyBuilder.BuildCalibrationKey(cw), ContinueScanningAll)
                                                                    ' LatestReadTime is stamped only when the refresh
                                                                    ' left the array coherent and current.
                                                                    If ArrayPuntatore.Stability = ECTConst.ArrayStabilitylevels.Mostrata_Tabella_Coerente_Corrente Then
                                                                        cw.LatestReadTime = Environment.TickCount
                                                                    End If
                                                                End If
                                                            End With

                                                        End If

                                                    End If

                                                Case 103

                                                    ' Point controls compare the GUID on the control's
                                                    ' own edit record, not the state's.
                                                    If CStr(cw.CalibrazionePassaggio.ECTObjectGUID).Trim <> GUID Then

                                                        Dim CandidateCalibrationArrayElementValuesDataRow As DataRow
                                                        CandidateCalibrationArrayElementValuesDataRow = DisplayFormGlobals.DisplayStates(i).CalibrationArrayElementValuesDataRow
                                                        Dim StartAddressOfCandidatePoint As UInt64 = cw.VarAddressAndSize.VarSource.FullAddressProperty(DisplayFormGlobals.DbModulePresent).ReadOnlyAddressValue
                                                        ' The point spans its variable's full address
                                                        ' through the address plus designed size minus 1.
                                                        ' Example: address &H2000 with size 4 gives &H2000
                                                        ' to &H2003.
                                                        Dim EndAddressOfCandidatePoint As UInt64 = cw.VarAddressAndSize.VarSource.FullAddressProperty(DisplayFormGlobals.DbModulePresent).ReadOnlyAddressValue + cw.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayFormGlobals.DbModulePresent) - 1
                                                        CandidateCalibrationArrayElementValuesDataRow = Nothing

                                                        If AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(StartAddressOfCandidatePoint, CLng(indirizzo), EndAddressOfCandidatePoint) Or _
                                                       AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(StartAddressOfCandidatePoint, CLng(indirizzo) + Size - 1, EndAddressOfCandidatePoint) Then


                                                            ' An overlapping point is switched to continuous
                                                            ' reading and its last read result is marked false.
                                                            cw.SettaLetturaContinua()
                                                            cw.RisultatoUltimaLettura = False

                                                        End If


                                                    End If
                                            End Select
                                        End If


                                    Next cw

                                End If

                            End If
                        End If

                    ' Display mode handles only updatable tipo 6 controls whose edit GUID differs
                    ' from the incoming one. StoreMapVisibility must be set and the incoming
                    ' calibration type must be 1.
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                        Dim cw As CtrlWinClass
                        For Each cw In DisplayFormGlobals.DisplayControls(i).Values
                            If cw.CtrlAggiornabile Then
                                If cw.tipo = 6 Then
                                    If CStr(cw.CalibrazionePassaggio.ECTObjectGUID).Trim <> GUID Then

                                        If cw.StoreMapVisibility And tipo = 1 Then

                                            ' The form here is DisplayForms(i), the same index as
                                            ' the state, and the found flag bfiund5 is not
                                            ' consulted before cn is used.
                                            With DisplayFormGlobals.DisplayForms(i)
                                                Dim bfiund5 As Boolean
                                                Dim cn As MelriZa.Controllo_tipo_potenziometro = .GetPotentiometer(cw.MyKeyInCollection, bfiund5)

                                                ' The size guard prevents an end address of start
                                                ' minus 1, which would underflow the UInt64 when the
                                                ' start is 0.
                                                If cn.DataRow_Size > 0 Then
                                                    ' Example: iniziotabella &H3000 plus offset &H10
                                                    ' with size 8 gives &H3010 to &H3017, tested with
                                                    ' the same first-byte and last-byte overlap rule as
                                                    ' arrays.
                                                    Dim zStartAddress As UInt64 = cn.iniziotabella + cn.DataRow_OffsetByte
                                                    Dim zEndAddress As UInt64 = zStartAddress + cn.DataRow_Size - 1

                                                    If AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(zStartAddress, CLng(indirizzo), zEndAddress) Or _
                                                                                                        AddressRangeChecker.Rel1NonZeroIntersectionBetweenRel2AndRel3(zStartAddress, CLng(indirizzo) + Size - 1, zEndAddress) Then


                                                        ' The flag is cleared before the reload, so the
                                                        ' check after the reload reflects only this load's
                                                        ' outcome.
                                                        cn.tabellaCollegatacaricataCorrettamente = False
                                                        Const Load_Without_Choose_First_Calibration As Boolean = False
                                                        Const Caricamento_Tipo_Reload_Table_Not_Changing_Background = 1100
                                                        Const Keep_Reload_Table_Request_Current_Window = True
                                                        Dim NoRequestedPopultaion As Boolean = False
                                                        ' The named constants pass no first-calibration
                                                        ' choice, load mode 1100 and a request to keep the
                                                        ' reload on the current window.
                                                        PotentiometerValueWriter.LoadLinkedTable(Load_Without_Choose_First_Calibration, cw, Caricamento_Tipo_Reload_Table_Not_Changing_Background, Keep_Reload_Table_Request_Current_Window, NoRequestedPopultaion)
                                                        CalibrationViewRefresher.RefreshControl(i, cw)
                                                        If cn.tabellaCollegatacaricataCorrettamente Then
                                                            ' The last values and the last modified row and
                                                            ' column are reset only when the linked table loaded
                                                            ' correctly; after a failed load they keep their old
                                                            ' values.
                                                            cn.lastdato1 = "no"
                                                            cn.lastdato2 = "no"
                                                            cn.ultimaRigaModificata = 0
                                                            cn.ultimaColonnaModificata = 0
                                                        End If

                                                    End If

                                                End If
                                            End With

                                        End If
                                    End If

                                End If
                            End If
                        Next cw

                End Select


            End If

        Next i


    End Sub


    ''' <summary>
    ''' Same pattern as NotifyMainMenu, sending the reload-device message to the device editor, with
    ''' errors ignored.
    ''' </summary>
    Public Sub ReloadDeviceEditor(ByVal b As Integer)

        On Error Resume Next


        Dim ProcWHND As IntPtr = Nothing


        ProcWHND = ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER", True)
        If ProcWHND <> Nothing Then
            MessageModule.SuperSendMessage(ProcWHND, CommonModuleAC.WM_ECTDN_RELOAD_DEVICE, 3, b)
        End If

    End Sub

    ''' <summary>
    ''' Sends the record b to the main menu window as message 74, with wParam e + 3. The data block
    ''' holds b.ToByteArray followed by one entry per ModifiedByteInfo. Each entry has the bytes of
    ''' offset, then valueBefore, then valueAfter, one byte each.
    ''' </summary>
    Public Sub SendCalibrationCopyData(ByVal b As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal e As Integer, Optional ByVal i As CalneZa.EvneZa.ModifiedByteInfo() = Nothing)

        Dim stringa As String

        stringa = CStr(e)
        stringa = stringa & "; " & CStr(b.ECTObjectGUID).Trim
        stringa = stringa & "; " & CStr(b.FullDeviceNameWithMultiIDAndElf).Trim
        stringa = stringa & "; " & CStr(b.Descriptor).Trim


        Dim ProcWHND As IntPtr = Nothing

        ProcWHND = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
        If ProcWHND.ToInt32 <> 0 Then

            ' b2 is replaced by ToByteArray. The copy into array1 uses b2.Length, so ToByteArray
            ' must not be longer than StructureSize.
            Dim b2(b.StructureSize()) As Byte

            b2 = b.ToByteArray


            Dim cd As MessageModule.COPYDATASTRUCT
            cd = New MessageModule.COPYDATASTRUCT

            ' An empty array stands for "no extra data" when i is Nothing or has no elements.
            Dim datiaggiuntivi_app(-1) As Byte
            Dim LenDatiAggiuntivi As Integer = 0
            If Not i Is Nothing Then
                ' Length assumes every entry takes Len(i(0)) bytes, which must equal Len(offset) +
                ' 2 for the packing loop to fill the buffer exactly. Example: a 4-byte offset and
                ' 3 entries give 18 bytes.
                If i.Length > 0 Then LenDatiAggiuntivi = i.Length * Len(i(0))
            End If

            If Not i Is Nothing Then
                If i.Length > 0 Then

                    ReDim datiaggiuntivi_app(LenDatiAggiuntivi - 1)
                    Dim idxdatiaggiuntivi As Integer = 0
                    Dim app1 As Byte()
                    Dim index As Integer
                    For index = 0 To i.Length - 1

                        app1 = BitConverter.GetBytes(i(index).offset)
                        app1.CopyTo(datiaggiuntivi_app, idxdatiaggiuntivi)
                        idxdatiaggiuntivi += Len(i(index).offset)
                        datiaggiuntivi_app(idxdatiaggiuntivi) = i(index).valueBefore
                        idxdatiaggiuntivi += 1
                        datiaggiuntivi_app(idxdatiaggiuntivi) = i(index).valueAfter
                        idxdatiaggiuntivi += 1

                    Next index
                End If
            End If
            ' The unmanaged block is freed right after the send call returns, so the receiver must
            ' have finished reading lpData by then.
            Dim cp As IntPtr = Marshal.AllocCoTaskMem(b.StructureSize + LenDatiAggiuntivi)

            Dim array1(b.StructureSize + LenDatiAggiuntivi - 1) As Byte
            Array.Copy(b2, array1, b2.Length)
            If Not i Is Nothing Then
                Array.Copy(datiaggiuntivi_app, 0, array1, b2.Length, datiaggiuntivi_app.Length)
            End If
            Marshal.Copy(array1, 0, cp, b.StructureSize + LenDatiAggiuntivi)

            cd.cbData = b.StructureSize + LenDatiAggiuntivi
            cd.dwData = IntPtr.Zero
            cd.lpData = cp 'this points to the offset
            CalneZa.MessageModule.SuperSendMessageCopy(ProcWHND, 74, e + 3, cd)
            Marshal.FreeCoTaskMem(cp)


        End If

    End Sub


    ''' <summary>
    ''' Copies StartTick and Index from b into every edit record that
    ''' UguaglianzaDatiEditazioneCalibrazione finds equal to b. In calibration mode that is the
    ''' state's record; in display mode it is the record of each updatable tipo 6 control. No
    ''' address checks are made.
    ''' </summary>
    Public Sub UpdateCalibrationTick(ByVal b As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

        Dim w As Short
        For w = 0 To UBound(DisplayFormGlobals.DisplayStates)
            If DisplayFormGlobals.DisplayStates(w).Loaded Then


                Select Case DisplayFormGlobals.DisplayStates(w).Sottomodalita_comunicazione

                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                        If CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(DisplayFormGlobals.DisplayStates(w).CalibrazionePassaggio, b) Then
                            DisplayFormGlobals.DisplayStates(w).CalibrazionePassaggio.StartTick = b.StartTick
                            DisplayFormGlobals.DisplayStates(w).CalibrazionePassaggio.Index = b.Index

                        End If

                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                        Dim cw As CtrlWinClass
                        For Each cw In DisplayFormGlobals.DisplayControls(w).Values
                            If cw.CtrlAggiornabile Then
                                If cw.tipo = 6 Then
                                    If CalneZa.EvneZa.UguaglianzaDatiEditazioneCalibrazione(cw.CalibrazionePassaggio, b) Then
                                        cw.CalibrazionePassaggio.StartTick = b.StartTick
                                        cw.CalibrazionePassaggio.Index = b.Index

                                    End If
                                End If
                            End If
                        Next cw
                End Select


            End If

        Next w


    End Sub


    ''' <summary>
    ''' parametro is never assigned, so the message always carries 0 as lParam. Exceptions are only
    ''' written out through SuperDebugPrint.
    ''' </summary>
    Public Sub NotifyGraphicParametersChanged()

        Dim parametro As Integer
        Try


            Dim mptr As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
            If mptr.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(mptr, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED, 3, parametro)

            End If


        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as NotifyGraphicParametersChanged, sending the break-point visibility message
    ''' with a payload of 0.
    ''' </summary>
    Public Sub NotifyBpVisibilityChanged()
        Dim parameter As Integer
        Try


            Dim mptr As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
            If mptr.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(mptr, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED, 3, parameter)

            End If


        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Same pattern, sending the dynamic edit point message to the calibration manager with a
    ''' payload of 0.
    ''' </summary>
    Public Sub NotifyDynamicEditPointChanged()

        Dim parameter As Integer
        Try


            Dim mptr As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
            If mptr.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(mptr, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED, 3, parameter)

            End If


        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Same pattern, sending the confirmations message with a payload of 0. Any failure is only
    ''' logged.
    ''' </summary>
    Public Sub NotifyConfirmationsChanged()
        Dim parameter As Integer
        Try


            Dim mptr As IntPtr = CalneZa.ProcessAndWindowModule.FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
            If mptr.ToInt32 <> 0 Then
                CalneZa.MessageModule.SuperSendMessage(mptr, CalneZa.CommonModuleAC.WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED, 3, parameter)

            End If


        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub


End Module
End Namespace
