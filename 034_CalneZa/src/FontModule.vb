' Keeps one user font size for the program and converts fonts to and from text. The size is loaded
' lazily from the "Font Size" registry setting into a module field, then reused by
' GetCustomFontSize and GetToolBarHeightOnFont. SerializeFont writes "Key=Value" pairs joined by
' ", " and GetFontByString parses that same form, so both must agree on key names and separator.
' The remaining routines read screen scale and DPI, copy a font's style, describe a font briefly,
' and look up installed families.
Option Strict On
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Module FontModule
    Public Enum DeviceCap
        VERTRES = 10
        DESKTOPVERTRES = 117
    End Enum

    Private Declare Function GetDeviceCaps Lib "gdi32.dll" (ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer

    ' Test if the font is change (No Print used)

    Function FontScale() As Single

        Dim hdcScreen As IntPtr
        Dim screen As Drawing.Graphics = Drawing.Graphics.FromHwnd(IntPtr.Zero)
        hdcScreen = screen.GetHdc()

        Dim actual_Vertical_Resolution_in_pixel As Integer
        actual_Vertical_Resolution_in_pixel = GetDeviceCaps(hdcScreen, CInt(DeviceCap.VERTRES))
        Dim logical_Vertical_Resolution_in_pixel As Integer
        logical_Vertical_Resolution_in_pixel = GetDeviceCaps(hdcScreen, CInt(DeviceCap.DESKTOPVERTRES))

        ' The screen's device context is given back before the Graphics goes.
        screen.ReleaseHdc(hdcScreen)
        screen.Dispose()

        ' Divides the DESKTOPVERTRES reading by the VERTRES reading: readings of 1080 and 720 give
        ' 1.5, and equal readings give 1.
        FontScale = CSng(logical_Vertical_Resolution_in_pixel) / CSng(actual_Vertical_Resolution_in_pixel)
    End Function

    ''' <summary>
    ''' Zero means not loaded yet: GetCustomFontSize and RecalcCustomFontSize both test for it, so
    ''' the registry is read only until a non-zero size is cached.
    ''' </summary>
    Private CFontsize As Single = 0

    ''' <summary>
    ''' Loads the size only while the cache is zero. A missing setting gets 9, which is written
    ''' back; an unconvertible value falls back to 9; any read value is clamped to 7–11, so 14
    ''' becomes 11 and 6 becomes 7. Sizes stored through SetCustomFontSize do not pass through this
    ''' range check.
    ''' </summary>
    Function RecalcCustomFontSize() As Single
        Dim fs As Object
        If CFontsize = 0 Then
            CFontsize = 9
            fs = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Font Size", Nothing)
            If fs Is Nothing Then
                RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Font Size", CFontsize)
            Else
                Try
                    CFontsize = CType(fs, Single)
                Catch
                    CFontsize = 9
                End Try
                If CFontsize < 7 Then CFontsize = 7
                If CFontsize > 11 Then CFontsize = 11
            End If
        End If
        Return CFontsize
    End Function

    Public Function GetToolBarHeightOnFont(ByVal fonte As Font) As Single
        ' Height is 2.5 times the cached font size but never below 25: size 9 gives 22.5, raised
        ' to 25, while size 11 gives 27.5.
        GetToolBarHeightOnFont = CSng(GetCustomFontSize() * 2.5)
        If GetToolBarHeightOnFont < 25 Then GetToolBarHeightOnFont = 25
    End Function
    ''' <summary>
    ''' Rebuilds the style flags one by one and makes a new font with the same family and Size
    ''' number; this Font constructor measures that size in points.
    ''' </summary>
    Public Function FontCopy(ByVal Source As Font) As Font
        Dim newStyle As New FontStyle

        newStyle = FontStyle.Regular
        If Source.Bold Then
            newStyle = newStyle Or FontStyle.Bold
        End If
        If Source.Italic Then
            newStyle = newStyle Or FontStyle.Italic
        End If
        If Source.Strikeout Then
            newStyle = newStyle Or FontStyle.Strikeout
        End If
        If Source.Underline Then
            newStyle = newStyle Or FontStyle.Underline
        End If
        FontCopy = New Font(Source.FontFamily, Source.Size, newStyle)
    End Function
    'Serializza il font restituendo una stringa interpretabile
    Public Function SerializeFont(ByVal Fonte As Font) As String
        Dim s As String
        s = Fonte.ToString()
        ' Font.ToString gives "[Font: Name=..., Size=..., Units=..., GdiCharSet=...,
        ' GdiVerticalFont=...]". Dropping the brackets and the "Font:" label leaves the pairs
        ' GetFontByString reads, and the style flags are appended because ToString does not
        ' include them.
        s = s.Substring(1, s.Length - 2)
        s = VB.Replace(s, "Font:", vbNullString).Trim()
        If Fonte.Bold Then
            s &= ", Bold=True"
        End If
        If Fonte.Italic Then
            s &= ", Italic=True"
        End If
        If Fonte.Underline Then
            s &= ", Underline=True"
        End If
        If Fonte.Strikeout Then
            s &= ", Strikeout=True"
        End If
        Return s
    End Function

    ''' <summary>
    ''' Splits on ", " and then on "=", keeping only tokens with exactly one "=". Unknown keys are
    ''' skipped, key names must match case exactly, and a style flag counts only when its value is
    ''' "true" in any letter case.
    ''' </summary>
    Function GetFontByString(ByVal sFont As String) As Font
        Dim tok() As String
        Dim temp() As String
        Dim bDescrizione As String = ""
        Dim intsize As Single
        Dim intStile As System.Drawing.FontStyle = FontStyle.Regular
        Dim intUnit As System.Drawing.GraphicsUnit = GraphicsUnit.Point
        Dim bGDICharset As Byte
        Dim bVerticale As Boolean
        tok = VB.Split(sFont, ", ")
        For Each tok2 As String In tok
            temp = VB.Split(Trim(tok2), "=")
            If temp.Length = 2 Then
                If temp(0) = "Name" Then
                    bDescrizione = temp(1)
                ElseIf temp(0) = "Size" Then
                    intsize = CSng(temp(1))
                ElseIf temp(0) = "Units" Then
                    intUnit = CType(CInt(temp(1)), GraphicsUnit)
                ElseIf temp(0) = "GdiCharSet" Then
                    bGDICharset = CByte(temp(1))
                ElseIf temp(0) = "GdiVerticalFont" Then
                    bVerticale = CBool(temp(1))
                ElseIf temp(0) = "Bold" Then
                    If temp(1).ToUpper = "TRUE" Then
                        intStile = intStile Or FontStyle.Bold
                    End If
                ElseIf temp(0) = "Italic" Then
                    If temp(1).ToUpper = "TRUE" Then
                        intStile = intStile Or FontStyle.Italic
                    End If
                ElseIf temp(0) = "Underline" Then
                    If temp(1).ToUpper = "TRUE" Then
                        intStile = intStile Or FontStyle.Underline
                    End If
                ElseIf temp(0) = "Strikeout" Then
                    If temp(1).ToUpper = "TRUE" Then
                        intStile = intStile Or FontStyle.Strikeout
                    End If
                End If
            End If
        Next
        ' If the string has no Size pair, the size stays 0, and the Font constructor rejects that
        ' with an ArgumentException.
        Return New Font(bDescrizione, intsize, intStile, intUnit, bGDICharset, bVerticale)
    End Function

    ''' <summary>
    ''' The font size setting, times the screen or zoom multiplier that most callers pass.
    ''' </summary>
    Public Function GetCustomFontSize(Optional ByVal multiplier As Single = 1) As Single
        If CFontsize = 0 Then
            RecalcCustomFontSize()
        End If
        Return CFontsize * multiplier
    End Function
    ''' <summary>
    ''' Writes the value to the registry and to the cache together, so later GetCustomFontSize calls
    ''' use it without reloading.
    ''' </summary>
    Public Sub SetCustomFontSize(ByVal fs As Integer)
        RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Font Size", fs)
        CFontsize = fs
    End Sub
    Public Function GetScreenFontSize(ByVal forma As Form) As Integer
        Using graph As System.Drawing.Graphics = forma.CreateGraphics()
            ' Horizontal DPI of the form's drawing surface, rounded to an integer, for example 96.
            GetScreenFontSize = CInt(graph.DpiX)
        End Using
    End Function

    Public Function StringaFonte(ByVal Fonte As System.Drawing.Font) As String
        Try
            ' Str puts a leading space before a positive number, so Arial 9 bold gives "Arial  9
            ' B" with two spaces. Any exception, such as from a Nothing font, yields an empty
            ' string.
            StringaFonte = Fonte.Name & " " & Str(Fonte.Size)
            If Fonte.Bold = True Then
                StringaFonte = StringaFonte & " B"
            End If
            If Fonte.Italic = True Then
                StringaFonte = StringaFonte & " I"
            End If
        Catch ex As Exception
            StringaFonte = ""
        End Try
    End Function

    ''' <summary>
    ''' Compares names without regard to case and, on a match, rewrites the ByRef argument to the
    ''' installed family's spelling, so "arial" becomes "Arial" and the function returns True.
    ''' </summary>
    Public Function Presente_font(ByRef FONTE As String) As Boolean
        Dim fonts As New System.Drawing.Text.InstalledFontCollection
        For Each family As System.Drawing.FontFamily In fonts.Families
            If UCase(family.Name) = UCase(FONTE) Then
                FONTE = family.Name
                Presente_font = True
                Exit Function
            End If
        Next
        Presente_font = False
    End Function

End Module
