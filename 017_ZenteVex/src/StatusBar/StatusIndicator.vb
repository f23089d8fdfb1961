' Refreshes the main window's status bar from the connection state. When online, item 1 shows the
' first device's server IP; when offline, item 1 is hidden; items 3 and 4 are hidden in both
' cases.
Namespace StatusBar
Module StatusIndicator

    ''' <summary>
    ''' Aggiorna lo statusbar
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateStatusBar()

        Dim sIpA As String

        If Connection.ConnectionState.IsOnline = True Then
            sIpA = ""
            ' Without a comm object, the text is just "IP: ".
            If Not Globals.GlobalData.Devices(0).ECTCommObj Is Nothing Then
                sIpA = Globals.GlobalData.Devices(0).ECTCommObj.Server_IP
            End If
            frmMDI.StatusBar.Items(1).Text = "IP: " & Trim(sIpA)
            frmMDI.StatusBar.Items(1).Visible = True
            frmMDI.StatusBar.Items(3).Visible = False
            frmMDI.StatusBar.Items(4).Visible = False
        Else
            frmMDI.StatusBar.Items(1).Visible = False
            frmMDI.StatusBar.Items(3).Visible = False
            frmMDI.StatusBar.Items(4).Visible = False
        End If

    End Sub


End Module
End Namespace
