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

        ''' <summary>
        ''' Bytes of one value of a device-table calibration row, by its Type code (1 byte for the
        ''' byte curves and maps, 2 for the word ones, NbyteSingleValue for a single value, else 0).
        ''' </summary>
        Public Shared Function GetDataSize(ByVal Riga As DataRow) As Integer
            Select Case CInt(Riga!Type)
                Case 2, 3, 6, 7, 8, 60, 62, 63, 67, 68, 72, 73
                    Return 1
                Case 4, 5, 61, 64, 65, 74, 75
                    Return 2
                Case 1
                    Return CInt(Riga!NbyteSingleValue)
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>A date or number written with a Format pattern ("MMM/dd/yyyy", "HH:mm:ss").</summary>
        Public Shared Function FormatValue(ByVal value As Object, ByVal pattern As String) As String
            Return Format(value, pattern)
        End Function

        ''' <summary>True when the two fonts have the same name, size and style.</summary>
        Public Shared Function Font_Is_Identical(ByVal a As Font, ByVal b As Font) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.Name = b.Name AndAlso a.Size = b.Size AndAlso a.Style = b.Style
        End Function

        ''' <summary>The size of a text drawn in a font on a surface.</summary>
        Public Shared Function MeasureTextSize(ByVal surface As Graphics, ByVal text As String, ByVal font As Font) As SizeF
            Return surface.MeasureString(text, font)
        End Function

    End Class

End Module
