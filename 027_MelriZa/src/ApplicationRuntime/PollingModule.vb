' Polls the connected devices and feeds the bytes it reads into window controls, logger channels
' and alarm channels. On each tick OnPollTick calls ReadChannelValues. Its BuildReadPlan queues
' one MelriZaCommonModule.ReadRanges entry per byte through AddReadRange. BuildDevicePacketLists
' then reads those bytes, synchronously or through the background worker, and lays them out as a
' flat BufferEntry array with one DeviceBlockInfo block per device. Controls are decoded from that
' buffer through TryGetDeviceBuffer, and RunUpdateCycle refreshes the displays only once ScanStage
' reaches 2. Module fields carry that state between ticks, and the remaining routines handle the
' server link, calibration address caches, knobs and gauges.
Imports DorroLio
Imports RemoteDeviceManagementStartStop
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports DevComponents.DotNetBar
Imports ECTSCLibrary
Imports Nevron.Chart
Imports System.IO.Path
Imports DevComponents.Instrumentation
Imports ECTSCLibrary2
Imports ECTColorPicker
Imports ECT3StateControl
Imports DevComponents.DotNetBar.Layout
Imports MelriZaCommon
Imports DisplayEditor
Imports App.KnobControl
Imports App.DeviceStatus
Imports PotentiometerCalibration
Imports AccessControl
Imports ApplicationState
Imports CalibrationData
Imports MainWindow
Imports CalibrationMessaging
Imports DialogService
Imports ClientHelpers
Imports Calibration

