Namespace Light_ECTDN

    ''' <summary>
    ''' The device manager's command line (read at start by My.Application) and the view options of
    ''' the device list.
    ''' </summary>
    Public Module CommandLineOptions
        ''' <summary>Exit code of a second copy of the program.</summary>
        Public Const AlreadyRunningExitCode As Integer = -1
        Public ValidateFileName As String = ""
        Public ValidateSecondFileName As String = ""
        Public CreateFileName As String = ""
        Public CreateNumber As Byte
        Public CreateName As String = ""
        Public AddDescriptorTarget As String = ""
        Public AddDescriptorFile As String = ""
        Public AddDescriptorName As String = ""
        Public PasswordProtectFile As String = ""
        Public UnprotectFile As String = ""
        Public ProtectionPassword As String = ""
        Public Asap2ExportDeviceFileName As String = ""
        Public Asap2ExportLanguage As Integer = -1
        Public Asap2ExportDescriptorNames As New List(Of String)
        Public Asap2ExportIniFile As String = ""
        Public Asap2ExportOutputFile As String = ""
        Public Asap2ExportCreateLogFile As Boolean
        Public ASAP2_replace_period_on_identifier As Boolean
        Public ASAP2_replace_number_on_identifier As Boolean
        Public ASAP2_replace_iterator_on_identifier As Boolean
        Public ASAP2_replace_Slash_on_identifier As Boolean
        ''' <summary>The device file a validation works on while it runs.</summary>
        Public CurrentDevicePath As String = ""
        Public DeviceValidationResult As Boolean
        Public ValidationResult As Boolean
        Public OperationSucceeded As Boolean
        ''' <summary>Folder that receives a copy of a device after a descriptor import.</summary>
        Public CheckFileFilePath As String = ""
        Public ShowDeviceProperties As Boolean
        Public ShowCommunicationColumns As Boolean
        Public CustomWindowTitle As String = ""

        ''' <summary>The help text goes to the console the program was started from.</summary>
        Public Sub OpenConsole()
            Console.SetOut(New IO.StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        End Sub

        Public Sub CloseConsole()
            Console.Out.Flush()
        End Sub
    End Module

End Namespace
