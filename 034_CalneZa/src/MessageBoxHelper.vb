Partial Public Module MessageModule

    ''' <summary>
    ''' The calibration editor's message boxes: message ID of the MsgBox table of the menu database,
    ''' in the language given, with Arg put into its placeholders.
    ''' </summary>
    Partial Public NotInheritable Class MessageBoxHelper

        ''' <summary>
        ''' Shows message ID through Gestione_MsgBox; MenuDb holds both the MsgBox and the
        ''' MsgBox_Types table.
        ''' </summary>
        Public Shared Function ShowMessage(owner As Form, MenuDb As DataSet, Title As String, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return Gestione_MsgBox(owner, Title, MenuDb, MenuDb, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function MsgBox(owner As Form, MenuDb As DataSet, Title As String, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, MenuDb, Title, Lingua, Style, ID, Arg)
        End Function

        Public Shared Function ShowMsgBox(owner As Form, MenuDb As DataSet, Title As String, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            Return ShowMessage(owner, MenuDb, Title, Lingua, Style, ID, Arg)
        End Function

        ''' <summary>
        ''' A calibration date as the editor shows it: "MM-DD-YYYY" becomes "DD/MMM/YY", with the
        ''' month abbreviated in the current culture; another date is read in the current culture
        ''' first. An empty or unreadable date gives "".
        ''' </summary>
        Public Shared Function FormatDate(ByVal data As String) As String
            data = Trim(data)
            If data = "" Then Return ""
            If data.Length <> 10 Then
                Dim letta As Date
                If Not Date.TryParse(data, letta) Then Return ""
                data = letta.ToString("MM-dd-yyyy")
            End If
            Dim mese As Integer = CInt(Mid(data, 1, 2))
            Dim nomeMese As String = If(mese >= 1 AndAlso mese <= 12, New DateTime(1, mese, 1).ToString("MMM"), mese.ToString("00"))
            Return Mid(data, 4, 2) & "/" & nomeMese & "/" & Mid(data, 9, 2)
        End Function
    End Class

End Module
