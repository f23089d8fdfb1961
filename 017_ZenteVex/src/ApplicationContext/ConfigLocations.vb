Imports PriteVia

Namespace ApplicationContext
    ''' <summary>
    ''' Where the programmer keeps its settings: the user profile (UserFileName, without ".USR")
    ''' whose settings every page reads and writes, the device selected for each page, the extra
    ''' device file paths, the startup timer and the programming engine.
    ''' </summary>
    Module ConfigLocations

        Public UserFileName As String = ""
        Public DevicesRootPath As New List(Of String)
        Public MemoryInterfaceOn As Boolean
        Public Protocollo As List(Of String)
        Public ProgramManager As TalvaLor.Programming
        Public WithEvents tmrStartup As New System.Windows.Forms.Timer

        ''' <summary>
        ''' Raised with a text for the user (a file added to or replaced in a list).
        ''' </summary>
        Public Event UserInfo(ByVal sender As Object, ByVal text As String)

        ''' <summary>
        ''' Reads the profile from the registry ("UserName", "DEFAULT" when missing) and strips its
        ''' ".USR"; a profile without its folder under USER gives way to DEFAULT, whose folder is made
        ''' when missing. False when it can't be made.
        ''' </summary>
        Public Function CheckStartupConditions() As Boolean
            Try
                UserFileName = CStr(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("UserName", "DEFAULT"))
            Catch
                UserFileName = "DEFAULT"
            End Try
            StartupModule.StripUsrExtension()
            Dim users As String = CalneZa.EvneZa.Directory_Base_ECT() & "\USER\"
            If UserFileName = "" OrElse Not System.IO.Directory.Exists(users & UserFileName & ".USR") Then
                UserFileName = "DEFAULT"
                Try
                    System.IO.Directory.CreateDirectory(users & UserFileName & ".USR")
                Catch ex As Exception
                    MsgBox("Can't find the user profile" & vbCrLf & users & UserFileName & ".USR", MsgBoxStyle.Critical, "Error")
                    Return False
                End Try
            End If
            Return True
        End Function

        ''' <summary>
        ''' Number of rows a device grid shows.
        ''' </summary>
        Public Function CountRows(ByVal grid As DataGridView) As Integer
            If grid Is Nothing Then Return 0
            Return grid.Rows.GetRowCount(DataGridViewElementStates.Visible)
        End Function

        ''' <summary>
        ''' Keeps the device selected on a page (section = the page's caller name): its file and its
        ''' unique id, read back by IfTargetIsSelected_getBoot_File_Full_Path and _getTarget_Index.
        ''' </summary>
        Public Sub ResetCallbackMenuBack(ByVal callerName As String, ByVal key As String, ByVal deviceFileFullPath As String, ByVal uniqueId As Integer)
            With StartupModule.SharedData
                .Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, callerName, key, deviceFileFullPath, False, False)
                .Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, callerName, key & "ID", CStr(uniqueId), False, True)
            End With
        End Sub

        Public Function IfTargetIsSelected_getBoot_File_Full_Path(ByVal callerName As String, ByVal key As String) As String
            Return StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, callerName, key, False)
        End Function

        ''' <summary>
        ''' The unique id of the device kept for the page; -1 when none is kept.
        ''' </summary>
        Public Function IfTargetIsSelected_getTarget_Index(ByVal callerName As String, ByVal key As String) As Integer
            Dim value As String = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, callerName, key & "ID", False)
            If value = "" Then Return -1
            Return CInt(Val(value))
        End Function

        Public Sub RaiseUserInfoEvent(ByVal sender As Object, ByVal text As String)
            RaiseEvent UserInfo(sender, text)
            DeviceUiServices.BusyIndicator.StatusText = text
        End Sub

        ''' <summary>
        ''' Puts a file just written at the head of the profile's list of last used files.
        ''' </summary>
        Public Sub RefreshLastUsedFilesConfigurationMenu(ByVal fileName As String)
            If fileName = "" Then Exit Sub
            Dim files As New List(Of String)(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, "LastUsedFiles", "Files", False).Split({"|"c}, StringSplitOptions.RemoveEmptyEntries))
            files.RemoveAll(Function(f) String.Equals(f, fileName, StringComparison.OrdinalIgnoreCase))
            files.Insert(0, fileName)
            If files.Count > 10 Then files.RemoveRange(10, files.Count - 10)
            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, UserFileName, "LastUsedFiles", "Files", String.Join("|", files), False, False)
        End Sub

    End Module
End Namespace
