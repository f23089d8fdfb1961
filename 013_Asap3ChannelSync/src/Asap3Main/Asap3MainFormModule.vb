Imports CalneZa

''' <summary>
''' The start of ECTASAP3.exe, as the main menu runs it: ECTASAP3.exe /ONLINE /LINE&lt;n&gt; [/DEBUGFILE].
''' </summary>
Module Asap3MainFormModule
    Public CommunicationErrorCount As Integer

    Public Sub Start(ByVal args As IEnumerable(Of String))
        For Each arg As String In args
            If arg.ToUpper = "/ONLINE" Then
                DeviceSession.AppContext.blockLayout = True
                ' The first pass of the window's timer connects the communication line.
                Asap3Main.MainFormState.LineRequest = 1
            ElseIf arg.ToUpper = "/DEBUGFILE" Then
                ' The suite's debug switch: the ASAP log (ECT_ASAPLogFile.log) and debug messages.
                Asap3ChannelSync.AsapDataSync.DebugFileEnabled = True
            ElseIf arg.ToUpper.StartsWith("/LINE") Then
                DeviceSession.AppContext.LineNumber = CInt(Val(arg.Substring(5)))
            End If
        Next
        DeviceSession.AppContext.LanguageCode = "L" & CStr(Val(RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Default Language", 1)))
        DeviceSession.AppContext.LanguageIndex = CInt(Val(DeviceSession.AppContext.LanguageCode.Substring(1)))
        EvneZa.CaricaFileMenu("ECTASAP3", DeviceSession.AppContext.LanguageDataSet)
        AppGlobals.LoadSettings()
    End Sub

    Public Sub SetToolTipText(ByVal item As ToolStripItem, ByVal text As String)
        item.ToolTipText = text
    End Sub
End Module
