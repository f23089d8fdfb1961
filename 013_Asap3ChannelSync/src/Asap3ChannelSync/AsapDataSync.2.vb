' Builds the grid layout and runs the ASAP3 device session: after authorization and a read of the
' device database, a background worker listens over TCP or a serial port for incoming frames. Both
' listeners gather bytes into a 65535-byte buffer and read a 2-byte big-endian length prefix. Each
' complete frame goes to ProcessCommand, which parses it through Asap3Shared.ParseCommand and then
' syncs the local channel and calibration dictionaries and the LUN snapshot. When a connection
' ends or the worker is cancelled, CleanUpSession clears the shared emulator data, waits for
' IsRefreshing to drop, resyncs and refreshes the grids. CreateSessionData must run before
' listening, because ClearSlots and the sync calls use the dictionaries it creates.
Imports DevComponents.DotNetBar.SuperGrid
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Asap3ClassLibrary
Imports System.IO.Ports

Namespace Asap3ChannelSync
    Partial Module AsapDataSync

#Region "COMMUNICATION METHODS - TRANSMISSION/RECEPTION"
        ''' <summary>
        ''' Set in StartSession from the opened device database; it is only assigned when that
        ''' database read succeeds.
        ''' </summary>
        Private DevicePassword As String

#Region "CONTROLLER COMMUNICATION"


        ''' <summary>
        ''' Nests the read and write channel grids in one horizontal split and the two calibration
        ''' grids in another, then stacks both inside a main split that fills GridHostPanel. The
        ''' calibration half is collapsed unless CalibrationEnabled is 1.
        ''' </summary>
        Public Sub BuildLayout()
            CreateVariableGrid(DeviceSession.AppContext.GridReadChannels, True)
            CreateVariableGrid(DeviceSession.AppContext.GridWriteChannels, False)
            CreateLunGrid(DeviceSession.AppContext.GridReadCalibrations, True)
            CreateLunGrid(DeviceSession.AppContext.GridWriteCalibrations, False)

            DeviceSession.AppContext.LunSplitContainer = New SplitContainer
            DeviceSession.AppContext.LunSplitContainer.Orientation = Orientation.Horizontal
            DeviceSession.AppContext.LunSplitContainer.Left = 0
            DeviceSession.AppContext.LunSplitContainer.Top = 0
            DeviceSession.AppContext.LunSplitContainer.Width = DeviceSession.AppContext.GridHostPanel.Width
            ' For a 600-pixel host panel, each inner container is 300 pixels high with its
            ' splitter at 150, which is the middle of the container.
            DeviceSession.AppContext.LunSplitContainer.Height = DeviceSession.AppContext.GridHostPanel.Height / 2
            DeviceSession.AppContext.LunSplitContainer.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' SplitterDistance is set after Height, so a quarter of the host height falls inside
            ' the container's own half-height size.
            DeviceSession.AppContext.LunSplitContainer.SplitterDistance = DeviceSession.AppContext.GridHostPanel.Height / 4
            DeviceSession.AppContext.LunSplitContainer.Panel1.Controls.Add(DeviceSession.AppContext.GridReadCalibrations)
            DeviceSession.AppContext.LunSplitContainer.Panel2.Controls.Add(DeviceSession.AppContext.GridWriteCalibrations)
            DeviceSession.AppContext.LunSplitContainer.Visible = True

            DeviceSession.AppContext.VariableSplitContainer = New SplitContainer
            DeviceSession.AppContext.VariableSplitContainer.Orientation = Orientation.Horizontal
            DeviceSession.AppContext.VariableSplitContainer.Left = 0
            DeviceSession.AppContext.VariableSplitContainer.Top = 0
            DeviceSession.AppContext.VariableSplitContainer.Width = DeviceSession.AppContext.GridHostPanel.Width
            DeviceSession.AppContext.VariableSplitContainer.Height = DeviceSession.AppContext.GridHostPanel.Height / 2
            DeviceSession.AppContext.VariableSplitContainer.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            DeviceSession.AppContext.VariableSplitContainer.SplitterDistance = DeviceSession.AppContext.GridHostPanel.Height / 4
            DeviceSession.AppContext.VariableSplitContainer.Panel1.Controls.Add(DeviceSession.AppContext.GridReadChannels)
            DeviceSession.AppContext.VariableSplitContainer.Panel2.Controls.Add(DeviceSession.AppContext.GridWriteChannels)
            DeviceSession.AppContext.VariableSplitContainer.Visible = True

            DeviceSession.AppContext.MainSplitContainer = New SplitContainer
            DeviceSession.AppContext.MainSplitContainer.Orientation = Orientation.Horizontal
            DeviceSession.AppContext.MainSplitContainer.Left = 0
            DeviceSession.AppContext.MainSplitContainer.Top = 0
            DeviceSession.AppContext.MainSplitContainer.Width = DeviceSession.AppContext.GridHostPanel.Width
            DeviceSession.AppContext.MainSplitContainer.Height = DeviceSession.AppContext.GridHostPanel.Height
            DeviceSession.AppContext.MainSplitContainer.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' The main splitter sits at half the host height, with the channel block on top and
            ' the calibration block below.
            DeviceSession.AppContext.MainSplitContainer.SplitterDistance = DeviceSession.AppContext.GridHostPanel.Height / 2
            DeviceSession.AppContext.MainSplitContainer.Panel1.Controls.Add(DeviceSession.AppContext.VariableSplitContainer)
            DeviceSession.AppContext.MainSplitContainer.Panel2.Controls.Add(DeviceSession.AppContext.LunSplitContainer)
            ' Collapsing Panel2 hides the calibration block and gives the channel block the full
            ' height.
            If GlobalVariables.CalibrationEnabled = 1 Then
                DeviceSession.AppContext.MainSplitContainer.Panel2Collapsed = False
            Else
                DeviceSession.AppContext.MainSplitContainer.Panel2Collapsed = True
            End If
            ' The tree is attached to the host only at the end, once every nested container and
            ' grid is in place.
            DeviceSession.AppContext.GridHostPanel.Controls.Add(DeviceSession.AppContext.MainSplitContainer)
        End Sub
        Public Sub BuildLayoutWithWaitCursor()
            ' The wait cursor shows only while the UI thread is busy inside BuildLayout; it is
            ' reset straight afterwards.
            Cursor.Current = Cursors.WaitCursor
            BuildLayout()
            Cursor.Current = Cursors.Default
        End Sub
        ''' <summary>
        ''' Reads one byte from a file opened with the VB file functions, at 1-based position 11 +
        ''' offset, and returns 0 when the file is shorter than that. For example, offset 5 needs
        ''' LOF of at least 16 and reads the 16th byte. The result is always 0 to 255.
        ''' </summary>
        Public Function ReadFileByte(ByVal fileNumber As Integer, ByVal offset As Integer) As Integer
            Dim value As Byte = 0
            If LOF(fileNumber) >= 11 + offset Then
                Seek(fileNumber, 11 + offset)
                FileGet(fileNumber, value)
            End If
            Return value

        End Function
        Public Sub ResetState()
            ResetHook()
        End Sub
        Private Sub ResetHook()
        End Sub

        'Start communicating
        Public Sub OpenMainDevice()
            ' Acts only when auto start is on and no session is open. It reads the base device
            ' name from the registry, trimmed and upper-cased, and starts a session for the first
            ' Devices row that qualifies and has that DeviceName, then returns.
            If DeviceSession.AppContext.AutoStartEnabled Then
                If Not IsSessionOpen AndAlso Not IsSessionOpen Then
                    Dim deviceName As String = DeviceSession.AppContext.SharedData.LeggiDeviceBaseDaRegistro().Trim.ToUpper
                    For i As Integer = 0 To DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows.Count - 1
                        ' A row qualifies when ChildrenCount is 0, or when it is negative and Main
                        ' is True. VB Or and And don't short-circuit, so all three columns are
                        ' converted for every row.
                        If CType(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount"), Integer) = 0 Or _
                            (CType(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount"), Integer) < 0 And _
                            CType(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(i).Item("Main"), Boolean) = True) Then
                            If CType(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(i).Item("DeviceName"), String) = deviceName Then
                                Dim description As String = CType(DeviceSession.AppContext.SharedData.DevicesDataSet.Tables("Devices").Rows(i).Item("Description"), String)
                                StartSession(My.Forms.Asap3MainForm, deviceName, description)
                                Exit Sub
                            End If
                        End If
                    Next

                End If
            End If
        End Sub
        ''' <summary>
        ''' Creates fresh dictionaries for a session. The calibration dictionaries exist only when
        ''' CalibrationEnabled is 1, which is why ClearSlots and the sync calls check the same flag.
        ''' </summary>
        Friend Sub CreateSessionData()
            LoopReadChannels = New Dictionary(Of String, AsapValueEntry)
            WriteChannels = New Dictionary(Of String, AsapValueEntry)
            If GlobalVariables.CalibrationEnabled = 1 Then
                LoopReadCalibrations = New Dictionary(Of String, CalibrationSnapshot)
                WriteCalibrations = New Dictionary(Of String, CalibrationSnapshot)
            End If

            _emulatorLuns = New List(Of Asap3EmulatorLUN)
        End Sub
        ''' <summary>
        ''' Sets the server name and version, then starts one background worker for the configured
        ''' transport. RunWorkerAsync returns at once, so the session is flagged open before the
        ''' listener has bound its port or opened its COM port.
        ''' </summary>
        Friend Sub StartListening()
            Asap3Shared.SetServerName("ECT", My.Application.Info.Version.ToString)

            If Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.TCPIP Then
                TcpWorker = New System.ComponentModel.BackgroundWorker
                AddHandler TcpWorker.DoWork, AddressOf RunTcpListener
                AddHandler TcpWorker.RunWorkerCompleted, AddressOf OnTcpWorkerCompleted
                TcpWorker.WorkerReportsProgress = True
                TcpWorker.WorkerSupportsCancellation = True

                TcpWorker.RunWorkerAsync()

            ElseIf Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.RS232 Then
                SerialWorker = New System.ComponentModel.BackgroundWorker
                AddHandler SerialWorker.DoWork, AddressOf RunSerialListener
                AddHandler SerialWorker.RunWorkerCompleted, AddressOf OnSerialWorkerCompleted
                SerialWorker.WorkerReportsProgress = True
                SerialWorker.WorkerSupportsCancellation = True
                SerialWorker.RunWorkerAsync()

            End If

            ' Set for either transport, and also when the mode is neither TCP/IP nor RS232 and no
            ' worker was started.
            IsSessionOpen = True
        End Sub
        ''' <summary>
        ''' Steps run in order: reset the check interval and the receiving flag, create the session
        ''' dictionaries, record the start tick and verify authorization. If authorized, it selects
        ''' the device, loads settings and reads the device database for the password, the CSI data
        ''' and the calibrations. Listening starts only if EnsureDeviceLoaded succeeds; otherwise
        ''' message 500 is shown. An unauthorized user gets the authorization failure message
        ''' instead.
        ''' </summary>
        Public Sub StartSession(ByVal ownerForm As System.Windows.Forms.Form, ByVal deviceName As String, ByVal description As String)
            CheckIntervalTicks = 1000
            IsReceiving = False
            CreateSessionData()

            StartTickCount = My.Computer.Clock.TickCount
            Authorization.AuthorizationCheck.Verify(True)

            If Authorization.AuthorizationCheck.IsAuthorized Then


                SelectDevice(deviceName, description)

                AppGlobals.LoadSettings()
                If SelectedDeviceCount Then
                    'Inizio lettura Database
                    Dim Catenamento As Integer = DeviceSession.AppContext.SharedData.GetDevice_MainIndex(Device.fullpath)
                    Dim xReadingDBDataSet As New System.Data.DataSet
                    Dim BackUpChanged, MyError As Boolean
                    If DeviceSession.AppContext.SharedData.MyReadXML_device_MACRO(My.Forms.Asap3MainForm, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, xReadingDBDataSet, DeviceSession.AppContext.SharedData.GetDevice_PathAndCompleteName(Catenamento), MyError, 0, False, False, 0, 0, True, BackUpChanged, False, False) Then
                        DevicePassword = DeviceSession.AppContext.CommChannels(0).ECTCommObj.ContenutoCampoGetPassSt(xReadingDBDataSet)
                        CsiData = DeviceSession.AppContext.CommChannels(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(xReadingDBDataSet)

                        ' Starts at index 1, so slot 0 of Device.Calibration is left as it is.
                        ' Each later slot gets a new Asap3Calibration before EnableCalibration
                        ' fills it from the dataset, and this runs only when the database read
                        ' returned True.
                        For ciclacal As Integer = 1 To Device.Calibration.Length - 1
                            Device.Calibration(ciclacal) = New Asap3Calibration()
                            EnableCalibration(xReadingDBDataSet, ciclacal)
                        Next
                    End If


                    'Fine lettura database

                    If EnsureDeviceLoaded(ownerForm) Then
                        ' Reached only when EnsureDeviceLoaded returns True, so no worker exists
                        ' for a device that failed to load.
                        StartListening()

                    Else
                        Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 500)
                    End If
                End If
            Else
                ShowAuthorizationFailure(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode)
            End If

        End Sub

        ''' <summary>
        ''' With a worker present, it only requests cancellation; the worker leaves its loop and
        ''' runs CleanUpSession itself. With no worker, cleanup runs here on the calling thread.
        ''' </summary>
        Public Sub StopCommunication()
            If Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.TCPIP Then

                If Not TcpWorker Is Nothing Then
                    TcpWorker.CancelAsync()
                Else
                    CleanUpSession()
                End If

            ElseIf Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.RS232 Then

                If Not SerialWorker Is Nothing Then
                    SerialWorker.CancelAsync()
                Else
                    CleanUpSession()
                End If

            End If

            ' Gives the worker time to see CancellationPending on its next pass before
            ' IsSessionOpen drops. It does not wait for the worker to finish.
            Thread.Sleep(200)
            IsSessionOpen = False
        End Sub

        ''' <summary>
        ''' Runs on the TCP worker thread and listens on all interfaces at AppGlobals.TCPPort. Every
        ''' 5 ms it checks for cancellation, polls and accepts a pending client. It serves one
        ''' client at a time until disconnect, cancellation, a non-positive length or a result of
        ''' 50, then cleans up and waits for the next client.
        ''' </summary>
        Private Sub RunTcpListener(ByVal sender As Object, ByVal args As System.ComponentModel.DoWorkEventArgs)

            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            Dim listener As TcpListener = Nothing

            Try
                Dim port As Integer = AppGlobals.TCPPort
                listener = New TcpListener(IPAddress.Any, port)
                listener.Start()

                Dim stopLoop As Boolean
                Do
                    If worker.CancellationPending Then
                        Exit Do
                    End If
                    System.Threading.Thread.Sleep(5)
                    PollConnection()

                    If listener.Pending Then
                        Dim logLines As List(Of String) = New List(Of String)
                        ' Slots are emptied for each new client, so no channel entries from an
                        ' earlier connection carry over.
                        ClearSlots()

                        Asap3Shared.TCPclient = listener.AcceptSocket()

                        Dim headerBuffer() As Byte = {}
                        Array.Resize(headerBuffer, 256)

                        Dim buffer() As Byte = {}
                        ' This is the working buffer; received counts how many valid bytes sit at
                        ' its start.
                        Array.Resize(buffer, 65535)
                        Dim received As Integer = 0

                        OpenAsapLog()


                        Try
                        While Asap3Shared.SocketConnected(Asap3Shared.TCPclient)
                            IsReceiving = True
                            If worker.CancellationPending Then
                                Exit While
                            End If

                            Dim readCount As Integer = 0
                            ' Asks only for bytes already waiting that also fit in the free space,
                            ' so Receive never blocks the loop.
                            Dim available As Integer = Math.Min(Asap3Shared.TCPclient.Available, buffer.Length - received)
                            If available > 0 Then
                                readCount = Asap3Shared.TCPclient.Receive(buffer, received, available, SocketFlags.None)
                                received = received + readCount
                            Else
                                PollConnection()
                            End If
                            ' Waits for at least 6 bytes, then takes the first 2 as a big-endian
                            ' length that includes the header. The bytes are reversed because
                            ' BitConverter uses machine byte order: 00 0A becomes 0A 00 and reads
                            ' as 10.
                            If received >= 6 Then
                                Dim lengthBytes() As Byte = {}
                                Array.Resize(lengthBytes, 2)
                                Array.Copy(buffer, 0, lengthBytes, 0, 2)
                                Array.Reverse(lengthBytes, 0, 2)
                                Dim messageLength As Short = BitConverter.ToInt16(lengthBytes, 0)
                                ' Int16 makes prefixes of 0x8000 and above negative (80 00 gives
                                ' -32768). Zero or negative ends this client's connection, and the
                                ' largest valid frame, 32767 bytes, always fits the buffer.
                                If messageLength <= 0 Then
                                    Exit While
                                End If
                                ' Once a whole frame is buffered, trailing bytes are set aside and
                                ' the buffer is shrunk so ProcessCommand sees exactly one frame.
                                ' The buffer is then regrown and the leftovers are moved to its
                                ' front. Example: received 30 and length 12 gives a 12-byte frame,
                                ' and received becomes 18 for the next pass, which checks those
                                ' bytes even if nothing new arrives.
                                If messageLength <= received Then
                                    Dim remainder() As Byte = {}
                                    Array.Resize(remainder, received - messageLength)
                                    If remainder.Length > 0 Then
                                        Array.Copy(buffer, messageLength, remainder, 0, remainder.Length)
                                    End If
                                    Array.Resize(buffer, messageLength)
                                    ' Any result other than 50 keeps the connection open.
                                    If ProcessCommand(buffer, logLines) = 50 Then
                                        'Failure in ASGN comm
                                        Exit While
                                    End If

                                    Array.Resize(buffer, 65535)
                                    received = 0
                                    If remainder.Length > 0 Then
                                        Array.Copy(remainder, 0, buffer, 0, remainder.Length)
                                        received = remainder.Length
                                    End If
                                End If
                            End If
                        End While
                        Finally
                        ' The Finally runs on every exit from the client loop, exceptions
                        ' included, so the log is closed, shared data is cleared and the socket is
                        ' closed before the next Accept.
                        IsReceiving = False


                        CloseLog(logLines)
                        CleanUpSession()

                        Asap3Shared.TCPclient.Close()
                        End Try

                    End If ' end se è possibile server prima connessione in arrivo
                Loop Until stopLoop
            Catch ex As SocketException
                ' Only SocketException is handled here; any other exception escapes DoWork and
                ' reaches RunWorkerCompleted as the worker's error, after the listener is stopped.
                CalneZa.CommonModuleAC.SuperDebugPrint("SocketException: " & ex.Message)
            Finally
                listener.Stop()
            End Try

            ' Runs after the listener stops even if no client was ever served, so emulator data
            ' and grids are reset. An unhandled non-socket exception skips it.
            CleanUpSession()

        End Sub

        ''' <summary>
        ''' Uses the same length-prefixed framing as the TCP listener over a serial port at 8 data
        ''' bits, no parity and one stop bit. Unlike TCP, a single port session covers the whole
        ''' worker run; the worker ends when the loop exits.
        ''' </summary>
        Private Sub RunSerialListener(ByVal sender As Object, ByVal args As System.ComponentModel.DoWorkEventArgs)

            Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
            Asap3Shared.Asap3SerialPort = New SerialPort
            Try
                With Asap3Shared.Asap3SerialPort
                    ' Str gives a leading space for positive numbers, which Trim removes; a
                    ' setting of 1 yields "COM2".
                    .PortName = "COM" & Trim(Str(AppGlobals.ComNumberSerialPort + 1))
                    .BaudRate = GetBaudRate(CShort(AppGlobals.BaudRateSerialPort))
                    .Parity = Parity.None
                    .DataBits = 8
                    .StopBits = StopBits.One
                    ' A 1 ms timeout, though each Read asks only for bytes that BytesToRead
                    ' reports as already waiting.
                    .ReadTimeout = 1 'bloccante
                    .WriteTimeout = 500
                    .Open()
                End With

                ' Open throws when the port can't be opened, which goes to the Catch, so this
                ' block runs only for an open port.
                If Asap3Shared.Asap3SerialPort.IsOpen Then
                    'cleaning queue

                    Dim logLines As List(Of String) = New List(Of String)
                    ClearSlots()

                    Dim headerBuffer() As Byte = {}
                    Array.Resize(headerBuffer, 256)

                    Dim buffer() As Byte = {}
                    Array.Resize(buffer, 65535)

                    Dim received As Integer = 0
                    OpenAsapLog()

                    ' Ends when the port closes, on cancellation, or when ProcessCommand returns
                    ' 50.
                    While Asap3Shared.Asap3SerialPort.IsOpen
                        IsReceiving = True
                        If worker.CancellationPending Then
                            Exit While
                        End If

                        Dim readCount As Integer = 0
                        Dim available As Integer = Math.Min(Asap3Shared.Asap3SerialPort.BytesToRead, buffer.Length - received)
                        If available > 0 Then

                            readCount = Asap3Shared.Asap3SerialPort.Read(buffer, received, available)
                            received = received + readCount
                        Else
                            PollConnection()
                        End If
                        If received >= 6 Then
                            Dim lengthBytes() As Byte = {}
                            Array.Resize(lengthBytes, 2)
                            Array.Copy(buffer, 0, lengthBytes, 0, 2)
                            Array.Reverse(lengthBytes, 0, 2)


                            Dim messageLength As Short = BitConverter.ToInt16(lengthBytes, 0)
                            ' Unlike TCP, a non-positive length throws away everything buffered
                            ' and keeps the port open; header FF FF reads as -1 and sets received
                            ' to 0.
                            If messageLength <= 0 Then
                                received = 0
                            ElseIf messageLength <= received Then

                                Dim remainder() As Byte = {}
                                Array.Resize(remainder, received - messageLength)
                                If remainder.Length > 0 Then
                                    Array.Copy(buffer, messageLength, remainder, 0, remainder.Length)
                                End If
                                Array.Resize(buffer, messageLength)
                                If ProcessCommand(buffer, logLines) = 50 Then
                                    'Failure in ASGN comm
                                    Exit While
                                End If
                                Array.Resize(buffer, 65535)
                                received = 0
                                If remainder.Length > 0 Then
                                    Array.Copy(remainder, 0, buffer, 0, remainder.Length)
                                    received = remainder.Length
                                End If

                            End If

                        End If
                    End While
                    ' Runs only on a normal loop exit. In that case CleanUpSession runs here and
                    ' again after the port is closed, while an exception skips CloseLog.
                    IsReceiving = False


                    CloseLog(logLines)
                    CleanUpSession()

                End If

            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint("COM ERROR : " & ex.Message)
            Finally
                Try
                    ' Closing is wrapped so that an error while closing is logged and does not
                    ' escape; the port reference is then cleared.
                    Asap3Shared.Asap3SerialPort.Close()
                Catch exClosing As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(exClosing.Message)
                End Try


            End Try

            Asap3Shared.Asap3SerialPort = Nothing
            CleanUpSession()

        End Sub


        ''' <summary>
        ''' Empties the session dictionaries; the calibration pair is touched only under the same
        ''' flag that created it.
        ''' </summary>
        Private Sub ClearSlots()
            LoopReadChannels.Clear()
            WriteChannels.Clear()
            If GlobalVariables.CalibrationEnabled = 1 Then
                LoopReadCalibrations.Clear()
                WriteCalibrations.Clear()
            End If

        End Sub

        ''' <summary>
        ''' Passes one frame, the first comm channel's ECT object, Device, the access level and the
        ''' read-only flag to Asap3Shared.ParseCommand, which sets result by reference; this
        ''' function returns that result to the listener. After writing the log lines, it syncs the
        ''' local data only when no refresh is running. A frame that arrives during a refresh is
        ''' therefore not mirrored until a later frame.
        ''' </summary>
        Private Function ProcessCommand(ByVal data() As Byte, ByRef logLines As List(Of String)) As Short
            Dim result As Short = 0
            Dim readOnlyMode As Boolean = DebugFileEnabled
            Asap3Shared.ParseCommand(DeviceSession.AppContext.CommChannels(0).ECTCommObj, Device, data, result, logLines, _
                                     Authorization.AuthorizationCheck.AccessLevel, readOnlyMode)
            WriteLogLines(logLines)

            If IsRefreshing = False Then
                ' IsUpdatingLuns stays True for the whole sync and is cleared afterwards.
                IsUpdatingLuns = True
                If IsRefreshing Then
                    CalneZa.CommonModuleAC.SuperDebugPrint("still refeshing?")
                Else
                    ' The LUN list is copied again only when its count changed; a change that
                    ' keeps the count the same does not trigger a new snapshot.
                    If Not Asap3Shared.emulatorLuns.Count = _emulatorLuns.Count Then
                        SnapshotLuns()
                    End If
                    SyncLoopReadChannels()
                    SyncWriteChannels()
                    If GlobalVariables.CalibrationEnabled = 1 Then
                        SyncLoopReadCalibrations()
                        SyncWriteCalibrations()
                    End If

                End If
                IsUpdatingLuns = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Adds an end marker, writes the pending lines and closes the ASAP log; used by both
        ''' listeners when their loop ends.
        ''' </summary>
        Private Sub CloseLog(ByRef logLines As List(Of String))

            Asap3Shared.SuperDebugPrintAndLog("End of log file", logLines)

            WriteLogLines(logLines)

            CloseAsapLog()
        End Sub
#End Region

#Region "Asap3Emulator cache refresh"
        'Syncronizes the asap EMULATOR
        Private Sub CleanUpSession()
            ' Clears the shared data first, so the following snapshot and syncs mirror an empty
            ' emulator. Called from both worker threads and from StopCommunication.
            Asap3Shared.ClearAllData()

            ' Busy-waits without sleeping or timing out until IsRefreshing turns False.
            Do While IsRefreshing
            Loop
            'C'e' stato un rprob di accesso concorrente. Se sto facendo un refresh di qualcosa che mi viene fatto anelato ma non ho ancora risposto ed arriva un altro refresh su quello
            'mentre esegue il refresh delle OMR, lancia un'eccezione concorrente.

            SnapshotLuns()

            SyncLoopReadChannels()
            SyncWriteChannels()
            If GlobalVariables.CalibrationEnabled = 1 Then
                SyncLoopReadCalibrations()
                SyncWriteCalibrations()
            End If
            RefreshAsapGrids()

        End Sub

        ''' <summary>
        ''' Copies the entries of Asap3Shared.emulatorLuns, in order, into the local list after
        ''' emptying it, so both lists have equal counts afterwards.
        ''' </summary>
        Private Sub SnapshotLuns()
            _emulatorLuns.Clear()
            For lunIndex As Integer = 0 To Asap3Shared.emulatorLuns.Count - 1
                _emulatorLuns.Add(Asap3Shared.emulatorLuns(lunIndex))
            Next
        End Sub
#End Region

#End Region


    End Module
End Namespace
