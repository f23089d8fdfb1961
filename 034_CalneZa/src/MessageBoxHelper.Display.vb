Partial Public Module MessageModule

    ''' <summary>
    ''' The display program's message boxes under its callers' names: each is ShowMessage, message ID of
    ''' the menu databases.
    ''' </summary>
    Partial Public NotInheritable Class MessageBoxHelper

        Public Shared Function MsgBox(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function MsgBoxEX(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function xMsgBox(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function ShowErrorMessage(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function ShowResourceMessage(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function MsgBoxExtendedBufferedWithoutCheckbox(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function ShowMessageDialog(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function Messaggio(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

    End Class

End Module
