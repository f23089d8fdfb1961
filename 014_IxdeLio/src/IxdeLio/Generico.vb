' Holds the application-wide state shared by the forms (the SharedVars instance, settings and
' start/stop objects) plus startup helpers for language and user selection. IndividuaLingua
' decides the language index and builds the language key that
' Traduzione_Form_e_Settaggio_Proprietà_Generali_Form passes on when localizing a form. Setta_user
' resolves the current user from the registry and the USER folder under the data directory,
' creating folders when needed, and writes the chosen name back to the registry.
Imports System.IO
Imports DorroLio
Imports CalneZa.FormAndControlModule
Imports CalneZa
Imports RemoteDeviceManagementStartStop
Imports Remotable32AgentStartStop

Namespace IxdeLio
Public Module Generico
    Public extern_DeviceEditor2_Process As System.Diagnostics.Process
    Public SharedVars As New IxdeLioSharedVariablesClass
    Public extern_tullo As String
    Public extern_shared_IndiceDevice As Integer = 0
    Public extern_debugfile_parameter As Boolean

    Public mWindowMessagingClass As ClsWindowMessaging
    Public CommonAboutBox As CalneZa.AboutBox
    Public ApplicationLevelSettingsObj As CalneZa.ECTGPSettings
    Public MyRemoteDatabaseManagementStartStopObj As RemoteDeviceManagementStartStopClass
    Public MyRemote32AgentStartStopObj As GallaNor.RemotableCOMMStartStopClass

    Public contextMenuTableAsDictionary As Dictionary(Of String, String)

    Public Sub Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(ByRef frm As Form, ByVal NomeForm As String)

        ' Localization uses the language key built by IndividuaLingua, so that routine must run
        ' before any form is loaded.
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, frm, NomeForm, True)

        ' KeyPreview lets the form see key events before the focused control does.
        frm.KeyPreview = True

    End Sub
    Public Sub SetLanguagesArray()

        SharedVars.LanguageNames(0) = "Italiano"
        SharedVars.LanguageNames(1) = "English"

        ' This trims the array to exactly two entries, so both indexes must already exist when the
        ' assignments above run.
        ReDim Preserve SharedVars.LanguageNames(1)

    End Sub

    Public Sub IndividuaLingua(Optional ByVal numero_lingua_data As Integer = -1)
        'Legge da registro quale linguaccia usare
        If numero_lingua_data = (-1) Then
            Try
                ' A missing or non-numeric registry value makes the conversion throw, and the
                ' catch falls back to language 0.
                SharedVars.extern_Selected_Language = CShort(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
            Catch
                SharedVars.extern_Selected_Language = 0
            End Try
        Else
            SharedVars.extern_Selected_Language = numero_lingua_data
        End If

        ' Str puts a leading space before non-negative numbers and Trim removes it, e.g. language
        ' 1 gives " 1" and then the key "L1".
        SharedVars.Extern_LinguaSel = "L" + Trim(Str(SharedVars.extern_Selected_Language))

        SharedVars.extern_UltimoIndicelingua = 1

        If SharedVars.extern_UltimoIndicelingua < 1 Then SharedVars.extern_UltimoIndicelingua = 1
    End Sub
    Public Sub Setta_user()

        Dim stringa As String
        Dim percorso_specifico As String

        'Vedo se è già impostato da registro un utente se no imposto DEFAULT
        Try
            ' If the registry read throws, the catch also writes "DEFAULT" back so later reads
            ' succeed.
            stringa = CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT")
        Catch
            stringa = "DEFAULT"
            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", stringa)
        End Try
        ' A user is a folder named after them with a .USR suffix, e.g. user BOB maps to
        ' <data>\USER\BOB.USR.
        percorso_specifico = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & stringa & ".USR"

        ' The user from the registry is kept only when that user's folder exists; otherwise one of
        ' the fallbacks below picks the name.
        If stringa <> "" And IO.Directory.Exists(percorso_specifico) Then
            SharedVars.extern_UserName = stringa
            CorreggiUserName(SharedVars.extern_UserName)
            CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", SharedVars.extern_UserName)
        Else
            ' With no USER folder at all, both it and DEFAULT.USR are created and DEFAULT becomes
            ' the current user.
            If Not IO.Directory.Exists(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\") Then
                'crea cartella
                IO.Directory.CreateDirectory(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\")
                IO.Directory.CreateDirectory(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT.USR")
                SharedVars.extern_UserName = "DEFAULT"
                CorreggiUserName(SharedVars.extern_UserName)
                CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", SharedVars.extern_UserName)
            Else
                ' The USER folder exists but holds no .USR folders, so DEFAULT.USR is created.
                If IO.Directory.GetDirectories(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then
                    'comunque non esiste il DEFAULT che leggo da regisrtro lo creo
                    If Not IO.Directory.Exists(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT.USR") Then
                        IO.Directory.CreateDirectory(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT.USR")
                    End If
                    SharedVars.extern_UserName = "DEFAULT.USR"
                    CorreggiUserName(SharedVars.extern_UserName)
                    CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", SharedVars.extern_UserName)
                Else
                    ' Dir returns the first .USR directory it finds, upper-cased, and that becomes
                    ' the current user.
                    stringa = UCase(Dir(CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\USER\" & "\*.USR", FileAttribute.Directory))
                    SharedVars.extern_UserName = stringa
                    CorreggiUserName(SharedVars.extern_UserName)
                    CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("UserName", SharedVars.extern_UserName)
                End If
            End If
        End If

    End Sub

End Module
End Namespace
