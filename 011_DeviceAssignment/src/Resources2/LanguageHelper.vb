Imports CalneZa
Imports EctMain

Namespace Resources2
    ''' <summary>
    ''' The main menu's texts: MainMenuData holds lang\ECTMainMenu.SDBX and CommonMenuData
    ''' lang\MelsaVik.SDBX, both filled by the start. Texts are read in the current language
    ''' column (MainMenuStartup.ProductName, "L0" or "L1").
    ''' </summary>
    Module LanguageHelper

        Public MainMenuData As DataSet
        Public CommonMenuData As DataSet

        ''' <summary>
        ''' Text of item ID in table section of the main menu file, with {n} filled from args.
        ''' </summary>
        Public Function GetMenuText(ByVal section As String, ByVal itemName As String, ByVal args() As String) As String
            Return EvneZa.GetMenuItem(MainMenuData, section, MainMenuStartup.ProductName, itemName, "", args, False)
        End Function

        ''' <summary>
        ''' A file dialog title: the main menu's own text for titleId, else the common text for
        ''' defaultId, both from the "Titles" table.
        ''' </summary>
        Public Function GetText(ByVal titleId As String, ByVal defaultId As String) As String
            Dim found As Boolean
            Dim text As String = EvneZa.GetMenuItem(MainMenuData, "Titles", MainMenuStartup.ProductName, titleId, "", Nothing, found)
            If found Then Return text
            Return EvneZa.GetMenuItem(CommonMenuData, "Titles", MainMenuStartup.ProductName, defaultId, "", Nothing, False)
        End Function

        ''' <summary>
        ''' Text of item itemName in the table named after a form.
        ''' </summary>
        Public Function FindMessageLanguageMatchInField(ByVal formName As String, ByVal itemName As String) As String
            Return GetMenuText(formName, itemName, Nothing)
        End Function

    End Module
End Namespace
