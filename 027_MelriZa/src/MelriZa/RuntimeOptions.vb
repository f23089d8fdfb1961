Namespace MelriZa
''' <summary>
''' The options form's log choices while the program runs (stored as the general settings
''' CustomLogFileName and RemoveDuplicateChannelsFromRecording): a log file name asked for each
''' log, and channels not in the recording dropped from it.
''' </summary>
Public Module RuntimeOptions
    Public LOG_SAVE_CUSTOM As Boolean
    Public CancellaChannelsTagNotInRecording As Boolean
End Module
End Namespace
