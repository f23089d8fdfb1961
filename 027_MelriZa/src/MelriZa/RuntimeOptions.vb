Namespace MelriZa
''' <summary>
''' The options form's log choices while the program runs (stored as the general settings
''' CustomLogFileName and RemoveDuplicateChannelsFromRecording): a log file name asked for each
''' log, and channels not in the recording dropped from it.
''' </summary>
Public Module RuntimeOptions
    Public LOG_SAVE_CUSTOM As Boolean
    Public CancellaChannelsTagNotInRecording As Boolean
    ''' <summary>Set for the rest of the run once the installation enables programmer mode (AppConfig).</summary>
    Public ProgrammerMode As Boolean

    Public Sub ActivateProgrammerMode()
        ProgrammerMode = True
    End Sub
End Module
End Namespace
