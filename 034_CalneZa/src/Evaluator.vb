' A recursive-descent parser that turns one formula string into a single value. Eval resets the
' shared text and pos fields, then each Parse method calls the one that binds tighter, from Or/Xor
' down through And, Not, comparison, concatenation, addition, multiplication, unary sign and power
' to ParsePrimary, so precedence follows the call chain. Every level moves pos forward through
' Accept, SkipBlanks or its own scanning. Values travel back up as Object (Double, Boolean or
' String) and are converted by the As helpers. Every failure is an exception that Eval catches
' once, so one instance should evaluate one formula at a time.
Imports System.Globalization

''' <summary>
''' Evaluates the text formulas of scalings, calculated channels and conditions once their
''' placeholders are replaced by numbers, e.g. "(200 * 0.5) - 40" or "12.5 >= 10 And "ON" = "ON"".
''' Numbers use "." as decimal point (also 1E-3, &amp;H1F and 0x1F); text is in double quotes;
''' operators are + - * / \ Mod % ^ &amp;, the comparisons = == &lt;&gt; != &lt; &gt; &lt;= &gt;=, and
''' And Or Xor Not (also &amp;&amp; || !), which act on bits for numbers. Functions: Abs, Sqrt,
''' Sin, Cos, Tan, Asin, Acos, Atan, Exp, Log, Log10, Int, Round, Sign, Min, Max.
''' The result is a Double, a Boolean or a String. On an error the messages are added to the
''' list and Nothing is returned.
''' </summary>
Public Class Evaluator

    ''' <summary>
    ''' The formula and the read position, shared by every parse method and reset by each Eval call.
    ''' </summary>
    Private text As String
    Private pos As Integer

    Public Function Eval(ByVal formula As String, ByRef errors As List(Of String)) As Object
        If errors Is Nothing Then errors = New List(Of String)
        ' A Nothing formula is read as empty, so ParsePrimary throws "The formula ends too soon"
        ' and Eval returns Nothing.
        text = If(formula, "")
        pos = 0
        Try
            Dim result As Object = ParseOr()
            SkipBlanks()
            ' A complete expression followed by more text is an error: for "1 2", ParseOr stops
            ' before "2", giving "Unexpected '2' at 3".
            If pos < text.Length Then Throw New FormatException("Unexpected '" & text.Substring(pos) & "' at " & (pos + 1).ToString)
            ' Only Double results are checked, so Log(0) (minus infinity), Asin(2) (NaN) or an
            ' overflowing product become errors; Booleans and Strings pass unchanged.
            If TypeOf result Is Double AndAlso (Double.IsNaN(CDbl(result)) OrElse Double.IsInfinity(CDbl(result))) Then
                Throw New ArithmeticException("The result of " & text & " is not a number")
            End If
            Return result
        Catch ex As Exception
            ' Only the first failure is reported, since parsing stops at the first exception; a
            ' list passed in again keeps its earlier messages.
            errors.Add(ex.Message)
            Return Nothing
        End Try
    End Function

    Private Sub SkipBlanks()
        While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
            pos += 1
        End While
    End Sub

    ''' <summary>Takes the first of the symbols or words that the text goes on with.</summary>
    Private Function Accept(ParamArray symbols() As String) As String
        SkipBlanks()
        For Each symbol As String In symbols
            ' The comparison ignores case, so "or", "OR" and "Or" all match.
            If String.Compare(text, pos, symbol, 0, symbol.Length, StringComparison.OrdinalIgnoreCase) = 0 Then
                Dim after As Integer = pos + symbol.Length
                ' A word operator must end at a word boundary: in "Order", "Or" is followed by 'd'
                ' and is skipped, so the name reaches ParseName. Symbols are tried in the order
                ' given, which is why callers list "OrElse" before "Or", "<=" before "<" and "=="
                ' before "=".
                If Char.IsLetter(symbol(0)) AndAlso after < text.Length AndAlso (Char.IsLetterOrDigit(text(after)) OrElse text(after) = "_"c) Then Continue For
                pos = after
                Return symbol
            End If
        Next
        Return Nothing
    End Function

    Private Function ParseOr() As Object
        Dim left As Object = ParseAnd()
        Do
            ' Both operands are always evaluated, for OrElse too.
            Dim op As String = Accept("OrElse", "Or", "||", "Xor")
            If op Is Nothing Then Return left
            Dim right As Object = ParseAnd()
            ' The type of the left operand picks the meaning. A Boolean left side gives logic,
            ' with a numeric right side true when nonzero. Otherwise both sides are truncated to
            ' Long and combined bit by bit, e.g. 6 Or 3 gives 7 and 5 Xor 1 gives 4.
            If op.ToUpper = "XOR" Then
                left = If(TypeOf left Is Boolean, CObj(CBool(left) Xor AsBoolean(right)), CObj(CDbl(AsLong(left) Xor AsLong(right))))
            ElseIf TypeOf left Is Boolean Then
                left = CBool(left) Or AsBoolean(right)
            Else
                left = CDbl(AsLong(left) Or AsLong(right))
            End If
        Loop
    End Function

    Private Function ParseAnd() As Object
        Dim left As Object = ParseNot()
        Do
            If Accept("AndAlso", "And", "&&") Is Nothing Then Return left
            Dim right As Object = ParseNot()
            ' Same rule as Or: "12 And 10" gives 8, while "True And 0" gives False.
            If TypeOf left Is Boolean Then
                left = CBool(left) And AsBoolean(right)
            Else
                left = CDbl(AsLong(left) And AsLong(right))
            End If
        Loop
    End Function

    Private Function ParseNot() As Object
        SkipBlanks()
        ' A "!" followed by "=" is not taken as Not; it is left for the comparison operators.
        If pos + 1 < text.Length AndAlso text(pos) = "!"c AndAlso text(pos + 1) = "="c Then Return ParseComparison()
        If Accept("Not", "!") IsNot Nothing Then
            Dim value As Object = ParseNot()
            If TypeOf value Is Boolean Then Return Not CBool(value)
            ' Not on a number is the bit complement of its truncated value: Not 0 gives -1 and Not
            ' 5 gives -6.
            Return CDbl(Not AsLong(value))
        End If
        Return ParseComparison()
    End Function

    Private Function ParseComparison() As Object
        Dim left As Object = ParseConcat()
        ' Only one comparison is read per operand, so in "1 < 2 < 3" the "< 3" stays unparsed and
        ' Eval reports it.
        Dim op As String = Accept("==", "<>", "!=", "<=", ">=", "=", "<", ">")
        If op Is Nothing Then Return left
        Dim right As Object = ParseConcat()
        Dim order As Integer
        ' If either side is text, both are compared as ordinal text, so "10" < 9 is True because
        ' '1' sorts before '9'. A Boolean against a number compares as numbers, with True as 1.
        If TypeOf left Is String OrElse TypeOf right Is String Then
            order = String.CompareOrdinal(AsString(left), AsString(right))
        ElseIf TypeOf left Is Boolean AndAlso TypeOf right Is Boolean Then
            order = CBool(left).CompareTo(CBool(right))
        Else
            order = AsDouble(left).CompareTo(AsDouble(right))
        End If
        Select Case op
            Case "==", "=" : Return order = 0
            Case "<>", "!=" : Return order <> 0
            Case "<" : Return order < 0
            Case ">" : Return order > 0
            Case "<=" : Return order <= 0
            Case Else : Return order >= 0
        End Select
    End Function

    Private Function ParseConcat() As Object
        Dim left As Object = ParseAdditive()
        While PeekConcat()
            ' Steps over the '&' that PeekConcat found. Joining binds more loosely than + and -,
            ' so "1 + 2 & 3" gives "33".
            pos += 1
            left = AsString(left) & AsString(ParseAdditive())
        End While
        Return left
    End Function

    ''' <summary>A lone "&amp;" joins text; "&amp;&amp;" and "&amp;H" are something else.</summary>
    Private Function PeekConcat() As Boolean
        SkipBlanks()
        If pos >= text.Length OrElse text(pos) <> "&"c Then Return False
        ' "&&" is And and "&H" starts a hexadecimal number, so neither of them joins text.
        Return pos + 1 >= text.Length OrElse (text(pos + 1) <> "&"c AndAlso Char.ToUpper(text(pos + 1)) <> "H"c)
    End Function

    Private Function ParseAdditive() As Object
        Dim left As Object = ParseTerm()
        Do
            Dim op As String = Accept("+", "-")
            If op Is Nothing Then Return left
            Dim right As Object = ParseTerm()
            ' "+" joins text when either side is a String ("A" + 1 gives "A1"), while "-" is
            ' always numeric, so "5" - 1 gives 4.
            If op = "+" AndAlso (TypeOf left Is String OrElse TypeOf right Is String) Then
                left = AsString(left) & AsString(right)
            ElseIf op = "+" Then
                left = AsDouble(left) + AsDouble(right)
            Else
                left = AsDouble(left) - AsDouble(right)
            End If
        Loop
    End Function

    Private Function ParseTerm() As Object
        Dim left As Object = ParseUnary()
        Do
            Dim op As String = Accept("*", "/", "\", "Mod", "%")
            If op Is Nothing Then Return left
            ' The right operand is always converted to Double; op.ToUpper lets "mod" match the Mod
            ' case.
            Dim right As Double = AsDouble(ParseUnary())
            Select Case op.ToUpper
                Case "*" : left = AsDouble(left) * right
                Case "/"
                    If right = 0 Then Throw New DivideByZeroException("Division by zero")
                    left = AsDouble(left) / right
                Case "\"
                    ' The divisor is checked after truncation, because 0.5 truncates to 0. Both
                    ' sides are truncated: 7 \ 2 gives 3 and -7 \ 2 gives -3.
                    If Math.Truncate(right) = 0 Then Throw New DivideByZeroException("Division by zero")
                    left = CDbl(AsLong(left) \ AsLong(right))
                Case Else
                    If right = 0 Then Throw New DivideByZeroException("Division by zero")
                    ' Mod keeps the fraction and the sign of the left side: 7.5 Mod 2 gives 1.5,
                    ' and -7 Mod 3 gives -1.
                    left = AsDouble(left) Mod right
            End Select
        Loop
    End Function

    Private Function ParseUnary() As Object
        Dim op As String = Accept("-", "+")
        ' A sign binds more loosely than ^, because ParseUnary calls ParsePower, so "-2^2" gives
        ' -4.
        If op = "-" Then Return -AsDouble(ParseUnary())
        If op = "+" Then Return AsDouble(ParseUnary())
        Return ParsePower()
    End Function

    Private Function ParsePower() As Object
        Dim base As Object = ParsePrimary()
        If Accept("^") Is Nothing Then Return base
        ' The exponent is parsed by ParseUnary, so powers group from the right: "2^3^2" is 2^9,
        ' giving 512.
        Return AsDouble(base) ^ AsDouble(ParseUnary())
    End Function

    Private Function ParsePrimary() As Object
        SkipBlanks()
        If pos >= text.Length Then Throw New FormatException("The formula ends too soon")
        Dim c As Char = text(pos)
        If Accept("(") IsNot Nothing Then
            Dim value As Object = ParseOr()
            If Accept(")") Is Nothing Then Throw New FormatException("Missing ')' at " & (pos + 1).ToString)
            Return value
        End If
        If c = """"c Then Return ParseString()
        If Char.IsDigit(c) OrElse c = "."c OrElse c = "&"c Then Return ParseNumber()
        If Char.IsLetter(c) OrElse c = "_"c Then Return ParseName()
        Throw New FormatException("Unexpected '" & c & "' at " & (pos + 1).ToString)
    End Function

    Private Function ParseString() As String
        Dim result As New System.Text.StringBuilder
        pos += 1
        Do
            If pos >= text.Length Then Throw New FormatException("Missing closing quote")
            If text(pos) = """"c Then
                If pos + 1 < text.Length AndAlso text(pos + 1) = """"c Then
                    result.Append(""""c)
                    pos += 2
                    Continue Do
                End If
                pos += 1
                Return result.ToString
            End If
            result.Append(text(pos))
            pos += 1
        Loop
    End Function

    Private Function ParseNumber() As Double
        Dim start As Integer = pos
        ' "0x1F" reaches here through the digit test because it starts with '0'. Accept ignores
        ' case, so "&h" and "0X" also match. The digits are read as an unsigned 64-bit value, so
        ' more than 16 of them overflow and Eval reports the error.
        If Accept("&H", "0x") IsNot Nothing Then
            start = pos
            While pos < text.Length AndAlso Uri.IsHexDigit(text(pos))
                pos += 1
            End While
            If pos = start Then Throw New FormatException("Hexadecimal digits missing at " & (pos + 1).ToString)
            Return CDbl(Convert.ToUInt64(text.Substring(start, pos - start), 16))
        End If
        ' Digits and dots are taken greedily, so "1.2.3" is scanned whole and then rejected as not
        ' a number.
        While pos < text.Length AndAlso (Char.IsDigit(text(pos)) OrElse text(pos) = "."c)
            pos += 1
        End While
        ' An exponent is taken only when digits follow. Otherwise pos goes back to the 'E': "2E"
        ' reads 2 and leaves "E", which Eval then reports as unexpected.
        If pos < text.Length AndAlso Char.ToUpper(text(pos)) = "E"c Then
            Dim save As Integer = pos
            pos += 1
            If pos < text.Length AndAlso (text(pos) = "+"c OrElse text(pos) = "-"c) Then pos += 1
            If pos < text.Length AndAlso Char.IsDigit(text(pos)) Then
                While pos < text.Length AndAlso Char.IsDigit(text(pos))
                    pos += 1
                End While
            Else
                pos = save
            End If
        End If
        Dim value As Double
        If Not Double.TryParse(text.Substring(start, pos - start), NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
            Throw New FormatException("'" & text.Substring(start, pos - start) & "' is not a number")
        End If
        Return value
    End Function

    Private Function ParseName() As Object
        Dim start As Integer = pos
        While pos < text.Length AndAlso (Char.IsLetterOrDigit(text(pos)) OrElse text(pos) = "_"c)
            pos += 1
        End While
        Dim name As String = text.Substring(start, pos - start)
        ' The names True, False and PI are matched regardless of case. Any other name must be
        ' followed by "(" to be a function call.
        If name.Equals("True", StringComparison.OrdinalIgnoreCase) Then Return True
        If name.Equals("False", StringComparison.OrdinalIgnoreCase) Then Return False
        If name.Equals("PI", StringComparison.OrdinalIgnoreCase) Then Return Math.PI
        If Accept("(") Is Nothing Then Throw New FormatException("Unknown name '" & name & "'")
        Dim args As New List(Of Double)
        If Accept(")") Is Nothing Then
            Do
                ' Each argument is a full expression converted to Double, so Max(1 < 2, 0) gives
                ' 1.
                args.Add(AsDouble(ParseOr()))
            Loop While Accept(",") IsNot Nothing
            If Accept(")") Is Nothing Then Throw New FormatException("Missing ')' after the arguments of " & name)
        End If
        Return CallFunction(name, args)
    End Function

    Private Function CallFunction(ByVal name As String, ByVal args As List(Of Double)) As Double
        ' Min and Max need two arguments and every other function needs one. The count is checked
        ' before the name.
        Dim count As Integer = If(name.ToUpper = "MIN" OrElse name.ToUpper = "MAX", 2, 1)
        If args.Count <> count Then Throw New FormatException(name & " takes " & count.ToString & " argument(s)")
        Dim x As Double = args(0)
        Select Case name.ToUpper
            Case "ABS" : Return Math.Abs(x)
            Case "SQRT"
                If x < 0 Then Throw New ArithmeticException("Sqrt of a negative number")
                Return Math.Sqrt(x)
            Case "SIN" : Return Math.Sin(x)
            Case "COS" : Return Math.Cos(x)
            Case "TAN" : Return Math.Tan(x)
            Case "ASIN" : Return Math.Asin(x)
            Case "ACOS" : Return Math.Acos(x)
            Case "ATAN" : Return Math.Atan(x)
            Case "EXP" : Return Math.Exp(x)
            Case "LOG" : Return Math.Log(x)
            Case "LOG10" : Return Math.Log10(x)
            ' Int rounds down, so Int(-1.5) gives -2. Round sends halves away from zero:
            ' Round(2.5) gives 3 and Round(-2.5) gives -3.
            Case "INT" : Return Math.Floor(x)
            Case "ROUND" : Return Math.Round(x, MidpointRounding.AwayFromZero)
            Case "SIGN" : Return Math.Sign(x)
            Case "MIN" : Return Math.Min(x, args(1))
            Case "MAX" : Return Math.Max(x, args(1))
        End Select
        Throw New FormatException("Unknown function '" & name & "'")
    End Function

    Private Shared Function AsDouble(ByVal value As Object) As Double
        If TypeOf value Is Double Then Return CDbl(value)
        If TypeOf value Is Boolean Then Return If(CBool(value), 1.0, 0.0)
        Dim number As Double
        ' Text is parsed with the invariant culture, so "3.5" converts but "3,5" fails.
        If Double.TryParse(CStr(value), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
        Throw New InvalidCastException("""" & CStr(value) & """ is not a number")
    End Function

    Private Shared Function AsLong(ByVal value As Object) As Long
        ' The value is truncated toward zero (3.9 gives 3, -3.9 gives -3); a value outside the
        ' Long range overflows, and Eval reports the error.
        Return CLng(Math.Truncate(AsDouble(value)))
    End Function

    Private Shared Function AsBoolean(ByVal value As Object) As Boolean
        If TypeOf value Is Boolean Then Return CBool(value)
        Return AsDouble(value) <> 0
    End Function

    Private Shared Function AsString(ByVal value As Object) As String
        ' The invariant culture keeps "." in joined text, so 0.5 & "" gives "0.5".
        If TypeOf value Is Double Then Return CDbl(value).ToString(CultureInfo.InvariantCulture)
        ' Booleans become "True" or "False", so True = "True" compares equal as text.
        If TypeOf value Is Boolean Then Return If(CBool(value), "True", "False")
        Return CStr(value)
    End Function

End Class
