Imports TalvaLor
Imports CalneZa
Imports DorroLio
Imports DorvaDorClassLibrary
Namespace CommonHelpers
Module FormHelpers
    ''' <summary>
    ''' Compara 2 font e ne restiuisce l'uguaglianza
    ''' </summary>
    ''' <param name="f1"></param>
    ''' <param name="f2"></param>
    ''' <returns></returns>
    Public Function FontsEqual(ByVal f1 As Font, ByVal f2 As Font) As Boolean
        ' Only name, point size and style are compared, so fonts of equal point size made with
        ' different GraphicsUnit values count as equal.
        If f1.Name <> f2.Name Then Return False
        If f1.SizeInPoints <> f2.SizeInPoints Then Return False
        If f1.Style <> f2.Style Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Verifica che <paramref name="number"/><br/>
    ''' sia compreso tra <paramref name="min"/> e <paramref name="max"/><br/>
    ''' (avendo come estremi)
    ''' </summary>
    ''' <param name="min">Estremo inferiore</param>
    ''' <param name="number">Numero da verificare</param>
    ''' <param name="max">Estremo superiore</param>
    ''' <returns>
    ''' <list type="bullet">
    ''' <item><term>True</term> <description>se <paramref name="min"/> 
    ''' &lt;= <paramref name="number"/> 
    ''' &lt;= <paramref name="max"/></description></item>
    ''' <item><term>False</term> <description>se <paramref name="number"/> 
    ''' &lt; <paramref name="min"/> 
    ''' oppure <paramref name="number"/> 
    ''' &gt; <paramref name="max"/></description></item>
    ''' </list></returns>
    ''' <remarks>Attualmente gestito solo con il caso estremi coinvolini</remarks>
    Function IsInRange(ByVal min As Integer, ByVal number As Integer, ByVal max As Integer) As Boolean
        ' Both ends are inclusive: IsInRange(1, 5, 5) is True and IsInRange(1, 6, 5) is False,
        ' while min greater than max always gives False.
        Return (number >= min) And (number <= max)
    End Function

    Function FormatValue(ByVal value As Object, ByVal expression As String) As String
        Return Format(value, expression)
    End Function
    Function EscapeBrackets(ByVal value As String) As String
        ' Each "[" becomes "[[]", the bracket form that Like-style patterns read as a literal
        ' bracket. For example, "a[1]" becomes "a[[]1]", and closing brackets stay as they are.
        Return Replace(value, "[", "[[]")
    End Function

    Function ShowColorPicker(ByVal BaseColor As Color) As Color
        Dim temp As New ColorDialog
        temp.Color = BaseColor
        Dim safe As Boolean
        ' AllowVariableWindowChange is saved, forced True while the modal dialog is open and
        ' restored afterwards; the message and input helpers below wrap their dialogs the same
        ' way.
        safe = AllowVariableWindowChange
        AllowVariableWindowChange = True
        temp.ShowDialog()
        AllowVariableWindowChange = safe
        ' The dialog's Color is read whatever button closed it; a cancelled ColorDialog keeps the
        ' color set before, so cancel returns BaseColor.
        Dim res As Color = temp.Color
        temp.Dispose()
        Return res
    End Function

    Sub MaskControlText(ByRef Ctrl As Control, ByVal maschera As String)
        Dim valtmp As String
        Dim val As String
        valtmp = Ctrl.Text
        val = MASCHERA_INPUT_STRINGA_CUSTOM(valtmp, maschera, "")
        ' Text is assigned only when masking changed it, so unchanged input raises no extra
        ' TextChanged event.
        If val <> valtmp Then Ctrl.Text = val
    End Sub
    Function IsFormOpen(ByVal FormName As String) As Boolean
        Dim Resp As Boolean = False
        For Each f As System.Windows.Forms.Form In TheApplicationInterface.OpenForms
            ' Names are compared trimmed and upper-cased, so " frmMain" and "FRMMAIN" match, and
            ' the first match ends the search.
            If Trim(UCase(f.Name)) = Trim(UCase(FormName)) Then
                Resp = True
                Exit For
            End If
        Next
        Return Resp
    End Function

    Function GetOpenFileMenuItem(ListName As String, ByVal ItemName As String) As String
        ' Passes the session menu data set, the fixed "CmdOpenFile" key and the current language
        ' together with both names.
        Return CalneZa.EvneZa.GetMenuItem(Globals.SessionState.MenuDataSet, "CmdOpenFile", Globals.SessionState.CurrentLanguage, ListName, ItemName)
    End Function
    Function ShowMessage(ByVal Chiamata As Form, ByVal Testo As String,
                             Optional ByVal MsgBox_Style As MsgBoxStyle = MsgBoxStyle.OkOnly,
                             Optional ByVal MsgBox_DekiruNa As String = "") As MsgBoxResult
        Dim SafeVar As Boolean = AllowVariableWindowChange
        AllowVariableWindowChange = True
        ' The icon is always None, and MsgBox_DekiruNa goes in the argument slot before the text.
        Dim MsgBoxImage As MessageBoxIcon = MessageBoxIcon.None
        Dim res As MsgBoxResult = CalneZa.FormAndControlModule.Gestione_MsgBox(Chiamata, MsgBox_DekiruNa, Testo, MsgBox_Style, MsgBoxImage)
        AllowVariableWindowChange = SafeVar

        Return res

    End Function
    Function ShowFreezeAwareMessage(ByVal Chiamata As Form, ByVal CDB As DataSet, ByVal DYS As DataSet, ByVal Argument As String, ByVal Button As MsgBoxStyle, ByVal Timeout As Short, Optional ByVal Values As String() = Nothing) As MsgBoxResult

        ' While the freeze status is true and CDB holds a "frmLog" table, no dialog is shown and
        ' the caller gets Abort.
        If CalneZa.BriraLix.GetFreezeRayStatus() AndAlso CDB.Tables.Contains("frmLog") Then
            Return MsgBoxResult.Abort
        End If
        Dim SafeVar As Boolean = AllowVariableWindowChange
        AllowVariableWindowChange = True
        Dim res As MsgBoxResult = CalneZa.FormAndControlModule.Gestione_MsgBox(Chiamata, TheApplicationInterface.Info.Title, CDB, DYS, Argument, Button, Timeout, Values)
        AllowVariableWindowChange = SafeVar

        Return res
    End Function


    Function ShowInput(ByVal Chiamata As Form, ByVal CDB As DataSet, ByVal DYS As DataSet, ByVal Argument As String, ByVal Timeout As Short, ByVal Values As String(), ByVal variable As String, ByVal NewValue As String, Optional ByRef Flag As Boolean = False, Optional ByVal EraseValue As Boolean = False) As String
        Dim SafeVar As Boolean = AllowVariableWindowChange
        AllowVariableWindowChange = True
        ' The answer is trimmed before it is returned, so leading or trailing spaces typed in the
        ' input box are dropped.
        Dim res As String = Trim(CalneZa.FormAndControlModule.Gestione_InputBox(Chiamata, TheApplicationInterface.Info.Title, CDB, DYS, Argument, Timeout, Values, variable, NewValue, Flag, EraseValue))
        AllowVariableWindowChange = SafeVar

        Return res
    End Function
    Function GetByteSize(ByVal Riga As DataRow) As Integer
        ' Riga!Type must convert to Integer, and each listed code maps to a fixed width. For
        ' example, Type 61 gives 2, Type 1 takes its width from the row's NbyteSingleValue, and
        ' any unlisted code gives 0.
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
    Public Function ToIdentifier(ByVal NAME As String) As String
        ' Empty input is returned as is, which also keeps Substring(0, 1) below from running on an
        ' empty string.
        If NAME = "" Then Return NAME
        Dim CORRECTCHARS As String
        CORRECTCHARS = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
        ' The allowed set is ASCII letters, digits and underscore, with "_" passed as the third
        ' argument to the masking function.
        NAME = MASCHERA_INPUT_STRINGA_CUSTOM(NAME, CORRECTCHARS, "_")
        ' A loop is needed because one Replace pass turns "___" into "__". Repeating reduces any
        ' run to a single underscore, so "a___b" ends as "a_b".
        Do While NAME.Contains("__")
            NAME = Replace(NAME, "__", "_")
        Loop
        ' A leading digit gets an "I" prefix, so "3dB" becomes "I3dB".
        If IsNumeric(NAME.Substring(0, 1)) Then
            NAME = "I" + NAME
        End If
        Return NAME
    End Function

End Module
End Namespace
