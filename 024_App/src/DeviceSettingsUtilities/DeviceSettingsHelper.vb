' Saves and restores which device definition a setting points to, and shows DotNetBar toast
' messages. Each device choice is kept as two entries in SettingsSection under
' RemoteDeviceManagement: the XML file name and the numeric index. Loading tries the file name
' first and falls back to the index. Both save routines write both entries and pass the device's
' base name and full name to SharedData. The toast routines share one cached font and set the
' static ToastNotification appearance again before every Show.
Imports System.Drawing
Imports DevComponents.Editors

Imports DevComponents.DotNetBar

Imports CalneZa.CommonModuleAC
Imports CalneZa.FontModule

Namespace DeviceSettingsUtilities

Module DeviceSettingsHelper


    Public IsSettingsLoaded As Boolean
    Public DeviceNames As List(Of String)
    ''' <summary>
    ''' Section name read by every settings load and save in this module, so callers set it before
    ''' using them.
    ''' </summary>
    Public SettingsSection As String

    ''' <summary>
    ''' Returns the stored device index, plus one when that device has children; for example, a
    ''' stored name that resolves to index 3, where device 3 has two children, returns 4.
    ''' </summary>
    Public Function LoadDeviceSettingsIndex(ByVal settingsKey As String, ByVal settingName As String) As Integer
        Dim deviceIndex As Integer = 0
        Dim deviceFile As String

        deviceFile = SharedData.Carica_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName & "Name", False)

        ' Adds the extension to a stored name that lacks it, so 'Pump' becomes 'Pump.XML' and the
        ' lookup always uses a name ending in .XML.
        If deviceFile.Trim.Length > 0 Then
            If deviceFile.ToUpper.EndsWith(".XML") = False Then deviceFile = deviceFile & ".XML"
        End If

        ' With no stored name the numeric entry is used; Val turns an empty or non-numeric value
        ' into 0.
        If deviceFile.Trim = "" Then

            deviceIndex = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName, False))
        Else
            deviceIndex = SharedData.GetDevice_Index(deviceFile)
            ' A stored name that no longer resolves to a device falls back to the stored numeric
            ' index.
            If deviceIndex < 0 Then deviceIndex = Val(SharedData.Carica_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName, False))
        End If

        ' A negative index becomes 0, and an index whose path lookup throws is logged and also
        ' reset to 0.
        If deviceIndex < 0 Then
            deviceIndex = 0
        Else
            Try
                deviceFile = SharedData.GetDevice_PathAndCompleteName(deviceIndex)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                deviceIndex = 0
            End Try
        End If

        ' This check also runs for the 0 fallback, so a default device that has children gives 1.
        If deviceIndex >= 0 Then
            If SharedData.GetDevice_ChildrenCount(deviceIndex) > 0 Then
                deviceIndex = deviceIndex + 1
            End If
        End If


        Return deviceIndex

    End Function

    ''' <summary>
    ''' Stores the file name without its folder, plus the index looked up for that name; the index
    ''' is saved as returned, even when it is negative.
    ''' </summary>
    Public Sub SaveDeviceFile(ByVal settingsKey As String, ByVal settingName As String, ByVal deviceFilePath As String)
        If deviceFilePath.ToUpper.EndsWith(".XML") = False Then deviceFilePath = deviceFilePath & ".XML"
        Dim fileName As String

        fileName = System.IO.Path.GetFileName(deviceFilePath)

        Dim deviceIndex As Integer

        deviceIndex = SharedData.GetDevice_Index(fileName)

        SharedData.Salva_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName & "Name", fileName, False)
        SharedData.Salva_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName, deviceIndex.ToString.Trim, False)

        Dim baseName As String

        baseName = SharedData.GetDevice_BaseName(deviceIndex)
        SharedData.MemorizzaDeviceBaseInRegistro(baseName)
        SharedData.MemorizzaDeviceCompletoInRegistro(System.IO.Path.GetFileNameWithoutExtension(deviceFilePath))
    End Sub

    ''' <summary>
    ''' Writes the same two entries as SaveDeviceFile, but the name comes from the index, so both
    ''' entries refer to the same device.
    ''' </summary>
    Public Sub SaveDeviceSettingsByIndex(ByVal settingsKey As String, ByVal settingName As String, ByVal deviceIndex As Integer)
        Dim fileName As String
        fileName = System.IO.Path.GetFileName(SharedData.GetDevice_PathAndCompleteName(deviceIndex))
        If fileName.ToUpper.EndsWith(".XML") = False Then fileName = fileName & ".XML"

        SharedData.Salva_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName & "Name", fileName, False)
        SharedData.Salva_Settaggi(RemoteDeviceManagement, SettingsSection, settingsKey, settingName, deviceIndex.ToString.Trim, False)

        Dim baseName As String

        baseName = SharedData.GetDevice_BaseName(deviceIndex)
        SharedData.MemorizzaDeviceBaseInRegistro(baseName)
        SharedData.MemorizzaDeviceCompletoInRegistro(System.IO.Path.GetFileNameWithoutExtension(SharedData.GetDevice_PathAndCompleteName(deviceIndex)))
    End Sub

    Private CachedToastFont As Font

    ''' <summary>
    ''' Builds a new font only when the custom font size differs from the cached one, so repeated
    ''' toasts reuse one Font.
    ''' </summary>
    Private Function GetToastFont() As Font
        Dim size As Single = GetCustomFontSize
        If CachedToastFont Is Nothing OrElse CachedToastFont.Size <> size Then
            CachedToastFont = New Font("Microsoft Sans Serif", size)
        End If
        Return CachedToastFont
    End Function

    ''' <summary>
    ''' An empty message shows nothing. ToastNotification settings are static, so each one is set
    ''' here before Show. The display time grows by 50 per character, so 40 characters give 2000.
    ''' </summary>
    Public Sub ShowSuccessToast(ByVal message As String)
        If message = "" Then Exit Sub


        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim eg As eToastGlowColor = eToastGlowColor.Green


        Dim EA As Font = GetToastFont()

        ToastNotification.ToastBackColor = Color.LightGreen
        ToastNotification.ToastForeColor = Color.Black

        ToastNotification.ToastFont = EA

        Dim ep As eToastPosition = eToastPosition.TopRight


        ToastNotification.Show(frmMDI, message, Global.My.Resources.Resources.green_check_32, Len(message) * 50, eg, ep)


    End Sub

    ''' <summary>
    ''' Works like ShowSuccessToast, but uses orange with dark blue text and shows no icon.
    ''' </summary>
    Public Sub ShowWarningToast(ByVal message As String)
        If message = "" Then Exit Sub


        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim eg As eToastGlowColor = eToastGlowColor.Green


        Dim EA As Font = GetToastFont()

        ToastNotification.ToastBackColor = Color.Orange
        ToastNotification.ToastForeColor = Color.DarkBlue

        ToastNotification.ToastFont = EA

        Dim ep As eToastPosition = eToastPosition.TopRight


        ToastNotification.Show(frmMDI, message, Nothing, Len(message) * 50, eg, ep)


    End Sub

    ''' <summary>
    ''' Warning-style toast attached to the given control instead of the main MDI form.
    ''' </summary>
    Sub ShowControlToast(ByVal target As Control, ByVal message As String)
        If message = "" Then Exit Sub


        ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
        Dim eg As eToastGlowColor = eToastGlowColor.Green


        Dim EA As Font = GetToastFont()

        ToastNotification.ToastBackColor = Color.Orange
        ToastNotification.ToastForeColor = Color.DarkBlue

        ToastNotification.ToastFont = EA

        Dim ep As eToastPosition = eToastPosition.TopRight


        ToastNotification.Show(target, message, Nothing, Len(message) * 50, eg, ep)


    End Sub

End Module

End Namespace
