' Moves calibration table bytes between the ECU and the application's per-table buffers, and saves
' a table to a file the user picks. WriteTableBytes records before and after values for each byte
' in the table's step-change list, sends the bytes in firmware-sized pieces, reads them back to
' confirm, and then mirrors them into DeviceRuntimeBuff. CopyToMemoryBuffer does only that last
' mirroring step. Reads go either to the ECU (ReadBlockFromEcu, TryReadEcuByte, and
' DownloadInChunks through DownloadTableRange) or to cached buffers (ReadCachedByte,
' TryReadBufferByte). Buffers filled by the comm object are used from index 1, while caller arrays
' such as arb are indexed from 0.
Option Explicit On

Imports CalneZa
Imports CalneZa.TimeModule
Imports CalneZa.FileModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.ECTConst

Namespace Calibration
Partial Module CalibrationLoader

   ''' <summary>
   ''' Writes LenghtBuffer bytes of arb at Addressoffset within table tIndex and returns True once
   ''' they are confirmed. For TabelType 0 nothing is sent and only the local buffers are updated.
   ''' For TabelType 1 the app must be online and SCO_Client_LockForMe must return 1; otherwise the
   ''' result is False and the local buffers stay unchanged. Any other TabelType also returns False.
   ''' </summary>
   Public Function WriteTableBytes(ByVal tIndex As Integer, ByVal Addressoffset As Integer, ByVal arb() As Byte, ByVal LenghtBuffer As Integer, ByVal boolVerifica As Boolean, ByVal FWVerificaByte As Integer) As Boolean

      Dim i, j As Integer, r As Boolean
      Dim addr As ULong
      Dim err As Boolean, t As Double, cnt As Integer
      Dim Bufferinviato() As Byte
      Dim GiàAvvisatoUpdateMappe As Boolean = False

      ' Pieces larger than 8 bytes are not used: any FWVerificaByte above 8 is clamped, so 16 is
      ' treated as 8 and takes the 8-byte chunked path.
      If FWVerificaByte > 8 Then FWVerificaByte = 8
      Select Case AppContext.AppState.GridStates(tIndex).Base.TabelType
         Case 0
            r = True
         Case 1
            ' Absolute ECU address of the first byte, found by adding the offset to the table's
            ' start address.
            addr = AppContext.AppState.GridStates(tIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + Addressoffset
            If AppConfig.AppConfiguration.IsOnline = False Then
               WriteTableBytes = False
               Exit Function
            Else
               If AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_Client_LockForMe = 1 Then

                  ' With boolVerifica set, the whole write and readback sit between SCO_EnWren
                  ' here and SCO_DisWren after the verification loop, both while the lock is held.
                  If boolVerifica Then AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_EnWren()

                  'Salvataggio array in step diff
                  Dim startDiffCont As Integer
                  ' Step-change entries for this write are appended after the existing ones, and
                  ' startDiffCont marks the first new entry for when valueAfter is filled in.
                  ' Example: 5 existing entries and LenghtBuffer 3 grow the array to 8, with the
                  ' new entries at 5, 6 and 7.
                  startDiffCont = AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo.Length
                  ReDim Preserve AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo(AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo.Length + LenghtBuffer - 1)

                  'prendo valuebefore
                  Dim bufValueBefore() As Byte
                  ReDim bufValueBefore(-1)
                  ' The current ECU contents are read before writing. If that read doesn't return
                  ' exactly LenghtBuffer bytes, nothing is written and the result is False.
                  If ReadBlockFromEcu(tIndex, Addressoffset, LenghtBuffer, bufValueBefore) Then
                     Dim startDiffbuf As Integer
                     startDiffbuf = 0
                     For i = startDiffCont To (AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo.Length - 1)
                        AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo(i).offset = Addressoffset + startDiffbuf
                        ' The read buffer is 1-based, so entry i takes byte startDiffbuf + 1 while
                        ' its offset is Addressoffset + startDiffbuf.
                        AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo(i).valueBefore = bufValueBefore(startDiffbuf + 1)
                        startDiffbuf = startDiffbuf + 1
                     Next

                     ' Short writes go out in one call. Bufferinviato holds the data at indices 1
                     ' to LenghtBuffer, matching the start index 1 passed to the write call, and
                     ' the pause scales with the byte count.
                     If LenghtBuffer <= FWVerificaByte Then

                        ReDim Bufferinviato(LenghtBuffer)
                        For i = 1 To LenghtBuffer
                           Bufferinviato(i) = arb(i - 1)
                        Next
                        AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(AppContext.AppState.GridStates(tIndex).Base.Devicename, addr, Bufferinviato, 1, LenghtBuffer)
                        msPause(AppContext.AppState.GridStates(tIndex).Base.DD_ByteUpdateDelay * LenghtBuffer)

                     Else
                        ' Longer writes with a piece size of 2, 4 or 8 are sent in pieces of that
                        ' size, with a shorter last piece; any other size, including 0 or 1, sends
                        ' one byte per call. Example: 10 bytes with FWVerificaByte 4 go out as 4,
                        ' 4 and 2 bytes at addr, addr+4 and addr+8.
                        Select Case FWVerificaByte
                           Case 2, 4, 8
                              Dim AddressOffsetIndex As Integer
                              Dim x As Integer, sizeToCopy As Integer
                              AddressOffsetIndex = 0
                              i = 0
                              Do While i < LenghtBuffer
                                 ' The buffer is re-created for each piece, so a short last piece
                                 ' carries no bytes from the previous one. i advances inside the
                                 ' copy loop and drives the outer loop.
                                 ReDim Bufferinviato(FWVerificaByte)
                                 sizeToCopy = FWVerificaByte
                                 If (i + sizeToCopy) > LenghtBuffer Then
                                    sizeToCopy = LenghtBuffer - i
                                 End If
                                 For x = 1 To sizeToCopy
                                    i = i + 1
                                    Bufferinviato(x) = arb(i - 1)
                                 Next
                                 AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(AppContext.AppState.GridStates(tIndex).Base.Devicename, addr + AddressOffsetIndex, Bufferinviato, 1, sizeToCopy)
                                 AddressOffsetIndex = AddressOffsetIndex + sizeToCopy
                                 ' The pause uses the full piece size, even for a shorter last
                                 ' piece.
                                 msPause(AppContext.AppState.GridStates(tIndex).Base.DD_ByteUpdateDelay * FWVerificaByte)
                              Loop

                           Case Else

                              ReDim Bufferinviato(1)
                              For i = 1 To LenghtBuffer
                                 Bufferinviato(1) = arb(i - 1)
                                 AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(AppContext.AppState.GridStates(tIndex).Base.Devicename, addr + (i - 1), Bufferinviato, 1, 1)
                                 msPause(AppContext.AppState.GridStates(tIndex).Base.DD_ByteUpdateDelay)
                              Next
                        End Select
                     End If
                     ' After an extra pause the bytes are read back and compared with arb. The
                     ' read, not the write, is retried until the bytes match or 500 TickCount
                     ' milliseconds have passed since the timer was last reset.
                     msPause(AppContext.AppState.GridStates(tIndex).Base.DD_ByteUpdateDelay)
                     t = My.Computer.Clock.TickCount
                     cnt = 0
                     Do
                        cnt = cnt + 1
                        r = True
                        err = False
                        Dim testabufvuoto() As Byte
                        ReDim testabufvuoto(-1)
                        ' The readback uses the same address as the write, and a short read counts
                        ' as a mismatch. valueAfter is overwritten on each attempt, so it holds
                        ' the last bytes read.
                        If AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_ReadCAN_versioni(AppConfig.AppConfiguration.IsOnline, AppContext.AppState.GridStates(tIndex).Base.Devicename, CULng(AppContext.AppState.GridStates(tIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + Addressoffset), LenghtBuffer, testabufvuoto, False) = LenghtBuffer Then
                           For j = 1 To LenghtBuffer
                              If testabufvuoto(j) <> arb(j - 1) Then r = False
                              'salvo valueafter della diff
                              AppContext.AppState.GridStates(tIndex).StepChangedBufferInfo(startDiffCont + j - 1).valueAfter = testabufvuoto(j)

                           Next
                        Else
                            r = False
                        End If
                        If r Then Exit Do
                        ' On the first mismatch, if the grid has a map-opening field, the maps are
                        ' reloaded once through FC_StartupLoadMappe. When that succeeds, the 500
                        ' ms window restarts from that moment.
                        If Not GiàAvvisatoUpdateMappe Then
                           If AppContext.AppState.GridStates(tIndex).Base.ContenutoCampoPerAperturaMappa <> "" Then
                              If DeviceAccess.DeviceAccessor.FC_StartupLoadMappe(tIndex, AppContext.AppState.GridStates(tIndex).Base.Devicename, AppContext.AppState.GridStates(tIndex).Base.Calibration1BasedIndex, AppContext.AppState.GridStates(tIndex).Base.ContenutoCampoPerAperturaMappa, AppContext.AppState.GridStates(tIndex).Base.IndirizzoAssolutoWwTabSelezionata, False, False) Then
                                 t = My.Computer.Clock.TickCount
                                 GiàAvvisatoUpdateMappe = True
                              End If
                           End If
                        End If
                     Loop While My.Computer.Clock.TickCount - t < 500
                  Else
                     ' A failed before-read means no bytes are sent.
                     r = False
                  End If
                  ' Once the lock was obtained, write enable is dropped and the lock released on
                  ' both the success and failure paths.
                  If boolVerifica Then AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_DisWren()
                  'unlock
                  AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_Client_UnLockForMe()

               End If
            End If
      End Select
      ' A confirmed write, or any TabelType 0 call, refreshes the calib memory buffer and copies
      ' arb into DeviceRuntimeBuff from Addressoffset onward, keeping the local image in step with
      ' the ECU.
      If r Then
         Select Case AppContext.AppState.GridStates(tIndex).Base.TabelType
            Case 0, 1
               AppContext.AppState.UpdateCalibMemBuffer(tIndex, True)
         End Select
         For i = 1 To LenghtBuffer
            AppContext.AppState.DeviceRuntimeBuff(tIndex, Addressoffset + (i - 1)) = arb(i - 1)
         Next
      End If
      WriteTableBytes = r
   End Function

   ''' <summary>
   ''' Reads LenghtBuffer bytes starting at the table's start address plus Addressoffset into arb,
   ''' which callers here index from 1. Returns True only when the comm object reports exactly
   ''' LenghtBuffer bytes read.
   ''' </summary>
   Public Function ReadBlockFromEcu(ByVal tIndex As Integer, ByVal Addressoffset As Integer, ByVal LenghtBuffer As Integer, ByRef arb() As Byte) As Boolean
      ReadBlockFromEcu = False
      If AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_ReadCAN_versioni(AppConfig.AppConfiguration.IsOnline, AppContext.AppState.GridStates(tIndex).Base.Devicename, CULng(AppContext.AppState.GridStates(tIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + Addressoffset), LenghtBuffer, arb, False) = LenghtBuffer Then
         ReadBlockFromEcu = True
      Else
         Exit Function
      End If
   End Function

   ''' <summary>
   ''' Applies arb to the local image without contacting the ECU, using the same buffer refresh and
   ''' offset copy that WriteTableBytes does after a confirmed write. Example: Addressoffset 20 with
   ''' 3 bytes fills DeviceRuntimeBuff 20, 21 and 22.
   ''' </summary>
   Public Sub CopyToMemoryBuffer(ByVal tIndex As Integer, ByVal Addressoffset As Integer, ByVal arb() As Byte, ByVal LenghtBuffer As Integer)
      Call AppContext.AppState.UpdateCalibMemBuffer(tIndex, True)
      Dim i As Integer
      For i = 1 To LenghtBuffer
         AppContext.AppState.DeviceRuntimeBuff(tIndex, Addressoffset + (i - 1)) = arb(i - 1)
      Next i
   End Sub

   ''' <summary>
   ''' Returns one byte, from either the cache arrayBufOfValue or the ECU, and reports success in
   ''' ritornoMapByte. RuntimeCalibLen serves as the index in the cache's second dimension and as
   ''' the offset added to ByteAddr for an ECU read.
   ''' </summary>
   Public Function ReadCachedByte(ByVal DeviceIndex As Integer, ByVal DeviceName As String, ByVal ByteAddr As ULong, ByVal RuntimeCalibLen As Long, ByVal vruntime As Boolean,
                                ByVal boolSave As Boolean, ByRef ritornoMapByte As Boolean, ByRef arrayBufOfValue(,) As Byte) As Byte
      Dim outVal As Byte
      Dim outValMap As Byte
      ritornoMapByte = False
      ' TabelType 0 tables, or any call with vruntime set, read only the cache and never the ECU.
      If AppContext.AppState.GridStates(DeviceIndex).Base.TabelType = 0 Or vruntime Then

         If RuntimeCalibLen <= UBound(arrayBufOfValue, 2) Then
            outVal = arrayBufOfValue(DeviceIndex, RuntimeCalibLen)
            ritornoMapByte = True
         Else
            ' An index past the cache's second dimension grows it with ReDim Preserve, which can
            ' change only the last dimension. The new slot is 0, and this still counts as success.
            ReDim Preserve arrayBufOfValue(UBound(arrayBufOfValue, 1), RuntimeCalibLen)
            outVal = arrayBufOfValue(DeviceIndex, RuntimeCalibLen)
            ritornoMapByte = True
         End If
      Else
         ' Other tables read one byte from the ECU at ByteAddr + RuntimeCalibLen. With boolSave
         ' set, that byte is also stored in the cache, growing the cache first if needed.
         If TryReadEcuByte(DeviceIndex, DeviceName, CULng(ByteAddr + RuntimeCalibLen), outValMap) Then
            outVal = outValMap
            If boolSave Then
               If UBound(arrayBufOfValue, 2) < RuntimeCalibLen Then ReDim Preserve arrayBufOfValue(UBound(arrayBufOfValue, 1), RuntimeCalibLen)
               arrayBufOfValue(DeviceIndex, RuntimeCalibLen) = outValMap
            End If
            ritornoMapByte = True
         Else
            ' A failed ECU read returns 0 with ritornoMapByte False, so callers must check the
            ' flag to tell a real 0 from a failure.
            outVal = 0
            ritornoMapByte = False
         End If
      End If
      ReadCachedByte = outVal
   End Function

   ''' <summary>
   ''' Reads from the local DeviceRuntimeBuff image only, not from the ECU, with RTDuploadIndex used
   ''' as an offset within the table.
   ''' </summary>
   Public Function TryReadBufferByte(ByVal tIndex As Integer, ByVal RTDuploadIndex As Long, ByRef vByte As Byte) As Boolean

      ' Indices from num_bytes_tabella upward are rejected.
      If RTDuploadIndex >= AppContext.AppState.GridStates(tIndex).Base.num_bytes_tabella Then
         TryReadBufferByte = False
         Exit Function
      End If

      ' An exception from the buffer access is logged, and the function returns False with vByte
      ' set to 0.
      Try
         vByte = AppContext.AppState.DeviceRuntimeBuff(tIndex, RTDuploadIndex)
      Catch ex As Exception
         SuperDebugPrint(ex.Message)
         vByte = 0
         TryReadBufferByte = False
         Exit Function
      End Try

      TryReadBufferByte = True

   End Function

   ''' <summary>
   ''' Downloads table bytes AddressStartGet to AddressStopGet inclusive and stores them at the same
   ''' offsets in DeviceRuntimeBuff. Example: 10 to 19 gives lunghezza 10, and buf(1..10) lands in
   ''' DeviceRuntimeBuff 10 to 19.
   ''' </summary>
   Public Function DownloadTableRange(ByVal tindex As Integer, ByVal AddressStartGet As Long, ByVal AddressStopGet As Long, ByVal BlockSizePerGROUP As Integer) As Boolean
      Dim j As Integer
      Dim addr As ULong
      Dim lunghezza As Integer
      Dim buf() As Byte
      addr = CULng(AppContext.AppState.GridStates(tindex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + AddressStartGet)
      lunghezza = AddressStopGet - AddressStartGet + 1

      ' An empty range, where stop is one below start, succeeds without contacting the ECU.
      If lunghezza = 0 Then
         DownloadTableRange = True
         Exit Function
      End If
      ReDim buf(lunghezza)

      ' A chunk size of 0 or less is replaced: tables over 4096 bytes read the whole range in one
      ' request, and smaller tables use 128-byte requests.
      If BlockSizePerGROUP <= 0 Then
         If AppContext.AppState.GridStates(tindex).Base.num_bytes_tabella > 4096 Then
            BlockSizePerGROUP = lunghezza
         Else
            BlockSizePerGROUP = 128
         End If
      End If
      DownloadTableRange = DownloadInChunks(tindex, AppContext.AppState.GridStates(tindex).Base.Devicename, addr, lunghezza, BlockSizePerGROUP, True, buf)

      If DownloadTableRange Then
         ' buf is 1-based after DownloadInChunks re-dimensions it, so element j goes to offset
         ' AddressStartGet + j - 1.
         For j = 1 To UBound(buf)
            AppContext.AppState.DeviceRuntimeBuff(tindex, AddressStartGet + j - 1) = buf(j)
         Next j
      End If
   End Function

   ''' <summary>
   ''' Reads BlockLen bytes from ByteAddr in requests of ChunkSize and returns them in ArrayResult
   ''' from index 1. A ChunkSize of 0, or a BlockLen of 0 or less, returns False without reading.
   ''' </summary>
   Public Function DownloadInChunks(ByVal Tindex As Integer, ByVal DeviceName As String, ByVal ByteAddr As ULong, ByVal BlockLen As Integer, ByVal ChunkSize As Integer, ByVal safe As Boolean, ByRef ArrayResult() As Byte) As Boolean

      Dim buf() As Byte, Minibuf() As Byte, Result As Boolean, Totread As Integer
      Dim MiniBufSize As Integer
      Dim ChunkCount As Integer, BlockReminder As Integer, ChunkIndex As Integer
      Dim indexrange, AddressIndexinBlock As Integer

      ReDim buf(-1)
      DownloadInChunks = False
      ReDim Minibuf(1)

      If ChunkSize = 0 Then

      Else

         If ByteAddr < 0 Or BlockLen <= 0 Then

         Else
            Totread = ChunkSize
            ' Example: BlockLen 300 with ChunkSize 128 gives two full chunks and a remainder of
            ' 44. A ChunkSize above BlockLen gives no full chunks and one remainder read of
            ' BlockLen bytes.
            ChunkCount = CInt(Int(BlockLen / Totread))
            BlockReminder = BlockLen - Totread * ChunkCount
            ReDim Minibuf(BlockLen)

            For ChunkIndex = 1 To ChunkCount
               ' Each request must return 1 and fill buf up to exactly the requested count;
               ' otherwise the function exits with False and ArrayResult is left unchanged.
               Result = (AppContext.AppState.CalibEditors(Tindex).servernodeslist(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(safe, DeviceName, CULng(ByteAddr), Totread, buf) = 1)
               If Result Then
                  MiniBufSize = UBound(buf)
                  If Not MiniBufSize = Totread Then
                     Result = False
                     Exit Function
                  Else
                     ' buf is 1-based, so the copy starts at buf(1) and lands after the bytes
                     ' already gathered in Minibuf, which is also used from index 1.
                     Call Array.ConstrainedCopy(buf, 1, Minibuf, AddressIndexinBlock + 1, MiniBufSize)
                     AddressIndexinBlock = AddressIndexinBlock + MiniBufSize
                     ' ByteAddr advances only after full chunks, so the remainder read starts
                     ' where the last full chunk ended.
                     ByteAddr = CULng(ByteAddr + Totread)
                     indexrange = ChunkIndex * Totread
                  End If
               Else
                  Exit Function
               End If

            Next

            If BlockReminder > 0 Then
               Result = (AppContext.AppState.CalibEditors(Tindex).servernodeslist(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(safe, DeviceName, CULng(ByteAddr), BlockReminder, buf) = 1)

               If Result Then
                  MiniBufSize = UBound(buf)
                  If Not MiniBufSize = BlockReminder Then
                     Result = False
                     Exit Function
                  Else
                     Call Array.ConstrainedCopy(buf, 1, Minibuf, AddressIndexinBlock + 1, MiniBufSize)
                     AddressIndexinBlock = AddressIndexinBlock + MiniBufSize
                  End If
               Else
                  Exit Function
               End If

            End If

            ' ArrayResult is sized to the bytes actually gathered, which equals BlockLen once
            ' every read has passed its length check.
            ReDim ArrayResult(AddressIndexinBlock)
            Call Array.ConstrainedCopy(Minibuf, 1, ArrayResult, 1, AddressIndexinBlock)

         End If

         ' Result holds the outcome of the last read. It is True here whenever a read took place,
         ' since any failed read has already exited.
         DownloadInChunks = Result

      End If

   End Function

   ''' <summary>
   ''' Reads one byte at absolute address ByteAddr. When offline, or when the read doesn't return
   ''' exactly 1 byte, Value is set to 0 and the result is False; on success the byte comes from
   ''' index 1 of the buffer.
   ''' </summary>
   Public Function TryReadEcuByte(ByVal tIndex As Integer, ByVal DeviceName As String, ByVal ByteAddr As ULong, ByRef Value As Byte) As Boolean
      Dim testabuf() As Byte

      If AppConfig.AppConfiguration.IsOnline = False Then
         Value = 0
         TryReadEcuByte = False
         Exit Function
      End If

      TryReadEcuByte = False
      ReDim testabuf(-1)
      If AppContext.AppState.CalibEditors(tIndex).servernodeslist(0).ECTCommObj.SCO_ReadCAN_versioni(AppConfig.AppConfiguration.IsOnline, DeviceName, ByteAddr, 1, testabuf, False) = 1 Then Value = testabuf(1) : TryReadEcuByte = True Else Value = 0

   End Function


#Region "salva file calibrazione"
   ''' <summary>
   ''' Asks the user for a file name and checks the overwrite and name-length rules. It then saves
   ''' table tIndex, first downloading the whole table for online tables that haven't been read in
   ''' full.
   ''' </summary>
   Public Sub SaveCalibrationDialog(ByVal MDIH As Form, ByVal tIndex As Integer, ByVal Standalone As Boolean)

      Dim fileBaseName As String = ""
      Dim local_Ext_Calibrazione As String = ""
      Dim titoloforsalva As String = ""
      Dim testoforsalva As String = ""
      Dim filename As String
      Dim flf As String
      Dim ReplaceOldFile As Boolean

      ' The requested calibration type sets the default extension and filter: 1 is .TAB, 2 is .LRN
      ' and 3 is .ECF, each with an XML variant when enabled. Other types leave both empty, so
      ' only the filters appended below remain.
      Select Case AppContext.AppState.GridStates(tIndex).requested_Calibration_Type
         Case 1
            local_Ext_Calibrazione = ".TAB"
            testoforsalva = "Main calib. file (*.TAB)|*.TAB"
            If CalibrationIO.TableSession.EnableXML Then testoforsalva = testoforsalva & "|XML Main calib. file (*.TABX)|*.TABX"
         Case 3
            local_Ext_Calibrazione = ".ECF"
            testoforsalva = "Setup calib. file (*.ECF)|*.ECF"
            If CalibrationIO.TableSession.EnableXML Then testoforsalva = testoforsalva & "|XML Setup calib. file (*.ECFX)|*.ECFX"
         Case 2
            local_Ext_Calibrazione = ".LRN"
            testoforsalva = "Learn calib. file (*.LRN)|*.LRN"
            If CalibrationIO.TableSession.EnableXML Then testoforsalva = testoforsalva & "|XML Learn calib. file (*.LRNX)|*.LRNX"
      End Select

      testoforsalva = testoforsalva & filtroAltreCalibrazioniBin

      If AppContext.AppState.GridStates(tIndex).Base.ElfOriented Then testoforsalva = testoforsalva & filtroAltreCalibrazioniSxx_Save

      titoloforsalva = Localization.LocalizationService.Translate("SAVE_XCALIBRATION_TITLE", "STANDARD_SAVE")

' Each time a name is rejected, the dialog is reconfigured from here, opening in the last chosen
' folder with the current calibration name.
Inizio:
      My.Forms.frmMDI.CommonDialogHook.InitialDirectory = AppContext.AppState.GridStates(tIndex).DIRTROVATA_EDITOR
      My.Forms.frmMDI.CommonDialogHook.FileName = AppContext.AppState.GridStates(tIndex).NomeInCalibrazione
      My.Forms.frmMDI.CommonDialogHook.Title = titoloforsalva
      My.Forms.frmMDI.CommonDialogHook.DefaultExt = UCase(Replace(local_Ext_Calibrazione, ".", ""))
      My.Forms.frmMDI.CommonDialogHook.Filter = testoforsalva
      My.Forms.frmMDI.CommonDialogHook.RestoreDirectory = True
      ' The dialog's own overwrite prompt is off because the code asks its own question below with
      ' message 25.
      My.Forms.frmMDI.CommonDialogHook.OverwritePrompt = False
      Dim dontAskReplaceFile_var As Boolean
      dontAskReplaceFile_var = CalibrationRefreshService.DeviceViewController.DontAskReplaceFile
      ' DontAskReplaceFile is forced True while the dialog is open and restored to its earlier
      ' value whether or not the user confirms.
      CalibrationRefreshService.DeviceViewController.DontAskReplaceFile = True
      If My.Forms.frmMDI.CommonDialogHook.ShowDialog(My.Forms.frmMDI) <> DialogResult.OK Then
         CalibrationRefreshService.DeviceViewController.DontAskReplaceFile = dontAskReplaceFile_var
         Exit Sub
      End If

      CalibrationRefreshService.DeviceViewController.DontAskReplaceFile = dontAskReplaceFile_var

      ReplaceOldFile = False

      ' The chosen folder is stored before any check, so it is kept even if the user cancels
      ' afterwards.
      AppContext.AppState.GridStates(tIndex).DIRTROVATA_EDITOR = GetPath(My.Forms.frmMDI.CommonDialogHook.FileName)
      If System.IO.File.Exists(My.Forms.frmMDI.CommonDialogHook.FileName) Then
         ' An existing file needs a Yes to message 25; No and Cancel both end without saving.
         Select Case MessageModule.MessageBoxHelper.ShowMsgBox(My.Forms.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppContext.AppState.MsgBoxSettings, MsgBoxStyle.YesNoCancel, 25, vbCrLf & My.Forms.frmMDI.CommonDialogHook.FileName)
            Case vbCancel
               Exit Sub
            Case vbYes
               ReplaceOldFile = True
            Case Else
               Exit Sub
         End Select
      Else
         ReplaceOldFile = True
      End If
      If ReplaceOldFile Then
         fileBaseName = GetFileWithoutExt(My.Forms.frmMDI.CommonDialogHook.FileName)

         ' VERIFICO ORA CHE IL NOME DEL FILE D'INIZIALIZZAZIONE NON SIA TROPPO LUNGO
         Dim descrittore As New OggettoDescrittoreClass
         descrittore = GetTypeFiftyObject(tIndex)
         ' Any path that does not reach SALVA falls to GoTo Inizio and reopens the dialog, as an
         ' empty base name does. A descriptor with a limit of 0 or less sets no limit.
         If descrittore Is Nothing Then
            If Len(fileBaseName) > 0 Then
               GoTo SALVA
            End If
         Else
            ' Example: a limit of 8 and a 12-character base name show the message with 8, 12 and
            ' the first 8 characters. When CalibPathMode is not 1, the long name is saved without
            ' asking.
            If GetFileNameLimit(tIndex) > 0 Then
               If Len(fileBaseName) > 0 Then
                  If Len(fileBaseName) > GetFileNameLimit(tIndex) Then
                     If AppContext.AppState.CalibPathMode = 1 Then
                        ' Message 45 offers Yes, No and Cancel. Message 46 is used when
                        ' BeepIfWrongFileLength isn't 1 or Standalone is set, and offers Yes and
                        ' No, with No returning to the dialog. Yes saves under the full, untrimmed
                        ' name.
                        If AppContext.AppState.BeepIfWrongFileLength = 1 And Not Standalone Then
                           Select Case MessageModule.MessageBoxHelper.ShowMsgBox(My.Forms.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppContext.AppState.MsgBoxSettings, MsgBoxStyle.YesNoCancel, 45, GetFileNameLimit(tIndex), Len(fileBaseName), Left(fileBaseName, GetFileNameLimit(tIndex)))
                              Case vbYes
                                 GoTo SALVA
                              Case vbCancel
                                 Exit Sub
                              Case Else
                                 GoTo Inizio
                           End Select
                        Else
                           Select Case MessageModule.MessageBoxHelper.ShowMsgBox(My.Forms.frmMDI, AppConstants.VectorDisplayHost.MessageTable, AppConstants.VectorDisplayHost.ApplicationTitle, AppContext.AppState.MsgBoxSettings, MsgBoxStyle.YesNo, 46, GetFileNameLimit(tIndex), Len(fileBaseName), Left(fileBaseName, GetFileNameLimit(tIndex)))
                              Case vbYes
                                 GoTo SALVA
                              Case vbCancel
                                 Exit Sub
                           End Select

                        End If


                        GoTo Inizio
                     Else
                        GoTo SALVA
                     End If
                  Else
                     GoTo SALVA
                  End If
               End If
            ElseIf Len(fileBaseName) > 0 Then
               GoTo SALVA
            End If
         End If
      End If
      GoTo Inizio
SALVA:
      filename = ""
      flf = ""

      ' A trimmed name of 4 characters or fewer ends without saving.
      If Len(Trim(My.Forms.frmMDI.CommonDialogHook.FileName)) > 4 Then

         filename = Trim(My.Forms.frmMDI.CommonDialogHook.FileName)
         flf = "." & GetExtension(filename)

      Else
         Exit Sub
      End If


      If filename <> "" Then
         ' IsSaving stays True through the download and the save.
         IsSaving = True

         If AppContext.AppState.GridStates(tIndex).Base.TabelType = 1 Then
            ' Online tables not yet read in full are downloaded using MaxDownloadBuffer as the
            ' chunk size, where 0 or less picks the default in DownloadTableRange. If the download
            ' fails, nothing is saved and no message is shown here.
            If AppContext.AppState.GridStates(tIndex).GiaLettaTutta = False Then
               If DownloadTableRange(tIndex, 0, AppContext.AppState.GridStates(tIndex).Base.num_bytes_tabella - 1, AppContext.AppState.GridStates(tIndex).Base.MaxDownloadBuffer) Then
                  AppContext.AppState.GridStates(tIndex).GiaLettaTutta = True
                  MarkAllObjectsRead(tIndex)


               End If
            End If
            If AppContext.AppState.GridStates(tIndex).GiaLettaTutta Then
               SaveCalibrationTable(tIndex, filename, False)

            End If
         Else
            ' Other table types save directly from the local image.
            SaveCalibrationTable(tIndex, filename, False)
         End If

         CalibrationCompare.CompareLogic.UpdateMenuVisibility(True)

         IsSaving = False
         CalibrationEditor.CalibrationWorkspace.ExportWorkspace()

      End If
      ' Tabs are refreshed on every path that reaches SALVA with a usable name.
      Call UpdateCalibrationTabs(tIndex)
   End Sub
#End Region


End Module
End Namespace