Namespace ApplicationRuntime

    Module PollingModule
        ''' <summary>
        ''' Times the static table re-query that BuildReadPlan makes when a round plans no bytes.
        ''' That code restarts it after each re-query, but no routine in this module creates it.
        ''' </summary>
        Public PollStopwatch As System.Diagnostics.Stopwatch
        ''' <summary>
        ''' When True, every loaded window passes the window filter in BuildReadPlan and
        ''' ReadChannelValues. Every planned control is also marked DaRefreshareInQuestoGiro,
        ''' whatever its sampling settings. No routine in this module sets it.
        ''' </summary>
        Public ForceRefresh As Boolean
        ''' <summary>
        ''' Set by GetFastPollPeriod and SetSlowPollPeriod as the inverse of the chosen period in
        ''' seconds.
        ''' </summary>
        Public PollRateHz As Double
        ''' <summary>
        ''' True once ReadDevicesSequentially has sent at least one request since the last connect
        ''' or stop. ConnectToServer and StopCommunication clear it, so the first round of a new
        ''' session only records its time and does not measure a rate against a time from the old
        ''' session.
        ''' </summary>
        Private HasPreviousRead As Boolean
        ''' <summary>
        ''' Times of the latest two calls to ReadDevicesSequentially. Their difference gives the
        ''' sampling rate passed to SetSamplingRate.
        ''' </summary>
        Private CurrentReadTime As DateTime
        Private PreviousReadTime As DateTime
        Public ToggleFlag As Boolean
        ''' <summary>
        ''' While True, RunUpdateCycle skips the animation, knob, window, log, alarm and sampling
        ''' rate refreshes. It still tracks channel health and still sets the end-of-round flags, so
        ''' OnPollTick and WaitForPendingWorker keep working.
        ''' </summary>
        Public IsScanSuspended As Boolean
        ''' <summary>
        ''' 0 and 1 mean the read plan is still being settled. At 2 the buffer is built and the
        ''' displays refresh.
        ''' </summary>
        Public ScanStage As Integer
        ''' <summary>
        ''' Calibration start address caches for categories 1, 3 and 2 in ResolveDeviceAddress,
        ''' indexed by the catalog device index. Each starts with a single table and is rebuilt to
        ''' the catalog's row count the first time the catalog has more rows than the cache.
        ''' </summary>
        Public DeviceAddressTables(0) As AddressTable
        Public SecondaryAddressTables(0) As AddressTable
        Public TertiaryAddressTables(0) As AddressTable
        ''' <summary>
        ''' Set when ApplyCachedReadValues starts the read worker. RunUpdateCycle and
        ''' WaitForPendingWorker clear it, and WaitForPendingWorker loops on it before
        ''' communication, calibration maps or knob state are changed.
        ''' </summary>
        Public IsWorkerPending As Boolean
        ''' <summary>
        ''' RunUpdateCycle sets IsUpdateInProgress on entry and swaps it for IsUpdateCompleted on
        ''' exit. OnPollTick clears both before each read and calls RunUpdateCycle only while both
        ''' are still False, so at most one update runs per tick.
        ''' </summary>
        Public IsUpdateInProgress As Boolean
        Public IsUpdateCompleted As Boolean
        ''' <summary>
        ''' Chooses the read path in BuildDevicePacketLists: True uses ApplyCachedReadValues and the
        ''' background worker, and False uses ReadDevicesSequentially. It also makes SamplingType 1
        ''' and -1 controls read on every round in BuildReadPlan, and it makes OnPollTick skip
        ''' RunUpdateCycle while the worker is busy.
        ''' </summary>
        Public UseAsyncReads As Boolean
        Public IsLoggingEnabled As Boolean
        Public IsReadSuspended As Boolean
        ''' <summary>
        ''' The Pending* arrays are the request handed to the read worker. ApplyCachedReadValues
        ''' uses the Previous* arrays as the values of the last completed run.
        ''' </summary>
        Public PendingVarLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation
        Public PendingDeviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended
        Public PendingVarCount As Integer
        Public PendingDeviceCount As Integer
        Public LastVarLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation
        Public LastDeviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended
        Public LastVarCount As Integer
        Public LastDeviceCount As Integer
        ''' <summary>
        ''' ApplyCachedReadValues reads entries 1 to PreviousVarCount and 1 to PreviousDeviceCount,
        ''' so slot 0 of both arrays never matches anything. On a full match it trims both arrays to
        ''' the current length and adopts them as the current plan.
        ''' </summary>
        Public PreviousVarLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation
        Public PreviousDeviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended
        Public PreviousVarCount As Integer
        Public PreviousDeviceCount As Integer
        ''' <summary>
        ''' Health of the latest RunUpdateCycle round and of the round before it. Only a change
        ''' between the two updates or hides the learn and engine checkboxes.
        ''' </summary>
        Private HasChannelFailure As Boolean
        Private PreviousChannelFailure As Boolean
        Public LogTicks As Long
        ''' <summary>
        ''' Reset to True at the start of ReadChannelValues. Any failed control, unready device,
        ''' missing address or failed static table re-query in BuildReadPlan or ReadChannelValues
        ''' clears it. RunUpdateCycle reads it at the end of the round to decide whether tables are
        ''' reloaded.
        ''' </summary>
        Public AllChannelsWorking As Boolean
        ''' <summary>
        ''' While True, OnPollTick reads channels even without alarm activity, and it leaves the
        ''' learn and engine checkboxes and the knob data flag alone.
        ''' </summary>
        Public IsLearningMode As Boolean
        ''' <summary>
        ''' OnPollTick compares it with 4 so that SetCommState(4) and RefreshConnectionState run
        ''' only while the value differs from 4. This module reads it but never assigns it.
        ''' </summary>
        Public CommState As Short
        Public IsCalibrationRunning As Boolean
        Private IsRefreshingMaps As Boolean

        ''' <summary>
        ''' Holds the cached calibration start addresses of one device, in 51 slots indexed by
        ''' calibration index minus 1.
        ''' </summary>
        Structure AddressTable
            Dim Addresses() As AddressS
            Sub AllocateAddresses()
                ' ReDim with upper bound 50 gives 51 slots, 0 to 50, which hold calibration
                ' indexes 1 to 51.
                ReDim Addresses(50)
                For indice = 0 To UBound(Me.Addresses)
                    ' Each slot gets its own AddressS object, so ResolveDeviceAddress can call
                    ' IsOK and SetAddress on any slot without first checking for Nothing.
                    Me.Addresses(indice) = New AddressS
                Next
            End Sub
        End Structure

        ''' <summary>
        ''' One byte read from the device, stored with its own memory address.
        ''' </summary>
        Public Structure BufferEntry
            ''' <summary>
            ''' Filled from DLV.MemAddr in BuildDevicePacketLists. CopyDeviceBuffer compares it with
            ''' a ULong start address, widening it for the comparison.
            ''' </summary>
            Public Address As UInteger
            Public Value As Byte
        End Structure

        ''' <summary>
        ''' StartIndex and EndIndex are the inclusive range of this device's bytes in the flat
        ''' buffer. ChannelCount is the number of bytes planned. IsReady decides whether lookups on
        ''' the device succeed.
        ''' </summary>
        Public Structure DeviceBlockInfo
            Public StartIndex As Integer
            Public EndIndex As Integer
            Public IsReady As Boolean
            Public ChannelCount As Integer
            ''' <summary>
            ''' Copied into DSIE.protVers and DSIE.maskCANId by BuildDevicePacketLists when the
            ''' device request is built.
            ''' </summary>
            Public ProtocolVersion As Byte
            ''' <summary>
            ''' Set from GetEntryGroup by window controls, or from the device catalog by logger and
            ''' alarm channels while it is still 0. BuildDevicePacketLists multiplies it by 8 for
            ''' lines other than "CAN".
            ''' </summary>
            Public BaseCanId As Integer
            Public MaskCanId As Integer
        End Structure

        Public Structure FrameBytes
            Public Byte0 As Byte
            Public Byte1 As Byte
            Public Byte2 As Byte
            Public Byte3 As Byte
            Public Byte4 As Byte
            Public Byte5 As Byte
            Public Byte6 As Byte
            Public Byte7 As Byte
        End Structure

        Public Structure TimestampHolder
            Public Ticks As Long
        End Structure

        ''' <summary>
        ''' The communication is opened only when the server starts and the node is not yet
        ''' connected. On success all static table starts are reset and the sampling label shows "-"
        ''' until a new rate is measured.
        ''' </summary>
        Public Sub ConnectToServer(ByVal node As ECTServerNode)
            Dim cKey As String
            '
            Cursor.Current = Cursors.WaitCursor
            ' LanciaServer must return True before the node is initialised. When it fails, nothing
            ' else changes and only the cursor is reset.
            If AppContext.AppContext.Devices(0).ECTCommObj.LanciaServer() = True Then
                '
                If node.Connected = False Then
                    ' The node's Connected flag takes the result of SCO_InitComunicazione
                    ' directly, so a failed init leaves the node disconnected and skips every
                    ' reset below.
                    node.Connected = AppContext.AppContext.Devices(0).ECTCommObj.SCO_InitComunicazione("")
                    If node.Connected = True Then
                        ' Each DevIDVAR entry's StaticTableStartAddress is initialised, so
                        ' RefreshDeviceStaticTable and BuildReadPlan fetch every start address
                        ' again from the newly connected node instead of using one from an earlier
                        ' session.
                        For Each cKey In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                            AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(cKey).StaticTableStartAddress.Initialize()
                        Next
                        ' The next ReadDevicesSequentially call then only records its time and
                        ' measures no rate against the old session's PreviousReadTime.
                        HasPreviousRead = False
                        '
                        AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.Text = "-"
                        ' StopCommunication disables this command again, so it stays enabled only
                        ' while a connection made here is open.
                        AppContext.AppContext.MainForm.AlarmCommand.Enabled = True
                    End If
                    '
                End If
                '
            End If
            ' Reached on every path through the If blocks above, so the wait cursor does not
            ' remain after a refused server start or a failed init.
            Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Does nothing unless the grid is visible. Polling is switched off and the worker drained
        ''' before alarms stop and the node closes. Polling is then restored to its earlier setting.
        ''' </summary>
        Public Sub StopCommunication()
            Dim cKey As String
            Dim savePollingEnabled As Boolean
            ' IsGridVisible serves as the connected marker here. It is cleared below, so a second
            ' call returns at once until something sets it again.
            If MelriZaCommonModule.IsGridVisible = False Then Exit Sub
            '
            savePollingEnabled = AppContext.AppContext.PollingEnabled
            AppContext.AppContext.PollingEnabled = False

            ' The worker is drained while polling is off, so no background read is still running
            ' when alarms stop and the node is closed. WaitForPendingWorker gives up after 2000 ms
            ' and clears IsWorkerPending either way.
            WaitForPendingWorker()
            Cursor.Current = Cursors.WaitCursor
            ' Alarms are stopped when they are running or being configured. These are the same two
            ' conditions that make OnPollTick read channels.
            If AppContext.AppContext.AlarmManager.AlarmCheckIsRunning = True Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured = True Then
                AppContext.AppContext.AlarmManager.StopAlarmMode()
            End If

            AppContext.AppContext.MainForm.AlarmCommand.Enabled = False

            ' From here on, every CustomSize, FullAddressProperty and AddressIsOk call that takes
            ' IsGridVisible receives False.
            MelriZaCommonModule.IsGridVisible = False
            '
            AppContext.AppContext.Devices(0).CloseCommunicationWithTheNode()
            ' Resetting every static table start forces it to be fetched again on the next
            ' connection.
            For Each cKey In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(cKey).StaticTableStartAddress.Initialize()
            Next
            '
            CalibrationTableTools.UpdateAnimationState()
            AppContext.AppContext.RefreshConnectionState()
            HasPreviousRead = False
            '
            AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.Visible = False
            Cursor.Current = Cursors.Default
            ' PollingEnabled returns to the value saved on entry, so a caller that had polling
            ' switched off keeps it off.
            AppContext.AppContext.PollingEnabled = savePollingEnabled
        End Sub

        ''' <summary>
        ''' IsRefreshingMaps stops a nested call while a refresh is running. A device is refreshed
        ''' when at least one control enabled for communication uses it.
        ''' </summary>
        Public Sub RefreshEnabledDeviceTables()
            Dim enabledDevices As Dictionary(Of String, Boolean)
            Dim key As String
            Dim windowControls As Dictionary(Of Integer, CtrlWinClass)
            Dim control As CtrlWinClass
            If Not IsRefreshingMaps Then
                ' Permissions are updated before any static table is fetched, so the refresh below
                ' works with current permissions.
                EditPermissions.UpdatePermissions(False)
                IsRefreshingMaps = True
                ' Every DevIDVAR key starts as False, so the lookup in the refresh loop below
                ' always finds its key.
                enabledDevices = New Dictionary(Of String, Boolean)
                For Each key In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                    enabledDevices.Add(key, False)
                Next
                For Each windowControls In MelriZaCommonModule.ControlCache.Values
                    For Each control In windowControls.Values
                        ' Assigning through the Dictionary indexer adds a missing key, so a
                        ' control whose device is not a DevIDVAR key adds an entry that the
                        ' refresh loop, which walks DevIDVAR keys, never visits.
                        If control.AbilitatoAllaComunicazione Then enabledDevices(control.DbMisBasePuro_get()) = True
                    Next
                Next
                For Each deviceKey As String In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                    ' Each device is refreshed at most once, in DevIDVAR key order, however many
                    ' controls use it, and never with a forced read.
                    If enabledDevices(deviceKey) Then RefreshDeviceStaticTable(deviceKey, False)
                Next
                IsRefreshingMaps = False
            End If
        End Sub

        ''' <summary>
        ''' Re-fetches one device's static table start address. When the fetch succeeds and the
        ''' address has moved, every loaded window re-reads all of that device's controls with
        ''' ReadAllControls(deviceKey, False). When it is unchanged, only windows whose controls are
        ''' not all valid re-read them with True. A failed fetch changes nothing beyond the reset
        ''' below.
        ''' </summary>
        Public Sub RefreshDeviceStaticTable(ByVal deviceKey As String, ByVal forceRead As Boolean)
            Dim i As Short
            Dim newAddress As New AddressS
            ' Read before the reset on the next line, so the comparison below uses the address the
            ' device had on entry and not the initialised one.
            Dim previousAddress As ULong = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceKey).StaticTableStartAddress.ReadOnlyAddressValue()
            ' A device with failing channels gets its start address reset before the lookup.
            If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceKey).DevIDVar_AllMyChannelsAreWorking Then AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceKey).StaticTableStartAddress.Initialize()
            ' Only an address that passes IsOK is stored. Otherwise, for a device with failing
            ' channels, the reset made above stays in place.
            newAddress = AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(AppContext.AppContext.Devices(0).Connected, deviceKey, forceRead, True)
            If newAddress.IsOK() Then
                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceKey).StaticTableStartAddress = CType(newAddress.Clone(), AddressS)
                ' For example, a stored start of &H4000 and a new start of &H4100 make every
                ' loaded window re-read the device. A new start of &H4000 again re-reads only
                ' windows that report invalid controls for it.
                If Not (newAddress.ReadOnlyAddressValue() = previousAddress) Then
                    For i = 0 To UBound(MelriZaCommonModule.FormStates)
                        If MelriZaCommonModule.FormStates(i).Loaded Then MelriZaCommonModule.ItemControllers(i).ReadAllControls(deviceKey, False)
                    Next
                Else
                    For i = 0 To UBound(MelriZaCommonModule.FormStates)
                        If MelriZaCommonModule.FormStates(i).Loaded Then
                            If Not MelriZaCommonModule.ItemControllers(i).AllControlsValid(deviceKey) Then MelriZaCommonModule.ItemControllers(i).ReadAllControls(deviceKey, True)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs once per poll tick. When disconnected it clears highlights and marks knob data
        ''' invalid. When connected it runs the map refresh and the server check on their own
        ''' intervals, reads channels if needed, and writes the logs.
        ''' </summary>
        Public Sub OnPollTick(ByVal isConnected As Boolean)
            ' isConnected comes from the caller. The disconnected branch runs on every tick while
            ' it is False.
            If Not isConnected Then
                ' State 4 is set and shown only on the first disconnected tick, not on every tick.
                If Not (CommState = 4) Then
                    AppContext.AppContext.SetCommState(4)
                    AppContext.AppContext.RefreshConnectionState()
                End If
                ' Highlights, panels and the knob data flag are reset on every disconnected tick,
                ' while the state change above happens only once.
                CalibrationTableTools.ClearAllHighlights()
                CalibrationTableTools.RefreshAllPanels()
                KnobController.IsDataValid = False
            Else
                ' Static tables are rechecked every TimeoutTicks. The server link is checked every
                ' CreatedTicks, and that check is skipped while LeftBound is 10.
                If My.Computer.Clock.TickCount - MelriZaCommonModule.ElapsedTicks > MelriZaCommonModule.TimeoutTicks Then
                    RefreshDevicesNeedingMap()
                    ' ElapsedTicks is taken after the refresh, so the next refresh comes more than
                    ' TimeoutTicks after this one ends. For example, with TimeoutTicks 5000, a
                    ' refresh at 15001 that ends at 15301 allows the next one only after 20301.
                    MelriZaCommonModule.ElapsedTicks = My.Computer.Clock.TickCount
                    CalibrationTools.NotifyLoadedDevices()
                End If
                If My.Computer.Clock.TickCount - MelriZaCommonModule.LastConnectionCheckTicks > MelriZaCommonModule.CreatedTicks Then
                    ' ValutoSeInibireStandBy runs on every connection-check interval, including
                    ' intervals where LeftBound is 10 and the server check itself is skipped.
                    CommonModuleAC.ValutoSeInibireStandBy()
                    If Not (MelriZaCommonModule.LeftBound = 10) Then
                        ' When the server no longer answers, communication is stopped and state 4
                        ' is shown. When it answers, permissions are refreshed and state 1 is
                        ' shown.
                        If Not AppContext.AppContext.Devices(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                            ' StopCommunication pauses polling, drains the worker, stops alarms
                            ' and closes the node before state 4 is set and shown.
                            StopCommunication()
                            AppContext.AppContext.MainForm.CommunicationLineEnabled = True
                            AppContext.AppContext.SetCommState(4)
                            AppContext.AppContext.RefreshConnectionState()
                            CalibrationTools.ApplyLogoAndRefresh(True)
                        Else
                            ' Permissions are updated on each successful check, so they are
                            ' re-evaluated once per CreatedTicks interval while the server
                            ' answers.
                            EditPermissions.UpdatePermissions(False)
                            AppContext.AppContext.SetCommState(1)
                            AppContext.AppContext.RefreshConnectionState()
                        End If
                    End If
                    ' The time is stamped whether or not the check ran or succeeded, so a server
                    ' that does not answer is probed again only after another CreatedTicks.
                    MelriZaCommonModule.LastConnectionCheckTicks = My.Computer.Clock.TickCount
                    CalibrationTools.NotifyLoadedDevices()
                End If
                ' One timestamp is taken before the read and shared by all three logs.
                Dim currentTime As DateTime = Now
                ' Channels are read only in learning mode or while alarms are running or being
                ' configured.
                If IsLearningMode Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Then
                    ' A locked calibration or a pending form skips the read for this tick. The
                    ' logs below are still written with this tick's time.
                    If Not CalibrationTools.IsLocked And Not MelriZaCommonModule.IsFormPending Then
                        ' Both flags are cleared before the read, so RunUpdateCycle runs at most
                        ' once per tick. In async mode it also waits until the worker is idle.
                        IsUpdateInProgress = False
                        IsUpdateCompleted = False
                        ' ReadChannelValues runs on this thread and returns after decoding. In
                        ' async mode the values it decodes come from the worker's previous run.
                        ReadChannelValues()
                        If UseAsyncReads Then
                            ' While the worker is still busy, RunUpdateCycle is not called on this
                            ' tick, and IsWorkerPending stays set until a later update or drain
                            ' clears it.
                            If Not AppContext.AppContext.MainForm.DataListBackgroundReader.IsBusy Then
                                If Not (IsUpdateInProgress Or IsUpdateCompleted) Then RunUpdateCycle()
                            End If
                        Else
                            ' In synchronous mode ReadChannelValues has already read the devices,
                            ' so RunUpdateCycle follows the read on the same tick.
                            If Not (IsUpdateInProgress Or IsUpdateCompleted) Then RunUpdateCycle()
                        End If
                    End If
                End If
                ' Outside learning mode, the learn and engine checkboxes are hidden and knob data
                ' is marked invalid on every connected tick.
                If Not IsLearningMode Then
                    If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                    If AppContext.AppContext.MainForm.Engine.Visible Then AppContext.AppContext.MainForm.Engine.Visible = False
                    KnobController.IsDataValid = False
                End If
                ' Each enabled log is written on every connected tick, including ticks where no
                ' read ran, using the time taken before the read.
                If LogService.IsContinuousLogging Then LogService.WriteContinuousLog(currentTime)
                If LogService.IsTriggerLogging Then LogService.WriteTriggerLog(currentTime)
                If LogService.IsEventLogging Then LogService.WriteEventLog(currentTime)
            End If
            ' Runs on every tick, connected or not, after the knob data flag has been updated by
            ' either branch.
            KnobController.UpdateStoreCommands()
        End Sub

        ''' <summary>
        ''' Refreshes the displays from the last read and tracks changes in channel health. Display
        ''' updates need ScanStage 2, which means a buffer was built on this round.
        ''' </summary>
        Public Sub RunUpdateCycle()
            ' Marks the round as started. OnPollTick checks this flag together with
            ' IsUpdateCompleted.
            IsUpdateInProgress = True
            If Not IsScanSuspended Then
                ' At ScanStage 0 or 1 no buffer was rebuilt on this round. Only the serial port
                ' poll and the health tracking below run.
                If ScanStage = 2 Then CalibrationTableTools.UpdateAnimationState()
                ' The knob serial port is polled on every round that is not suspended, whatever
                ' the scan stage.
                KnobController.PollSerialPort()
                If ScanStage = 2 Then
                    CalibrationTools.RefreshLoadedWindows()
                    LogService.RefreshLogDisplay()
                    ' The alarm message check runs only while alarms are running, not while they
                    ' are only being configured.
                    If AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Then AppContext.AppContext.AlarmManager.CheckIfAMessageIsToBeSent()
                    UpdateSamplingRateDisplay()
                End If
            End If
            ' Any failed channel hides the learn checkbox and reloads the static tables of devices
            ' that have enabled controls.
            If Not AllChannelsWorking Then
                If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                HasChannelFailure = True
                ' Every failing round re-fetches the static tables of all devices that have
                ' enabled controls. A device that recovers therefore gets its start address and
                ' control reads refreshed. A call made while a refresh is already running returns
                ' at once.
                RefreshEnabledDeviceTables()
                CalibrationTools.NotifyLoadedDevices()
            Else
                HasChannelFailure = False
                ' Only a fully healthy round stamps LastSuccessfulReadTicks, in
                ' Environment.TickCount milliseconds.
                AppContext.AppContext.LastSuccessfulReadTicks = Environment.TickCount
            End If
            ' The learn and engine checkboxes are updated only when the health state changes, not
            ' on every round.
            If Not (HasChannelFailure = PreviousChannelFailure) Then
                If Not HasChannelFailure Then
                    ' Both checkbox updates run once, on the change from failing to healthy.
                    CalibrationTools.UpdateLearnCheckbox()
                    CalibrationTools.UpdateEngineCheckbox()
                Else
                    AppContext.AppContext.MainForm.CheckLearn.Visible = False
                    AppContext.AppContext.MainForm.Engine.Visible = False
                End If
                ' For example, the first failing round after healthy rounds hides both checkboxes
                ' once. Later failing rounds change nothing until a healthy round calls the two
                ' update routines.
                PreviousChannelFailure = HasChannelFailure
                CalibrationTools.NotifyLoadedDevices()
            End If
            ' These flags tell OnPollTick that the round is done, and they release
            ' IsWorkerPending.
            IsUpdateCompleted = True
            IsUpdateInProgress = False
            ' IsWorkerPending is cleared here as well, which also ends a WaitForPendingWorker loop
            ' that is still pumping messages.
            IsWorkerPending = False
        End Sub

        ''' <summary>
        ''' Shows MeasuredSamplingRate on the status label as the two-decimal text from
        ''' NUM_to_STRINGA_decimali, followed by " Hz" and SamplingRateSuffix, and makes the label
        ''' visible. RunUpdateCycle calls it only at ScanStage 2.
        ''' </summary>
        Public Sub UpdateSamplingRateDisplay()
            ' The rate is formatted before the Try, so a failure of the formatting call is not
            ' caught by the handler below.
            Dim rateText As String = StringModule.NUM_to_STRINGA_decimali(AppContext.AppContext.MeasuredSamplingRate, 2)
            Try
                AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.Text = rateText & " Hz" & AppContext.AppContext.SamplingRateSuffix
                ' An empty suffix shows the normal white label, and any suffix shows it on
                ' Moccasin. BackColor is assigned only when it changes.
                If AppContext.AppContext.SamplingRateSuffix = "" Then
                    If AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.BackColor <> Color.White Then AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.BackColor = Color.White
                Else
                    If AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.BackColor <> Color.Moccasin Then AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.BackColor = Color.Moccasin
                End If
                AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.Visible = True
                ' Refresh repaints the status strip at once, so the new text shows without waiting
                ' for the next paint.
                AppContext.AppContext.MainForm.MainStatusStrip.Refresh()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Runs one read round and stores its results on the controls. BuildReadPlan first reads
        ''' every planned byte into buffer and plan. Each control in a window that passes the filter
        ''' is then decoded from its own bytes. A control is marked failed, together with its
        ''' device, when the device, static table, entry or bytes are unavailable. Logger and alarm
        ''' channels, calibration array reference channels and calibration array stability follow,
        ''' in that order.
        ''' </summary>
        Public Sub ReadChannelValues()
            Dim isRepresentable As Boolean
            Dim potFound As Boolean
            Dim refSize As Integer
            Dim refFlag As Boolean
            Dim failedPotFound As Boolean
            Dim loadedPotFound As Boolean
            Dim arrayRefSize As Integer
            Dim arrayRefFlag As Boolean
            Dim arrayFound As Boolean
            Dim stabilityArrayFound As Boolean
            Dim windowIndex As Short
            Dim rawValue As ULong
            Dim readOk As Boolean
            Dim deviceName As String = ""
            Dim buffer() As BufferEntry
            Dim plan As New Dictionary(Of String, DeviceBlockInfo)
            ' buffer starts with one entry. BuildDevicePacketLists resizes it to the planned byte
            ' count when ScanStage is 2 and leaves it at one entry otherwise.
            ReDim buffer(0)
            ' data starts empty. Each CopyDeviceBuffer call ReDims it to the size requested, so it
            ' only ever holds the bytes of the latest successful lookup.
            Dim data() As Byte = New Byte() {}
            ' Reset before BuildReadPlan, which can already clear it for missing addresses, failed
            ' static table re-queries or unready devices.
            AllChannelsWorking = True
            BuildReadPlan(plan, buffer)
            Dim readExtraChannels As Boolean
            Dim isStringType As Boolean
            Dim lsbFirst As Boolean
            Dim floatValue As Double
            Dim pot As MelriZa.Controllo_tipo_potenziometro
            Dim refAddress As AddressS
            Dim swapBytes As Boolean
            Dim hexText As String
            Dim textFloatValue As Double
            Dim swapTableBytes As Boolean
            Dim tableHexText As String
            Dim failedPot As MelriZa.Controllo_tipo_potenziometro
            Dim loadedPot As MelriZa.Controllo_tipo_potenziometro
            Dim control As CtrlWinClass

            For Each windowControls As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
                For Each control In windowControls.Values
                    windowIndex = control.windowindex
                    ' And binds tighter than Or. Continuous logging therefore adds windows with
                    ' LogEnable set and IsFlagged clear, trigger logging adds windows with both
                    ' set, and alarm activity or ForceRefresh adds every window. This must match
                    ' the filter in BuildReadPlan, or controls are looked up in a buffer that
                    ' lacks their bytes.
                    If MelriZaCommonModule.ItemControllers(windowIndex).PageKey = "" Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = ActiveWindowProvider.GetActivePageKey() Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = MainWindowModule.GetHiddenTabName() Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Or LogService.IsContinuousLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable And Not MelriZaCommonModule.ItemControllers(windowIndex).IsFlagged Or LogService.IsTriggerLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable And MelriZaCommonModule.ItemControllers(windowIndex).IsFlagged Or ForceRefresh Then
                        deviceName = control.DbMisBasePuro_get()
                        ' deviceName is set above even when the device is not planned, so the
                        ' reference-channel reads below use this control's device.
                        If plan.ContainsKey(control.DbMisBasePuro_get()) And control.AbilitatoAllaComunicazione Then
                            ' Inactive entries go to the last Else branch of this block, which
                            ' marks the control unread.
                            If MelriZaCommonModule.ItemControllers(windowIndex).IsEntryActive(control.CommIdListIndex) Then
                                ' Controls whose resolved size is zero are skipped, except types
                                ' 104 and 105. Those are calibration arrays and are refreshed
                                ' through refreshdacentralina further down.
                                If control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) > 0 Or control.tipo = 104 Or control.tipo = 105 Then
                                    ' The static table start must be valid before any byte is
                                    ' used, even when the plan marks the device ready.
                                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() Then
                                        ' IsReady comes from BuildDevicePacketLists. It is set
                                        ' when the read reported every channel of the device
                                        ' working, when the device had no bytes planned, or on a
                                        ' round whose cache did not match.
                                        If plan(control.DbMisBasePuro_get()).IsReady Then
                                            Select Case control.tipo
                                                Case 104, 105
                                                    ' Types 104 and 105 only lose their placeholder
                                                    ' here. Their values come from the stability pass at
                                                    ' the end of this routine.
                                                    MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                Case Else
                                                    ' Only controls that BuildReadPlan picked for this
                                                    ' round are decoded. The others keep their last
                                                    ' value and read time.
                                                    If control.DaRefreshareInQuestoGiro Then
                                                        ' Cleared for each control, so the string
                                                        ' classification of one control never carries over
                                                        ' to the next.
                                                        isStringType = False
                                                        Select Case control.tipo
                                                            Case 11, 13
                                                                ' Types 11 and 13 take the string branch below only
                                                                ' when their source address type is 1. Otherwise
                                                                ' they are decoded like numeric channels.
                                                                If control.VarAddressAndSize.VarSource.Type = CType(1, ECTConst.AddressType) Then isStringType = True
                                                        End Select
                                                        If Not isStringType Then
                                                            ' Conversion 1024 is taken before the type checks.
                                                            ' It keeps only the hex text, in the order the bytes
                                                            ' were read, without the device byte order.
                                                            If control.CustomConversionANDType = 1024 Then
                                                                ' On True, data holds the length in data(0) and the
                                                                ' bytes from data(1) on. On False, data still holds
                                                                ' an earlier lookup's bytes and is not used.
                                                                readOk = TryGetDeviceBuffer(plan, buffer, deviceName, control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), data)
                                                                If readOk Then
                                                                    lsbFirst = False
                                                                    ' With lsbFirst False, the hex text follows the byte
                                                                    ' order in the buffer.
                                                                    control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), lsbFirst, data)
                                                                    control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                    control.Rappresentabile = True
                                                                    ' MarkChannelRead also stamps the read time, which
                                                                    ' SamplingType 1 uses to space later reads.
                                                                    MarkChannelRead(control, True)
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                                Else
                                                                    ' A failed read marks the control, clears its
                                                                    ' device's working flag and AllChannelsWorking, and
                                                                    ' tells the window through OnControlChanged. The
                                                                    ' same four steps recur in most failure branches
                                                                    ' below.
                                                                    MarkChannelRead(control, False)
                                                                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).OnControlChanged(control)
                                                                End If
                                                            Else
                                                                ' Type 13 controls whose address type is not 1 skip
                                                                ' the conversion switch and take the plain hex
                                                                ' branch further down.
                                                                If control.tipo <> 13 Then
                                                                    readOk = TryGetDeviceBuffer(plan, buffer, deviceName, control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), data)
                                                                    If readOk Then
                                                                        ' 1280 keeps the hex in the device byte order
                                                                        ' (LSBMSB). 512 and 768 also parse that hex into the
                                                                        ' unsigned value, falling back to 0 if parsing
                                                                        ' throws. 1024 keeps hex only. Every other
                                                                        ' conversion decodes a number.
                                                                        Select Case control.CustomConversionANDType
                                                                            Case 1280
                                                                                control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, data)
                                                                                control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                ' For 1280, 1024 and the other hex-only cases the
                                                                                ' number and the float are set to 0.
                                                                                ' ApplyBitSequence then rebuilds the bits from the
                                                                                ' hex text instead of the number.
                                                                                control.Valore_ULONG_DaDevice = 0
                                                                                control.Valore_FLOAT_DaDevice = 0
                                                                                control.Rappresentabile = True
                                                                                MarkChannelRead(control, True)
                                                                            Case 512, 768
                                                                                control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                                control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                Try
                                                                                    ' The hex parsed here was built with lsbFirst False,
                                                                                    ' so the number follows the buffer byte order, not
                                                                                    ' the device's LSBMSB setting.
                                                                                    control.Valore_ULONG_DaDevice = StringModule.ValEsa("0x" & control.DatoHex_Originale)
                                                                                Catch ex As Exception
                                                                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                                                                    control.Valore_ULONG_DaDevice = 0
                                                                                End Try
                                                                                control.Valore_FLOAT_DaDevice = 0
                                                                                control.Rappresentabile = True
                                                                                MarkChannelRead(control, True)
                                                                            Case 1024
                                                                                control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                                control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                control.Valore_ULONG_DaDevice = 0
                                                                                control.Valore_FLOAT_DaDevice = 0
                                                                                control.Rappresentabile = True
                                                                                MarkChannelRead(control, True)
                                                                            Case Else
                                                                                ' ELF variable type 3 is decoded as a float in the
                                                                                ' device byte order. The raw unsigned value and the
                                                                                ' hex text are taken without the byte order.
                                                                                If control.DtbELFVarType = 3 Then
                                                                                    floatValue = 0
                                                                                    ' The float read overwrites isRepresentable, so
                                                                                    ' Rappresentabile reflects whether the float could
                                                                                    ' be decoded, not the result of the raw unsigned
                                                                                    ' read above it.
                                                                                    rawValue = AppContext.AppContext.Devices(0).ECTCommObj.GeneralReadDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, isRepresentable)
                                                                                    floatValue = MathModule.GeneralReadFloatDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, isRepresentable)
                                                                                    control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                                    control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                    control.Valore_ULONG_DaDevice = rawValue
                                                                                    control.Valore_FLOAT_DaDevice = floatValue
                                                                                    control.Rappresentabile = isRepresentable
                                                                                    MarkChannelRead(control, True)
                                                                                Else
                                                                                    ' Outside ELF type 3, the device's LSBMSB order
                                                                                    ' applies to both the number and the hex text,
                                                                                    ' unlike the float branch above.
                                                                                    rawValue = AppContext.AppContext.Devices(0).ECTCommObj.GeneralReadDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, isRepresentable)
                                                                                    control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, data)
                                                                                    control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                    control.Valore_ULONG_DaDevice = rawValue
                                                                                    control.Valore_FLOAT_DaDevice = 0
                                                                                    control.Rappresentabile = isRepresentable
                                                                                    MarkChannelRead(control, True)
                                                                                End If
                                                                        End Select
                                                                        ' For a potentiometer, its breakpoint reference
                                                                        ' channels are refreshed from the same buffer. A
                                                                        ' missing buffer or missing read parameters zero the
                                                                        ' channel and do not fail the control.
                                                                        If control.tipo = 6 Then
                                                                            pot = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, potFound)
                                                                            If potFound Then
                                                                                ' One AddressS is reused for all three reference
                                                                                ' channels. GetParametriPerLettura fills it before
                                                                                ' each lookup.
                                                                                refAddress = New AddressS
                                                                                If pot.BreakPoint1_ReferenceChannel.TemporaryChannelID <> "" Then
                                                                                    If pot.BreakPoint1_ReferenceChannel.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then
                                                                                        ' Looked up in the block of this control's device,
                                                                                        ' the same device under which BuildReadPlan queued
                                                                                        ' the reference ranges.
                                                                                        If TryGetDeviceBuffer(plan, buffer, deviceName, refAddress.ReadOnlyAddressValue(), refSize, data) Then
                                                                                            pot.BreakPoint1_ReferenceChannel.AssegnaValoreDaBuffer(data)
                                                                                        Else
                                                                                            pot.BreakPoint1_ReferenceChannel.AzzeraValore()
                                                                                        End If
                                                                                    Else
                                                                                        pot.BreakPoint1_ReferenceChannel.AzzeraValore()
                                                                                    End If
                                                                                End If
                                                                                If pot.BreakPoint2_ReferenceChannel.TemporaryChannelID <> "" Then
                                                                                    If pot.BreakPoint2_ReferenceChannel.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then
                                                                                        If TryGetDeviceBuffer(plan, buffer, deviceName, refAddress.ReadOnlyAddressValue(), refSize, data) Then
                                                                                            pot.BreakPoint2_ReferenceChannel.AssegnaValoreDaBuffer(data)
                                                                                        Else
                                                                                            pot.BreakPoint2_ReferenceChannel.AzzeraValore()
                                                                                        End If
                                                                                    Else
                                                                                        pot.BreakPoint2_ReferenceChannel.AzzeraValore()
                                                                                    End If
                                                                                End If
                                                                                If pot.BreakPoint3_ReferenceChannel.TemporaryChannelID <> "" Then
                                                                                    If pot.BreakPoint3_ReferenceChannel.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then
                                                                                        If TryGetDeviceBuffer(plan, buffer, deviceName, refAddress.ReadOnlyAddressValue(), refSize, data) Then
                                                                                            pot.BreakPoint3_ReferenceChannel.AssegnaValoreDaBuffer(data)
                                                                                        Else
                                                                                            pot.BreakPoint3_ReferenceChannel.AzzeraValore()
                                                                                        End If
                                                                                    Else
                                                                                        pot.BreakPoint3_ReferenceChannel.AzzeraValore()
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                        ' Reached after every successful numeric decode,
                                                                        ' once the reference channels have been handled.
                                                                        MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                                    Else
                                                                        MarkChannelRead(control, False)
                                                                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                        AllChannelsWorking = False
                                                                        MelriZaCommonModule.ItemControllers(windowIndex).OnControlChanged(control)
                                                                    End If
                                                                Else
                                                                    readOk = TryGetDeviceBuffer(plan, buffer, deviceName, control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), data)
                                                                    If readOk Then
                                                                        swapBytes = False
                                                                        ' swapBytes is False, so the hex text of a numeric
                                                                        ' type 13 control keeps the buffer order and is not
                                                                        ' converted to a number.
                                                                        hexText = StringModule.FromOneBasedByteArrayToHexString(CShort(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)), swapBytes, data)
                                                                        control.Rappresentabile = True
                                                                        MarkChannelRead(control, True)
                                                                        control.DatoHex_Originale = hexText
                                                                        control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                        MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                                    Else
                                                                        ' A failed type 13 read also sets both hex texts to
                                                                        ' "0". Most other failure branches leave the earlier
                                                                        ' text in place.
                                                                        control.DatoHex_Originale = "0"
                                                                        control.DatoHex_Interpretato = "0"
                                                                        MarkChannelRead(control, False)
                                                                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                        AllChannelsWorking = False
                                                                        MelriZaCommonModule.ItemControllers(windowIndex).OnControlChanged(control)
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            If control.tipo = 11 Then
                                                                readOk = TryGetDeviceBuffer(plan, buffer, deviceName, control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), data)
                                                                If readOk Then
                                                                    Select Case control.CustomConversionANDType
                                                                        Case 1280
                                                                            control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, data)
                                                                            control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                            control.Valore_ULONG_DaDevice = 0
                                                                            control.Valore_FLOAT_DaDevice = 0
                                                                            control.Rappresentabile = True
                                                                            MarkChannelRead(control, True)
                                                                        ' Unlike the numeric branch, 512 and 768 here do not
                                                                        ' parse the hex text, so the unsigned value stays 0.
                                                                        Case 512, 768
                                                                            control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                            control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                            control.Valore_ULONG_DaDevice = 0
                                                                            control.Valore_FLOAT_DaDevice = 0
                                                                            control.Rappresentabile = True
                                                                            MarkChannelRead(control, True)
                                                                        Case 1024
                                                                            control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                            control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                            control.Valore_ULONG_DaDevice = 0
                                                                            control.Valore_FLOAT_DaDevice = 0
                                                                            control.Rappresentabile = True
                                                                            MarkChannelRead(control, True)
                                                                        Case Else
                                                                            If control.DtbELFVarType = 3 Then
                                                                                textFloatValue = 0
                                                                                rawValue = AppContext.AppContext.Devices(0).ECTCommObj.GeneralReadDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, isRepresentable)
                                                                                textFloatValue = MathModule.GeneralReadFloatDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, isRepresentable)
                                                                                control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, data)
                                                                                control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                control.Valore_ULONG_DaDevice = rawValue
                                                                                control.Valore_FLOAT_DaDevice = textFloatValue
                                                                                control.Rappresentabile = isRepresentable
                                                                                MarkChannelRead(control, True)
                                                                            Else
                                                                                rawValue = AppContext.AppContext.Devices(0).ECTCommObj.GeneralReadDataFromBuffer(data, control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, isRepresentable)
                                                                                control.DatoHex_Originale = StringModule.FromOneBasedByteArrayToHexString(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).LSBMSB, data)
                                                                                control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                                control.Valore_ULONG_DaDevice = rawValue
                                                                                control.Valore_FLOAT_DaDevice = 0
                                                                                control.Rappresentabile = isRepresentable
                                                                                MarkChannelRead(control, True)
                                                                            End If
                                                                    End Select
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                                Else
                                                                    MarkChannelRead(control, False)
                                                                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).OnControlChanged(control)
                                                                End If
                                                            ElseIf control.tipo = 13 Then
                                                                readOk = TryGetDeviceBuffer(plan, buffer, deviceName, control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), data)
                                                                If readOk Then
                                                                    swapTableBytes = False
                                                                    tableHexText = StringModule.FromOneBasedByteArrayToHexString(CShort(control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)), swapTableBytes, data)
                                                                    control.DatoHex_Originale = tableHexText
                                                                    control.DatoHex_Interpretato = control.DatoHex_Originale
                                                                    control.Rappresentabile = True
                                                                    MarkChannelRead(control, True)
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).HidePlaceholder(control)
                                                                Else
                                                                    control.DatoHex_Originale = "0"
                                                                    control.DatoHex_Interpretato = "0"
                                                                    MarkChannelRead(control, False)
                                                                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False
                                                                    MelriZaCommonModule.ItemControllers(windowIndex).OnControlChanged(control)
                                                                End If
                                                            Else
                                                                ' A string-typed control that is neither type 11 nor
                                                                ' type 13 is never decoded. It is counted as a
                                                                ' failed read and marks its device as not fully
                                                                ' working.
                                                                MarkChannelRead(control, False)
                                                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                                                AllChannelsWorking = False
                                                            End If
                                                        End If
                                                        ' Runs after every decoded control, success or
                                                        ' failure. On failure it works on the values left by
                                                        ' the last successful read.
                                                        ApplyBitSequence(control)
                                                    End If
                                            End Select
                                        Else
                                            ' A device left not ready by BuildDevicePacketLists
                                            ' fails every control on it for this round, without
                                            ' calling OnControlChanged.
                                            MarkChannelRead(control, False)
                                            AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                            AllChannelsWorking = False
                                        End If
                                    Else
                                        ' Without a valid static table start the control fails the
                                        ' same way, even if bytes were read for its device.
                                        MarkChannelRead(control, False)
                                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                        AllChannelsWorking = False
                                    End If
                                Else
                                    MarkChannelRead(control, False)
                                    ' When an entry is inactive and CondizioneRispettoADatabase is
                                    ' 2, the control is only marked unread. It does not mark its
                                    ' device or the whole scan as failing.
                                    If Not (control.CondizioneRispettoADatabase = 2) Then
                                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).DevIDVar_AllMyChannelsAreWorking = False
                                        AllChannelsWorking = False
                                    End If
                                End If
                            End If
                        End If
                        ' This follows the read result just stored. A failed potentiometer hides
                        ' and reloads its loaded side table with mode 1100, and a recovered one
                        ' reloads the table once a calibration password is available.
                        If Not control.RisultatoUltimaLettura Then
                            If control.tipo = 6 Then
                                failedPot = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, failedPotFound)
                                If failedPotFound Then
                                    If control.ComePotenziometroHaTabellaLaterale() And failedPot.tabellaCollegatacaricataCorrettamente Then
                                        MelriZaCommonModule.ItemControllers(control.windowindex).PrepareOperation()
                                        failedPot.tabellaCollegatacaricataCorrettamente = False
                                        failedPot.iniziotabella = 0
                                        failedPot.MySideGrid.Visible = False
                                        failedPot.MyLayout.ColumnStyles(1).Width = 0
                                        CalibrationTableTools.UpdatePotentiometerTable(False, control, 1100, False, False)
                                    End If
                                    ' On failure only the first two reference channels are reset,
                                    ' the two that BuildReadPlan queues for a potentiometer.
                                    If failedPot.BreakPoint1_ReferenceChannel.TemporaryChannelID <> "" Then failedPot.BreakPoint1_ReferenceChannel.AzzeraValore()
                                    If failedPot.BreakPoint2_ReferenceChannel.TemporaryChannelID <> "" Then failedPot.BreakPoint2_ReferenceChannel.AzzeraValore()
                                End If
                            End If
                        Else
                            If control.tipo = 6 Then
                                loadedPot = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, loadedPotFound)
                                If loadedPotFound Then
                                    ' The side table is loaded only while
                                    ' tabellaCollegatacaricataCorrettamente is False.
                                    ' MarkChannelRead clears that flag on failure, so recovery
                                    ' triggers exactly one reload.
                                    If KnobController.HasCalibrationPassword(control) And Not loadedPot.tabellaCollegatacaricataCorrettamente And Not (loadedPot.condizioneReferenceChannel = 2) Then
                                        MelriZaCommonModule.ItemControllers(control.windowindex).PrepareOperation()
                                        CalibrationTableTools.UpdatePotentiometerTable(False, control, 1100, False, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' The condition is the same as in BuildReadPlan, so logger and alarm channels are
            ' decoded only on rounds where they could have been queued.
            readExtraChannels = False
            If LogService.IsContinuousLogging Or LogService.IsTriggerLogging Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Or LogService.IsRecording Then readExtraChannels = True
            If readExtraChannels Then
                If LogService.PrimaryLogger IsNot Nothing Then
                    If LogService.PrimaryLogger.triggerModeLogging.Enabled Then
                        ' Each logger channel is looked up in the block of its own device. A
                        ' channel whose device is missing from the plan or not ready gets
                        ' AzzeraValore.
                        For Each channel As OnTheFlyChannel In LogService.PrimaryLogger.triggerModeLogging.channelList
                            If TryGetDeviceBuffer(plan, buffer, channel.GetDeviceName(), channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes(), data) Then
                                channel.AssegnaValoreDaBuffer(data)
                            Else
                                channel.AzzeraValore()
                            End If
                        Next
                    End If
                    If LogService.PrimaryLogger.triggerModeAlternativeInterval.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.PrimaryLogger.triggerModeAlternativeInterval.channelList
                            If TryGetDeviceBuffer(plan, buffer, channel.GetDeviceName(), channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes(), data) Then
                                channel.AssegnaValoreDaBuffer(data)
                            Else
                                channel.AzzeraValore()
                            End If
                        Next
                    End If
                End If
                If LogService.SecondaryLogger IsNot Nothing Then
                    If LogService.SecondaryLogger.triggerModeLogging.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.SecondaryLogger.triggerModeLogging.channelList
                            If TryGetDeviceBuffer(plan, buffer, channel.GetDeviceName(), channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes(), data) Then
                                channel.AssegnaValoreDaBuffer(data)
                            Else
                                channel.AzzeraValore()
                            End If
                        Next
                    End If
                    If LogService.SecondaryLogger.triggerModeAlternativeInterval.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.SecondaryLogger.triggerModeAlternativeInterval.channelList
                            If TryGetDeviceBuffer(plan, buffer, channel.GetDeviceName(), channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes(), data) Then
                                channel.AssegnaValoreDaBuffer(data)
                            Else
                                channel.AzzeraValore()
                            End If
                        Next
                    End If
                End If
                ' Alarm channels are decoded only on the rounds where BuildReadPlan queued them
                ' and set WaitingForData. On other rounds they keep their previous value.
                If (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) And AppContext.AppContext.AlarmManager.WaitingForData Then
                    For Each channel As OnTheFlyChannel In AppContext.AppContext.AlarmManager.alarmTrigger.channelList
                        If TryGetDeviceBuffer(plan, buffer, channel.GetDeviceName(), channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes(), data) Then
                            channel.AssegnaValoreDaBuffer(data)
                        Else
                            channel.AzzeraValore()
                        End If
                    Next
                End If
            End If

            Dim arrayRefAddress As AddressS
            Dim arrayControl As CtrlWinClass
            Dim calibrationArray As MelriZa.Controllo_tipo_CalibrationArray
            ' Reference channels of calibration arrays are decoded per window, from the block of
            ' the window's Base.Devicename, the device BuildReadPlan queued them under.
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                    ' Unlike the control filter, this pass covers only windows with no page key,
                    ' the active page or the hidden tab. Alarm activity or logging alone does not
                    ' decode these reference channels.
                    If MelriZaCommonModule.ItemControllers(windowIndex).PageKey = "" Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = ActiveWindowProvider.GetActivePageKey() Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = MainWindowModule.GetHiddenTabName() Then
                        arrayRefAddress = New AddressS
                        If MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            For Each arrayControl In MelriZaCommonModule.ControlCache(windowIndex).Values
                                Select Case arrayControl.tipo
                                    Case 104, 105
                                        calibrationArray = MelriZaCommonModule.ItemControllers(arrayControl.windowindex).GetCalibrationArray(arrayControl.MyKeyInCollection, arrayFound)
                                        ' Only arrays with animation_requested refresh their
                                        ' reference channels. BuildReadPlan also requires
                                        ' Parola_Ok before it queues them.
                                        If calibrationArray.animation_requested Then
                                            If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1 IsNot Nothing Then
                                                If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.TemporaryChannelID <> "" Then
                                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, arrayRefAddress, arrayRefSize, arrayRefFlag) Then
                                                        If TryGetDeviceBuffer(plan, buffer, MelriZaCommonModule.FormStates(windowIndex).Base.Devicename, arrayRefAddress.ReadOnlyAddressValue(), arrayRefSize, data) Then
                                                            MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.AssegnaValoreDaBuffer(data)
                                                        Else
                                                            MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.AzzeraValore()
                                                        End If
                                                    Else
                                                        MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                            If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2 IsNot Nothing Then
                                                If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.TemporaryChannelID <> "" Then
                                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, arrayRefAddress, arrayRefSize, arrayRefFlag) Then
                                                        If TryGetDeviceBuffer(plan, buffer, MelriZaCommonModule.FormStates(windowIndex).Base.Devicename, arrayRefAddress.ReadOnlyAddressValue(), arrayRefSize, data) Then
                                                            MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.AssegnaValoreDaBuffer(data)
                                                        Else
                                                            MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.AzzeraValore()
                                                        End If
                                                    Else
                                                        MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            Next
                        End If
                    End If
                End If
            Next

            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                    ' And binds tighter than Or, so logging adds only windows with LogEnable set.
                    ' Unlike the first filter, IsFlagged and ForceRefresh play no part here.
                    If MelriZaCommonModule.ItemControllers(windowIndex).PageKey = "" Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = ActiveWindowProvider.GetActivePageKey() Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = MainWindowModule.GetHiddenTabName() Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Or LogService.IsContinuousLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable Or LogService.IsTriggerLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable Then
                        If MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            For Each stabilityControl As CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                                Select Case stabilityControl.tipo
                                    Case 104, 105
                                        Dim stabilityArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(stabilityControl.windowindex).GetCalibrationArray(stabilityControl.MyKeyInCollection, stabilityArrayFound)
                                        Dim formulaNames As List(Of String)
                                        ' Formulas are loaded once per window, before the first
                                        ' stability refresh that needs them.
                                        If Not MelriZaCommonModule.FormStates(stabilityControl.windowindex).FormuleCaricate Then
                                            formulaNames = New List(Of String)
                                            MelriZaCommonModule.ItemControllers(stabilityControl.windowindex).LoadCalibrationControls(formulaNames)
                                        End If
                                        ' Stability levels 0 to 2 ask the array to refresh from
                                        ' the device. Reaching level 3 counts as a successful read
                                        ' and stamps the read time. Level 3 itself is skipped.
                                        Select Case CInt(stabilityArray.Stability)
                                            Case 0, 1
                                                Dim refreshFailed As Boolean = False
                                                Dim windowTitle As String = CalibrationTools.GetWindowTitle(stabilityControl)
                                                stabilityArray.refreshdacentralina(windowTitle, refreshFailed)
                                                If stabilityArray.Stability = CType(3, ECTConst.ArrayStabilitylevels) Then
                                                    ' Only reaching level 3 sets the control's result. A
                                                    ' refresh that stays below 3 leaves
                                                    ' RisultatoUltimaLettura as MarkChannelRead last set
                                                    ' it.
                                                    stabilityControl.RisultatoUltimaLettura = True
                                                    stabilityControl.LatestReadTime = Environment.TickCount
                                                End If
                                            Case 2
                                                Dim stableRefreshFailed As Boolean = False
                                                Dim stableWindowTitle As String = CalibrationTools.GetWindowTitle(stabilityControl)
                                                stabilityArray.refreshdacentralina(stableWindowTitle, stableRefreshFailed)
                                                If stabilityArray.Stability = CType(3, ECTConst.ArrayStabilitylevels) Then
                                                    stabilityControl.RisultatoUltimaLettura = True
                                                    stabilityControl.LatestReadTime = Environment.TickCount
                                                End If
                                        End Select
                                End Select
                            Next
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' BitSequence lists source bit numbers separated by commas. The first listed bit becomes
        ''' the lowest bit of the result, a "." is put every four bits, and "b" ends the string. The
        ''' string is then padded to size*8 bits.
        ''' </summary>
        Public Sub ApplyBitSequence(ByVal control As CtrlWinClass)
            ' A blank BitSequence leaves both the hex text and the number untouched.
            If Trim(control.BitSequence) <> "" Then
                ' Each item later goes through CInt, which throws on an item that is not a number,
                ' such as an empty item after a trailing comma.
                Dim bits() As String = Split(control.BitSequence, ",")
                ' A raw value of 0 takes the branch below, which rebuilds the bits from the
                ' original hex text. The conversions above store 0 as the number and keep only
                ' hex.
                If control.Valore_ULONG_DaDevice > 0 Then
                    Dim binary As String = "b"
                    Dim lastBit As String = ""
                    Dim nibble As Integer = 0
                    ' size comes from the same CustomSize call the decode used, so the padding
                    ' matches the bytes read.
                    Dim size As Integer = control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                    ' A size of 0 leaves the control unchanged.
                    If size > 0 Then
                        Dim hexValue As String
                        Dim index, bitIndex As Integer
                        For index = 0 To bits.Length - 1
                            ' For example, with BitSequence "3,0", value &H8 and size 1, the
                            ' picked bits give "01b" and the padding gives "0000.0001b".
                            If nibble = 4 Then
                                binary = "." & binary
                                nibble = 0
                            End If
                            bitIndex = CInt(bits(index))
                            ' The first listed bit is prepended first, so it ends up rightmost, as
                            ' the lowest bit of the rebuilt value.
                            If MathModule.bit_on(control.Valore_ULONG_DaDevice, bitIndex) Then
                                binary = "1" & binary
                                lastBit = "1"
                            Else
                                binary = "0" & binary
                                lastBit = "0"
                            End If
                            nibble += 1
                        Next
                        ' When more bits are listed than size*8, this loop does not run and
                        ' nothing is padded. For example, size 1 with nine listed bits yields nine
                        ' bits.
                        For fillIndex As Integer = bits.Length To size * 8 - 1
                            If nibble = 4 Then
                                binary = "." & binary
                                nibble = 0
                            End If
                            Select Case control.CustomConversionANDType
                                ' Conversion 256 pads with the last picked bit instead of 0. For
                                ' example, bits "7" with value &H80 and size 1 give "1111.1111b".
                                Case 256
                                    binary = lastBit & binary
                                Case Else
                                    binary = "0" & binary
                            End Select
                            nibble += 1
                        Next
                        ' BIN_TO_ESA receives the text with its "." separators and its trailing
                        ' "b".
                        hexValue = StringModule.BIN_TO_ESA(binary)
                        If hexValue = "" Then hexValue = "0"
                        control.DatoHex_Interpretato = hexValue
                        ' The rebuilt hex must fit in 64 bits, or CULng throws.
                        control.Valore_ULONG_DaDevice = CULng("&h" & hexValue)
                    End If
                Else
                    If control.DatoHex_Originale <> "" Then
                        ' CULng parses the original hex text and throws on text that is not hex or
                        ' does not fit 64 bits.
                        Dim originalValue As ULong = CULng("&h" & control.DatoHex_Originale)
                        Dim originalBinary As String = "b"
                        Dim originalLastBit As String = ""
                        Dim originalNibble As Integer = 0
                        Dim originalSize As Integer = control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                        If originalSize > 0 Then
                            Dim originalHex As String
                            Dim originalIndex, originalBitIndex As Integer
                            ' Same selection as above, but from the value parsed out of the hex
                            ' text. For example, BitSequence "2,3" on hex 0C with size 1 picks
                            ' "11b" and pads it to "0000.0011b".
                            For originalIndex = 0 To bits.Length - 1
                                If originalNibble = 4 Then
                                    originalBinary = "." & originalBinary
                                    originalNibble = 0
                                End If
                                originalBitIndex = CInt(bits(originalIndex))
                                If MathModule.bit_on(originalValue, originalBitIndex) Then
                                    originalBinary = "1" & originalBinary
                                Else
                                    originalBinary = "0" & originalBinary
                                End If
                                originalNibble += 1
                            Next
                            For originalFillIndex As Integer = bits.Length To originalSize * 8 - 1
                                If originalNibble = 4 Then
                                    originalBinary = "." & originalBinary
                                    originalNibble = 0
                                End If
                                Select Case control.CustomConversionANDType
                                    Case 256
                                        originalBinary = originalLastBit & originalBinary
                                    Case Else
                                        originalBinary = "0" & originalBinary
                                End Select
                                originalNibble += 1
                            Next
                            originalHex = StringModule.BIN_TO_ESA(originalBinary)
                            control.DatoHex_Interpretato = originalHex
                            ' Here the hex is checked with ValidEsa0x before CULng, so a result
                            ' that fails the check leaves the number at 0 instead of throwing.
                            If StringModule.ValidEsa0x("0x" & originalHex) Then control.Valore_ULONG_DaDevice = CULng("&h" & originalHex)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Collects, for every window that is read on this round, the byte ranges to fetch into
        ''' MelriZaCommonModule.ReadRanges and the per-device blocks in plan. It then runs the read through
        ''' BuildDevicePacketLists. The window filter must match ReadChannelValues.
        ''' </summary>
        Public Sub BuildReadPlan(ByRef plan As Dictionary(Of String, DeviceBlockInfo), ByRef buffer() As BufferEntry)
            Dim refSize As Integer
            Dim refFlag As Boolean
            Dim arrayFound As Boolean
            Dim stabilityArrayFound As Boolean
            Dim potFound As Boolean
            Dim entryCount As Integer
            Dim deviceName As String = ""
            Dim windowIndex As Short
            Dim refAddress As New AddressS
            ' Cleared every round. It is set again only when alarm channels are queued below, and
            ' ReadChannelValues decodes alarm channels only while it is set.
            AppContext.AppContext.AlarmManager.WaitingForData = False
            ' ReadRanges is filled 1-based, and entryCount is the index of the last entry written.
            entryCount = 0
            Dim readExtraChannels As Boolean
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                ' Windows with no objects are skipped here. The filter in ReadChannelValues has no
                ' such check.
                If MelriZaCommonModule.FormStates(windowIndex).Loaded And MelriZaCommonModule.FormStates(windowIndex).QuantitaOggettiFinestra > 0 Then
                    ' And binds tighter than Or, as in ReadChannelValues. Continuous logging takes
                    ' LogEnable windows with IsFlagged clear, and trigger logging takes those with
                    ' IsFlagged set.
                    If MelriZaCommonModule.ItemControllers(windowIndex).PageKey = "" Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = ActiveWindowProvider.GetActivePageKey() Or MelriZaCommonModule.ItemControllers(windowIndex).PageKey = MainWindowModule.GetHiddenTabName() Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Or LogService.IsContinuousLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable And Not MelriZaCommonModule.ItemControllers(windowIndex).IsFlagged Or LogService.IsTriggerLogging And MelriZaCommonModule.FormStates(windowIndex).LogEnable And MelriZaCommonModule.ItemControllers(windowIndex).IsFlagged Or ForceRefresh Then
                        If MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            For Each arrayControl As CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                                If arrayControl.DbMisBasePuro_get() <> "" Then
                                    deviceName = arrayControl.DbMisBasePuro_get()
                                    ' Every device of a calibration window gets a plan block, even
                                    ' one with nothing to read. BuildDevicePacketLists then marks
                                    ' such a block ready.
                                    If Not plan.ContainsKey(deviceName) Then plan.Add(deviceName, New DeviceBlockInfo)
                                End If
                                Select Case arrayControl.tipo
                                    Case 104, 105
                                        Dim calibrationArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(arrayControl.windowindex).GetCalibrationArray(arrayControl.MyKeyInCollection, arrayFound)
                                        If calibrationArray.animation_requested And MelriZaCommonModule.FormStates(windowIndex).Base.Parola_Ok Then
                                            ' DeviceBlockInfo is a structure, so reading it from
                                            ' the dictionary gives a copy. The field is set on the
                                            ' copy and the copy written back, as everywhere plan
                                            ' is changed.
                                            Dim arrayInfo As DeviceBlockInfo = plan(deviceName)
                                            ' A later control on the same device overwrites
                                            ' BaseCanId, so the device ends up with the group of
                                            ' the last control chosen.
                                            arrayInfo.BaseCanId = MelriZaCommonModule.ItemControllers(windowIndex).GetEntryGroup(arrayControl.CommIdListIndex)
                                            plan(deviceName) = arrayInfo
                                            If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1 IsNot Nothing Then
                                                If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.TemporaryChannelID <> "" Then
                                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then
                                                        ' The range is queued under the window's
                                                        ' Base.Devicename, the device ReadChannelValues
                                                        ' later looks it up in.
                                                        AddReadRange(plan, MelriZaCommonModule.FormStates(windowIndex).Base.Devicename, MelriZaCommonModule.ReadRanges, entryCount, refAddress.ReadOnlyAddressValue(), refSize)
                                                    Else
                                                        ' A reference channel whose read parameters cannot
                                                        ' be obtained gets AzzeraValore now, because no
                                                        ' range is queued for it.
                                                        MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP1.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                            If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2 IsNot Nothing Then
                                                If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.TemporaryChannelID <> "" Then
                                                    If MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then
                                                        AddReadRange(plan, MelriZaCommonModule.FormStates(windowIndex).Base.Devicename, MelriZaCommonModule.ReadRanges, entryCount, refAddress.ReadOnlyAddressValue(), refSize)
                                                    Else
                                                        MelriZaCommonModule.FormStates(windowIndex).ReferenceChannel_BP2.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            Next
                        End If
                        For Each control As CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                            If control.AbilitatoAllaComunicazione Then
                                If control.DbMisBasePuro_get() <> "" Then
                                    deviceName = control.DbMisBasePuro_get()
                                    If Not plan.ContainsKey(deviceName) Then plan.Add(deviceName, New DeviceBlockInfo)
                                End If
                                If MelriZaCommonModule.ItemControllers(windowIndex).IsEntryActive(control.CommIdListIndex) Then
                                    ' The static table start must be valid. Otherwise the window
                                    ' is flagged ComunicazioneInFail and the control is not
                                    ' planned.
                                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() Then
                                        ' The refresh flag is cleared for every planned control
                                        ' and set again below. A control not chosen on this round
                                        ' is skipped by ReadChannelValues.
                                        control.DaRefreshareInQuestoGiro = False
                                        Dim mustRead As Boolean = False
                                        ' Without LetturaContinua, mustRead stays False, so the
                                        ' control is read again only after a failed read or under
                                        ' ForceRefresh. For example, one successful read leaves it
                                        ' unread on later rounds.
                                        If control.LetturaContinua Then
                                            ' SamplingType 0 is read every round. Type 1 is read
                                            ' every round in async mode, otherwise after its
                                            ' minimum interval has passed. Type -1 is read every
                                            ' round in async mode, otherwise only until it has a
                                            ' read time.
                                            Select Case CInt(control.SamplingType)
                                                Case 1
                                                    If UseAsyncReads Then
                                                        mustRead = True
                                                    Else
                                                        If control.MinimumSamplingIntervalInSeconds >= 0 Then
                                                            ' For example, a last read at 10000 ticks, now
                                                            ' 12500, and a 2 second minimum give 2.5 seconds,
                                                            ' which is over 2, so the control is read. A
                                                            ' negative minimum interval never triggers a read
                                                            ' from this branch.
                                                            Dim elapsedSeconds As Double = (Environment.TickCount - control.LatestReadTime) / 1000
                                                            If elapsedSeconds > control.MinimumSamplingIntervalInSeconds Then mustRead = True
                                                        End If
                                                    End If
                                                Case 0
                                                    mustRead = True
                                                Case -1
                                                    If UseAsyncReads Then
                                                        mustRead = True
                                                    Else
                                                        ' LatestReadTime stays 0 until the first read
                                                        ' attempt, because MarkChannelRead stamps it on
                                                        ' success and on failure.
                                                        If control.LatestReadTime = 0 Then mustRead = True
                                                    End If
                                            End Select
                                        End If
                                        ' A control whose last read failed is always retried,
                                        ' whatever its sampling setting.
                                        If Not control.RisultatoUltimaLettura Or mustRead Or ForceRefresh Then control.DaRefreshareInQuestoGiro = True
                                        If control.DaRefreshareInQuestoGiro Then
                                            Dim info As DeviceBlockInfo = plan(deviceName)
                                            info.BaseCanId = MelriZaCommonModule.ItemControllers(windowIndex).GetEntryGroup(control.CommIdListIndex)
                                            plan(deviceName) = info
                                            Dim varAddress As New AddressS
                                            If MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                                                Dim calibrationAddress As New AddressS
                                                calibrationAddress = GetCalibrationAddress(AppContext.AppContext.MainForm, control)
                                                ' When the calibration address is not valid,
                                                ' varAddress keeps the fresh AddressS created above
                                                ' and FullAddressProperty is not updated.
                                                If calibrationAddress.IsOK() Then
                                                    ' In calibration mode the address is the calibration
                                                    ' base plus the variable's CalibrationOffset. It is
                                                    ' written back to FullAddressProperty because
                                                    ' ReadChannelValues looks up the buffer by that
                                                    ' property.
                                                    varAddress.SetAddress(CULng(calibrationAddress.ReadOnlyAddressValue() + control.VarAddressAndSize.VarSource.CalibrationOffset))
                                                    control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible) = CType(varAddress.Clone(), AddressS)
                                                End If
                                            Else
                                                ' Outside calibration mode the stored full address
                                                ' is used as it is.
                                                varAddress = control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible)
                                            End If
                                            If varAddress.IsOK() Then
                                                Select Case control.tipo
                                                    Case 13
                                                        ' Type 13 is queued only for a frozen window or when
                                                        ' tables may be read, and it never adds reference
                                                        ' channels.
                                                        If MelriZaCommonModule.FormStates(windowIndex).Frozen Or EditPermissions.CanReadTables Then
                                                            ' varAddress.IsOK was already checked above, so only
                                                            ' the Illeggibile test can drop the range here.
                                                            If varAddress.IsOK() And Not control.VarAddressAndSize.VarSource.Illeggibile() Then AddReadRange(plan, deviceName, MelriZaCommonModule.ReadRanges, entryCount, varAddress.ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                                                        End If
                                                    Case 104, 105
                                                        ' A window that is already failing has its array
                                                        ' control laid out through LayoutDisplayControl
                                                        ' instead of having its refresh queued.
                                                        If MelriZaCommonModule.FormStates(windowIndex).ComunicazioneInFail Then
                                                            MelriZaCommonModule.ItemControllers(windowIndex).LayoutDisplayControl(True, control, -1, False, True, True)
                                                        Else
                                                            If control.DaRefreshareInQuestoGiro Then
                                                                Dim stabilityArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(control.windowindex).GetCalibrationArray(control.MyKeyInCollection, stabilityArrayFound)
                                                                ' Level 3 falls back to 2 and level 2 stays, so a
                                                                ' chosen stable array is refreshed by the stability
                                                                ' pass in ReadChannelValues. Levels 0 and 1 are left
                                                                ' alone. No byte range is queued for the array
                                                                ' itself.
                                                                If Not (CInt(stabilityArray.Stability) < 2) Then stabilityArray.Stability = CType(2, ECTConst.ArrayStabilitylevels)
                                                            End If
                                                        End If
                                                    Case Else
                                                        ' Frozen windows read every type. Otherwise type 11
                                                        ' needs CanReadStrings and every other type passes.
                                                        If MelriZaCommonModule.FormStates(windowIndex).Frozen Or Not (control.tipo = 11) Or control.tipo = 11 And EditPermissions.CanReadStrings Then
                                                            If varAddress.IsOK() And Not control.VarAddressAndSize.VarSource.Illeggibile() Then
                                                                If control.tipo = 103 Then
                                                                    Dim windowTitle As String = CalibrationTools.GetWindowTitle(control)
                                                                    ' Device parameters for type 103 are loaded before
                                                                    ' the range is added, so Parola_Ok below reflects
                                                                    ' the loaded parameters.
                                                                    LoadDeviceParameters(control.windowindex, windowTitle)
                                                                End If
                                                                ' And binds tighter than Or: type 103 is queued only
                                                                ' when Parola_Ok is set, and every other type always
                                                                ' is.
                                                                If control.tipo = 103 And MelriZaCommonModule.FormStates(windowIndex).Base.Parola_Ok Or Not (control.tipo = 103) Then AddReadRange(plan, deviceName, MelriZaCommonModule.ReadRanges, entryCount, varAddress.ReadOnlyAddressValue(), control.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                                                                ' Potentiometer reference ranges are queued under
                                                                ' the control's device, after the control's own
                                                                ' range.
                                                                If control.tipo = 6 Then
                                                                    Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, potFound)
                                                                    If potFound Then
                                                                        If pot.BreakPoint1_ReferenceChannel.TemporaryChannelID <> "" Then
                                                                            If pot.BreakPoint1_ReferenceChannel.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then AddReadRange(plan, deviceName, MelriZaCommonModule.ReadRanges, entryCount, refAddress.ReadOnlyAddressValue(), refSize)
                                                                        End If
                                                                        If pot.BreakPoint2_ReferenceChannel.TemporaryChannelID <> "" Then
                                                                            If pot.BreakPoint2_ReferenceChannel.GetParametriPerLettura(MelriZaCommonModule.IsGridVisible, refAddress, refSize, refFlag) Then AddReadRange(plan, deviceName, MelriZaCommonModule.ReadRanges, entryCount, refAddress.ReadOnlyAddressValue(), refSize)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                End Select
                                                ' The window fail flag follows the last control
                                                ' examined. One control without a valid address sets
                                                ' it, and a later valid one clears it again.
                                                MelriZaCommonModule.FormStates(windowIndex).ComunicazioneInFail = False
                                            Else
                                                ' A missing variable address also clears
                                                ' AllChannelsWorking before any byte has been read.
                                                MelriZaCommonModule.FormStates(windowIndex).ComunicazioneInFail = True
                                                AllChannelsWorking = False
                                            End If
                                        End If
                                    Else
                                        ' An invalid static table start flags the window but
                                        ' leaves AllChannelsWorking alone here. ReadChannelValues
                                        ' clears it when it reaches the control.
                                        MelriZaCommonModule.FormStates(windowIndex).ComunicazioneInFail = True
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
            readExtraChannels = False
            ' Same condition as in ReadChannelValues, which decodes the lists queued here.
            If LogService.IsContinuousLogging Or LogService.IsTriggerLogging Or (AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured) Or LogService.IsRecording Then readExtraChannels = True
            If readExtraChannels Then
                If LogService.PrimaryLogger IsNot Nothing Then
                    If LogService.PrimaryLogger.triggerModeLogging.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.PrimaryLogger.triggerModeLogging.channelList
                            ' AddReadRange creates the device's plan block if needed, so the
                            ' BaseCanId lookup right after it finds the key.
                            AddReadRange(plan, channel.GetDeviceName(), MelriZaCommonModule.ReadRanges, entryCount, channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes())
                            ' A logger or alarm channel sets the device's base identifier from the
                            ' catalog only when no window control has already set it.
                            If plan(channel.GetDeviceName()).BaseCanId = 0 Then
                                Dim channelInfo As DeviceBlockInfo = plan(channel.GetDeviceName())
                                channelInfo.BaseCanId = AppContext.AppContext.DeviceCatalog.GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(channel.GetDeviceName())
                                plan(channel.GetDeviceName()) = channelInfo
                            End If
                        Next
                    End If
                    If LogService.PrimaryLogger.triggerModeAlternativeInterval.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.PrimaryLogger.triggerModeAlternativeInterval.channelList
                            AddReadRange(plan, channel.GetDeviceName(), MelriZaCommonModule.ReadRanges, entryCount, channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes())
                            If plan(channel.GetDeviceName()).BaseCanId = 0 Then
                                Dim channelInfo As DeviceBlockInfo = plan(channel.GetDeviceName())
                                channelInfo.BaseCanId = AppContext.AppContext.DeviceCatalog.GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(channel.GetDeviceName())
                                plan(channel.GetDeviceName()) = channelInfo
                            End If
                        Next
                    End If
                End If
                If LogService.SecondaryLogger IsNot Nothing Then
                    If LogService.SecondaryLogger.triggerModeLogging.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.SecondaryLogger.triggerModeLogging.channelList
                            AddReadRange(plan, channel.GetDeviceName(), MelriZaCommonModule.ReadRanges, entryCount, channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes())
                            If plan(channel.GetDeviceName()).BaseCanId = 0 Then
                                Dim channelInfo As DeviceBlockInfo = plan(channel.GetDeviceName())
                                channelInfo.BaseCanId = AppContext.AppContext.DeviceCatalog.GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(channel.GetDeviceName())
                                plan(channel.GetDeviceName()) = channelInfo
                            End If
                        Next
                    End If
                    If LogService.SecondaryLogger.triggerModeAlternativeInterval.Enabled Then
                        For Each channel As OnTheFlyChannel In LogService.SecondaryLogger.triggerModeAlternativeInterval.channelList
                            AddReadRange(plan, channel.GetDeviceName(), MelriZaCommonModule.ReadRanges, entryCount, channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes())
                            If plan(channel.GetDeviceName()).BaseCanId = 0 Then
                                Dim channelInfo As DeviceBlockInfo = plan(channel.GetDeviceName())
                                channelInfo.BaseCanId = AppContext.AppContext.DeviceCatalog.GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(channel.GetDeviceName())
                                plan(channel.GetDeviceName()) = channelInfo
                            End If
                        Next
                    End If
                End If
                If AppContext.AppContext.AlarmManager.AlarmCheckIsRunning Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured Then
                    ' The same checkTime is stored as LastCheckTime, so the next interval counts
                    ' from the moment this round queued the channels.
                    Dim checkTime As DateTime = Now
                    ' For example, with CheckInterval 5, a last check 5.2 seconds ago queues the
                    ' alarm channels. A last check 4.9 seconds ago does not, unless alarms are
                    ' being configured.
                    Dim secondsSinceCheck As Double = (checkTime - AppContext.AppContext.AlarmManager.LastCheckTime).TotalSeconds
                    ' Alarm channels are queued once CheckInterval seconds have passed since
                    ' LastCheckTime, or on every round while alarms are being configured.
                    If secondsSinceCheck > AppContext.AppContext.AlarmManager.CheckInterval Or AppContext.AppContext.AlarmManager.AlarmIsBeingConfigured Then
                        For Each channel As OnTheFlyChannel In AppContext.AppContext.AlarmManager.alarmTrigger.channelList
                            AddReadRange(plan, channel.GetDeviceName(), MelriZaCommonModule.ReadRanges, entryCount, channel.GetFullAddress().ReadOnlyAddressValue(), channel.GetNBytes())
                            If plan(channel.GetDeviceName()).BaseCanId = 0 Then
                                Dim channelInfo As DeviceBlockInfo = plan(channel.GetDeviceName())
                                channelInfo.BaseCanId = AppContext.AppContext.DeviceCatalog.GetDevice_App_CANK_Applied_Id_ANY_from_UnknownDeviceKey(channel.GetDeviceName())
                                plan(channel.GetDeviceName()) = channelInfo
                            End If
                        Next
                        AppContext.AppContext.AlarmManager.LastCheckTime = checkTime
                        AppContext.AppContext.AlarmManager.WaitingForData = True
                    End If
                End If
            End If
            If entryCount = 0 Then
                For Each key As String In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                    ' Only devices already in the plan and with a valid start are re-queried.
                    If plan.ContainsKey(key) Then
                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).StaticTableStartAddress.IsOK() Then
                            ' When nothing was planned, the static table start is re-queried for
                            ' at most one device per second. The stopwatch restarts inside the
                            ' loop, so later devices wait for a later round. PollStopwatch must
                            ' exist before the first call.
                            If PollStopwatch.ElapsedMilliseconds > 1000 Then
                                PollStopwatch.Restart()
                                ' The result replaces the stored start directly, so a failed query
                                ' leaves the device without a valid start until a later fetch
                                ' succeeds.
                                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).StaticTableStartAddress = AppContext.AppContext.Devices(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, key, True, False)
                                If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).StaticTableStartAddress.IsOK() Then
                                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).DevIDVar_AllMyChannelsAreWorking = False
                                    AllChannelsWorking = False
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' rangeCount is the entryCount built here. Entries past it, left from earlier rounds
            ' in the shared ReadRanges array, are ignored.
            BuildDevicePacketLists(entryCount, plan, buffer)
            ' Only devices with planned bytes get their working flag from the read result. Devices
            ' without bytes keep their previous flag.
            For Each key As String In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                If plan.ContainsKey(key) Then
                    If plan(key).ChannelCount > 0 Then
                        AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).DevIDVar_AllMyChannelsAreWorking = plan(key).IsReady
                        If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(key).DevIDVar_AllMyChannelsAreWorking Then AllChannelsWorking = False
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds one entry per byte for the range startAddress to startAddress+size-1, numbered from
        ''' entryCount+1. For example, &amp;H1000 with size 4 adds entries for &amp;H1000,
        ''' &amp;H1001, &amp;H1002 and &amp;H1003, and the device's ChannelCount grows by 4.
        ''' </summary>
        Public Sub AddReadRange(ByRef plan As Dictionary(Of String, DeviceBlockInfo), ByVal deviceName As String, ByRef ranges() As MelriZaCommonModule.ReadRangeEntry, ByRef entryCount As Integer, ByVal startAddress As ULong, ByVal size As Integer)
            ' A device seen only here, such as one used only by a logger or alarm channel, gets a
            ' default block so the lookups below cannot fail.
            If Not plan.ContainsKey(deviceName) Then plan.Add(deviceName, New DeviceBlockInfo)
            ' The array grows to twice its upper bound plus size when the new bytes would pass it.
            ' For example, with upper bound 10, entryCount 8 and size 4, 12 passes 10 and the
            ' bound becomes 24. It never shrinks, so stale entries from earlier rounds stay past
            ' entryCount.
            If entryCount + size > UBound(ranges) Then ReDim Preserve ranges(UBound(ranges) * 2 + size)
            ' firstIndex and lastIndex only count bytes. The entries are numbered by entryCount,
            ' so one device's bytes can interleave with other devices' bytes in ReadRanges.
            Dim firstIndex As Long = plan(deviceName).ChannelCount + 1
            Dim lastIndex As Long = firstIndex + size - 1
            Dim index As Long
            Dim info As DeviceBlockInfo
            For index = firstIndex To lastIndex
                entryCount += 1
                ' CUInt throws OverflowException when an address does not fit 32 bits.
                ranges(entryCount).StartAddress = CUInt(startAddress + (index - firstIndex))
                ' FileChecksum holds the last byte address of the whole range, the same for every
                ' byte of it (&H1003 in the example above). BuildDevicePacketLists copies it into
                ' MemAddrEnd.
                ranges(entryCount).FileChecksum = CUInt(startAddress + (lastIndex - firstIndex))
                ' BuildDevicePacketLists groups the entries by this name.
                ranges(entryCount).FileName = deviceName
            Next
            info = plan(deviceName)
            ' ChannelCount sums the sizes of all ranges queued for the device, repeats included,
            ' so an address queued twice is read twice.
            info.ChannelCount = plan(deviceName).ChannelCount + size
            plan(deviceName) = info
        End Sub

        Public Function IsNegative(ByVal value As ULong) As Boolean
            Return value < 4294967296L
        End Function

        ''' <summary>
        ''' Returns True only when the device is in the plan and marked ready. The caller then
        ''' decodes data, which CopyDeviceBuffer has already filled.
        ''' </summary>
        Public Function TryGetDeviceBuffer(ByRef plan As Dictionary(Of String, DeviceBlockInfo), ByRef buffer() As BufferEntry, ByVal deviceName As String, ByVal startAddress As ULong, ByVal size As Integer, ByRef data() As Byte) As Boolean
            If startAddress < 0 Then
                Return False
            Else
                ' A device missing from the plan, or one that is not ready, returns False and
                ' leaves data as the previous lookup left it.
                If plan.ContainsKey(deviceName) Then
                    If plan(deviceName).IsReady Then
                        ' True does not mean the bytes were found. When no entry in the device
                        ' block starts at startAddress, CopyDeviceBuffer leaves data all zero and
                        ' the call still returns True.
                        CopyDeviceBuffer(plan, buffer, deviceName, startAddress, size, data)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Fills data as a 1-based copy, so data(0) is the length and data(1) to data(size) are the
        ''' bytes. For example, size 2 at &amp;H2000, found at buffer index 5, gives {2,
        ''' buffer(5).Value, buffer(6).Value}. Lengths of 256 and above store 0 in data(0).
        ''' </summary>
        Public Sub CopyDeviceBuffer(ByRef plan As Dictionary(Of String, DeviceBlockInfo), ByRef buffer() As BufferEntry, ByVal deviceName As String, ByVal startAddress As ULong, ByVal size As Integer, ByRef data() As Byte)
            ' ReDim gives size+1 zeroed bytes, with index 0 reserved for the length.
            ReDim data(size)
            Dim index, offset, firstIndex, lastIndex As Long
            Dim upper As Long = UBound(buffer)
            firstIndex = plan(deviceName).StartIndex
            lastIndex = plan(deviceName).EndIndex
            ' Only the device's own block StartIndex to EndIndex is searched, so the same address
            ' on another device never matches. If no entry has exactly startAddress, data stays
            ' all zero.
            For index = firstIndex To lastIndex
                ' Only the first byte's address is matched. The rest follow by position.
                If buffer(CInt(index)).Address = startAddress Then
                    If size < 256 Then
                        data(0) = CByte(size)
                    Else
                        data(0) = 0
                    End If
                    ' Following bytes come from the next buffer entries, whose addresses are not
                    ' checked. This matches because AddReadRange queues a range's bytes one after
                    ' another and BuildDevicePacketLists keeps that order within each device
                    ' block.
                    For offset = 1 To size
                        ' Bytes past the end of the buffer are left at zero and no exception is
                        ' raised.
                        If Not (index + offset - 1 > upper) Then
                            data(CInt(offset)) = buffer(CInt(index + offset - 1)).Value
                        End If
                    Next
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Turns the 1-based MelriZaCommonModule.ReadRanges list, one entry per byte, into per-device
        ''' packet lists. It reads them either synchronously or through the worker, then builds the
        ''' flat byte buffer that TryGetDeviceBuffer serves from. rangeCount must equal the
        ''' entryCount that AddReadRange produced.
        ''' </summary>
        Public Sub BuildDevicePacketLists(ByVal rangeCount As Integer, ByRef plan As Dictionary(Of String, DeviceBlockInfo), ByRef buffer() As BufferEntry)
            Dim varLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation
            Dim deviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended
            Dim varCount As Integer = 0
            Dim deviceCount As Integer = 0
            Dim rangeIndex, varIndex As Integer
            Dim deviceIndex As Short
            Dim currentDevice As String = ""
            ' Both arrays are 1-based, and slot 0 of varLocations and of deviceInfos is never
            ' filled.
            varIndex = 1
            deviceIndex = 1
            ReDim varLocations(0)
            ReDim deviceInfos(0)
            ' The keys are copied first because the loop below writes into plan, and changing a
            ' Dictionary while enumerating its Keys throws InvalidOperationException.
            Dim deviceNames As New List(Of String)
            Dim key As String
            For Each key In plan.Keys
                deviceNames.Add(key)
            Next
            For Each name As String In deviceNames
                If plan(name).ChannelCount > 0 Then
                    ' Room for this device's channels is added before they are copied, so the
                    ' array always holds the ChannelCount total.
                    ReDim Preserve varLocations(UBound(varLocations) + plan(name).ChannelCount)
                    ReDim Preserve deviceInfos(deviceIndex)
                    ' All ranges are scanned once per device, so each device's entries end up
                    ' together, in the order AddReadRange queued them.
                    For rangeIndex = 1 To rangeCount
                        If MelriZaCommonModule.ReadRanges(rangeIndex).FileName = name Then
                            varLocations(varIndex).Devicename = name
                            ' CByte throws OverflowException when the device identifier is above
                            ' 255.
                            varLocations(varIndex).DLV.idDevice = CByte(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(name).AskBaseCANId_Application_IDEFI)
                            varLocations(varIndex).DLV.MemAddr = MelriZaCommonModule.ReadRanges(rangeIndex).StartAddress
                            ' MemAddrEnd gets the last address of the range this byte belongs to,
                            ' taken from FileChecksum.
                            varLocations(varIndex).DLV.MemAddrEnd = MelriZaCommonModule.ReadRanges(rangeIndex).FileChecksum
                            varLocations(varIndex).DLV.Value = 0
                            varCount += 1
                            varIndex = CShort(varIndex + 1)
                        End If
                    Next
                    deviceInfos(deviceIndex).Devicename = name
                    deviceInfos(deviceIndex).DSIE.idDevice = CByte(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(name).AskBaseCANId_Application_IDEFI)
                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(name).LineString_Application = "CAN" Then
                        deviceInfos(deviceIndex).DSIE.baseCANId = plan(name).BaseCanId
                    Else
                        ' On any line other than "CAN" the stored base identifier is multiplied by
                        ' eight, so a BaseCanId of &H10 is sent as &H80. On CAN it is passed
                        ' through unchanged.
                        deviceInfos(deviceIndex).DSIE.baseCANId = plan(name).BaseCanId * 8
                    End If
                    deviceInfos(deviceIndex).DSIE.maskCANId = plan(name).MaskCanId
                    deviceInfos(deviceIndex).DSIE.protVers = plan(name).ProtocolVersion
                    ' Cleared before the read, so only a read that reports the device working can
                    ' make its block ready below.
                    deviceInfos(deviceIndex).DSIE.AllMyChannelsAreWorking = 0
                    deviceIndex = CShort(deviceIndex + 1)
                Else
                    ' A device with no planned bytes counts as ready, so lookups on it return True
                    ' with zero data.
                    Dim emptyInfo As DeviceBlockInfo = plan(name)
                    emptyInfo.IsReady = True
                    plan(name) = emptyInfo
                End If
            Next
            ReDim Preserve varLocations(varCount)
            ' deviceCount is the number of devices with bytes, because deviceInfos grows by one
            ' slot for each such device.
            deviceCount = UBound(deviceInfos)
            ' For example, from ScanStage 0, a round with bytes raises it to 1 here and to 2
            ' below, so the buffer is built on that same round. A round with nothing to read
            ' raises it by one and returns.
            If ScanStage < 2 Then ScanStage += 1
            ' With nothing to read, buffer keeps the single entry ReadChannelValues gave it and no
            ' block indexes are set.
            If varCount = 0 Or deviceCount = 0 Then Exit Sub
            If ScanStage < 2 Then ScanStage += 1
            ' varLocations, varCount and deviceInfos are passed ByRef, so either path can replace
            ' them, and the buffer below is built from whatever they hold on return.
            If UseAsyncReads Then
                ApplyCachedReadValues(varLocations, varCount, deviceInfos, deviceCount)
            Else
                ReadDevicesSequentially(varLocations, varCount, deviceInfos, deviceCount)
            End If
            ' The byte buffer and each device's StartIndex, EndIndex and IsReady are rebuilt only
            ' when ScanStage is still 2 after the read. Each device's entries sit next to each
            ' other because the loop at 1198 fills varLocations one device at a time. A change of
            ' device name therefore opens a new block, and deviceIndex walks deviceInfos in that
            ' same order.
            If ScanStage = 2 Then
                If varCount > 0 Then
                    ' Sized to varCount with slot 0 unused, to match the 1-based varLocations.
                    ReDim buffer(varCount)
                    currentDevice = ""
                    deviceIndex = 0
                    For varIndex = 1 To varCount
                        Dim locationDevice As String = varLocations(varIndex).Devicename
                        Dim lastInfo As DeviceBlockInfo
                        If currentDevice <> locationDevice Then
                            currentDevice = locationDevice
                            deviceIndex = CShort(deviceIndex + 1)
                            Dim firstInfo As DeviceBlockInfo = plan(locationDevice)
                            ' For example, with device A owning entries 1 to 4 and device B
                            ' entries 5 and 6, A gets StartIndex 1 and EndIndex 4, and B gets
                            ' StartIndex 5 and EndIndex 6.
                            firstInfo.StartIndex = varIndex
                            ' This guard keeps deviceIndex inside deviceInfos when there are more
                            ' device blocks than infos. In that case the device keeps its earlier
                            ' IsReady.
                            If Not (deviceIndex > UBound(deviceInfos)) Then firstInfo.IsReady = deviceInfos(deviceIndex).DSIE.AllMyChannelsAreWorking <> 0
                            plan(locationDevice) = firstInfo
                        End If
                        buffer(varIndex).Address = varLocations(varIndex).DLV.MemAddr
                        buffer(varIndex).Value = varLocations(varIndex).DLV.Value
                        lastInfo = plan(locationDevice)
                        ' EndIndex moves with each entry, so it finishes at the device's last
                        ' entry.
                        lastInfo.EndIndex = varIndex
                        plan(locationDevice) = lastInfo
                    Next
                End If
            Else
                ' On a round whose cache did not match, every device sent is marked ready but no
                ' buffer is built. RunUpdateCycle skips the display refresh because ScanStage is
                ' below 2.
                For infoIndex As Integer = 1 To deviceCount
                    Dim readyInfo As DeviceBlockInfo = plan(deviceInfos(infoIndex).Devicename)
                    readyInfo.IsReady = True
                    plan(deviceInfos(infoIndex).Devicename) = readyInfo
                Next
            End If
        End Sub

        ''' <summary>
        ''' A 15 ms period gives PollRateHz = 1/0.015, about 66.67 Hz.
        ''' </summary>
        Public Function GetFastPollPeriod() As Integer
            Dim tempo_sleep_pj As Integer
            tempo_sleep_pj = 15
            PollRateHz = 1 / (tempo_sleep_pj / 1000)
            Return tempo_sleep_pj
        End Function
        ''' <summary>
        ''' A 240 ms period gives PollRateHz = 1/0.24, about 4.17 Hz.
        ''' </summary>
        Public Function SetSlowPollPeriod() As Integer
            Dim tempo_sleep_pj As Integer
            tempo_sleep_pj = 240
            PollRateHz = 1 / (tempo_sleep_pj / 1000)
            Return 240
        End Function

        ''' <summary>
        ''' Refreshes the static table only of devices whose updatable controls other than type 1
        ''' all use SamplingType -1. Device names are compared without case.
        ''' </summary>
        Public Sub RefreshDevicesNeedingMap()
            Dim enabledDevices As New Dictionary(Of String, Boolean)
            Dim key As String
            For Each key In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                enabledDevices.Add(key, False)
            Next
            Dim windowControls As Dictionary(Of Integer, CtrlWinClass)
            Dim control As CtrlWinClass
            For Each windowControls In MelriZaCommonModule.ControlCache.Values
                For Each control In windowControls.Values
                    ' A device counts as enabled when any window has a control enabled for
                    ' communication on it. The second pass then narrows the set.
                    If control.AbilitatoAllaComunicazione Then enabledDevices(control.DbMisBasePuro_get()) = True
                Next
            Next
            Dim deviceKey As String
            Dim otherControls As Dictionary(Of Integer, CtrlWinClass)
            Dim otherControl As CtrlWinClass
            For Each deviceKey In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                If enabledDevices(deviceKey) Then
                    For Each otherControls In MelriZaCommonModule.ControlCache.Values
                        For Each otherControl In otherControls.Values
                            ' The second pass looks at updatable controls, not only enabled ones.
                            ' An updatable control on the device with another sampling type can
                            ' still stop the refresh.
                            If otherControl.CtrlAggiornabile Then
                                Select Case otherControl.tipo
                                    Case 1
                                        ' Continue For here continues the inner For Each, skipping
                                        ' type 1 controls.
                                        Continue For
                                End Select
                                ' For example, a device with one updatable type 2 control at
                                ' SamplingType -1 and another at 0 is cleared by the second
                                ' control and not refreshed.
                                If otherControl.DbMisBasePuro_get().ToUpper() = deviceKey.ToUpper() Then
                                    If Not (CInt(otherControl.SamplingType) = -1) Then
                                        enabledDevices(deviceKey) = False
                                        ' Exit For leaves only the inner loop. The outer loop goes
                                        ' on over the remaining windows, with the device already
                                        ' cleared.
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Next
            For Each refreshKey As String In AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Keys
                If enabledDevices(refreshKey) Then RefreshDeviceStaticTable(refreshKey, False)
            Next
        End Sub

        ''' <summary>
        ''' Standard and no-communication modes use the stored address. Calibration mode adds
        ''' CalibrationOffset to baseAddress. Any other mode returns an empty address.
        ''' </summary>
        Public Function GetChannelAddress(ByVal control As CtrlWinClass, ByVal baseAddress As ULong) As AddressS
            Select Case MelriZaCommonModule.FormStates(control.windowindex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_INDEFINITA, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    Return control.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible)
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    Return CreateAddress(CULng(baseAddress + control.VarAddressAndSize.VarSource.CalibrationOffset))
                Case Else
                    Dim emptyAddress As New AddressS
                    Return emptyAddress
            End Select
        End Function

        ''' <summary>
        ''' Builds a new AddressS holding value, initialising it before the value is set.
        ''' </summary>
        Public Function CreateAddress(ByVal value As ULong) As AddressS
            Dim address As New AddressS
            address.Initialize()
            address.SetAddress(value)
            Return address
        End Function

        ''' <summary>
        ''' Stores a read result on the control and stamps LatestReadTime in Environment.TickCount
        ''' milliseconds, on failure too. On failure, a type 6 control with a side table has
        ''' tabellaCollegatacaricataCorrettamente cleared, so ReadChannelValues reloads the table
        ''' once on recovery. A type 104 or 105 array at stability 3 drops to 2.
        ''' </summary>
        Public Sub MarkChannelRead(ByVal control As CtrlWinClass, ByVal success As Boolean)
            Dim arrayFound As Boolean
            Dim potFound As Boolean
            control.RisultatoUltimaLettura = success
            ' Because failures are stamped too, LatestReadTime 0 in BuildReadPlan means no read
            ' attempt at all, not only no success.
            control.LatestReadTime = Environment.TickCount
            If Not success Then
                Select Case control.tipo
                    Case 6
                        If control.tipo = 6 Then
                            Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, potFound)
                            If control.ComePotenziometroHaTabellaLaterale() Then
                                If pot.tabellaCollegatacaricataCorrettamente Then pot.tabellaCollegatacaricataCorrettamente = False
                            End If
                        End If
                    Case 104, 105
                        Dim calibrationArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(control.windowindex).GetCalibrationArray(control.MyKeyInCollection, arrayFound)
                        If calibrationArray.Stability = CType(3, ECTConst.ArrayStabilitylevels) Then calibrationArray.Stability = CType(2, ECTConst.ArrayStabilitylevels)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' This is the asynchronous path. Values come from the previous worker run (the Previous*
        ''' arrays) and not from a fresh read. If any current device or address is missing from that
        ''' cache, or any cached address is no longer planned, ScanStage drops to 0 and no buffer is
        ''' rebuilt on this tick.
        ''' </summary>
        Public Sub ApplyCachedReadValues(ByRef varLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation, ByRef varCount As Integer, ByRef deviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended, ByVal deviceCount As Integer)
            Dim deviceIndex As Integer
            Dim found As Boolean
            Dim cachedIndex As Integer
            ' Each current device takes the cached device entry of the same name, including its
            ' DSIE read result.
            For deviceIndex = 1 To deviceCount
                found = False
                For cachedIndex = 1 To PreviousDeviceCount
                    If deviceInfos(deviceIndex).Devicename = PreviousDeviceInfos(cachedIndex).Devicename Then
                        deviceInfos(deviceIndex) = PreviousDeviceInfos(cachedIndex)
                        found = True
                        Exit For
                    End If
                Next
                ' A miss drops ScanStage to 0, but the loop goes on, so every device that is found
                ' is still copied.
                If Not found Then ScanStage = 0
            Next
            For varIndex As Integer = 1 To varCount
                Dim matched As Boolean = False
                For cachedVarIndex As Integer = 1 To PreviousVarCount
                    ' A cached value is matched by device name and start address. A channel whose
                    ' address moved therefore counts as a cache miss.
                    If varLocations(varIndex).Devicename = PreviousVarLocations(cachedVarIndex).Devicename And varLocations(varIndex).DLV.MemAddr = PreviousVarLocations(cachedVarIndex).DLV.MemAddr Then
                        ' For example, a current entry (A, &H1000) takes the value of the cached
                        ' entry (A, &H1000). A current entry (A, &H1004) with no cached twin drops
                        ' ScanStage to 0.
                        varLocations(varIndex).DLV.Value = PreviousVarLocations(cachedVarIndex).DLV.Value
                        matched = True
                        Exit For
                    End If
                Next
                If Not matched Then ScanStage = 0
            Next
            ' The reverse check runs only while the cache still matches. A channel removed from
            ' the plan also resets ScanStage, so the next ticks resend the new plan before any
            ' value is shown.
            If ScanStage = 2 Then
                For cachedVarIndex As Integer = 1 To PreviousVarCount
                    Dim present As Boolean = False
                    For varIndex As Integer = 1 To varCount
                        If varLocations(varIndex).Devicename = PreviousVarLocations(cachedVarIndex).Devicename And varLocations(varIndex).DLV.MemAddr = PreviousVarLocations(cachedVarIndex).DLV.MemAddr Then
                            present = True
                            Exit For
                        End If
                    Next
                    ' For example, a cache holding (A, &H1000) and (A, &H1004), against a plan
                    ' holding only (A, &H1000), drops ScanStage to 0 here.
                    If Not present Then ScanStage = 0
                Next
            End If
            ' On a full match the cached arrays replace the current ones. Trimming the cache to
            ' the current length keeps varCount and deviceCount in step with the arrays passed on.
            If ScanStage = 2 Then
                ' The cache is trimmed only when it is longer than the current array, and the
                ' counts follow the trim.
                If PreviousVarLocations.Length > varLocations.Length Then
                    ReDim Preserve PreviousVarLocations(varLocations.Length - 1)
                    PreviousVarCount = varCount
                End If
                ' Arrays are reference types, so varLocations now refers to the same array as
                ' PreviousVarLocations. PendingVarLocations below refers to it as well.
                varLocations = PreviousVarLocations
                If PreviousDeviceInfos.Length > deviceInfos.Length Then
                    ReDim Preserve PreviousDeviceInfos(deviceInfos.Length - 1)
                    PreviousDeviceCount = deviceCount
                End If
                deviceInfos = PreviousDeviceInfos
                varCount = PreviousVarCount
                deviceCount = PreviousDeviceCount
            End If
            ' A new request is queued only when the worker is idle. Otherwise the Pending* arrays
            ' keep the previous request and this tick's plan is not sent.
            If Not AppContext.AppContext.MainForm.DataListBackgroundReader.IsBusy Then
                ' On a full match the request is the cached array. After a miss it is this tick's
                ' plan, with the values that were copied in.
                PendingVarLocations = varLocations
                PendingDeviceInfos = deviceInfos
                PendingVarCount = varCount
                PendingDeviceCount = deviceCount
                IsWorkerPending = True
                AppContext.AppContext.MainForm.DataListBackgroundReader.RunWorkerAsync()
            End If
        End Sub

        ''' <summary>
        ''' Pumps messages for at most 2000 ms while the read worker finishes. IsWorkerPending is
        ''' cleared afterwards even on timeout, and IsUpdating is off during the wait and restored
        ''' after it.
        ''' </summary>
        Public Function WaitForPendingWorker() As Boolean
            Dim result As Boolean
            If IsWorkerPending Then
                Dim wasUpdating As Boolean = MainWindowModule.IsUpdating
                MainWindowModule.IsUpdating = False
                Dim startTicks As Long = My.Computer.Clock.TickCount
                Do
                    If Not IsWorkerPending Then
                        Exit Do
                    End If
                    ' DoEvents lets queued UI messages run during the wait, so code on this thread
                    ' that clears IsWorkerPending, such as RunUpdateCycle, can end the loop early.
                    Application.DoEvents()
                Loop While My.Computer.Clock.TickCount - startTicks < 2000
                IsWorkerPending = False
                MainWindowModule.IsUpdating = wasUpdating
            End If
            Return result
        End Function

        ''' <summary>
        ''' For every updatable potentiometer in a loaded window that is bound to sliders 0 to 6,
        ''' computes the knob step count from the variable's byte count. StoreKnobRaw then receives
        ''' it with the window's limits and the default value converted by ConvertCustomValue.
        ''' </summary>
        Public Sub UpdatePotentiometerSteps()
            Dim stepCount As Double
            Dim rawDefault As ULong
            Dim i As Integer
            Dim convertedValue As Double
            For i = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(i).Loaded Then
                    For Each control As CtrlWinClass In MelriZaCommonModule.ControlCache(i).Values
                        If control.CtrlAggiornabile Then
                            If control.tipo = 6 Then
                                ' Only potentiometers bound to sliders 0 to 6 get a knob range.
                                If control.PotSliderID < 7 Then
                                    ' The byte count depends on the device's ElfOriented setting.
                                    Dim byteCount As Integer = AppContext.AppContext.Devices(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(control, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(control.DbMisBasePuro_get()).ElfOriented)
                                    rawDefault = control.CustomDatoDefaultInBinario_positivo
                                    ' The step count is the largest unsigned value that fits the
                                    ' variable. For example, 2 bytes give 256^2 - 1 = 65535.
                                    stepCount = KnobController.IntPower(256, CShort(byteCount)) - 1
                                    If Not (rawDefault < 0) Then
                                        convertedValue = CalibrationTableTools.ConvertCustomValue(control, rawDefault, stepCount)
                                        ' The limits pass through CInt, which rounds them and
                                        ' throws on values outside the Integer range.
                                        KnobController.StoreKnobRaw(control.PotSliderID, stepCount, CInt(MelriZaCommonModule.ItemControllers(i).GetMinLimit(control)), CInt(MelriZaCommonModule.ItemControllers(i).GetMaxLimit(control)), convertedValue, byteCount)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Toggles knob communication with polling paused. Turning it on is refused when a variable
        ''' is duplicated (message 97) or when knobs are active but not connected.
        ''' </summary>
        Public Sub RunPeriodicScan()
            ' A blocked command returns before polling is touched.
            If AppContext.AppContext.IsCommandBlocked() Then Exit Sub
            Dim wasPolling As Boolean = AppContext.AppContext.PollingEnabled
            ' Polling is paused and the worker drained before the knob state changes. No path
            ' returns early after this point, so the saved state is always restored at the end.
            AppContext.AppContext.PollingEnabled = False
            WaitForPendingWorker()
            If KnobController.IsCommunicating Then
                ' When knobs are already communicating, the call only turns them off.
                KnobController.IsCommunicating = False
                KnobController.HandleKnobLinkState()
                MainWindowModule.SetPotCommandOff()
            Else
                ' The reply flag is reset before any attempt to turn knob communication on.
                KnobController.ResetReplyReceived()
                If CalibrationTableTools.HasDuplicateVariable() Then
                    KnobController.IsCommunicating = False
                    KnobController.HandleKnobLinkState()
                    MainWindowModule.SetPotCommandOff()
                    MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.Exclamation, 97, Nothing)
                Else
                    ' Communication is switched on and HandleKnobLinkState runs first. If knobs
                    ' are active but not connected, it is switched straight off again.
                    KnobController.IsCommunicating = True
                    KnobController.HandleKnobLinkState()
                    If KnobController.HasActiveKnobs() And Not KnobController.IsConnected Then
                        KnobController.IsCommunicating = False
                        KnobController.HandleKnobLinkState()
                        MainWindowModule.SetPotCommandOff()
                    Else
                        ' Each loaded window's knobs are updated before the command is shown as
                        ' on.
                        For windowIndex As Short = 0 To UBound(MelriZaCommonModule.FormStates)
                            If MelriZaCommonModule.FormStates(windowIndex).Loaded Then KnobController.UpdateKnobsInWindow(windowIndex)
                        Next
                        MainWindowModule.SetPotCommandOn()
                    End If
                End If
            End If
            AppContext.AppContext.PollingEnabled = wasPolling
        End Sub

        ''' <summary>
        ''' For each loaded window, calls PrepareOperation and then, for every updatable
        ''' potentiometer with a pending calibration passage, sends it through
        ''' SendCalibrationDataToMainMenu with code 1150 and initialises it.
        ''' </summary>
        Public Sub ResetCalibrationPassages()
            Dim windowIndex As Short
            Dim control As CtrlWinClass
            Dim potFound As Boolean
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                    MelriZaCommonModule.ItemControllers(windowIndex).PrepareOperation()
                    For Each control In MelriZaCommonModule.ControlCache(windowIndex).Values
                        If control.CtrlAggiornabile Then
                            Select Case control.tipo
                                Case 6
                                    Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, potFound)
                                    ' Only a passage with a non-blank object GUID is sent with
                                    ' code 1150 and then cleared, so it is sent once.
                                    If New String(control.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                                        CalibrationNotifier.SendCalibrationDataToMainMenu(control.CalibrazionePassaggio, 1150, Nothing)
                                        control.CalibrazionePassaggio.Initialize()
                                    End If
                            End Select
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Calls PrepareOperation on the controller of every loaded window and does nothing else.
        ''' </summary>
        Public Sub ClearAllWindowLayouts()
            For windowIndex As Short = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then MelriZaCommonModule.ItemControllers(windowIndex).PrepareOperation()
            Next
        End Sub

        ''' <summary>
        ''' Marks every potentiometer side table as not loaded and reloads it with tableMode.
        ''' </summary>
        Public Sub SetPotentiometerTables(ByVal tableMode As Short)
            Dim windowIndex As Short
            Dim control As CtrlWinClass
            Dim potFound As Boolean
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                    MelriZaCommonModule.ItemControllers(windowIndex).PrepareOperation()
                    For Each control In MelriZaCommonModule.ControlCache(windowIndex).Values
                        If control.CtrlAggiornabile Then
                            Select Case control.tipo
                                Case 6
                                    Dim pot As MelriZa.Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(control.windowindex).FindPotentiometer(control.MyKeyInCollection, potFound)
                                    ' Only side-table potentiometers are reloaded. Other
                                    ' potentiometers in the window are skipped.
                                    If control.ComePotenziometroHaTabellaLaterale() Then
                                        pot.tabellaCollegatacaricataCorrettamente = False
                                        CalibrationTableTools.UpdatePotentiometerTable(False, control, tableMode, False, False)
                                    End If
                            End Select
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets every array back to stability 0 and hides its grid. The first-run and reset-layout
        ''' flags make it rebuild from scratch.
        ''' </summary>
        Public Sub ResetCalibrationArrays()
            Dim windowIndex As Short
            Dim control As CtrlWinClass
            Dim arrayFound As Boolean
            For windowIndex = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(windowIndex).Loaded Then
                    MelriZaCommonModule.ItemControllers(windowIndex).PrepareOperation()
                    For Each control In MelriZaCommonModule.ControlCache(windowIndex).Values
                        If control.CtrlAggiornabile Then
                            Select Case control.tipo
                                Case 104, 105
                                    Dim calibrationArray As MelriZa.Controllo_tipo_CalibrationArray = MelriZaCommonModule.ItemControllers(control.windowindex).GetCalibrationArray(control.MyKeyInCollection, arrayFound)
                                    ' Level 0 puts the array back into the stability pass in
                                    ' ReadChannelValues, which refreshes arrays at levels 0 to 2
                                    ' from the device.
                                    calibrationArray.Stability = CType(0, ECTConst.ArrayStabilitylevels)
                                    calibrationArray.SetToolStripVettore(False)
                                    calibrationArray.SplitGridE2D.Visible = False
                                    control.CalibrationArray_First_Run = True
                                    control.CalibrationArray_Reset_Layout = True
                            End Select
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sends one request per device. Each device's channels are copied into 1-based shared
        ''' arrays, the line and bit rate are set, and the results are copied back in the same order
        ''' they were taken out.
        ''' </summary>
        Public Sub ReadDevicesSequentially(ByRef varLocations() As SyneBex.ID11BIT_NAMED_DeviceVarLocation, ByRef varCount As Integer, ByRef deviceInfos() As SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended, ByVal deviceCount As Integer)
            For deviceIndex As Integer = 1 To deviceCount
                ' A one-device info array, 1-based, so each call below handles a single device.
                Dim sharedInfos(1) As SyneBex.ID11BIT_SHARED_DeviceShortInfoExtended
                sharedInfos(1) = deviceInfos(deviceIndex).DSIE
                Dim sharedCount As Integer = 0
                ' sharedLocations is sized to all channels, so a single device always fits.
                Dim sharedLocations(UBound(varLocations)) As SyneBex.ID11BIT_SHARED_DeviceVarLocation
                sharedCount = 0
                Dim lineOk, bitRateOk As Boolean
                ' The device's channels are gathered in varLocations order, and the copy back
                ' below walks the same order, so each result returns to its own entry.
                For varIndex As Integer = 1 To varCount
                    If varLocations(varIndex).Devicename = deviceInfos(deviceIndex).Devicename Then
                        sharedCount += 1
                        sharedLocations(sharedCount) = varLocations(varIndex).DLV
                    End If
                Next
                lineOk = True
                bitRateOk = True
                ' lineOk and bitRateOk start True and may be cleared by
                ' SetLineAndBitRatePerLetturaFinestra. Both must hold for the read to be sent.
                AppContext.AppContext.Devices(0).ECTCommObj.SetLineAndBitRatePerLetturaFinestra(deviceInfos(deviceIndex).Devicename, lineOk, bitRateOk)
                If lineOk And bitRateOk Then
                    AppContext.AppContext.Devices(0).ECTCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(sharedLocations, sharedCount, sharedInfos, 1)
                    ' Set by any device read, so a rate is measured from the next call on.
                    HasPreviousRead = True
                Else
                    ' A device whose line or bit rate could not be set is reported not working.
                    ' BuildDevicePacketLists then leaves it not ready, and its controls fail.
                    sharedInfos(1).AllMyChannelsAreWorking = 0
                End If
                ' Copied back on both paths. After a failed line setup, the channel values copied
                ' back are the ones from before the call.
                deviceInfos(deviceIndex).DSIE = sharedInfos(1)
                sharedCount = 0
                For varIndex As Integer = 1 To varCount
                    If varLocations(varIndex).Devicename = deviceInfos(deviceIndex).Devicename Then
                        sharedCount += 1
                        varLocations(varIndex).DLV = sharedLocations(sharedCount)
                    End If
                Next
            Next
            ' One time for the whole round, taken after every device has been handled.
            CurrentReadTime = DateTime.Now
            If HasPreviousRead Then
                Dim elapsed As TimeSpan = CurrentReadTime.Subtract(PreviousReadTime)
                ' The rate is the inverse of the time between successive completed rounds. For
                ' example, 0.25 s gives 4 Hz.
                Dim rate As Double = 1 / elapsed.TotalSeconds
                AppContext.AppContext.SetSamplingRate(rate)
            End If
            ' Stamped on every call, with or without a read, so the next rate spans only one call.
            PreviousReadTime = CurrentReadTime
        End Sub

        ''' <summary>
        ''' The window's names are set only when the main device file name, without extension and
        ''' ignoring case, matches a row in the catalog's Devices table.
        ''' </summary>
        Public Sub LoadDeviceDescription(ByVal windowIndex As Integer)
            Dim mainDeviceName As String = ""
            Dim baseFormName As String = ""
            Dim completeFormName As String = ""
            ' The three names come back through ByRef arguments, looked up from the window's
            ' device database path.
            AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.FullPathDatabaseName, mainDeviceName, baseFormName, completeFormName)
            Dim rowIndex As Integer = -1
            Dim deviceTable As New DataTable
            ' The catalog's Devices table is expanded with its multi-device rows before matching.
            deviceTable = AppContext.AppContext.DeviceCatalog.ExpandWithMultiDevice(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices"))
            For r As Integer = 0 To deviceTable.Rows.Count - 1
                ' For example, a main device name of Unit7.xml matches a row whose DeviceName is
                ' unit7.
                If CStr(deviceTable.Rows(r)("DeviceName")).ToUpper() = System.IO.Path.GetFileNameWithoutExtension(mainDeviceName).ToUpper() Then
                    rowIndex = r
                    Exit For
                End If
            Next
            If Not (rowIndex < 0) Then
                ' Without a match, both names keep their earlier values.
                MelriZaCommonModule.FormStates(windowIndex).Base.DeviceShortName_base = System.IO.Path.GetFileNameWithoutExtension(mainDeviceName)
                MelriZaCommonModule.FormStates(windowIndex).Base.DeviceCompleFileName_full = baseFormName
            End If
        End Sub

        ''' <summary>
        ''' Runs only until DeviceParametersOk is set. The Base.Devicename filled in by
        ''' LoadCalibrationInfo must be a DevIDVAR key.
        ''' </summary>
        Public Sub LoadDeviceParameters(ByVal windowIndex As Integer, ByVal windowTitle As String)
            If Not MelriZaCommonModule.FormStates(windowIndex).Base.DeviceParametersOk Then
                ' Nothing is loaded without a device file name, and the flag stays unset.
                If MelriZaCommonModule.FormStates(windowIndex).Base.DeviceCompleFileName_full IsNot Nothing Then
                    CalibrationLoader.LoadCalibrationInfo(MelriZaCommonModule.IsGridVisible, windowIndex, MelriZaCommonModule.FormStates(windowIndex).Base.DeviceCompleFileName_full, MelriZaCommonModule.FormStates(windowIndex).Base.DescriptorCategory, MelriZaCommonModule.FormStates(windowIndex).Base.Calibration1BasedIndex, MelriZaCommonModule.FormStates(windowIndex).Base, windowTitle)
                    ' LoadCalibrationInfo fills Base.Devicename, which is then replaced by the key
                    ' with or without the multi-device id. That new value must also be a DevIDVAR
                    ' key for the ElfOriented lookup that follows.
                    MelriZaCommonModule.FormStates(windowIndex).Base.Devicename = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(windowIndex).Base.Devicename).GetDeviceKeyWithOrWithoutMultiDeviceId()
                    MelriZaCommonModule.FormStates(windowIndex).Base.ElfOriented = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(windowIndex).Base.Devicename).ElfOriented
                End If
            End If
        End Sub

        ''' <summary>
        ''' size must be 1 to 4, because bytes has four slots. Without lsbFirst the input bytes are
        ''' stored in reverse. For example, size 2 with {&amp;H12, &amp;H34} at offset gives
        ''' bytes(0) = &amp;H34 and bytes(1) = &amp;H12.
        ''' </summary>
        Public Function TryDecodeBytes(ByVal lsbFirst As Boolean, ByVal size As Integer, ByVal offset As Integer, ByRef value As ULong, ByVal data() As Byte) As Boolean
            Dim bytes(3) As Byte
            Dim position, index, firstIndex, lastIndex, stepValue As Integer
            Dim current As Short
            Select Case MathModule.LimitaIntegerA(4, size)
                ' A size of 1 always copies one byte into bytes(0), whatever lsbFirst is.
                Case 1
                    stepValue = 1
                    firstIndex = 0
                    lastIndex = 0
                Case Else
                    ' For example, size 2 with lsbFirst True and {&H12, &H34} gives bytes(0) =
                    ' &H12 and bytes(1) = &H34.
                    If lsbFirst Then
                        firstIndex = 0
                        lastIndex = size - 1
                        stepValue = 1
                    Else
                        firstIndex = size - 1
                        lastIndex = 0
                        stepValue = -1
                    End If
            End Select
            ' Slots above size stay zero, so with size 2 bytes(2) and bytes(3) add nothing to the
            ' value.
            Array.Clear(bytes, 0, bytes.Length)
            position = -1
            ' position counts up from 0 through data, while index walks bytes forward or backward.
            For index = firstIndex To lastIndex Step stepValue
                position += 1
                ' data must hold size bytes from offset onward, or an IndexOutOfRangeException is
                ' thrown.
                current = data(offset + position)
                If current < 0 Then Return False
                bytes(index) = CByte(current)
            Next
            ' CalcolavaloreDaArray receives all four slots, including the zeroed ones above size.
            value = MathModule.CalcolavaloreDaArray(bytes)
            Return True
        End Function

        ''' <summary>
        ''' Returns True when deviceKey or password is empty, or when no password check is
        ''' requested. Index 0 is treated as calibration 1.
        ''' </summary>
        Public Function OpenCalibrationMap(ByVal windowIndex As Integer, ByVal deviceKey As String, ByVal category As Short, ByVal descriptor As String, ByVal calibrationIndex As Short, ByVal password As String, ByVal checkPassword As Boolean, ByVal startAddress As AddressS, ByVal windowTitle As String, Optional ByVal showMessages As Boolean = True) As Boolean
            Dim result As Boolean = True
            If deviceKey <> "" Then
                If password <> "" Then
                    ' Indexes 0 and 1 both open calibration 1.
                    If calibrationIndex = 0 Then calibrationIndex = 1
                    If checkPassword Then
                        Dim passwordRequested As Boolean = False
                        Dim passwordChanged As Boolean = False
                        ' Check_Parola_Tabelle decides whether the map may be opened and reports
                        ' back through passwordRequested and passwordChanged.
                        If AppContext.AppContext.GridFilterService.Check_Parola_Tabelle(AppContext.AppContext.MainForm.Text, MelriZaCommonModule.IsGridVisible, AppContext.AppContext.Devices(0).ECTCommObj, deviceKey, startAddress.ReadOnlyAddressValue(), calibrationIndex, AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, False, passwordRequested, passwordChanged) Then
                            Dim wasPolling As Boolean = AppContext.AppContext.PollingEnabled
                            ' Polling is paused and the worker drained so the map is opened with
                            ' no background read running. The earlier polling state is then
                            ' restored.
                            AppContext.AppContext.PollingEnabled = False
                            WaitForPendingWorker()
                            ' The result of ApriMappa becomes the return value. The descriptor
                            ' check runs whatever it returned, while polling is still paused.
                            result = AppContext.AppContext.Devices(0).ECTCommObj.ApriMappa(deviceKey, password, calibrationIndex, MelriZaCommonModule.IsGridVisible)
                            CheckDescriptorCompatibility(windowIndex, deviceKey, category, calibrationIndex, startAddress, descriptor)
                            AppContext.AppContext.PollingEnabled = wasPolling
                            ' The password change is reported only after polling has been
                            ' restored.
                            If passwordChanged Then ProcessAndWindowModule.CalibrationPasswordHasChanged(category, calibrationIndex, CalibrationNotifier.GetDisplayManagerWindowName())
                        Else
                            result = False
                        End If
                    Else
                        ' Without a password check, the map is not opened and the call reports
                        ' success.
                        result = True
                    End If
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Asks the unit for its descriptors for the window's device database, category and
        ''' calibration index. When none of them equals the expected descriptor in upper case, it
        ''' shows toast MSG159 with the reported list and the expected descriptor.
        ''' </summary>
        Public Sub CheckDescriptorCompatibility(ByVal windowIndex As Integer, ByVal deviceKey As String, ByVal category As Short, ByVal calibrationIndex As Short, ByVal startAddress As AddressS, ByVal descriptor As String)
            Dim deviceDataSet As DataSet = MelriZaCommonModule.FormStates(windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset
            Dim found As Boolean
            Dim descriptors As List(Of String)
            If deviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                For Each row As DataRow In deviceDataSet.Tables("CalibrationTypes").Select("Category=" & CStr(CInt(category)))
                    Try
                        Dim selectorOffset As String = CStr(row("SelectorVariableOffset"))
                        Dim selectorSize As Integer = CInt(row("SelectorVariableSize"))
                        Dim selectorValue As Integer = CInt(row("SelectorVariableValue"))
                        If selectorOffset <> "" And selectorSize > 0 Then
                            Exit For
                        End If
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                Next
            End If
            ' The returned list must not be Nothing, because its Count is read without a check.
            descriptors = AppContext.AppContext.DescriptorService.GetCurrentDescriptorECU(MelriZaCommonModule.IsGridVisible, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, deviceKey, deviceDataSet, category, calibrationIndex, found)
            ' The warning appears only when the unit reports descriptors and none equals the
            ' expected descriptor in upper case. An empty list gives no warning.
            If descriptors.Count > 0 Then
                ' Contains is case-sensitive, and only the expected descriptor is upper-cased. For
                ' "ab12", a reported "AB12" matches but a reported "ab12" does not.
                If Not descriptors.Contains(descriptor.ToUpper()) Then
                    Dim joined As String = Join(descriptors.ToArray(), ",")
                    ' The joined list goes first and the expected descriptor second in the message
                    ' arguments.
                    Dim messageArgs() As String = {joined, descriptor}
                    ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG159", messageArgs))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resolves the real address of type 2, 4, 103, 6 and 5 controls through
        ''' SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2. Each such control adds one to
        ''' failedCount or to resolvedCount. Other types change neither count.
        ''' </summary>
        Public Sub ResolveChannelAddresses(ByVal windowIndex As Integer, ByRef control As CtrlWinClass, ByRef failedCount As Integer, ByRef resolvedCount As Integer)
            Select Case control.tipo
                Case 2, 4, 103
                    AppContext.AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, control)
                    ' A control marked unreadable counts as resolved even without a valid address.
                    If Not control.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) And Not control.VarAddressAndSize.VarSource.Illeggibile() Then
                        failedCount += 1
                    Else
                        resolvedCount += 1
                    End If
                Case 6
                    AppContext.AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, control)
                    If Not control.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) And Not control.VarAddressAndSize.VarSource.Illeggibile() Then
                        failedCount += 1
                    Else
                        resolvedCount += 1
                        ' The knob range is recalculated only for potentiometers whose address
                        ' resolved.
                        KnobController.RecalculateKnobRange(windowIndex, control)
                    End If
                Case 5
                    AppContext.AppContext.Devices(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MelriZaCommonModule.IsGridVisible, control)
                    If Not control.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) And Not control.VarAddressAndSize.VarSource.Illeggibile() Then
                        failedCount += 1
                    Else
                        resolvedCount += 1
                    End If
                    ' The gauge scale is recomputed whether or not the address resolved.
                    ComputeGaugeScale(windowIndex, control)
            End Select
        End Sub

        ''' <summary>
        ''' Uses the window's device file, category, descriptor and calibration index. The lookup is
        ''' not silent, so a missing table start shows message 32.
        ''' </summary>
        Public Function GetCalibrationAddress(ByVal ownerForm As Form, ByVal control As CtrlWinClass) As AddressS
            Dim windowTitle As String = CalibrationTools.GetWindowTitle(control)
            ' All calibration details come from the control's own window, and the device key from
            ' the control.
            Return ResolveDeviceAddress(ownerForm, control.windowindex, MelriZaCommonModule.FormStates(control.windowindex).Base.DeviceCompleFileName_full, MelriZaCommonModule.FormStates(control.windowindex).Base.DescriptorCategory, MelriZaCommonModule.FormStates(control.windowindex).Base.Descriptor, MelriZaCommonModule.FormStates(control.windowindex).Base.Calibration1BasedIndex, control.DbMisBasePuro_get(), False, windowTitle)
        End Function

        ''' <summary>
        ''' Calibration categories 1, 3 and 2 each cache addresses per catalog device row and
        ''' calibration index. A cached valid address is returned without reading the device file.
        ''' Other categories are never cached.
        ''' </summary>
        Public Function ResolveDeviceAddress(ByVal ownerForm As Form, ByVal windowIndex As Integer, ByVal deviceFileName As String, ByVal category As Integer, ByVal descriptor As String, ByVal calibrationIndex As Integer, ByVal deviceKey As String, ByVal silent As Boolean, ByVal windowTitle As String) As AddressS
            Dim isMultiDevice As Boolean
            Dim deviceDataSet As New DataSet
            Dim address As New AddressS
            ' address starts initialised. Every path that finds no valid address returns it in
            ' that state.
            address.Initialize()
            ' deviceIndex selects this device file's row in whichever of the three caches the
            ' category uses.
            Dim deviceIndex As Integer = AppContext.AppContext.DeviceCatalog.GetDevice_Index(deviceFileName)
            Dim i As Integer
            Select Case category
                Case 1
                    ' When the catalog has more devices than the cache, the cache is rebuilt empty
                    ' and the lookup is skipped. The address is then read from the device file and
                    ' stored.
                    If DeviceAddressTables.GetUpperBound(0) < AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1 Then
                        ReDim DeviceAddressTables(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1)
                        For i = 0 To DeviceAddressTables.GetUpperBound(0)
                            DeviceAddressTables(i).AllocateAddresses()
                        Next
                    Else
                        ' A cache row without tables is allocated on first use.
                        If DeviceAddressTables(deviceIndex).Addresses Is Nothing Then DeviceAddressTables(deviceIndex).AllocateAddresses()
                        ' Each device row has 51 slots (AllocateAddresses), so calibrationIndex
                        ' must be 1 to 51.
                        If DeviceAddressTables(deviceIndex).Addresses(calibrationIndex - 1).IsOK() Then Return DeviceAddressTables(deviceIndex).Addresses(calibrationIndex - 1)
                    End If
                Case 3
                    If SecondaryAddressTables.GetUpperBound(0) < AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1 Then
                        ReDim SecondaryAddressTables(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1)
                        For i = 0 To SecondaryAddressTables.GetUpperBound(0)
                            SecondaryAddressTables(i).AllocateAddresses()
                        Next
                    Else
                        If SecondaryAddressTables(deviceIndex).Addresses Is Nothing Then SecondaryAddressTables(deviceIndex).AllocateAddresses()
                        If SecondaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1).IsOK() Then Return SecondaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1)
                    End If
                Case 2
                    If TertiaryAddressTables.GetUpperBound(0) < AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1 Then
                        ReDim TertiaryAddressTables(AppContext.AppContext.DeviceCatalog.DevicesDataSet.Tables("Devices").Rows.Count - 1)
                        For i = 0 To TertiaryAddressTables.GetUpperBound(0)
                            TertiaryAddressTables(i).AllocateAddresses()
                        Next
                    Else
                        If TertiaryAddressTables(deviceIndex).Addresses Is Nothing Then TertiaryAddressTables(deviceIndex).AllocateAddresses()
                        If TertiaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1).IsOK() Then Return TertiaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1)
                    End If
            End Select
            Dim rows() As DataRow
            Dim baseAddress As AddressS
            Dim contentIndex As Integer
            ' When the device file cannot be read, no address is resolved and nothing is cached.
            If AppContext.AppContext.DeviceCatalog.MyReadXML_device_MACRO(ownerForm, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, deviceDataSet, deviceFileName, isMultiDevice, 0, False, False, 0, 0, True, False, False, False) Then
                ' Str puts a leading space before a positive number, and Trim removes it from the
                ' filter.
                rows = deviceDataSet.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(category)))
                baseAddress = New AddressS
                ' The first MemoryMap row of the category gives the base address. It serves
                ' calibration 1 and the flag offset below.
                If rows.Length > 0 Then baseAddress = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(MelriZaCommonModule.IsGridVisible, deviceKey, rows(0), "XA_AMMStartAddress")
                ' With fewer MemoryMap rows than calibrationIndex, the address stays initialized
                ' and invalid, and nothing is cached.
                If rows.Length > calibrationIndex - 1 Then
                    If calibrationIndex - 1 = 0 Then
                        ' Calibration 1 reuses the base address. Any higher index reads its own
                        ' row.
                        address = CType(baseAddress.Clone(), AddressS)
                    Else
                        address = AppContext.AppContext.Devices(0).ECTCommObj.Get_XA_AMMStartAddress(MelriZaCommonModule.IsGridVisible, deviceKey, rows(calibrationIndex - 1), "XA_AMMStartAddress")
                    End If
                End If
                ' A valid address is stored in its category's cache before the password step, so
                ' the next call for the same device and index returns it at once.
                If address.IsOK() Then
                    Select Case category
                        Case 1
                            DeviceAddressTables(deviceIndex).Addresses(calibrationIndex - 1).SetAddress(address.ReadOnlyAddressValue())
                        Case 3
                            SecondaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1).SetAddress(address.ReadOnlyAddressValue())
                        Case 2
                            TertiaryAddressTables(deviceIndex).Addresses(calibrationIndex - 1).SetAddress(address.ReadOnlyAddressValue())
                    End Select
                    Dim passwordField As String = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoGetPassSt(deviceDataSet)
                    Dim csiField As String = AppContext.AppContext.Devices(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(deviceDataSet)
                    ' The password step runs only with the grid visible and a non-empty password
                    ' field.
                    If MelriZaCommonModule.IsGridVisible And passwordField <> "" Then
                        Dim tableStart As New AddressS
                        tableStart = AppContext.AppContext.Devices(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(MelriZaCommonModule.IsGridVisible, deviceKey, "", "", EvneZa.ContenutoCampoStpp(csiField), contentIndex)
                        Dim addressOffset As Long
                        Dim flagAddress As AddressS
                        Dim passwordFlag As Boolean
                        If Not tableStart.IsOK() Then
                            If Not silent Then
                                Dim noArgs() As String = New String() {}
                                MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 32, noArgs)
                            End If
                            deviceDataSet.Dispose()
                            ' A missing table start returns the resolved, already cached address
                            ' without opening the map.
                            Return address
                        End If
                        ' The flag address is the calibration address minus the gap between the
                        ' table base and the table start. For example, with base &H8000, table
                        ' start &H7F00 and address &H8400, the gap is &H100 and the flag address
                        ' is &H8300. If the address is below the gap, the flag address is left
                        ' initialized.
                        addressOffset = CLng(baseAddress.ReadOnlyAddressValue()) - CLng(tableStart.ReadOnlyAddressValue())
                        flagAddress = New AddressS
                        If Not (address.ReadOnlyAddressValue() < addressOffset) Then
                            flagAddress.SetAddress(CULng(address.ReadOnlyAddressValue() - addressOffset))
                        Else
                            flagAddress.Initialize()
                        End If
                        ' rows(calibrationIndex - 1) exists here, because a valid address was
                        ' obtained only when rows.Length exceeded calibrationIndex - 1.
                        passwordFlag = AppContext.AppContext.Devices(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(rows(calibrationIndex - 1), deviceKey, EvneZa.ContenutoCampoStpp(csiField), passwordField <> "", tableStart)
                        ' OpenCalibrationMap runs with messages off and its result is not used.
                        ' The address is returned either way.
                        OpenCalibrationMap(windowIndex, deviceKey, CShort(category), descriptor, CShort(calibrationIndex), passwordField, passwordFlag, flagAddress, windowTitle, False)
                    End If
                End If
            End If
            ' The data set is disposed on this path and on the early return above.
            deviceDataSet.Dispose()
            Return address
        End Function

        ''' <summary>
        ''' Recomputes the gauge scale of every type 5 control in the window.
        ''' </summary>
        Public Sub UpdateGaugeChannels(ByVal windowIndex As Short)
            Dim control As CtrlWinClass
            For Each control In MelriZaCommonModule.ControlCache(windowIndex).Values
                If control.tipo = 5 Then ComputeGaugeScale(windowIndex, control)
            Next
        End Sub

        ''' <summary>
        ''' The divider scales the limits so the maximum stays readable. For example, 0 to 250000
        ''' uses divider 10000, giving 0 to 25 with a span of 25.
        ''' </summary>
        Public Sub ComputeGaugeScale(ByVal windowIndex As Integer, ByRef control As CtrlWinClass)
            Dim gaugeDelay As Double = control.GaugeDelay
            Dim minimum As Double = control.Custom_TEXTCONTROL_LimMinimum_ING_scaled
            Dim maximum As Double = control.Custom_TEXTCONTROL_LimMaximum_ING_scaled
            ' This first span is replaced after scaling, so only the scaled span below is used.
            Dim span As Double = Math.Abs(minimum - maximum)
            Dim divider As Integer = 1
            ' A requested divider above 0 is used as given, even for a small maximum.
            If control.GaugeRequestedDivider > 0 Then
                divider = control.GaugeRequestedDivider
            Else
                ' The divider is chosen from the maximum alone. A large negative minimum with a
                ' small maximum keeps divider 1.
                If maximum > 1000000 Then
                    ' For example, a maximum of 1500000 uses divider 100000, a maximum of 150000
                    ' uses 10000, and a maximum of 5000 keeps 1.
                    divider = 100000
                ElseIf maximum > 100000 Then
                    divider = 10000
                ElseIf maximum > 10000 Then
                    divider = 1000
                End If
            End If
            maximum /= divider
            minimum /= divider
            span = Math.Abs(minimum - maximum)
            Dim majorTick As Double
            If control.GaugeMajor > 0 Then
                ' A major tick set by the user is scaled by the same divider as the limits.
                majorTick = control.GaugeMajor / divider
            Else
                ' A tenth of the span drops to the power of ten one decade at or below it: values
                ' in (1, 10] become 1 and values in (10, 100] become 10. A span of 150 gives 15
                ' and then 10. Values above 1000000 stay unrounded.
                majorTick = span / 10
                If majorTick <= 0.001 Then
                    ' A span of 0 gives a tenth of 0 and a tick of 0.0001. The count check below
                    ' then gives 0 and keeps that tick.
                    majorTick = 0.0001
                ElseIf majorTick <= 0.01 Then
                    majorTick = 0.001
                ElseIf majorTick <= 0.1 Then
                    majorTick = 0.01
                ElseIf majorTick <= 1 Then
                    majorTick = 0.1
                ElseIf majorTick <= 10 Then
                    majorTick = 1
                ElseIf majorTick <= 100 Then
                    majorTick = 10
                ElseIf majorTick <= 1000 Then
                    majorTick = 100
                ElseIf majorTick <= 10000 Then
                    majorTick = 1000
                ElseIf majorTick <= 100000 Then
                    majorTick = 10000
                ElseIf majorTick <= 1000000 Then
                    majorTick = 100000
                End If
                ' At most 15 major ticks are kept. With a span of 25 and a tick of 1, the count is
                ' 25, so the tick doubles to 2 and CInt(12.5) gives 12.
                Do While CInt(span / majorTick) > 15
                    majorTick *= 2
                Loop
            End If
            Dim minorTick As Double = majorTick
            ' The minor tick is one fifth of the major tick, for example 0.4 for a major tick of
            ' 2.
            minorTick = majorTick / 5
            ' The scaled limits, divider and ticks go to the window's SetGaugeRange, and the delay
            ' is passed through unchanged.
            MelriZaCommonModule.ItemControllers(windowIndex).SetGaugeRange(control, minimum, maximum, divider, gaugeDelay, minorTick, majorTick)
        End Sub

    End Module
End Namespace
