<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("VbTests")>

Namespace My
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.EnableVisualStyles = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        ''' <summary>Reads the command line of the main menu (/ONLINE /LINE&lt;n&gt;) and opens the ASAP3 window.</summary>
        Protected Overrides Sub OnCreateMainForm()
            Asap3MainFormModule.Start(CommandLineArgs)
            Me.MainForm = My.Forms.Asap3MainForm
            ' The live grids of the channels and calibrations fill the window's panel.
            DeviceSession.AppContext.GridHostPanel = My.Forms.Asap3MainForm.MainPanel
            Asap3ChannelSync.AsapDataSync.BuildLayoutWithWaitCursor()
        End Sub
    End Class
End Namespace
