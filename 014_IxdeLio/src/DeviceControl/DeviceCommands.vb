' Holds shared flags and helpers for forms and device communication. StartCommunication and
' StopCommunication use the IsConnected flag of ApplicationHost.CalibrationSession and act only on
' Nodes(0). Start sets the flag from the result of SCO_InitComunicazione, and Stop clears it.
Imports System.IO

Namespace DeviceControl
Module DeviceCommands
   Public LanguageApplied As Boolean
   Public IsBusy As Boolean
   Public StartupArguments() As String
   Public MaxRetries As Short
   Public ScaleFactor As Double

   ''' <summary>
   ''' LanguageApplied is reset to False, and Carico_lingua_form is then called with the form and m.
   ''' KeyPreview lets the form see key events before its controls do.
   ''' </summary>
   Public Sub ApplyLanguage(ByRef e As Form, ByVal m As String)
      LanguageApplied = False
      CalneZa.EvneZa.Carico_lingua_form(MessageCaptions.ExportMessages.MultiLingual, Constants.ExportOptions.MultiLingual, e, m, True)
      e.KeyPreview = True
   End Sub

   Public Sub EnsureDeviceDirectory()
      If Directory.Exists(CalneZa.EvneZa.Directory_Base_ECT() & "\DEVICE\") = False Then
         Try
            Directory.CreateDirectory(CalneZa.EvneZa.Directory_Base_ECT() & "\DEVICE\")
         Catch
            CalneZa.CommonModuleAC.SuperDebugPrint("catch")
         End Try
      End If
   End Sub

   Public Sub StartCommunication()
      Dim messageArgs(0) As String
      Cursor.Current = Cursors.WaitCursor
      ' LanciaServer runs on every call, and initialization runs only when no connection is
      ' flagged.
      ApplicationHost.CalibrationSession.Nodes(0).ECTCommObj.LanciaServer()
      If ApplicationHost.CalibrationSession.IsConnected = False Then
         ApplicationHost.CalibrationSession.IsConnected = ApplicationHost.CalibrationSession.Nodes(0).ECTCommObj.SCO_InitComunicazione("")
         If ApplicationHost.CalibrationSession.IsConnected = False Then
            messageArgs(0) = ""
            IdGenerator.ShowMessage(MessageCaptions.ExportMessages.MultiLingual, MessageCaptions.ExportMessages.CommunicationCaption, Constants.ExportOptions.MultiLingual, MsgBoxStyle.OkOnly, 1000, messageArgs)
         End If
      End If
      Cursor.Current = Cursors.Default
   End Sub

   Public Sub StopCommunication()
      ' With no connection there is nothing to close, and the cursor is left unchanged.
      If ApplicationHost.CalibrationSession.IsConnected = False Then Exit Sub

      Cursor.Current = Cursors.WaitCursor

      ' Terminate communication
      ApplicationHost.CalibrationSession.Nodes(0).CloseCommunicationWithTheNode()
      ' Clearing the flag lets a later StartCommunication run initialization again.
      ApplicationHost.CalibrationSession.IsConnected = False

      Cursor.Current = Cursors.Default
   End Sub

End Module
End Namespace
