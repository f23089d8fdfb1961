<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>
Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>Reads the main menu's command line (/ONLINE), opens the main window and, online, the communication line.</summary>
        Protected Overrides Sub OnCreateMainForm()
            Dim online As Boolean = MelriZa.StartupModule.Start(CommandLineArgs)
            Me.MainForm = My.Forms.frmMDI
            If online Then MelriZa.StartupModule.ConnectCommunicationLine()
        End Sub
    End Class
End Namespace
