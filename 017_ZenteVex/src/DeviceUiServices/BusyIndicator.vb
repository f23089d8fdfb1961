Namespace DeviceUiServices
    ''' <summary>
    ''' Marks the programmer busy while a page talks to the ECU: the page's refresh timer stops,
    ''' the main window's tool bars are disabled and the cursor waits; BusyTimer is enabled for as
    ''' long, which holds the main window's polling back. The status bar's message pane shows
    ''' StatusText.
    ''' </summary>
    Module BusyIndicator

        Public BusyTimer As New System.Windows.Forms.Timer

        Public Property StatusText As String
            Get
                Return frmMDI.StatusBar.Items(2).Text
            End Get
            Set(value As String)
                frmMDI.StatusBar.Items(2).Text = value
                frmMDI.StatusBar.Items(2).Visible = value <> ""
            End Set
        End Property

        Public Sub Start(Optional ByVal pageTimer As System.Windows.Forms.Timer = Nothing)
            SuspendTimer(pageTimer)
            BusyTimer.Enabled = True
            frmMDI.MainToolStrip.Enabled = False
            frmMDI.CommonToolStrip.Enabled = False
            frmMDI.Cursor = Cursors.WaitCursor
        End Sub

        Public Sub [Stop](Optional ByVal pageTimer As System.Windows.Forms.Timer = Nothing)
            BusyTimer.Enabled = False
            frmMDI.MainToolStrip.Enabled = True
            frmMDI.CommonToolStrip.Enabled = True
            frmMDI.Cursor = Cursors.Default
            ResumeTimer(pageTimer)
        End Sub

        Public Sub SuspendTimer(ByVal pageTimer As System.Windows.Forms.Timer)
            If pageTimer IsNot Nothing Then pageTimer.Enabled = False
        End Sub

        Public Sub ResumeTimer(ByVal pageTimer As System.Windows.Forms.Timer)
            If pageTimer IsNot Nothing Then pageTimer.Enabled = True
        End Sub

        ''' <summary>
        ''' Clears the message of the last operation.
        ''' </summary>
        Public Sub PulisciLog()
            StatusText = ""
        End Sub

        ''' <summary>
        ''' Lets the window redraw the send buttons before a transfer starts.
        ''' </summary>
        Public Sub UpdateTransmitButtons()
            Application.DoEvents()
        End Sub

        ''' <summary>
        ''' What the user may do on the pages: the commands the permission key or the dongle allow.
        ''' </summary>
        Public Sub CaricaParametriUtente()
            DongleStartup.CommandFlags.CheckDongle(True)
        End Sub

    End Module
End Namespace
