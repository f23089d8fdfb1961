Imports System.IO
Imports CalneZa.CommonModuleAC
Imports GallaNor.LanguageModuleAC
Imports GallaNor.DataBaseModuleAC
Imports GallaNor.RegistryUtilityModuleCustom
Imports CalneZa.MessageModule
Imports CalneZa.FormAndControlModule
Imports GallaNor.DataSign
Imports GallaNor.ECTFunctionsModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.EvneZa
Imports System.Drawing.Color
Imports CalneZa
Imports MenuDataAccess

Namespace AppSettings
''' <summary>
''' Process-wide state shared by all forms, filled by StartApplication.
''' </summary>
Module AppState

#Region "Variabili Generali"
    'Gestione Msgbox
    Public IsMessageBoxActive As Boolean

    'Gestione Language
    Public PendingText As String
    Public SecondaryText As String
    'gestione UserRoot 
    Public CurrentUserName As String
    'Impostazioni Default standard
    Public HighlightColor As System.Drawing.Color
    Public AlternateColor As System.Drawing.Color
    'REAL TIME DATABASE 
    Public IsOptionEnabled As Boolean
    'Variabile indicante il cambio anno
    Public UseRegistrySettings As Boolean
    'Variabile indicante cambio ditta
    Public IsLanguageLoaded As Boolean
    'Variabile contenente l'informazione del'uso della Tastiera touch 
    Public IsUserNameValidated As Boolean = False
    'Variabile contenente l'informzione se richiesta visualizzazione cancellati
    Public ShowDeletedRecords As Boolean = False
    Public LastErrorText As String
    Public AboutForm As CalneZa.AboutBox
    Public ApplicationDirectory As String

    'Gestione Lingua Corrente 
    Public LanguageId As Integer
    Public LanguageCode As String

#End Region

    Sub LoadLanguageSetting()

        Try
            ' A non-numeric or out-of-range registry value makes CShort throw, and language 0 is
            ' used instead.
            LanguageId = CShort(GetJalriRiaSettingRegistryValue(False, "Default Language", 0))
        Catch
            LanguageId = 0
        End Try

        ' Str puts a leading space before positive numbers, so Trim is needed: language 2 becomes
        ' "L2", not "L 2".
        LanguageCode = "L" & Trim(Str(LanguageId))

    End Sub

    ' Gestione File Utente
    Sub InitializeUserName()

        Dim UtenteDef As String = ""
        Dim DiskDir As String = ""

        Try
            UtenteDef = GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT")
        Catch
            ' When the registry cannot be read, DEFAULT is written back so the next start finds
            ' it.
            UtenteDef = "DEFAULT"
            SetJalriRiaSettingRegistryValue("UserName", UtenteDef)
        End Try

        ' For user name ABC this is the data folder plus "\USER\ABC.USR".
        DiskDir = GET_Directory_Data_ECT("") & "\USER\" + UtenteDef + ".USR"

        'Ricerca Presenza se c'e' Utente di default se non c'e' Default
        If UtenteDef <> "" And Directory.Exists(DiskDir) Then

            CurrentUserName = UtenteDef
            CorreggiUserName(CurrentUserName)
            ' The name is stored as it stands after CorreggiUserName, so the registry and
            ' CurrentUserName agree.
            SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)

        Else

            'Se non c'e' la direcory Utenti la Crea
            If Not Directory.Exists(GET_Directory_Data_ECT("") & "\USER\") Then

                'Creare Directory Utente
                Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\")

                'Crea Direcory di Default
                Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")

                'Se non c'e' neanche la Dir di DEFAULT CREARLA
                CurrentUserName = "DEFAULT"
                CorreggiUserName(CurrentUserName)
                SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)

            Else

                'Cerca Directory di Default DEFAULT.USR e se la trova la usa, se non la trova usa la prima disponibile
                If Directory.GetDirectories(GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then
                    If Not Directory.Exists(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR") Then
                        Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
                    End If
                    CurrentUserName = "DEFAULT.USR"
                    CorreggiUserName(CurrentUserName)
                    SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
                Else
                    ' Dir$ returns only the first match, in directory order, and with
                    ' FileAttribute.Directory it matches folders as well as plain files.
                    UtenteDef = UCase(Dir$(GET_Directory_Data_ECT("") & "\USER\\*.USR", FileAttribute.Directory))
                    CurrentUserName = UtenteDef
                    CorreggiUserName(CurrentUserName)
                    SetJalriRiaSettingRegistryValue("UserName", CurrentUserName)
                End If
            End If
        End If

    End Sub

    Sub StartApplication()

        My.Settings.Upgrade()

        'Carica About Box
        AboutForm = New CalneZa.AboutBox(My.Application.Info)
        ApplicationDirectory = My.Application.Info.DirectoryPath

        SendDebugMessage(5, "Mem 0")
        ' The data sets must exist before CaricaFileMenu fills them; user and language are set
        ' last, so menu lookups are ready only once this returns.
        CreateMenuDataSets()

        'Carica Menu del FILE in (ECTCONTS)
        CalneZa.EvneZa.CaricaFileMenu("MelvaFen", MainMenuData)
        CalneZa.EvneZa.CaricaFileMenu("MelsaVik", CommonMenuData)

        'Inizializzazione Directories file Utente
        InitializeUserName()
        'Setta linguaggio corrente
        LoadLanguageSetting()

    End Sub
    ''' <summary>
    ''' Assumes StartApplication ran; otherwise AboutForm and both data sets are still Nothing here.
    ''' </summary>
    Sub ShutdownApplication()

        'Chiude file data
        DisposeDataSets()
        AboutForm.Dispose()

    End Sub

    Sub CreateMenuDataSets()
        'Crea Dataset per Gestione dei vari Moduli
        MainMenuData = New DataSet
        CommonMenuData = New DataSet

    End Sub
    Sub DisposeDataSets()

        MainMenuData.Dispose()
        CommonMenuData.Dispose()

    End Sub

End Module
End Namespace
