' Utility routines shared by the application's Windows Forms screens: font scaling for menus, tool
' strips and whole control trees, window placement inside the monitor's working area, twip and
' OLE-colour conversions, DataGridView selection and row-visibility helpers, and localized
' message, input and tooltip boxes. The menu font code descends from a form through nested
' controls into strips and then recursively through their drop-down items, applying one target
' size. The message box path looks up text and type in the ApplicationMenu and CommonMenu datasets
' by a prefixed ID and passes the formatted text to a display overload. That overload picks either
' a direct MessageBox owned by the caller or MsgBoxEx, which builds a hidden topmost owner form.
' The input box path keeps reopening CustomInputBox until the text passes the allowed-character
' filter or the user cancels.
Imports DevComponents.DotNetBar
Imports ECTSCLibrary2
Module FormAndControlModule

    ''' <summary>
    ''' Menu fonts follow the font size setting; the scale two callers pass is not applied.
    ''' </summary>
    Sub SettaFontMenu(forma As Form, Optional BothDirections As Boolean = False, Optional scala As Single = 1)
        SettaFontControl(forma, BothDirections)
    End Sub
    ''' <summary>
    ''' Walks the control tree depth-first. Only controls whose exact type is MenuStrip or ToolStrip
    ''' have their items resized. Subclasses such as StatusStrip fail the GetType Is test, so they
    ''' fall to the Else branch and are only searched for nested controls. At the top level only
    ''' ToolStripMenuItem, ToolStripDropDownButton and ToolStripButton items are handled; other item
    ''' kinds keep their font.
    ''' </summary>
    Private Sub SettaFontControl(parentCtrl As Control, BothDirections As Boolean)
        If parentCtrl IsNot Nothing Then
            For Each _ctrl As Control In parentCtrl.Controls
                If _ctrl.GetType Is GetType(MenuStrip) Then
                    With CType(_ctrl, MenuStrip)
                        For c = 0 To .Items.Count - 1
                            If .Items(c).GetType Is GetType(ToolStripMenuItem) Then
                                Dim menuItem As ToolStripMenuItem = CType(.Items(c), ToolStripMenuItem)
                                With menuItem
                                    ' A font only grows unless BothDirections is set, which also
                                    ' allows shrinking. If the current size is 9 and
                                    ' RecalcCustomFontSize returns 11, the font becomes 11. If it
                                    ' returns 8, the size stays 9 unless BothDirections is True.
                                    ' The new Font keeps only the family, with the default regular
                                    ' style.
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                    ' The submenu is descended even when this item's own font was
                                    ' left unchanged, so deeper items are still checked against
                                    ' the same target size.
                                    FindItemsRecursive(menuItem, RecalcCustomFontSize(), BothDirections)
                                End With
                            ElseIf .Items(c).GetType Is GetType(ToolStripDropDownButton) Then
                                Dim dropDownButton As ToolStripDropDownButton = CType(.Items(c), ToolStripDropDownButton)
                                With dropDownButton
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                    FindDropDwonItemsRecursive(dropDownButton, RecalcCustomFontSize(), BothDirections)
                                End With
                            ElseIf .Items(c).GetType Is GetType(ToolStripButton) Then
                                With CType(.Items(c), ToolStripButton)
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                End With
                            End If
                        Next
                    End With
                ElseIf _ctrl.GetType Is GetType(ToolStrip) Then
                    With CType(_ctrl, ToolStrip)
                        For c = 0 To .Items.Count - 1
                            If .Items(c).GetType Is GetType(ToolStripMenuItem) Then
                                Dim menuItem As ToolStripMenuItem = CType(.Items(c), ToolStripMenuItem)
                                With menuItem
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                    FindItemsRecursive(menuItem, RecalcCustomFontSize(), BothDirections)
                                End With
                            ElseIf .Items(c).GetType Is GetType(ToolStripDropDownButton) Then
                                Dim dropDownButton As ToolStripDropDownButton = CType(.Items(c), ToolStripDropDownButton)
                                With dropDownButton
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                    FindDropDwonItemsRecursive(dropDownButton, RecalcCustomFontSize(), BothDirections)
                                End With
                            ElseIf .Items(c).GetType Is GetType(ToolStripButton) Then
                                With CType(.Items(c), ToolStripButton)
                                    If RecalcCustomFontSize() > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, RecalcCustomFontSize())
                                End With
                            End If
                        Next
                    End With
                Else
                    ' Any other control may hold strips among its children, such as panels or
                    ' containers, so the search recurses into it.
                    SettaFontControl(_ctrl, BothDirections)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applies the same grow-only or both-directions rule to every ToolStripMenuItem and
    ''' ToolStripButton in a menu item's drop-down and recurses through submenus of any depth. An
    ''' empty DropDownItems collection ends the recursion.
    ''' </summary>
    Private Sub FindItemsRecursive(parent As ToolStripMenuItem, FS As Single, BothDirections As Boolean)
        If parent IsNot Nothing Then
            For i = 0 To parent.DropDownItems.Count - 1
                If parent.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
                    With CType(parent.DropDownItems(i), ToolStripMenuItem)
                        If FS > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, FS)
                        FindItemsRecursive(CType(parent.DropDownItems(i), ToolStripMenuItem), FS, BothDirections)
                    End With
                ElseIf parent.DropDownItems(i).GetType Is GetType(ToolStripButton) Then
                    With CType(parent.DropDownItems(i), ToolStripButton)
                        If FS > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, FS)
                    End With
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Handles the drop-down list of a ToolStripDropDownButton. Only ToolStripMenuItem entries are
    ''' resized here; their own submenus are then handled by FindItemsRecursive.
    ''' </summary>
    Sub FindDropDwonItemsRecursive(parent As ToolStripDropDownButton, FS As Single, BothDirections As Boolean)
        If parent IsNot Nothing Then
            For i = 0 To parent.DropDownItems.Count - 1
                If parent.DropDownItems(i).GetType Is GetType(ToolStripMenuItem) Then
                    With CType(parent.DropDownItems(i), ToolStripMenuItem)
                        If FS > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, FS)
                        FindItemsRecursive(CType(parent.DropDownItems(i), ToolStripMenuItem), FS, BothDirections)
                    End With
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Sizes the form to fill the working area of its monitor without changing WindowState, keeping
    ''' the top edge at or below ceiling_value. Height is computed from the final Top so the bottom
    ''' edge still meets the working-area bottom. For example, with a working area from 0 to 1040
    ''' and ceiling_value 100, Top becomes 100 and Height becomes 940.
    ''' </summary>
    Public Sub massimizzaForm(frm As Form, ceiling_value As Integer)
        Dim RCT As Rectangle
        AreaUtile(frm, RCT)
        frm.Left = RCT.Left
        If RCT.Top > ceiling_value Then frm.Top = RCT.Top Else frm.Top = ceiling_value
        frm.Width = RCT.Right - RCT.Left
        frm.Height = RCT.Bottom - frm.Top
    End Sub
    ''' <summary>
    ''' Returns through the ByRef RCT the working area, which excludes the taskbar, of the screen
    ''' that Screen.FromControl picks for the form. On a multi-monitor setup that is the screen
    ''' holding most of the form.
    ''' </summary>
    Public Sub AreaUtile(referenceform As Form, ByRef RCT As Rectangle)
        'gestisce i dual monitor
        Dim scr As Screen
        scr = Screen.FromControl(referenceform)

        RCT = scr.WorkingArea

    End Sub

    ''' <summary>
    ''' Each Try…Alignment routine first restores a maximized or minimized form to Normal, so the
    ''' new coordinate applies to the bounds on screen. Any exception from either step is swallowed
    ''' and leaves the form as it was.
    ''' </summary>
    Public Sub TryTopAlignment(frm As Form, Top As Integer)
        Try
            If frm.WindowState <> FormWindowState.Normal Then
                frm.WindowState = FormWindowState.Normal
            End If
            frm.Top = Top
        Catch
        End Try
    End Sub
    Public Sub TryleftAlignment(frm As Form, left As Integer)
        Try
            If frm.WindowState <> FormWindowState.Normal Then
                frm.WindowState = FormWindowState.Normal
            End If
            frm.Left = left
        Catch
        End Try
    End Sub
    Public Sub TryHeightAlignment(frm As Form, Height As Integer)
        Try
            If frm.WindowState <> FormWindowState.Normal Then
                frm.WindowState = FormWindowState.Normal
            End If
            frm.Height = Height
        Catch
        End Try
    End Sub
    Public Sub TryWidthAlignment(frm As Form, Width As Integer)
        Try
            If frm.WindowState <> FormWindowState.Normal Then
                frm.WindowState = FormWindowState.Normal
            End If
            frm.Width = Width
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Keeps every character found in Local_Goodkey and puts Replacement in place of any other
    ''' character. For example, "a-b" with allowed keys "ab" and Replacement "_" gives "a_b". With
    ''' the default empty Replacement, disallowed characters are simply dropped. An empty
    ''' Local_Goodkey disables filtering.
    ''' </summary>
    Public Function MASCHERA_INPUT_STRINGA_CUSTOM(ByVal INPUT_STRING As String, ByVal Local_Goodkey As String, Optional ByVal Replacement As String = "") As String

        Dim sb As New System.Text.StringBuilder("")

        If Local_Goodkey = "" Then
            MASCHERA_INPUT_STRINGA_CUSTOM = INPUT_STRING
            Exit Function
        End If

        Dim i As Integer
        Dim letter As String

        For i = 0 To INPUT_STRING.Length - 1
            letter = INPUT_STRING.Substring(i, 1)
            If Local_Goodkey.Contains(letter) Then
                sb.Append(letter)
            Else
                sb.Append(Replacement)
            End If
        Next

        MASCHERA_INPUT_STRINGA_CUSTOM = sb.ToString

    End Function

    ''' <summary>
    ''' Reads the named column from the first entry of SelectedRows and returns an empty string when
    ''' no whole row is selected.
    ''' </summary>
    Public Function GetCurrentItem(Griglia As DataGridView, NomeColonna As String) As String
        If Griglia.SelectedRows.Count > 0 Then
            Return CStr(Griglia.SelectedRows(0).Cells(NomeColonna).Value)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Selects the first row whose cell in the named column equals Elemento as a string. The
    ''' selection of other rows and the current cell are left as they were. If no row matches,
    ''' nothing changes.
    ''' </summary>
    Public Sub SetCurrentItem(Griglia As DataGridView, NomeColonna As String, Elemento As String)
        For i = 0 To Griglia.Rows.Count - 1
            If CStr(Griglia.Rows(i).Cells(NomeColonna).Value) = Elemento Then
                Griglia.Rows(i).Selected = True
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' C is typed as Control, so each recursive call binds to the Control overload below, not to
    ''' this Form overload.
    ''' </summary>
    Public Sub ChangeFont(aForm As Form, aFont As Font, diciottino As Integer)
        If aForm.HasChildren Then ' First check if the form has child controls

            ' Collect all the controls on the form and set a reference to Form.Controls
            Dim theControls As New ControlsCollection(aForm)

            Dim C As Control

            For Each C In theControls.Controls ' Loop through the list of controls and send each to the control font subroutine
                ChangeFont(C, aFont, diciottino)
            Next
        End If

        If aForm.IsMdiContainer Then ' Check whether the form is MDI
            Dim MdiChildForm As Form

            ' Controls on each MDI child form are also given the font, so open child windows
            ' change together with the container.
            For Each MdiChildForm In aForm.MdiChildren ' Loop through the list of MDI children

                If MdiChildForm.HasChildren Then
                    Dim theControls As New ControlsCollection(MdiChildForm)
                    Dim C As Control

                    ' Collect the child controls and loop through changing the font of each
                    For Each C In theControls.Controls
                        ChangeFont(C, aFont, diciottino)

                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets the font on the children of aControl, not on aControl itself, giving each child a
    ''' separate Font built from aFont's properties. ProgressBar children are skipped, and their
    ''' subtrees are not visited.
    ''' </summary>
    Public Sub ChangeFont(aControl As Control, aFont As Font, diciottino As Integer)
        Dim c As Control
        Dim g As Graphics
        g = aControl.CreateGraphics
        ' Check whether the control has its own child controls
        If aControl.HasChildren Then

            'Recursive call for the each contained control
            For Each c In aControl.Controls
                If Not TypeOf c Is ProgressBar Then

                    c.Font = New Font(aFont.Name, aFont.Size, aFont.Style, aFont.Unit, aFont.GdiCharSet, aFont.GdiVerticalFont)
                    ' Recursion runs before the DataGridView sizing below, so nested controls
                    ' already have the new font when the grid's rows are resized.
                    ChangeFont(c, aFont, diciottino)
                    If TypeOf c Is DataGridView Then
                        Dim miSize As SizeF
                        ' Row height is the measured height of "Mg" plus 4, and never less than
                        ' diciottino. For example, a measured height of 15.2 gives CInt(19.2) =
                        ' 19; with diciottino at 22 the rows become 22. The template covers rows
                        ' added later, and the loop covers existing rows. Measurement uses the
                        ' Graphics of the parent control.
                        miSize = DimensionestringaGenerico(g, "Mg", aFont)
                        Dim a As Integer
                        a = CInt(miSize.Height + 4)
                        If a < diciottino Then a = diciottino
                        CType(c, DataGridView).RowTemplate.Height = a
                        For Each r As DataGridViewRow In CType(c, DataGridView).Rows
                            r.Height = a
                        Next
                    End If
                    c.Refresh()

                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The four conversions use 1440 twips per inch and the DPI of a Graphics created from the
    ''' control. At 96 DPI, 1440 twips become 96 pixels, and 96 pixels convert back to 1440 twips.
    ''' Results are rounded by CInt.
    ''' </summary>
    Public Function TwipsToPixelsX(ctrl As Control, valore As Integer) As Integer
        Dim g As Graphics
        g = ctrl.CreateGraphics
        Return CInt(valore * g.DpiX / 1440)
    End Function
    Public Function TwipsToPixelsY(ctrl As Control, valore As Integer) As Integer
        Dim g As Graphics
        g = ctrl.CreateGraphics
        Return CInt(valore * g.DpiY / 1440)
    End Function
    Public Function PixelsToTwipsX(ctrl As Control, valore As Integer) As Integer
        Dim g As Graphics
        g = ctrl.CreateGraphics
        Return CInt(1440 / g.DpiX * valore)
    End Function
    Public Function PixelsToTwipsY(ctrl As Control, valore As Integer) As Integer
        Dim g As Graphics
        g = ctrl.CreateGraphics
        Return CInt(1440 / g.DpiY * valore)
    End Function

    ''' <summary>
    ''' The conversion uses OLE colour integers, where red is in the low byte, so 255 corresponds to
    ''' pure red.
    ''' </summary>
    Public Function GetNETColorFromInt(colore As Integer) As Color
        Return ColorTranslator.FromOle(colore)
    End Function
    Public Function GetIntColorFromNET(ByRef colore As Color) As Integer
        Return ColorTranslator.ToOle(colore)
    End Function
    ''' <summary>
    ''' UpdateRowHeightInfo with updateToEnd True makes the grid recompute heights from row 0 to the
    ''' last row, which also recomputes the vertical scroll range. An empty grid is only refreshed.
    ''' </summary>
    Public Sub CorreggiRappresentazioneVerticalScrollBarDataGridView(DataGridViewObj As DataGridView)
        If DataGridViewObj.Rows.Count > 0 Then
            DataGridViewObj.UpdateRowHeightInfo(0, True)
        End If
        DataGridViewObj.Refresh()
    End Sub

    Public Sub CorreggiRappresentazioneHorizontalScrollBarDataGridView(DataGridViewObj As DataGridView)
        If DataGridViewObj.Columns.Count > 0 Then
        End If
        DataGridViewObj.Refresh()
    End Sub
    ''' <summary>
    ''' A data-bound grid can refuse to hide the row that holds the current position. In that case
    ''' the current cell moves to the same column of the row below, and the hide is tried once more
    ''' outside the Try, so a second failure reaches the caller. If no row exists below, the row
    ''' stays as it is.
    ''' </summary>
    Public Sub RendoInvisibileRigaBindata(ListaCampi As DataGridView, Indice As Integer)
        Try
            ListaCampi.Rows(Indice).Visible = False
        Catch ex As Exception
            If ListaCampi.Rows.Count > Indice + 1 Then
                'prova a spostare sulla riga direttamente sotto
                ListaCampi.CurrentCell = ListaCampi.Rows(Indice + 1).Cells(ListaCampi.CurrentCell.ColumnIndex)
                ListaCampi.Rows(Indice).Visible = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same move-and-retry pattern as RendoInvisibileRigaBindata, here making the row visible.
    ''' </summary>
    Public Sub RendoVisibileRigaBindata(ListaCampi As DataGridView, Indice As Integer)
        Try
            ListaCampi.Rows(Indice).Visible = True
        Catch ex As Exception
            If ListaCampi.Rows.Count > Indice + 1 Then
                'prova a spostare sulla riga direttamente sotto
                ListaCampi.CurrentCell = ListaCampi.Rows(Indice + 1).Cells(ListaCampi.CurrentCell.ColumnIndex)
                ListaCampi.Rows(Indice).Visible = True
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Border width is half of the horizontal non-client width, and the result is the vertical
    ''' non-client height minus two borders. For example, Width 816 with client width 800 gives a
    ''' border of 8; Height 639 with client height 600 gives 639 − 600 − 16 = 23.
    ''' </summary>
    Public Function ActualTop(frm As Form) As Integer
        Dim borderwidth As Integer
        borderwidth = CInt((frm.Width - frm.ClientSize.Width) / 2)
        Return frm.Height - frm.ClientSize.Height - (2 * borderwidth)
    End Function
    ''' <summary>
    ''' Text comes from the InputBox table row whose ID is "INP" followed by the number. ID 5 looks
    ''' up "INP5", and the text is read from the column named by Linguasel. The row's TYPE then
    ''' selects the MsgBox_Types row whose localized name is appended to the title. If no row
    ''' matches, the message and title suffix stay empty. CancelInout receives the cancel state; the
    ''' function returns whatever text the box last gave.
    ''' </summary>
    Public Function Gestione_InputBox(owner As Form, APPA_Title As String, ApplicationMenu As DataSet, CommonMenu As DataSet, Linguasel As String, ID As Short, Arg() As String, default_Renamed As String, goodkey As String, Optional ByRef CancelInout As Boolean = False, Optional ParolaMode As Boolean = False) As String
        Dim Titolo As String = ""
        Dim Messaggio As String = ""
        Dim InputValue As String = ""
        Dim FilteredValue As String = ""
        Dim Shared_InitialInputValue As String = ""
        Dim CancelInput As Boolean
        Dim MsgBoxType As String = ""

        Dim MySearchedMsgBoxes() As DataRow
        MySearchedMsgBoxes = ApplicationMenu.Tables("InputBox").Select("ID = '" & "INP" & Format(ID, "#0") & "'")
        If MySearchedMsgBoxes.Length > 0 Then
            Messaggio = StringaNonNull(MySearchedMsgBoxes(0).Item(Linguasel))
            MsgBoxType = StringaNonNull(MySearchedMsgBoxes(0).Item("TYPE"))
        End If

        Dim SearchMsgBoxTypes() As DataRow
        SearchMsgBoxTypes = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & MsgBoxType & "'")
        If SearchMsgBoxTypes.Length > 0 Then
            Titolo = APPA_Title & " - " & CStr(SearchMsgBoxTypes(0).Item(Linguasel))
        End If
        Dim str As New Stringclass
        Dim ParsedString As String = ""
        Dim OriginalString As String = Messaggio
        ' If Stringclass.sprintf changed the text, the formatted version is used. Otherwise a
        ' non-empty Arg(0) is appended on a new line, so an argument still appears when the text
        ' has no placeholder.
        ParsedString = str.sprintf(OriginalString, Arg, Nothing, Nothing, Nothing)
        If ParsedString <> OriginalString Then
            Messaggio = ParsedString
        Else
            If Not Arg Is Nothing Then
                If Arg.Length > 0 Then
                    If Arg(0) <> "" Then
                        Messaggio = Messaggio & vbCrLf & Arg(0)
                    End If
                End If
            End If
        End If
        ' Doubled apostrophes are collapsed to a single one here.
        Titolo = Titolo.Replace("''", "'")
        Messaggio = Messaggio.Replace("''", "'")
        Shared_InitialInputValue = default_Renamed
        ' The box reopens until the typed text contains only characters allowed by goodkey, each
        ' time pre-filled with the filtered text. With goodkey "0123456789", input "12a3" reopens
        ' the box showing "123"; confirming "123" then ends the loop. An empty goodkey accepts the
        ' first input.
        Do
            InputValue = CustomInputBox(owner, ApplicationMenu, Linguasel, Messaggio, Titolo, "", Shared_InitialInputValue, CancelInput, False, ParolaMode)
            If CancelInput Then
                Exit Do
            End If
            FilteredValue = MASCHERA_INPUT_STRINGA_CUSTOM(InputValue, goodkey)
            If FilteredValue = InputValue Then
                Exit Do
            End If
            Shared_InitialInputValue = FilteredValue
        Loop
        Gestione_InputBox = InputValue
        CancelInout = CancelInput
    End Function
    ''' <summary>
    ''' An empty language code falls back to "L1". Text comes from GetMenuItem on the "ToolTip"
    ''' table. Argument substitution and the Arg(0) fallback follow the same rule as
    ''' Gestione_InputBox, and doubled apostrophes are collapsed last.
    ''' </summary>
    Public Function Gestione_ToolTip(ApplicationMenu As DataSet, CommonMenu As DataSet, LinguaSel As String, ID As String, Optional Arg() As String = Nothing) As String
        Dim MsgUsr As String
        Dim parsedstring As String
        Dim OriginalString As String

        If LinguaSel = "" Then LinguaSel = "L1"
        MsgUsr = GetMenuItem(ApplicationMenu, "ToolTip", LinguaSel, ID, "", Arg, False)


        Dim str As New Stringclass

        OriginalString = MsgUsr
        parsedstring = str.sprintf(OriginalString, Arg, Nothing, Nothing, Nothing)
        If parsedstring <> OriginalString Then
            MsgUsr = parsedstring
        Else
            If Arg IsNot Nothing Then
                If Arg.Length > 0 Then
                    If Arg(0) <> "" Then
                        MsgUsr = MsgUsr & vbCrLf & Arg(0)
                    End If
                End If
            End If
        End If
        Gestione_ToolTip = MsgUsr
        Gestione_ToolTip = Gestione_ToolTip.Replace("''", "'")
    End Function
    ''' <summary>
    ''' Looks up "MSG" followed by the number in the MsgBox table, so ID 12 reads row "MSG12".
    ''' MsgBoxType starts as "W" and MessageBoxIcon as 48, and these stay in use when no row is
    ''' found. The icon is replaced only when the type's ICON text passes ValidEsa0x. The title is
    ''' APPATitle alone, without a type suffix.
    ''' </summary>
    Public Function Gestione_MsgBox(owner As Form, APPATitle As String, ApplicationMenu As DataSet, CommonMenu As DataSet, LinguaSel As String, tipo As Microsoft.VisualBasic.MsgBoxStyle, ID As Short, Optional Arg() As String = Nothing) As MsgBoxResult
        Dim Titolo As String = ""
        Dim Messaggio As String = ""
        Dim MsgBoxType As String = "W"
        Dim MsgBoxIcon As String
        Dim MessageBoxIcon As ULong = 48

        If LinguaSel = "" Then LinguaSel = "L1"

        Dim MySearchedMsgBoxes() As DataRow
        MySearchedMsgBoxes = ApplicationMenu.Tables("MsgBox").Select("ID = '" & "MSG" & Format(ID, "#0") & "'")
        If MySearchedMsgBoxes.Length > 0 Then
            Messaggio = StringaNonNull(MySearchedMsgBoxes(0).Item(LinguaSel))
            MsgBoxType = StringaNonNull(MySearchedMsgBoxes(0).Item("TYPE"))
        End If

        Dim SearchMsgBoxTypes() As DataRow
        SearchMsgBoxTypes = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & MsgBoxType & "'")
        If SearchMsgBoxTypes.Length > 0 Then
            MsgBoxIcon = CStr(SearchMsgBoxTypes(0).Item("ICON"))
            If ValidEsa0x(MsgBoxIcon) Then
                MessageBoxIcon = ValEsa(MsgBoxIcon)
            End If

        End If

        Titolo = APPATitle
        Messaggio = DatoCondito(Messaggio, Arg)

        Messaggio = Messaggio.Replace("''", "'")

        ' The icon value is cast to MessageBoxIcon and passed to the display overload below.
        Gestione_MsgBox = Gestione_MsgBox(owner, Titolo, Messaggio, tipo, CType(CInt(MessageBoxIcon), System.Windows.Forms.MessageBoxIcon))

    End Function
    ''' <summary>
    ''' If CheckDev returns True, the message is shown by MessageBox owned directly by the caller's
    ''' window; otherwise it goes through MsgBoxEx.
    ''' </summary>
    Public Function Gestione_MsgBox(ownerform As Form, Title As String, MessageContent As String, buttons As Microsoft.VisualBasic.MsgBoxStyle, micona As System.Windows.Forms.MessageBoxIcon) As Microsoft.VisualBasic.MsgBoxResult

        If CheckDev() Then
            Dim ownerWrapper As New WindowWrapper(ownerform.Handle)
            ' The low three bits of the MsgBoxStyle give the button set, and the multiples of 256
            ' give the default button. For YesNo plus DefaultButton2, buttons is 4 + 256 = 260: 7
            ' And 260 = 4 gives YesNo, and 260 − (260 Mod 256) = 256 gives Button2.
            Dim buttonsValue As Integer = 7 And CInt(buttons)
            Dim defaultButtonValue As Integer = CInt(buttons) - CInt(buttons) Mod 256
            Gestione_MsgBox = CType(MessageBox.Show(ownerWrapper, MessageContent, Title, CType(buttonsValue, MessageBoxButtons), micona, CType(defaultButtonValue, MessageBoxDefaultButton)), MsgBoxResult)
        Else
            ' The icon value is cast to MsgBoxStyle. Critical/Error, Question, Exclamation and
            ' Information share the numbers 16, 32, 48 and 64 in both enums, so MsgBoxEx can match
            ' them by Select Case.
            Gestione_MsgBox = MsgBoxEx(ownerform, MessageContent, Title, buttons, CType(micona, MsgBoxStyle))
        End If

    End Function

    ''' <summary>
    ''' Shows the dialog with a transparent, borderless, topmost form as its owner. That form is
    ''' owned by ownerForm and spans the whole virtual screen, and it is disposed once the dialog
    ''' returns.
    ''' </summary>
    Private Function MsgBoxEx(ownerForm As Form, message As String, title As String, style As MsgBoxStyle, iconStyle As MsgBoxStyle) As MsgBoxResult
        Dim parent As New Form With {
            .Owner = ownerForm,
            .StartPosition = FormStartPosition.CenterParent,
            .ShowIcon = False,
            .FormBorderStyle = FormBorderStyle.None,
            .Opacity = 0.0
        }

        Dim RCT As Drawing.Rectangle = SystemInformation.VirtualScreen
        parent.Size = New Size(RCT.Width, RCT.Height)
        parent.Location = New Point(0, 0)
        Dim owner3 As IWin32Window = New WindowWrapper(ownerForm.Handle)

        parent.Show(owner3)
        parent.Focus()
        parent.BringToFront()
        parent.TopMost = True


        Dim icona As MessageBoxIcon
        Dim buttons As MessageBoxButtons
        Dim defaultbutton As MessageBoxDefaultButton
        Dim Retvalue As MsgBoxResult

        ' An icon style other than these four leaves icona at its zero value, so no icon is shown.
        Select Case iconStyle
            Case MsgBoxStyle.Critical
                icona = MessageBoxIcon.Error
            Case MsgBoxStyle.Exclamation
                icona = MessageBoxIcon.Exclamation
            Case MsgBoxStyle.Information
                icona = MessageBoxIcon.Information
            Case MsgBoxStyle.Question
                icona = MessageBoxIcon.Question
        End Select

        ' OkOnly is zero, so it is tested by equality; any style that matches neither bit test
        ' below keeps the zero button value, which is OK.
        If style = MsgBoxStyle.OkOnly Then
            buttons = buttons Or MessageBoxButtons.OK
            defaultbutton = MessageBoxDefaultButton.Button1
        End If

        If (style And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            buttons = buttons Or MessageBoxButtons.YesNo
            If (style And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = MessageBoxDefaultButton.Button2
            Else
                defaultbutton = MessageBoxDefaultButton.Button1
            End If
        End If

        ' YesNoCancel is 3 and YesNo is 4, so their bit tests do not overlap for those two styles.
        ' The default button comes from the DefaultButton2 (256) and DefaultButton3 (512) bits,
        ' and Button1 is used otherwise.
        If (style And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            buttons = buttons Or MessageBoxButtons.YesNoCancel
            If (style And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = MessageBoxDefaultButton.Button2
            ElseIf (style And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                defaultbutton = MessageBoxDefaultButton.Button3
            Else
                defaultbutton = MessageBoxDefaultButton.Button1
            End If
        End If

        Dim dig As DialogResult = MessageBox.Show(New WindowWrapper(parent.Handle), message, title, buttons, icona, defaultbutton)
        ' Only Cancel, No, Yes and OK map directly; any other dialog result is reported as Cancel.
        Select Case dig
            Case DialogResult.Cancel
                Retvalue = MsgBoxResult.Cancel
            Case DialogResult.No
                Retvalue = MsgBoxResult.No
            Case DialogResult.Yes
                Retvalue = MsgBoxResult.Yes
            Case DialogResult.OK
                Retvalue = MsgBoxResult.Ok
            Case Else
                Retvalue = MsgBoxResult.Cancel
        End Select
        parent.Dispose()
        Return Retvalue
    End Function
    ''' <summary>
    ''' Builds a DotNetBar TaskDialogInfo from MsgBoxStyle values using the same style tests as
    ''' MsgBoxEx, with buttons combined as flags. The default button is Yes unless DefaultButton2 or
    ''' DefaultButton3 selects No or Cancel, and an OkOnly style uses OK. An icon style outside the
    ''' four cases leaves the icon at zero.
    ''' </summary>
    Private Function MsgBoxInfoEx(header As String, style As MsgBoxStyle, iconStyle As MsgBoxStyle, title As String) As TaskDialogInfo

        Dim icona As eTaskDialogIcon
        Dim buttons, defaultbutton As eTaskDialogButton
        Select Case iconStyle
            Case MsgBoxStyle.Critical
                icona = CType(18, eTaskDialogIcon)
            Case MsgBoxStyle.Exclamation
                icona = CType(7, eTaskDialogIcon)
            Case MsgBoxStyle.Information
                icona = CType(11, eTaskDialogIcon)
            Case MsgBoxStyle.Question
                icona = CType(0, eTaskDialogIcon)
        End Select

        If style = MsgBoxStyle.OkOnly Then
            buttons = buttons Or eTaskDialogButton.OK
            defaultbutton = eTaskDialogButton.OK
        End If
        If (style And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            buttons = buttons Or eTaskDialogButton.Yes
            buttons = buttons Or eTaskDialogButton.No
            If (style And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = eTaskDialogButton.No
            Else
                defaultbutton = eTaskDialogButton.Yes
            End If
        End If
        If (style And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            buttons = buttons Or eTaskDialogButton.Yes
            buttons = buttons Or eTaskDialogButton.No
            buttons = buttons Or eTaskDialogButton.Cancel
            If (style And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                defaultbutton = eTaskDialogButton.No
            ElseIf (style And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                defaultbutton = eTaskDialogButton.Cancel
            Else
                defaultbutton = eTaskDialogButton.Yes
            End If
        End If
        Return New TaskDialogInfo(title, icona, header, "", buttons, defaultbutton)
    End Function


End Module
