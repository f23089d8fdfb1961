Imports System.IO

Namespace IxdeLio
''' <summary>
''' The editor's own settings kept between runs (its window writes them when it closes) and the request to
''' end the editor, which a kept-open device clears.
''' </summary>
Module AppSettings

    Public ExitRequested As Boolean

    Public SettingsData As New DataSet("IxdeLio2Settings")

    ''' <summary>The device-database interface the settings file is written through.</summary>
    Public ReadOnly Property SettingsFolder As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Get
            Return SharedVars.MyRemotableDatabaseManagementInterfaceObj
        End Get
    End Property

    Public Function GetSettingsFileName() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "IxdeLio")
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, "IxdeLio2Settings.xml")
    End Function

    ''' <summary>What the export window (Asap2Export.ExportForm) writes: the ASAP2 description (.A2L) or the HTML page of the device.</summary>
    Public Enum ExportMode
        Export
        Exporthtml
    End Enum

    ''' <summary>Set once the export window's name checks are built: their grids' edits are checked only then.</summary>
    Public NameChecksReady As Boolean
    ''' <summary>The name checks look only at the objects marked for the export (Exportable; Open for an HTML page of the open ones only).</summary>
    Public CheckMarkedOnly As Boolean
    ''' <summary>The HTML page shows only the objects marked Open.</summary>
    Public HtmlOpenOnly As Boolean
    ''' <summary>The export window shows the calibrations' validation beside the channels'.</summary>
    Public ShowCalibrationsValidation As Boolean

End Module

''' <summary>The editor's state as its window's handlers set it: the window open, the ELF being read, the line connected.</summary>
Module EditorControl

    Public DeviceEditorOpen As Boolean
    Public ReadElfActive As Boolean
    Public Connected As Boolean

    Public Sub SetDeviceEditorOpen(ByVal open As Boolean)
        DeviceEditorOpen = open
    End Sub

    ''' <summary>After a bit-rate change the device's save state follows it (the generation is the device's next save).</summary>
    Public Sub UpdateGenerationStartStop()
        DeviceEditor.frmDeviceEditor.MakeSaveButtonsAvailable(False)
    End Sub

    Public Sub setConnected(ByVal value As Boolean)
        Connected = value
    End Sub

End Module

''' <summary>The device list, in the process that started the editor: it reads the list again when the editor ends with ReloadList.</summary>
Module DeviceExplorer

    Public Sub RefreshDeviceList()
        EditorExitCode = DorroLio.IxdeLioExitCode.ReloadList
    End Sub

End Module
''' <summary>What the device's ELFData row says of how its ELF is read.</summary>
Module ElfData

    ''' <summary>Whether the ELF's array elements are read as one array (ELFData's ArrayGrouping; False when the device does not say).</summary>
    Public Function GetElfCache(ByVal device As DataSet) As Boolean
        Dim elf As DataTable = device.Tables("ELFData")
        If Not elf.Columns.Contains("ArrayGrouping") OrElse elf.Rows.Count = 0 OrElse IsDBNull(elf.Rows(0)("ArrayGrouping")) Then Return False
        Return CBool(elf.Rows(0)("ArrayGrouping"))
    End Function

End Module
''' <summary>The panels' edit switch: editing is off when the device list does not let this device be changed.</summary>
Module FunctionModule

    Public ReadOnly Property EditModeOff As Boolean
        Get
            Return Not ModificaAbilitata
        End Get
    End Property

End Module
End Namespace
