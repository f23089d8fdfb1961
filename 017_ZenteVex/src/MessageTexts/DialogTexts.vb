Imports PriteVia

Namespace MessageTexts
    ''' <summary>
    ''' The programmer's texts: its own menu file (lang\ZenteVex.SDBX: forms, messages, titles)
    ''' and the common one (lang\MelsaVik.SDBX: message types and standard titles).
    ''' </summary>
    Module DialogTexts

        Public AppMenuFile As New DataSet
        Public CommonMenuFile As New DataSet

        ''' <summary>
        ''' Starts both menu files empty: MainFormController.InitializeApplication, which the start runs
        ''' next, reads them into these (reading them here too gave each row twice).
        ''' </summary>
        Public Sub LoadTexts()
            AppMenuFile = New DataSet
            CommonMenuFile = New DataSet
        End Sub

        ''' <summary>
        ''' A file dialog title: titleId from the programmer's "Titles" table, else defaultId from
        ''' the common one.
        ''' </summary>
        Public Function GetText(ByVal titleId As String, ByVal defaultId As String) As String
            Dim found As Boolean
            Dim text As String = CalneZa.EvneZa.GetMenuItem(AppMenuFile, "Titles", StartupModule.LanguageCode, titleId, "", Nothing, found)
            If found Then Return text
            Return CalneZa.EvneZa.GetMenuItem(CommonMenuFile, "Titles", StartupModule.LanguageCode, defaultId, "", Nothing, False)
        End Function

        ''' <summary>
        ''' Ends the communication helper processes this programmer started (none are left when
        ''' the server was reached through its own program).
        ''' </summary>
        Public Sub KillAllEcuComProcesses()
            For Each p As Process In Process.GetProcessesByName("EcuCom")
                Try
                    p.Kill()
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            Next
        End Sub

    End Module
End Namespace
