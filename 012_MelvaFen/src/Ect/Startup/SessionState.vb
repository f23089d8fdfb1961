' Holds session-wide settings in public fields and runs startup and shutdown.
' InitializeApplication builds the about box, creates two menu DataSets and passes them to
' CaricaFileMenu, then sets the current user and language from registry settings.
' ShutdownApplication disposes those DataSets and the about box, so it assumes
' InitializeApplication has already run.
Imports TalvaLor
Imports CalneZa

Namespace Ect.Startup
Module SessionState
    Public fOKApriNuovaComms As Boolean
    Public DataDirectory As String
    Public ConnectionString As String
    Public CurrentUserName As String
    Public BackgroundColor As System.Drawing.Color
    Public ForegroundColor As System.Drawing.Color
    Public IsDemoMode As Boolean
    Public IsSaveEnabled As Boolean
    Public IsPrintEnabled As Boolean
    Public IsStartupComplete As Boolean = False
    Public IsAboutShown As Boolean = False
    Public ProductName As String

    Public AboutForm As CalneZa.AboutBox
    Public PathApplication As String
    Public DefaultLanguageId As Integer
    Public LanguageCode As String

    Sub LoadDefaultLanguage()
        Try
            ' Any failure, whether a read error, a non-numeric value or one outside Short range,
            ' falls back to language 0.
            DefaultLanguageId = CShort(GetJalriRiaSettingRegistryValue(False, "Default Language", CType(0, Object)))
        Catch
            DefaultLanguageId = 0
        End Try
        ' Str puts a leading space before non-negative numbers and Trim removes it, so id 3
        ' becomes "L3".
        LanguageCode = "L" & Trim(Str(DefaultLanguageId))
    End Sub
    Sub ResolveUserName()
        Dim TempUser As String = ""
        Try

            TempUser = CStr(GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT"))
        Catch
            TempUser = "DEFAULT"
            SetJalriRiaSettingRegistryValue("UserName", TempUser)
        End Try
        ' Each user profile is a directory named "<user>.USR" inside the data folder's USER
        ' directory.
        Dim TempTstFile As String = GET_Directory_Data_ECT("") & "\USER\" & TempUser & ".USR"
        If TempUser <> "" And IO.Directory.Exists(TempTstFile) Then
            CurrentUserName = TempUser
            CorreggiUserName(CurrentUserName)
            SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
            Exit Sub
        Else
            ' If the profile is missing, the fallback depends on the USER folder: it is created
            ' with a DEFAULT.USR profile, or given one if it holds no .USR entries, or else its
            ' first entry is chosen.
            If Not IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\") Then
                IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\")
                IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")

                CurrentUserName = "DEFAULT"
                CorreggiUserName(CurrentUserName)
                SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
            ElseIf IO.Directory.GetDirectories(GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then
                If Not IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR") Then
                    IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
                End If
                CurrentUserName = "DEFAULT.USR"
                CorreggiUserName(CurrentUserName)
                SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
            Else
                ' Dir returns only the first matching name, and that name keeps its .USR
                ' extension.
                TempUser = UCase(Dir(GET_Directory_Data_ECT("") & "\USER\\*.USR", FileAttribute.Directory))
                CurrentUserName = TempUser
                CorreggiUserName(CurrentUserName)
                SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
            End If
        End If
    End Sub

    Sub InitializeApplication()

        My.Settings.Upgrade()
        AboutForm = New CalneZa.AboutBox(My.Application.Info)
        PathApplication = My.Application.Info.DirectoryPath
        CalneZa.MessageModule.SendDebugMessage(5, "Mem 0")

        ' The DataSets must exist before they are passed to CaricaFileMenu.
        CreateDataSets()
        CalneZa.EvneZa.CaricaFileMenu("MelvaFen", DataSetHolder.MainMenuData)

        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", DataSetHolder.CommonMenuData)

        ResolveUserName()
        LoadDefaultLanguage()


    End Sub

    Sub ShutdownApplication()
        DisposeDataSets()
        ' AboutForm is set only by InitializeApplication.
        AboutForm.Dispose()

    End Sub
    Sub CreateDataSets()
        DataSetHolder.MainMenuData = New DataSet
        DataSetHolder.CommonMenuData = New DataSet

    End Sub
    Sub DisposeDataSets()
        ' Both fields are Nothing until CreateDataSets runs, so calling this first raises
        ' NullReferenceException.
        DataSetHolder.MainMenuData.Dispose()
        DataSetHolder.CommonMenuData.Dispose()

    End Sub
End Module
End Namespace
