' Keeps the two menu DataSets and wraps CalneZa.EvneZa.GetMenuItem lookups into them with fixed
' section names and the session language code. AppState.StartApplication creates and loads both
' DataSets, so any lookup here needs that to have run first. The message box helper marks
' AppState.IsMessageBoxActive while the dialog is shown.
Imports System.Resources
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
Imports AppSettings

Namespace MenuDataAccess
Module MenuDataHelper

#Region "Generic Data Interface Definition"


    'Dati Menu File
    Public MainMenuData As DataSet
    'Dati Menu Common
    Public CommonMenuData As DataSet

#End Region

#Region "Funzioni"

    ''' <summary>
    ''' Funzione che ricerca la presenza di una stringa all'interno
    ''' di un'altra, restituisce l'inizio e la fine della seconda
    ''' trovata
    ''' </summary>
    ''' <param name="startPosition">Stringa di partenza</param>
    ''' <param name="sourceText">Stringa in cui ricercare</param>
    ''' <param name="startText">Stringa iniziale</param>
    ''' <param name="endText">Stringa finale</param>
    ''' <param name="foundText">Stringa trovata</param>
    ''' <param name="startIndex">Inizio della ricerca</param>
    ''' <param name="endIndex">Fine della ricerca</param>
    ''' <remarks>Generic Function </remarks>
    Public Sub ExtractDelimitedValue(ByRef startPosition As Integer, ByRef sourceText$, ByRef startText$, ByRef endText$, ByRef foundText$, ByRef startIndex%, ByRef endIndex%)
        foundText = ""
        startIndex = 0
        endIndex = 0
        Dim startPos%

        ' InStr positions are 1-based and return 0 on no match, so the If below treats 0 as not
        ' found and leaves all outputs empty.
        startPos = InStr(startPosition, sourceText, startText, CompareMethod.Binary)

        If startPos Then

            Dim endPos%

            ' The end search starts just past the start marker, so the markers cannot overlap.
            endPos = InStr(startPos + Len(startText), sourceText, endText, CompareMethod.Binary)

            If endPos Then
                ' Example: "a[bc]d" with "[" and "]" from position 1 gives startPos 2 and endPos
                ' 5, so startIndex 3, endIndex 4 and foundText "bc".
                startIndex = startPos + Len(startText)
                endIndex = endPos - 1
                foundText = Mid(sourceText, startIndex, endIndex - startIndex + 1)
            End If

        End If

    End Sub

    Public Function GetMainMenuItem(ByVal menuKey As String) As String
        Return CalneZa.EvneZa.GetMenuItem(MainMenuData, "MainMenuForm", Ect.Startup.SessionState.LanguageCode, menuKey, "", Nothing, False)
    End Function

    Public Function GetCommandMenuItem(ByVal itemKey As String, ByVal subKey As String) As String
        Return CalneZa.EvneZa.GetMenuItem(MainMenuData, "CmdOpenFile", Ect.Startup.SessionState.LanguageCode, itemKey, subKey, Nothing, False)
    End Function

    Public Function Traduci(ByVal formName As String, ByVal itemKey As String) As String
        Return CalneZa.EvneZa.GetMenuItem(MainMenuData, formName, Ect.Startup.SessionState.LanguageCode, itemKey, "", Nothing, False)
    End Function

    ''' <summary>
    ''' Returns at least three entries so callers can index 0 to 2 without a bounds check.
    ''' </summary>
    Public Function RichiediStringa(ByVal toolName As String) As String()
        Dim parts(2) As String
        Dim found As Boolean = False
        Dim toolTipText As String = CalneZa.EvneZa.GetMenuItem(MainMenuData, "ToolTip", Ect.Startup.SessionState.LanguageCode, Trim(UCase(toolName)), "", Nothing, found)
        If found Then
            ' Tooltip text holds its parts joined by "@.@", so "A@.@B" becomes {"A","B"}.
            parts = Split(toolTipText, "@.@")
        End If
        If parts.Length < 3 Then
            ' Pads short results with Nothing entries, so "A@.@B" becomes {"A","B",Nothing};
            ' results with more than three parts are kept whole.
            ReDim Preserve parts(2)
        End If
        Return parts
    End Function

    Public Function ShowLocalizedMessageBox(ByVal owner As Form, ByVal messageData As DataSet, ByVal commonMessageData As DataSet, ByVal messageKey As String, ByVal style As MsgBoxStyle, ByVal messageNumber As Short, Optional ByVal parameters As String() = Nothing) As MsgBoxResult
        ' Restores the earlier value rather than setting False, so a nested call leaves the outer
        ' dialog's flag still True.
        Dim previousState As Boolean = AppState.IsMessageBoxActive
        AppState.IsMessageBoxActive = True
        Dim result As MsgBoxResult = CalneZa.FormAndControlModule.Gestione_MsgBox(owner, My.Application.Info.Title, messageData, commonMessageData, messageKey, style, messageNumber, parameters)
        AppState.IsMessageBoxActive = previousState
        Return result
    End Function

#End Region

End Module
End Namespace
