Partial Public Module MessageModule

    Partial Public NotInheritable Class MessageBoxHelper

        ''' <summary>
        ''' The display program's message boxes: message ID of the MsgBox table of ApplicationMenu,
        ''' its icon from the MsgBox_Types table of CommonMenu, in the language given, with Arg put
        ''' into its placeholders; the owner's title is the box's title.
        ''' </summary>
        Public Shared Function ShowMessage(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return Gestione_MsgBox(owner, If(owner Is Nothing, "", owner.Text), ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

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

        ''' <summary>A plain message with its own text and title.</summary>
        Public Shared Function ShowMessage(owner As Form, Text As String, Style As MsgBoxStyle, Title As String) As MsgBoxResult
            Return Gestione_MsgBox(owner, Title, Text, Style, MessageBoxIcon.None)
        End Function

    End Class

End Module
