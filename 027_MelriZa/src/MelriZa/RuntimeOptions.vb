Namespace MelriZa
''' <summary>
''' The options form's log choices while the program runs (stored as the general settings
''' CustomLogFileName and RemoveDuplicateChannelsFromRecording): a log file name asked for each
''' log, and channels not in the recording dropped from it.
''' </summary>
Public Module RuntimeOptions
    Public LOG_SAVE_CUSTOM As Boolean
    Public CancellaChannelsTagNotInRecording As Boolean

    ''' <summary>The developer's mode: the main window's debug command is shown.</summary>
    Public Sub ActivateProgrammerMode()
        AppContext.AppContext.MainForm.debugbutton.Visible = True
    End Sub
End Module
End Namespace
