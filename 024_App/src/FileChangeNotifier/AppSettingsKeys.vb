Namespace FileChangeNotifier
''' <summary>
''' The user profile under which the editor keeps its settings (SharedData.Carica_Settaggi and
''' Salva_Settaggi): the registry's UserName, DEFAULT when none is set. The code names it in several
''' ways; all are the same profile.
''' </summary>
Module AppSettingsKeys
    ''' <summary>The profile chosen at the start (CalibrationUtilities), without its ".USR".</summary>
    Public UserName As String = ""

    ''' <summary>Device folders searched besides the device list's own (none by default).</summary>
    Public SettingsKey As New List(Of String)

    Public ReadOnly Property CurrentUserName As String
        Get
            If UserName = "" Then
                UserName = CStr(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue("UserName", "DEFAULT"))
                If UserName = "" Then UserName = "DEFAULT"
            End If
            Return UserName
        End Get
    End Property
    Public ReadOnly Property ConfigFile As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property ApplicationKey As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property SettingsFile As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property EditorSection As String
        Get
            Return CurrentUserName
        End Get
    End Property

    Public ReadOnly Property SettingsPath As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property EditorSettingsKey As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property AppSettings As String
        Get
            Return CurrentUserName
        End Get
    End Property
    Public ReadOnly Property AppDataLocalPath As String
        Get
            Return CurrentUserName
        End Get
    End Property

    Public Sub SaveEditorSetting(ByVal section As String, ByVal key As String, ByVal value As String)
        WriteSetting(section, key, value)
    End Sub

    ''' <summary>The profile's entry for a calibration file just written is cleared.</summary>
    Public Sub Cancella(ByVal fileName As String)
        CalibrationEditor.ApplicationModule.SharedData.Cancella_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, CurrentUserName, "Editor", IO.Path.GetFileName(fileName))
    End Sub

    ''' <summary>A message box with the text given.</summary>
    Public Sub ShowMessage(ByVal owner As Form, ByVal text As String)
        CalneZa.FormAndControlModule.Gestione_MsgBox(owner, "DalmeTra", text, MsgBoxStyle.OkOnly, MessageBoxIcon.Information)
    End Sub

    ''' <summary>The text in a calibration window's status bar.</summary>
    Public Sub ShowStatusMessage(ByVal window As DalmeTra.CalibC, ByVal text As String)
        window.InfoStatusStrip_Name.Text = text
    End Sub

    Public Sub WriteSetting(ByVal section As String, ByVal key As String, ByVal value As String)
        CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, CurrentUserName, section, key, value, False, False)
    End Sub
End Module
End Namespace
