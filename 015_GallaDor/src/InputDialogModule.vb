Namespace Global.InputDialogs

    ''' <summary>The pane's input box: CalneZa's frmCustomInputBox, without menu texts or note.</summary>
    Friend Module InputDialogModule

        Public Function InputS(ByVal Prompt As String, ByVal Titolo As String, ByVal DefaultValue As String, ByRef Cancel As Boolean, ByVal Multiline As Boolean, ByVal ParolaMode As Boolean) As String
            Return CalneZa.CommonModuleAC.CustomInputBox(Nothing, Nothing, "", Prompt, Titolo, "", DefaultValue, Cancel, Multiline, ParolaMode)
        End Function

    End Module
End Namespace
