' Shared helpers for comparing fonts, checking ranges, formatting, escaping and sanitizing text,
' wrapping modal dialogs, and converting raw device values. Every dialog wrapper saves
' SessionState.enableTimer, sets it to True while the modal dialog is open, and restores the saved
' value afterwards. The signed-value routines take their byte width from callers, for example from
' GetFieldByteCount. They also ask EvneZa.IsSigned about the line's conversion type. The two
' binary converters pass the same four gain/offset values to EvneZa.Bintoing_X, one reading them
' from a DataRow and one from a typed scaling object.
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports TalvaLor, DorroLio
Imports Globals

Namespace Utilities
Module AppHelpers

    Public Function FontsEqual(ByVal f1 As Font, ByVal f2 As Font) As Boolean
        ' Return true if 2 fonts are the same
        If f1.Name <> f2.Name Then Return False
        ' Size is compared in points, so fonts built with different units but the same point size
        ' count as equal; other font properties are ignored.
        If f1.SizeInPoints <> f2.SizeInPoints Then Return False
        If f1.Style <> f2.Style Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The value tested is the middle argument and both bounds are inclusive: IsInRange(1, 5, 10)
    ''' and IsInRange(1, 10, 10) return True, IsInRange(1, 11, 10) returns False.
    ''' </summary>
    Public Function IsInRange(ByVal e1 As Integer, ByVal a2 As Integer, ByVal a3 As Integer) As Boolean
        IsInRange = False
        If a2 >= e1 And a2 <= a3 Then IsInRange = True
    End Function

    Public Function FormatValue(ByVal o1 As Object, ByVal sString As String) As String
        FormatValue = Format(o1, sString)
    End Function


    Public Function EscapeBrackets(ByVal Stringa As String) As String
        ' Each "[" is wrapped in brackets, the form LIKE-style patterns use to match a bracket
        ' literally; "]" is left unchanged.
        EscapeBrackets = Replace(Stringa, "[", "[[]")
    End Function


    Public Function ShowColorPicker(ByVal colore As Color) As Color
        Dim ColorDialog1 As ColorDialog
        Dim vecchio As Boolean
        ColorDialog1 = New ColorDialog
        ColorDialog1.Color = colore
        ' The previous timer flag is kept so that nesting dialogs restores the caller's setting
        ' rather than forcing False.
        vecchio = SessionState.enableTimer
        SessionState.enableTimer = True
        ColorDialog1.ShowDialog()
        SessionState.enableTimer = vecchio
        ' The dialog result is not checked, so the returned colour is whatever the dialog holds
        ' when it closes.
        ShowColorPicker = ColorDialog1.Color
        ColorDialog1.Dispose()
    End Function

    Public Sub MaskControlText(ByRef CC As Control, ByVal MASCHERA_INPUT As String)
        Dim stringa As String = ""
        Dim a As String
        a = CC.Text
        stringa = FormAndControlModule.MASCHERA_INPUT_STRINGA_CUSTOM(a, MASCHERA_INPUT, "")
        ' The text is written back only when filtering changed it.
        If stringa <> a Then CC.Text = stringa
    End Sub
    Public Function IsFormOpen(ByVal Stringa As String) As Boolean
        Dim o As Object
        IsFormOpen = False
        For Each o In My.Application.OpenForms
            ' Matching uses the form's Name, not its caption, ignoring case and surrounding
            ' spaces.
            If Trim(UCase(CType(o, Form).Name)) = Trim(UCase(Stringa)) Then
                IsFormOpen = True
                Exit Function
            End If
        Next o
    End Function
    Public Function GetMenuItemByName(ByVal finestra As String, ByVal VoceMenu As String) As String
        Dim writable As Boolean = False
        ' The lookup always uses the fixed key "CmdOpenFile" together with the session's current
        ' language data and code.
        GetMenuItemByName = EvneZa.GetMenuItem(DeviceSession.AppContext.LanguageDataSet, "CmdOpenFile", DeviceSession.AppContext.LanguageCode, finestra, VoceMenu, Nothing, writable)
    End Function
    Public Sub NormalizeSignedValue(ByRef valore As Double, ByVal StatusLine As CtrlWinClass, ByVal NumByteValue As Integer)
        If NumByteValue = 0 Then NumByteValue = 1
        If EvneZa.IsSigned(StatusLine.CustomConversionANDType) Then
            ' With 1 byte the half range is 128: 200 wraps to -56 and then becomes 72, while 100
            ' becomes 228. A width of 0 is treated as 1 byte.
            If valore >= System.Math.Pow(256, NumByteValue) / 2 Then
                valore = valore - System.Math.Pow(256, NumByteValue)
            End If
            valore = valore + System.Math.Pow(256, NumByteValue) / 2
        End If
    End Sub
    Public Sub NormalizeSignedLong(ByRef valore As Long, ByRef StatusLine As CtrlWinClass, ByVal NumByteValue As Integer)
        If NumByteValue = 0 Then NumByteValue = 1
        If EvneZa.IsSigned(StatusLine.CustomConversionANDType) Then
            ' Negative values become their unsigned counterpart for the byte width; with 2 bytes,
            ' -1 becomes 65535.
            If valore < 0 Then valore = CLng(Math.Pow(256, NumByteValue) + valore)
        End If
    End Sub
    Public Function ShowMessage(ByVal form As Form, ByVal msg As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "") As MsgBoxResult
        Dim vecchio As Boolean
        vecchio = SessionState.enableTimer
        SessionState.enableTimer = True
        ShowMessage = FormAndControlModule.Gestione_MsgBox(form, title, msg, buttons, MessageBoxIcon.None)
        SessionState.enableTimer = vecchio
    End Function
    ''' <summary>
    ''' When the dialog is suppressed, Abort is returned without any user interaction, so callers
    ''' cannot tell it apart from a real Abort choice.
    ''' </summary>
    Public Function ShowDataSetMessage(ByVal form As Form, ByVal dsMsg As DataSet, ByVal ds As DataSet, ByVal cKeyMsg As String, ByVal Buttons As MsgBoxStyle, ByVal DevicesByteSize As Short, Optional ByVal arg_fields() As String = Nothing) As MsgBoxResult
        Dim vecchio As Boolean
        If BriraLix.GetFreezeRayStatus() = True Then
            'se il log è in Freeze non visualizzo eventuali errori di invio
            If dsMsg.Tables.Contains("frmLog") = True Then Return MsgBoxResult.Abort
        End If
        vecchio = SessionState.enableTimer
        SessionState.enableTimer = True
        ShowDataSetMessage = FormAndControlModule.Gestione_MsgBox(form, My.Application.Info.Title, dsMsg, ds, cKeyMsg, Buttons, DevicesByteSize, arg_fields)
        SessionState.enableTimer = vecchio
    End Function
    Public Function ShowInputBox(ByVal form As Form, ByVal dsMsg As DataSet, ByVal ds As DataSet, ByVal cKeyMsg As String, ByVal DevicesByteSize As Short, ByVal arg_fields() As String, ByVal Title As String, ByVal first_string_message As String, Optional ByRef warningMessage As Boolean = False, Optional ByVal MantieniSpazi As Boolean = False) As String
        Dim vecchio As Boolean = SessionState.enableTimer
        SessionState.enableTimer = True
        ' The text returned by the input box is trimmed at both ends before it is handed back.
        ShowInputBox = Trim(FormAndControlModule.Gestione_InputBox(form, My.Application.Info.Title, dsMsg, ds, cKeyMsg, DevicesByteSize, arg_fields, Title, first_string_message, warningMessage, MantieniSpazi))
        SessionState.enableTimer = vecchio
    End Function
    Public Function GetFieldByteCount(ByVal curr_row As DataRow) As Integer
        ' Unlisted type codes give 0. Type 1 takes its width from the row's NbyteSingleValue
        ' column.
        Select Case CInt(curr_row.Item("Type"))
            Case 2, 3, 6, 7, 8, 60, 62, 63, 67, 68, 72, 73
                Return 1
            Case 4, 5, 61, 64, 65, 74, 75
                Return 2
            Case 1
                Return CInt(curr_row.Item("NbyteSingleValue"))
            Case Else
                Return 0
        End Select
    End Function
    Public Function ConvertBinaryFromRow(ByVal programingvalue As ULong, ByVal scaleFormulaRow As DataRow, ByVal NumByteValue As Integer, ByVal IsSignedType As Boolean) As Double
        Dim retValue As Double
        ' The columns G1, O1, G2 and O2 must hold numeric values, since CDbl fails on DBNull.
        retValue = EvneZa.Bintoing_X(programingvalue, CDbl(scaleFormulaRow.Item("G1")), CDbl(scaleFormulaRow.Item("O1")), CDbl(scaleFormulaRow.Item("G2")), _
                             CDbl(scaleFormulaRow.Item("O2")), NumByteValue, IsSignedType)
        Return retValue
    End Function
    Public Function ConvertBinaryFromScaling(ByVal programingvalue As ULong, ByVal scaleFormulaRow As DtbScalingOrFormula, ByVal NumByteValue As Integer, ByVal IsSignedType As Boolean) As Double
        Dim retValue As Double
        ' This mirrors ConvertBinaryFromRow with the same argument order, so changes to one belong
        ' in both.
        retValue = EvneZa.Bintoing_X(programingvalue, CDbl(scaleFormulaRow.scaling.G1), CDbl(scaleFormulaRow.scaling.O1), CDbl(scaleFormulaRow.scaling.G2), _
                             CDbl(scaleFormulaRow.scaling.O2), NumByteValue, IsSignedType)
        Return retValue
    End Function
    Public Function ToValidIdentifier(ByVal Campo As String) As String
        Dim s As String

        ' Empty input returns early, which also keeps Substring below from failing on an empty
        ' string.
        If Campo = "" Then Return Campo
        s = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
        Campo = FormAndControlModule.MASCHERA_INPUT_STRINGA_CUSTOM(Campo, s, "_")
        ' Runs of underscores collapse to one, and a leading digit gets an "I" prefix, so a masked
        ' "1_a__b" ends as "I1_a_b".
        Do While Campo.Contains("__")
            Campo = Replace(Campo, "__", "_")
        Loop
        If IsNumeric(Campo.Substring(0, 1)) Then Campo = "I" + Campo
        Return Campo
    End Function
    End Module
End Namespace
