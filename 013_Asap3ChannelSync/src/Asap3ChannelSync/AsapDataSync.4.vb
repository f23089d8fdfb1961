' Keeps four DotNetBar SuperGrid views (read channels, write channels, read calibrations, write
' calibrations) in step with the in-memory channel and calibration dictionaries, and runs a
' periodic connection and permission check. RefreshAsapGrids raises IsRefreshing for its duration
' and steps aside while IsUpdatingLuns is set. Rows are matched to items through their Tag, and a
' cell is written only when its formatted text differs. The calibration grids are refreshed only
' when CalibrationEnabled is 1. The debug log routines share one file number in _logFileHandle:
' OpenAsapLog must run before WriteLogLines and CloseAsapLog, and all three are gated by
' DebugFileEnabled.
Imports System.IO
Imports CalneZa
Imports MessageDialogs

Namespace Asap3ChannelSync
Partial Module AsapDataSync

    ''' <summary>
    ''' Each of the four grid sections sits in its own Try, so an exception in one grid is only
    ''' printed to the debug output and the remaining grids still refresh.
    ''' </summary>
    Public Sub RefreshAsapGrids()

        If IsUpdatingLuns Then
            Return
        End If

        ' The flag is raised before IsUpdatingLuns is checked a second time, so a LUN update that
        ' began after the first check still cancels this refresh. The flag is lowered again on
        ' that exit path.
        IsRefreshing = True

        If IsUpdatingLuns Then
            CommonModuleAC.SuperDebugPrint("updating again?")
            IsRefreshing = False
            Return
        End If

        Try

            ' Rows are never removed one by one, so a grid holding more rows than there are
            ' channels is wiped and rebuilt from scratch. For example, 5 rows and 4 channels
            ' clears the grid, and the loop below recreates 4 rows.
            If DeviceSession.AppContext.GridReadChannels.PrimaryGrid.Rows.Count > LoopReadChannels.Values.Count Then
                DeviceSession.AppContext.GridReadChannels.PrimaryGrid.Rows.Clear()
            End If

            For Each Item In LoopReadChannels.Values

                Dim Name_Item As String = Item.Definition.AsapName
                Dim AppRow As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing
                Dim rowTemp As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing

                ' This is a linear search on Tag, which holds the AsapName stored when the row was
                ' created. Each refresh therefore costs about rows × channels comparisons.
                For Each rowTemp In DeviceSession.AppContext.GridReadChannels.PrimaryGrid.Rows
                    If CType(rowTemp.Tag, String) = Name_Item Then
                        AppRow = rowTemp
                        Exit For
                    End If
                Next

                ' Name, unit and LUN are written only when a row is first created. Later changes
                ' to these fields on an existing row appear only after the grid is cleared and
                ' rebuilt.
                If AppRow Is Nothing Then
                    AppRow = DeviceSession.AppContext.GridReadChannels.PrimaryGrid.NewRow
                    AppRow.Tag = Name_Item
                    DeviceSession.AppContext.GridReadChannels.PrimaryGrid.Rows.Add(AppRow)

                    If CType(AppRow.Cells("Name").Value, String) <> Item.Definition.AsapName Then
                        AppRow.Cells("Name").Value = Item.Definition.AsapName
                    End If

                    If CType(AppRow.Cells("Unit").Value, String) <> Item.Definition.Unit Then
                        AppRow.Cells("Unit").Value = Item.Definition.Unit
                    End If

                    ' Flags is used as a 1-based index into _emulatorLuns, and the Count >= Flags
                    ' test keeps it within the upper end. For example, Flags = 2 with 3 LUNs shows
                    ' _emulatorLuns(1).Id.
                    If _emulatorLuns.Count >= Item.Flags AndAlso CType(AppRow.Cells("Emulator_LUN").Value, String) <> _emulatorLuns(Item.Flags - 1).Id Then
                        AppRow.Cells("Emulator_LUN").Value = _emulatorLuns(Item.Flags - 1).Id
                    End If


                End If

                ' Assigning only on a difference avoids rewriting unchanged cells on every pass.
                ' The timestamp text carries millisecond precision, so nearly every update of an
                ' item changes this cell.
                If CType(AppRow.Cells("Time").Value, String) <> Utilities.AppHelpers.FormatValue(Item.Timestamp, "yyyy/MM/dd HH:mm:ss.fff") Then
                    AppRow.Cells("Time").Value = Utilities.AppHelpers.FormatValue(Item.Timestamp, "yyyy/MM/dd HH:mm:ss.fff")
                End If

                ' An item that is not valid shows "#" in place of a formatted value, and its row
                ' stays in the grid.
                If Item.IsValid Then
                    If CType(AppRow.Cells("Value").Value, String) <> Utilities.AppHelpers.FormatValue(Item.Value, Item.Definition.Format) Then
                        AppRow.Cells("Value").Value = Utilities.AppHelpers.FormatValue(Item.Value, Item.Definition.Format)
                    End If
                Else
                    If CType(AppRow.Cells("Value").Value, String) <> "#" Then
                        AppRow.Cells("Value").Value = "#"
                    End If
                End If

            Next

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("error while refreshing asap window - read values")
        End Try

        Try

            ' The write-channel grid follows the same clear-if-too-many, match-by-Tag and
            ' write-if-different steps as the read-channel grid.
            If DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.Rows.Count > WriteChannels.Values.Count Then
                DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.Rows.Clear()
            End If

            For Each Item In WriteChannels.Values

                Dim Name_Item As String = Item.Definition.AsapName
                Dim AppRow As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing
                Dim rowTemp As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing

                For Each rowTemp In DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.Rows
                    If CType(rowTemp.Tag, String) = Name_Item Then
                        AppRow = rowTemp
                        Exit For
                    End If
                Next

                If AppRow Is Nothing Then
                    AppRow = DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.NewRow
                    AppRow.Tag = Name_Item
                    DeviceSession.AppContext.GridWriteChannels.PrimaryGrid.Rows.Add(AppRow)

                    If CType(AppRow.Cells("Name").Value, String) <> Item.Definition.AsapName Then
                        AppRow.Cells("Name").Value = Item.Definition.AsapName
                    End If

                    If CType(AppRow.Cells("Unit").Value, String) <> Item.Definition.Unit Then
                        AppRow.Cells("Unit").Value = Item.Definition.Unit
                    End If

                    If _emulatorLuns.Count >= Item.Flags AndAlso CType(AppRow.Cells("Emulator_LUN").Value, String) <> _emulatorLuns(Item.Flags - 1).Id Then
                        AppRow.Cells("Emulator_LUN").Value = _emulatorLuns(Item.Flags - 1).Id
                    End If


                End If

                If CType(AppRow.Cells("Time").Value, String) <> Utilities.AppHelpers.FormatValue(Item.Timestamp, "yyyy/MM/dd HH:mm:ss.fff") Then
                    AppRow.Cells("Time").Value = Utilities.AppHelpers.FormatValue(Item.Timestamp, "yyyy/MM/dd HH:mm:ss.fff")
                End If

                If Item.IsValid Then
                    If CType(AppRow.Cells("Value").Value, String) <> Utilities.AppHelpers.FormatValue(Item.Value, Item.Definition.Format) Then
                        AppRow.Cells("Value").Value = Utilities.AppHelpers.FormatValue(Item.Value, Item.Definition.Format)
                    End If
                Else
                    If CType(AppRow.Cells("Value").Value, String) <> "#" Then
                        AppRow.Cells("Value").Value = "#"
                    End If
                End If

            Next


        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("error while refreshing asap window - write values")
        End Try

        ' When calibration is not enabled the calibration grids are left untouched. IsRefreshing
        ' has to be lowered here, because this return skips the reset at the end.
        If Not GlobalVariables.CalibrationEnabled = 1 Then
            IsRefreshing = False
            Return
        End If

        Try

            If DeviceSession.AppContext.GridReadCalibrations.PrimaryGrid.Rows.Count > LoopReadCalibrations.Values.Count Then
                DeviceSession.AppContext.GridReadCalibrations.PrimaryGrid.Rows.Clear()
            End If

            ' Calibration rows use the same matching logic, but their Tag is
            ' CalibrationItem.AsapName and Code plays the role of the 1-based LUN index.
            For Each item In LoopReadCalibrations.Values

                Dim Name_Item As String = item.CalibrationItem.AsapName
                Dim AppRow As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing
                Dim rowTemp As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing

                For Each rowTemp In DeviceSession.AppContext.GridReadCalibrations.PrimaryGrid.Rows
                    If CType(rowTemp.Tag, String) = Name_Item Then
                        AppRow = rowTemp
                        Exit For
                    End If
                Next

                If AppRow Is Nothing Then
                    AppRow = DeviceSession.AppContext.GridReadCalibrations.PrimaryGrid.NewRow
                    AppRow.Tag = Name_Item
                    DeviceSession.AppContext.GridReadCalibrations.PrimaryGrid.Rows.Add(AppRow)

                    If CType(AppRow.Cells("Name").Value, String) <> item.CalibrationItem.AsapName Then
                        AppRow.Cells("Name").Value = item.CalibrationItem.AsapName
                    End If

                    If _emulatorLuns.Count >= item.Code AndAlso CType(AppRow.Cells("Emulator_LUN").Value, String) <> _emulatorLuns(item.Code - 1).Id Then
                        AppRow.Cells("Emulator_LUN").Value = _emulatorLuns(item.Code - 1).Id
                    End If

                End If

                If CType(AppRow.Cells("Time").Value, String) <> Utilities.AppHelpers.FormatValue(item.UpdatedAt, "yyyy/MM/dd HH:mm:ss.fff") Then
                    AppRow.Cells("Time").Value = Utilities.AppHelpers.FormatValue(item.UpdatedAt, "yyyy/MM/dd HH:mm:ss.fff")
                End If

                ' A dirty item gets its child rows filled from Labels by FillGridFromMatrix.
                ' Otherwise any existing child rows are removed, so the detail is shown only while
                ' IsDirty is set.
                If item.IsDirty Then
                    FillGridFromMatrix(AppRow, item.Labels)
                Else
                    If AppRow.Rows.Count > 0 Then
                        AppRow.Rows.Clear()
                    End If

                End If

            Next

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("error while refreshing asap window - read values")
        End Try

        Try

            If DeviceSession.AppContext.GridWriteCalibrations.PrimaryGrid.Rows.Count > WriteCalibrations.Values.Count Then
                DeviceSession.AppContext.GridWriteCalibrations.PrimaryGrid.Rows.Clear()
            End If

            ' The write-calibration grid repeats the read-calibration steps against
            ' WriteCalibrations and GridWriteCalibrations.
            For Each Item In WriteCalibrations.Values

                Dim Name_Item As String = Item.CalibrationItem.AsapName
                Dim AppRow As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing
                Dim rowTemp As DevComponents.DotNetBar.SuperGrid.GridRow = Nothing

                For Each rowTemp In DeviceSession.AppContext.GridWriteCalibrations.PrimaryGrid.Rows
                    If CType(rowTemp.Tag, String) = Name_Item Then
                        AppRow = rowTemp
                        Exit For
                    End If
                Next

                If AppRow Is Nothing Then
                    AppRow = DeviceSession.AppContext.GridWriteCalibrations.PrimaryGrid.NewRow
                    AppRow.Tag = Name_Item
                    DeviceSession.AppContext.GridWriteCalibrations.PrimaryGrid.Rows.Add(AppRow)

                    If CType(AppRow.Cells("Name").Value, String) <> Item.CalibrationItem.AsapName Then
                        AppRow.Cells("Name").Value = Item.CalibrationItem.AsapName
                    End If

                    If _emulatorLuns.Count >= Item.Code AndAlso CType(AppRow.Cells("Emulator_LUN").Value, String) <> _emulatorLuns(Item.Code - 1).Id Then
                        AppRow.Cells("Emulator_LUN").Value = _emulatorLuns(Item.Code - 1).Id
                    End If


                End If

                If CType(AppRow.Cells("Time").Value, String) <> Utilities.AppHelpers.FormatValue(Item.UpdatedAt, "yyyy/MM/dd HH:mm:ss.fff") Then
                    AppRow.Cells("Time").Value = Utilities.AppHelpers.FormatValue(Item.UpdatedAt, "yyyy/MM/dd HH:mm:ss.fff")
                End If

                If Item.IsDirty Then
                    FillGridFromMatrix(AppRow, Item.Labels)
                Else
                    If AppRow.Rows.Count > 0 Then
                        AppRow.Rows.Clear()
                    End If

                End If

            Next

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("error while refreshing asap window - write values")
        End Try

        ' This is reached only after all four sections have run; each Try catches its own
        ' exceptions, so the flag is always lowered on this path.
        IsRefreshing = False

    End Sub

    ''' <summary>
    ''' When the worker completes, the module drops its reference to it, leaving TcpWorker as
    ''' Nothing.
    ''' </summary>
    Private Sub OnTcpWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        TcpWorker = Nothing

    End Sub

    ''' <summary>
    ''' The serial worker is handled the same way, leaving SerialWorker as Nothing after completion.
    ''' </summary>
    Private Sub OnSerialWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        SerialWorker = Nothing

    End Sub

#Region "Debug asap window"

    ''' <summary>
    ''' The previous log is deleted first. If the deletion fails, the error is only printed, and
    ''' opening in Output mode still starts the file empty. FreeFile supplies an unused file number,
    ''' which is kept in _logFileHandle for the write and close routines.
    ''' </summary>
    Public Sub OpenAsapLog() 'sostituisce la riga di compilazione Debug
        If DebugFileEnabled = False Then Exit Sub
        Dim milocalFilePath As String
        milocalFilePath = CalneZa.EvneZa.Directory_Log_File_ECT()
        milocalFilePath = milocalFilePath & ("\ECT_ASAPLogFile.log")
        If File.Exists(milocalFilePath) = True Then
            Try
                File.Delete(milocalFilePath)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
        _logFileHandle = FreeFile()
        FileOpen(_logFileHandle, milocalFilePath, OpenMode.Output)
    End Sub

    ''' <summary>
    ''' Each line is trimmed and printed, and a failure on one line is printed without stopping the
    ''' rest. The list is cleared even when logging is disabled, so callers can keep appending to it
    ''' without it growing.
    ''' </summary>
    Private Sub WriteLogLines(ByRef MyDebugList As List(Of String))

        If DebugFileEnabled Then
            For i = 0 To MyDebugList.Count - 1
                Try
                    PrintLine(_logFileHandle, Trim(MyDebugList.Item(i)))
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            Next
        End If
        MyDebugList.Clear()

    End Sub

    ''' <summary>
    ''' Closing is gated by the same flag as opening, so the file number is closed only on the path
    ''' where it was opened.
    ''' </summary>
    Private Sub CloseAsapLog() 'sostituisce la riga di compilazione Debug
        If DebugFileEnabled = False Then Exit Sub
        FileClose(_logFileHandle)
    End Sub

#End Region

#Region "StandBy"

    ''' <summary>
    ''' The checks run at most once per CheckIntervalTicks milliseconds of TickCount. For example,
    ''' with LastCheckTick = 10000 and an interval of 1000, a call at 10500 does nothing and a call
    ''' at 11001 runs the checks.
    ''' </summary>
    Private Sub PollConnection()

        If My.Computer.Clock.TickCount - LastCheckTick > CheckIntervalTicks Then


            CommonModuleAC.ValutoSeInibireStandBy()

            If DeviceSession.AppContext.IsWindowRefreshPending Then
                DeviceSession.AppContext.RefreshWindow()
            End If

            ' A lost client-server connection sets ConnectionState to 2 and stops communication.
            If Not DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                DeviceSession.AppContext.ConnectionState = 2
                StopCommunication()
            Else

                ' Permissions are re-read on each poll. If they cannot be read, the failure is
                ' only printed and communication carries on unchanged.
                If AccessControl.PermissionStore.ReadPermissions(True) Then

                    '' se configurato per leggere solo le variabili o h24 entra nel ciclo sotto  e procede 
                    If Not AccessControl.PermissionStore.AllowsContinuousRun Then
                        StopCommunication()
                    End If

                Else

                    CommonModuleAC.SuperDebugPrint("cannot read permissions")

                End If
            End If

            ' The timestamp is taken after the checks, so the interval is measured from the end of
            ' this poll rather than from its start.
            LastCheckTick = My.Computer.Clock.TickCount

            ' The request flag is cleared before it is acted on, so each request is handled once.
            ' A request that arrives while no session is open is dropped without reconnecting.
            If DeviceSession.AppContext.ReconnectRequested Then
                DeviceSession.AppContext.ReconnectRequested = False
                If IsSessionOpen Then
                    StopCommunication()
                    OpenMainDevice()
                End If
            End If

        End If

    End Sub

#End Region

End Module
End Namespace
