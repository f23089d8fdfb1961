' Refreshes the main window's status bar for the current mode. In device mode it shows item 1 with
' the first server node's IP; outside device mode it hides item 1. Items 3 and 4 are hidden in
' both modes.
Namespace StatusBarUpdates
Module StatusBarUpdater
    Public Sub UpdateConnectionStatus()


        Dim IP As String


        If JalriRia.MainFormController._isDeviceMode Then

            ' IP stays empty when there is no communication object, so the label reads only "IP:
            ' ".
            IP = ""
            If Not PriteVia.StartupModule.ServerNodes(0).ECTCommObj Is Nothing Then
                IP = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.Server_IP
            End If


            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(1).Text = "IP: " & Trim(IP)
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(1).Visible = True
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(3).Visible = False
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(4).Visible = False
        Else
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(1).Visible = False
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(3).Visible = False
            AppForms.AppContext.MainFormContainer.frmMDI.StatusBar.Items.Item(4).Visible = False
        End If

    End Sub


End Module
End Namespace
