' Shows status bar item 1 with the server IP of the foreground editor's calibration, but only when
' an editor is active and the module reports online; otherwise the item is hidden.
Namespace ServerStatus
Module StatusBarUpdater

    Sub UpdateServerIpStatus()
        Dim index As Integer

        'Prendo il form di editing in primo piano
        index = Calibration.Utilities.CalibrationUtilities.GetActiveEditorIndex()

        ' -1 means no editor is in front, so there is no calibration to read.
        If index <> -1 Then
            If AppState2.CalibrationEditorModule.IsOnline Then
                Dim ip As String = ""

                If Not AppState.CalibrationGlobals.Calibrations(index).ECTCommObj Is Nothing Then
                    ip = AppState.CalibrationGlobals.Calibrations(index).ECTCommObj.Server_IP
                End If

                ' Without a comm object the IP stays empty, and the item still shows the bare
                ' label.
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(1).Text = "IP: " & Trim(ip)
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(1).Visible = True
            Else
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(1).Visible = False
            End If
        Else
            AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(1).Visible = False
        End If

    End Sub

End Module
End Namespace
