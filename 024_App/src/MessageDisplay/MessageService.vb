Namespace MessageDisplay
''' <summary>
''' The editor's message and input boxes: message ID of the menu databases' MsgBox tables, in the
''' language given, with the arguments put into its placeholders (CalneZa.Gestione_MsgBox and
''' Gestione_InputBox). The code calls the message box under several names.
''' </summary>
Module MessageService
    Private Const Title As String = "DalmeTra"

    Public Function ShowMessage(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return CalneZa.FormAndControlModule.Gestione_MsgBox(owner, Title, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    Public Function ShowMessageBox(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return ShowMessage(owner, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    Public Function ShowModal(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return ShowMessage(owner, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    Public Function flashmsgC(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return ShowMessage(owner, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    Public Function DotNetBarMessageShow(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return ShowMessage(owner, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    Public Function MsgBoxECT_24(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal style As MsgBoxStyle, ByVal id As Short, ByVal ParamArray arg() As String) As MsgBoxResult
        Return ShowMessage(owner, applicationMenu, commonMenu, language, style, id, arg)
    End Function

    ''' <summary>
    ''' Input box of message ID: the text typed (only the characters of goodKey when it is not empty);
    ''' cancelled is True when the box was closed without OK.
    ''' </summary>
    Public Function ShowInputMessage(ByVal owner As Form, ByVal applicationMenu As DataSet, ByVal commonMenu As DataSet, ByVal language As String, ByVal id As Short, ByVal arg() As String, ByVal defaultValue As String, ByVal goodKey As String, ByRef cancelled As Boolean, ByVal wordMode As Boolean) As String
        Return CalneZa.FormAndControlModule.Gestione_InputBox(owner, Title, applicationMenu, commonMenu, language, id, arg, defaultValue, goodKey, cancelled, wordMode)
    End Function
End Module
End Namespace
