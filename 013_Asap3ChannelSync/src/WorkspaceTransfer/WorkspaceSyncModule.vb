' Saves and restores this tool's workspace state through XML files named after ToolId in the
' workspace directory. ExportWorkspace runs only while SyncEnabled is True. It writes a DataSet
' with a Tools table holding connection state and window placement, plus an Asap3Contents table
' holding the selected device, to the "~Export_" file. ImportWorkspace reads the "~Import_" file,
' connects the communication line if needed, restores the window placement, and starts a session
' for each stored device. ClearWorkspaceFiles switches export off and deletes both files.
Imports CalneZa
Imports Asap3Core
Imports DeviceBrowser
Imports ToolWindows
Imports DeviceLists

Namespace WorkspaceTransfer
Module WorkspaceSyncModule
    ''' <summary>
    ''' Gates ExportWorkspace only. ImportWorkspace never checks it, and ClearWorkspaceFiles resets
    ''' it to False.
    ''' </summary>
    Public SyncEnabled As Boolean = False

    ''' <summary>
    ''' Suffix of both file names, giving "~Export_Asap3" and "~Import_Asap3" with no extension.
    ''' </summary>
    Private ToolId As String = "Asap3"

    Private ReadOnly Buffer() As Byte = New Byte(100) {}

    Public Sub ExportWorkspace()
        If Not SyncEnabled Then Exit Sub
        Dim uvDir As String = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(uvDir) Then Exit Sub
        Dim uvPath As String = uvDir & "\~Export_" & ToolId
        Dim dgTMP As New DataSet With {.DataSetName = "Asap3_WorkSpace"}


        '---------ToolsList
        dgTMP.Tables.Add("Tools")
        With dgTMP.Tables("Tools")
            .Columns.Add("ID", GetType(String))
            .Columns.Add("OnLine", GetType(Boolean))
            .Columns.Add("WindowState", GetType(Integer))
            .Columns.Add("Left", GetType(Integer))
            .Columns.Add("Top", GetType(Integer))
            .Columns.Add("Right", GetType(Integer))
            .Columns.Add("Bottom", GetType(Integer))
        End With
        With dgTMP.Tables("Tools")
            .Rows.Clear()
            Dim drw As DataRow = .NewRow
            drw.Item("ID") = "Asap3"
            drw.Item("OnLine") = Asap3Main.MainFormState.LineConnected
            drw.Item("WindowState") = WindowStateInNumero(Asap3MainForm.WindowState)
            ' When the form is maximized or minimized, Bounds describes that state, so
            ' RestoreBounds is saved instead and import can rebuild the normal-size window. Right
            ' and Bottom are stored rather than width and height.
            Dim rb As System.Drawing.Rectangle = If(Asap3MainForm.WindowState = System.Windows.Forms.FormWindowState.Normal, Asap3MainForm.Bounds, Asap3MainForm.RestoreBounds)
            drw.Item("Left") = rb.Left
            drw.Item("Right") = rb.Right
            drw.Item("Top") = rb.Top
            drw.Item("Bottom") = rb.Bottom
            .Rows.Add(drw)
        End With
        '---------------Devices
        dgTMP.Tables.Add("Asap3Contents")
        With dgTMP.Tables("Asap3Contents")
            .Columns.Add("DeviceName", GetType(String))
            .Columns.Add("DeviceDescription", GetType(String))
        End With
        With dgTMP.Tables("Asap3Contents")
            .Rows.Clear()
            ' Writes at most one row, for the current Device, even when several devices are
            ' selected.
            If Asap3ChannelSync.AsapDataSync.SelectedDeviceCount > 0 Then
                ' If any lookup fails, the table stays empty but the file is still written, and
                ' the message goes to SuperDebugPrint.
                Try
                    Dim drw As DataRow = .NewRow
                    Dim index As Integer = DeviceSession.AppContext.SharedData.GetDevice_MainIndex(Asap3ChannelSync.AsapDataSync.Device.fullpath)
                    drw.Item("DeviceName") = DeviceSession.AppContext.SharedData.GetDevice_BaseNameFromDeviceDatabaseIndex(index).ToUpper
                    ' The name is upper-cased, and the description is passed through
                    ' PULISCI_STRINGA_PER_XML before it is stored.
                    drw.Item("DeviceDescription") = PULISCI_STRINGA_PER_XML(DeviceSession.AppContext.SharedData.GetDevice_Description(index))
                    .Rows.Add(drw)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        End With
        '***********************************************************************************************************************
        Dim bErr As Boolean
        ' WriteSchema embeds the column types, so the Boolean and Integer columns read back typed
        ' rather than as text.
        Call DeviceSession.AppContext.SharedData.MyWriteXML_general(DeviceSession.AppContext.RemoteInterface, dgTMP, uvPath, System.Data.XmlWriteMode.WriteSchema, bErr, 1252)
        dgTMP.Dispose()
    End Sub

    ''' <summary>
    ''' Returns silently if the workspace directory or the import file is missing.
    ''' </summary>
    Public Sub ImportWorkspace()
        Dim bErr As Boolean
        Dim bWar As Boolean
        Dim dirDatiWorkSpace As String = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(dirDatiWorkSpace) Then Exit Sub
        Dim uvPath As String = dirDatiWorkSpace & "\~Import_" & ToolId
        If Not System.IO.File.Exists(uvPath) Then Exit Sub
        ' The device list is loaded before the XML is read, whether or not the read succeeds.
        DeviceSession.AppContext.SharedData.LoadDeviceList(Asap3MainForm, DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, Asap3.ClsWindowMessaging.ManagerName, False, True, False)
        Dim dgTMP As New DataSet
        If DeviceSession.AppContext.SharedData.MyReadXML_general(DeviceSession.AppContext.RemoteInterface, AppGlobals.IDDeviceToAlter, dgTMP, uvPath, bErr, bWar) Then
            Try
                '-----------------------------------TOOLS
                If dgTMP.Tables.Contains("Tools") AndAlso dgTMP.Tables("Tools").Rows.Count > 0 Then
                    With dgTMP.Tables("Tools")
                        For Each drw As DataRow In .Rows
                            ' Only the first row whose ID is "Asap3" is applied; Exit For skips
                            ' any later rows.
                            If CStr(drw("ID")) = "Asap3" Then
                                ' When disconnected, sets the indicator to 1 and connects. The
                                ' tool window is hidden only if the connection actually came up.
                                ' In both branches the error count is reset and the line is
                                ' enabled.
                                If Not Asap3Main.MainFormState.LineConnected Then
                                    Asap3MainForm.StatoSemaforoComunicazione(1)
                                    Asap3Main.MainFormState.ConnectCommunicationServer(Asap3MainForm, False)
                                    Asap3MainFormModule.CommunicationErrorCount = 0
                                    Asap3MainForm.CommunicationLineEnabled = True
                                    If Asap3Main.MainFormState.LineConnected Then
                                        Asap3Main.MainFormState.SetToolWindowVisible(False)
                                    End If
                                Else
                                    Asap3MainFormModule.CommunicationErrorCount = 0
                                    Asap3MainForm.CommunicationLineEnabled = True
                                End If

                                ' The window state is set before the bounds. Size is derived from
                                ' the stored edges: for example, Left 100 and Right 900 give Width
                                ' 800.
                                Asap3MainForm.WindowState = NumeroInWindowState(drw("WindowState"))
                                Asap3MainForm.Left = drw("Left")
                                Asap3MainForm.Width = CInt(drw("Right")) - CInt(drw("Left"))
                                Asap3MainForm.Top = drw("Top")
                                Asap3MainForm.Height = CInt(drw("Bottom")) - CInt(drw("Top"))

                                Exit For
                            End If
                        Next
                    End With
                End If
                Dim nomefiledevice As String = EvneZa.GET_Directory_Data_ECT("") & "\USER\" & AppGlobals.CodiceFlussoVB & ".USR"
                If Right(nomefiledevice, 1) = "\" Then nomefiledevice = Microsoft.VisualBasic.Left(nomefiledevice, Len(nomefiledevice) - 1)
                '-----------------------------------DEVICES
                If dgTMP.Tables.Contains("Asap3Contents") AndAlso dgTMP.Tables("Asap3Contents").Rows.Count > 0 Then
                    With dgTMP.Tables("Asap3Contents")
                        ' Each stored device row starts its own session. A DBNull cell throws on
                        ' the String conversion, which ends the loop and lands in the Catch below.
                        For Each drw As DataRow In .Rows
                            Dim name As String = drw("DeviceName")
                            Dim descrizione As String = drw("DeviceDescription")

                            Asap3ChannelSync.AsapDataSync.StartSession(Asap3MainForm, name, descrizione)
                        Next
                    End With
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
        ' Runs whether or not the read succeeded, so the DataSet is always released.
        dgTMP.Dispose()
    End Sub

    Public Sub ClearWorkspaceFiles()
        ' Export is switched off before the directory check, so it stays off even when the
        ' directory does not exist.
        SyncEnabled = False
        Dim uvDir As String = EvneZa.GetWorkspaceDirectory("")
        If Not System.IO.Directory.Exists(uvDir) Then Exit Sub

        Dim uvPath As String = uvDir & "\~Export_" & ToolId
        ' Each file is deleted only if it exists.
        If System.IO.File.Exists(uvPath) Then System.IO.File.Delete(uvPath)

        uvPath = uvDir & "\~Import_" & ToolId
        If System.IO.File.Exists(uvPath) Then System.IO.File.Delete(uvPath)
    End Sub
End Module
End Namespace
