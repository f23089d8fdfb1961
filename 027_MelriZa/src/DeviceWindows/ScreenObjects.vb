' Manages one device window that is hosted in one of two ways: as a child form, which is cast to
' ChildForm_NATIVE or ChildForm_METRO depending on AppearanceSettings.MetroModeEnabled, or as a
' ScreenContent panel docked in a tab container. Most methods choose between the two by checking
' whether ChildForm is Nothing. The FormManager module holds global editing state and shows or
' hides frmProperties for the selected window. ShowProperties records whether the splitter was
' selected, and HideProperties reads that flag later to refresh the ribbon exactly once.
Imports TalvaLor, DorroLio
Imports CalneZa
Imports MelriZa
Imports Appearance
Imports AppContext
Imports Common
Imports ControlValidation
Imports FormManagement

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' OnScrollValueChanged discards every entry of PendingUpdates.
    ''' </summary>
    Public Structure PendingUpdate
        Dim ItemName As String
        Dim ItemIndex As Integer
    End Structure

    Public Delegate Sub TextMessageHandler(ByVal testo As String)
    Public Delegate Sub BarActivatedHandler(ByVal b As DevComponents.DotNetBar.Bar)

    Public Structure LabelIndexPair
        Dim FileName As String
        Dim UseCount As Integer
    End Structure

    Private Structure EdgeOffsets
        Dim Left2 As Integer
        Dim Top2 As Integer
        Dim Right2 As Integer
        Dim Bottom2 As Integer
    End Structure

    Private Structure Margins
        Dim MarginLeft As Integer
        Dim MarginTop As Integer
        Dim MarginRight As Integer
        Dim MarginBottom As Integer
    End Structure

    ''' <summary>
    ''' When True, SetMoveHandleVisible also brings the move button to the front, whatever
    ''' visibility it was given.
    ''' </summary>
    Private StoredVisible As Boolean
    ''' <summary>
    ''' CloseWindow invokes this with the document bar that holds this window's docked panel. It
    ''' never invokes it for child-form windows.
    ''' </summary>
    Private _barActivatedCallback As BarActivatedHandler

    Public WindowIndex As Short

    ''' <summary>
    ''' Typed as Object so it can hold either form type. Every use casts it according to
    ''' MetroModeEnabled, and Nothing means the window is docked.
    ''' </summary>
    Public ChildForm As Object
    Private FallbackPanel As ScreenContent
    Public PendingUpdates As List(Of PendingUpdate)

    ''' <summary>
    ''' Set by OnRightMouseDown to the click point before the context menu is shown.
    ''' </summary>
    Private PopupX As Integer
    Private PopupY As Integer
    Private _actionButton As Button

    Public _captionText As String
    Public WindowIcon As Icon

    ''' <summary>
    ''' Returns WithDoNotHide unless the arrangement type is 1 or the caption is empty. For example,
    ''' arrangement 0 with caption "Scope" gives WithDoNotHide, and the same arrangement with
    ''' caption "" gives WithoDifferenzaContesto.
    ''' </summary>
    Public Function GetDisplayMode() As WindowManager.Compact
        Dim tValore As WindowManager.Compact = WindowManager.Compact.WithDoNotHide
        If AppState.WindowArrangementType = 1 Or _captionText = "" Then tValore = WindowManager.Compact.WithoDifferenzaContesto
        Return tValore
    End Function
    ''' <summary>
    ''' A single Resize event is forwarded as a begin followed by an end, so this window's layout
    ''' sees a complete resize cycle.
    ''' </summary>
    Private Sub OnScreenResize(ByVal b As Object, ByVal e As EventArgs)
        AppState.WindowLayouts(WindowIndex).OnResizeBegin(b, e)
        AppState.WindowLayouts(WindowIndex).OnResizeEnd(b, e)
    End Sub
    ''' <summary>
    ''' Attempts a capture only when RibbonMode is 1, and the bitmap comes back through the ByRef
    ''' parameter. Exceptions are logged and turned into False, so callers see only success or
    ''' failure.
    ''' </summary>
    Private Function TryCaptureControl(ByVal b As Control, ByRef e As Bitmap) As Boolean
        If WindowManager.RibbonMode = 1 Then
            Try
                Return WindowManager.GetFormFromEstern(b, e, WindowManager.gdImage)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Return False
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Refreshes the layout first, then drops the selected window and the queued updates before
    ''' RebuildSelection(3, False) builds the selection again from a clean state.
    ''' </summary>
    Public Sub OnScrollValueChanged(ByVal b As Object, ByVal e As EventArgs)
        RefreshLayout(True)
        FormManager.SelectedWindow = Nothing
        PendingUpdates.Clear()
        RebuildSelection(3, False)
    End Sub

    ''' <summary>
    ''' A child form is simply closed. A docked window is not closed here: its bar is looked up and
    ''' handed to _barActivatedCallback. If no bar matches, or no callback is set, nothing happens.
    ''' </summary>
    Public Sub CloseWindow()
        If Not ChildForm Is Nothing Then
            If Not AppearanceSettings.MetroModeEnabled Then
                CType(ChildForm, ChildForm_NATIVE).Close()
            Else
                CType(ChildForm, ChildForm_METRO).Close()
            End If
        ElseIf Not FallbackPanel Is Nothing Then
            Dim tBar As DevComponents.DotNetBar.Bar = Nothing
            ' Exit For leaves only the innermost item loop, so the search goes on through the
            ' remaining bars and containers, and the last matching bar found is the one passed on.
            For Each tUCC As UserControlTabContainer In AppState.TabContainers
                For Each b1 As DevComponents.DotNetBar.Bar In tUCC.GetDockManager().Bars
                    If b1.DockSide = DevComponents.DotNetBar.eDockSide.Document Then
                        For Each b2 As DevComponents.DotNetBar.BaseItem In b1.Items
                            ' Every item of a document-side bar must be a DockContainerItem whose
                            ' Control is a ScreenContent, because this cast sits outside the Try.
                            Dim tWin As Integer = CType(CType(b2, DevComponents.DotNetBar.DockContainerItem).Control, ScreenContent).GetwindowIndex
                            If tWin = WindowIndex Then
                                Try
                                    tBar = b1
                                    Exit For
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        Next
                    End If
                Next
            Next
            If Not tBar Is Nothing AndAlso Not _barActivatedCallback Is Nothing Then _barActivatedCallback(tBar)
        End If
    End Sub

    ''' <summary>
    ''' Both branches remove the same set of Screen handlers. The form branch also removes the
    ''' form-level handlers, while the docked branch removes the scrollbar, resize and panel-click
    ''' handlers instead.
    ''' </summary>
    Public Sub DetachEvents()
        If Not ChildForm Is Nothing Then
            RemoveHandler Screen.DoubleClick, AddressOf OnRepaintRequested
            RemoveHandler Screen.Paint, AddressOf OnPaintStripChart
            RemoveHandler Screen.MouseDown, AddressOf OnMouseDown
            RemoveHandler Screen.MouseUp, AddressOf OnMouseUp
            RemoveHandler Screen.MouseMove, AddressOf OnMouseMove
            RemoveHandler Screen.MouseWheel, AddressOf OnMouseWheel
            RemoveHandler Screen.KeyDownPre, AddressOf OnChildKeyDown
            RemoveHandler Screen.KeyUpPre, AddressOf IgnoreKeyDown
            RemoveHandler Screen.KeyDown, AddressOf OnChildKeyDown
            RemoveHandler Screen.KeyUp, AddressOf IgnoreKeyDown
            RemoveHandler Screen.MouseHover, AddressOf OnDisplayModeCheck
            ' The cast must match the form type the window was created with, so MetroModeEnabled
            ' must not have changed since then; otherwise the cast throws.
            If Not AppearanceSettings.MetroModeEnabled Then
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf IgnoreKeyDown
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf OnChildKeyDown

                RemoveHandler CType(ChildForm, ChildForm_NATIVE).ResizeBegin, AddressOf OnResizeBegin
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).ResizeEnd, AddressOf OnResizeEnd
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Click, AddressOf OnWindowClick
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Activated, AddressOf SelectWindowOnClick
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf OnWindowDeactivate
            Else
                RemoveHandler CType(ChildForm, ChildForm_METRO).KeyUp, AddressOf IgnoreKeyDown
                RemoveHandler CType(ChildForm, ChildForm_METRO).KeyDown, AddressOf OnChildKeyDown
                RemoveHandler CType(ChildForm, ChildForm_METRO).ResizeBegin, AddressOf OnResizeBegin
                RemoveHandler CType(ChildForm, ChildForm_METRO).ResizeEnd, AddressOf OnResizeEnd
                RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Click, AddressOf OnWindowClick
                RemoveHandler DirectCast(ChildForm, ChildForm_METRO).FormClosing, AddressOf OnFormClosing
                RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Activated, AddressOf SelectWindowOnClick
                RemoveHandler DirectCast(ChildForm, ChildForm_METRO).Deactivate, AddressOf OnWindowDeactivate
            End If
        Else
            RemoveHandler Screen.DoubleClick, AddressOf OnRepaintRequested
            RemoveHandler Screen.Paint, AddressOf OnPaintStripChart
            RemoveHandler Screen.MouseDown, AddressOf OnMouseDown
            RemoveHandler Screen.MouseUp, AddressOf OnMouseUp
            RemoveHandler Screen.MouseMove, AddressOf OnMouseMove
            RemoveHandler Screen.MouseWheel, AddressOf OnMouseWheel
            RemoveHandler Screen.KeyDownPre, AddressOf OnChildKeyDown
            RemoveHandler Screen.KeyUpPre, AddressOf IgnoreKeyDown

            RemoveHandler Screen.KeyDown, AddressOf OnChildKeyDown
            RemoveHandler Screen.KeyUp, AddressOf IgnoreKeyDown
            RemoveHandler Screen.MouseHover, AddressOf OnDisplayModeCheck

            ' Looks the scrollbar up by its control name, so a control named "VScrollBarO" must
            ' exist on Screen.
            RemoveHandler CType(Screen.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
            RemoveHandler Screen.Resize, AddressOf OnScreenResize

            RemoveHandler DirectCast(FallbackPanel, ScreenContent).Click, AddressOf OnWindowClick
        End If
    End Sub

    ''' <summary>
    ''' The form branch takes the form from AppContext.ChildForms(WindowIndex) rather than from
    ''' ChildForm. The docked branch finds the workspace by caption, resets the bar's back colour to
    ''' SystemColors.Control, then sets and refreshes the dock item's icon. Any failure there is
    ''' only logged.
    ''' </summary>
    Public Sub ApplyWindowIcon()
        If Not ChildForm Is Nothing Then
            If Not AppearanceSettings.MetroModeEnabled Then
                CType(AppContext2.AppContext.ChildForms(WindowIndex), ChildForm_NATIVE).Icon = WindowIcon
            Else
                CType(AppContext2.AppContext.ChildForms(WindowIndex), ChildForm_METRO).Icon = WindowIcon
            End If
        Else
            Try
                Dim tTabPageWorkspace As UserControlTabContainer = WindowManager.GetTabPageWorkspace(_captionText)
                If Not tTabPageWorkspace Is Nothing Then
                    Dim tBackColor As Drawing.Color
                    Dim tBar As DevComponents.DotNetBar.Bar
                    Dim tItem As DevComponents.DotNetBar.DockContainerItem

                    tBar = tTabPageWorkspace.GetBarFromWindowIndex(WindowIndex)
                    tBackColor = tBar.BackColor
                    If tBackColor <> System.Drawing.SystemColors.Control Then tBar.BackColor = System.Drawing.SystemColors.Control
                    tItem = tTabPageWorkspace.GetDockItemFromWindowIndex(WindowIndex)
                    tItem.Icon = WindowIcon
                    tItem.Refresh()
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only right clicks are handled, and the menu is rebuilt before it is shown so that it
    ''' reflects the current state.
    ''' </summary>
    Public Sub OnRightMouseDown(ByVal b As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            PopupX = e.X
            PopupY = e.Y
            RefreshContextMenu()
            ShowContextMenu(e.X, e.Y)
        End If
    End Sub
    ''' <summary>
    ''' CLng rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private Function RoundToLong(ByVal b As Double) As Long
        Return CLng(b)
    End Function

    ''' <summary>
    ''' Hiding shrinks the button to 1×1 and clears its image instead of changing Visible, which
    ''' SetMoveHandleVisible controls on its own.
    ''' </summary>
    Public Sub ShowMoveHandle(ByVal b As Boolean)
        If b Then
            _actionButton.Width = 22
            _actionButton.Height = 22
            _actionButton.Image = My.Resources.move6
            _actionButton.BringToFront()
        Else
            _actionButton.Image = Nothing
            _actionButton.Width = 1
            _actionButton.Height = 1
        End If
    End Sub

    Public Sub SetMoveHandleVisible(ByVal b As Boolean)
        _actionButton.Visible = b
        If StoredVisible Then _actionButton.BringToFront()
    End Sub

    ''' <summary>
    ''' Does nothing if no colour can be read from the current selection. While the dialog is open,
    ''' OnColorPickerChanged applies each change as a live preview. OK keeps the chosen colour, and
    ''' any other result puts the original colour back.
    ''' </summary>
    Public Sub PickColor()
        Dim tRGB As System.Drawing.Color
        Dim ret As Boolean = TryReadSelectedColor(tRGB)
        If Not ret Then Exit Sub
        Dim frm As New ColorPicker.cp(AppContext2.AppContext.DBL, AppState.LanguageCode, 200) With {.StartPosition = FormStartPosition.CenterScreen, .HeaderText = CalneZa.EvneZa.GetMenuItem(AppContext2.AppContext.DBL, "frmColorPicker", AppState.LanguageCode, "WINNAME")}
        frm.DialogLabel = ""
        frm.RGB = tRGB
        ' The handler is removed right after the modal dialog returns, so it only ever sees
        ' changes made during this call.
        AddHandler frm.ColorPickerChanged, AddressOf OnColorPickerChanged
        frm.ShowDialog(MainForm)
        RemoveHandler frm.ColorPickerChanged, AddressOf OnColorPickerChanged
        If frm.DialogResult = DialogResult.OK Then
            ApplySelectedColor(frm.RGB)
        Else
            ApplySelectedColor(tRGB)
        End If
        frm.Dispose()
    End Sub
    Private Sub OnColorPickerChanged(ByVal b As System.Drawing.Color, ByVal e As System.Drawing.Color)
        ApplySelectedColor(b)
    End Sub

    ''' <summary>
    ''' The next write is processed only while this window's EditFreedomFlag is set.
    ''' </summary>
    Public Sub OnEditFlagCheck(ByVal b As Object, ByVal e As EventArgs)
        If AppState.typeFin(WindowIndex).EditFreedomFlag Then ProcessNextWrite()
    End Sub

    ''' <summary>
    ''' Recounts from zero each time. For example, if window 2 has three controls and two of them
    ''' are CtrlAggiornabile, QuantitaOggettiFinestra for window 2 becomes 2 before the global
    ''' counts are refreshed.
    ''' </summary>
    Public Sub CountUpdatableControls(ByVal b As Short)
        AppState.typeFin(b).QuantitaOggettiFinestra = 0
        For Each tCtrlWin As CtrlWinClass In AppState.WindowControls
            If tCtrlWin.windowindex = b Then
                If tCtrlWin.CtrlAggiornabile Then
                    AppState.typeFin(b).QuantitaOggettiFinestra += 1
                End If
            End If
        Next
        WindowManager.RefreshObjectCounts()
    End Sub

End Class
End Namespace

Namespace FormManagement
Module FormManager

    ''' <summary>
    ''' Copied from BitMaskHelper.SplitterSelected in ShowProperties. HideProperties refreshes the
    ''' ribbon when this is set, then clears it.
    ''' </summary>
    Private _splitterWasSelected As Boolean

    Public IsLocked As Boolean
    Public SelectedWindow As CtrlWinClass
    ''' <summary>
    ''' In Visual Basic, New Boolean(10) {} holds 11 elements, indexed 0 to 10. The other arrays
    ''' follow the same rule.
    ''' </summary>
    Public ButtonStates() As Boolean = New Boolean(10) {}
    Public MenuStates() As Boolean = New Boolean(15) {}
    Public GridStates() As Boolean = New Boolean(13) {}
    Public PanelStates() As Boolean = New Boolean(8) {}
    Public TabStates() As Boolean = New Boolean(10) {}
    Public ListStates() As Boolean = New Boolean(13) {}
    Public DialogStates() As Boolean = New Boolean(5) {}


    ''' <summary>
    ''' A negative b means the window is resolved through CollegaFrmProperties. The form is shown
    ''' only if the window is valid, not frozen and has at least one selected control, with no menu
    ''' strip selected and no structure mode. When EditFreedomFlag is set it returns False without
    ''' hiding anything. Every other failing case hides an already visible properties form.
    ''' </summary>
    Function ShowProperties(Optional ByVal b As Integer = -1, Optional ByVal e As String = "") As Boolean
        _splitterWasSelected = BitMaskHelper.SplitterSelected
        If BitMaskHelper.SplitterSelected Then
            If BitMaskHelper.MenuRibbonEnabled = 1 Then AddressResolver.AddressResolver.RefreshRibbon()
        End If

        If b < 0 Then b = WindowManager.CollegaFrmProperties()
        If b >= 0 AndAlso Not AppState.typeFin(b).Frozen AndAlso AppState.WindowLayouts(b).CountSelectedControls() >= 1 _
            AndAlso Not WindowManager.CtMenuStrip_Selected AndAlso Not WindowManager.IsStruttura Then

            If AppState.typeFin(b).EditFreedomFlag Then Return False
            AppState.PropertiesVisible = True
            frmProperties.Show()

            Dim tAlreadySelect As Boolean = False
            If e <> "" Then
                If frmProperties.Prop.TabPages(frmProperties.Prop.SelectedIndex).Name <> e Then

                    ' The loop does not stop at the first match, so if several tabs share the name
                    ' e, the last one is selected.
                    For t As Integer = 0 To frmProperties.Prop.TabPages.Count - 1
                        Dim tt As TabPage = frmProperties.Prop.TabPages(t)
                        If tt.Name = e Then
                            frmProperties.Prop.SelectedIndex = t
                            tAlreadySelect = True
                        End If

                    Next
                End If

            End If
            ' Reached when no tab was switched, including when e is empty. It records the first
            ' tab's name as the selected property tab.
            If Not tAlreadySelect Then AppState.SelectedPropertyTab = frmProperties.Prop.TabPages(0).Name

            frmProperties.RisistemaColonne()

            frmProperties.ResetVariabili()
            frmProperties.AbilitaTimer()
            WindowManager.RiportaCallEsterniAlPosto()

            Return True
        End If

        If AppState.PropertiesVisible Then HideProperties(True)
        Return False
    End Function

    ''' <summary>
    ''' Acts only when an open form has the same name as frmProperties.
    ''' </summary>
    Sub RemoveProperties()
        Dim f As Boolean = False
        For Each tForm As Form In My.Application.OpenForms
            If tForm.Name = frmProperties.Name Then
                f = True
                Exit For
            End If
        Next
        If f Then frmProperties.EliminaContenitoriProperty()
    End Sub


    ''' <summary>
    ''' The visible flag is cleared before anything else. The form itself is touched only if it is
    ''' currently open.
    ''' </summary>
    Sub HideProperties(ByVal b As Boolean)
        AppState.PropertiesVisible = False
        Dim f As Boolean = False
        For Each tForm As Form In My.Application.OpenForms
            If tForm.Name = frmProperties.Name Then
                f = True
                Exit For
            End If
        Next

        If f Then
            frmProperties.Visible = False
            frmProperties.Pialla()
            frmProperties.DisabilitaTimer()
        End If

        'Setta e resetta tutte l variabili per l'edit degli oggetti attivo
        WindowManager.EliminaDatiOggettiSelezionati()

        'Riporta eventuali call esterni al posto di origine
        If b Then WindowManager.RiportaCallEsterniAlPosto()
        If _splitterWasSelected Then
            _splitterWasSelected = False
            If BitMaskHelper.MenuRibbonEnabled = 1 Then AddressResolver.AddressResolver.RefreshRibbon()
        End If

    End Sub

    ''' <summary>
    ''' 0 gives "", and 1 to 9 give the bare digit: Str(7) is " 7" and Trim removes the sign space.
    ''' Every other value, including 10 and negatives, gives "?".
    ''' </summary>
    Public Function FormatDigit(ByVal b As Integer) As String

        Select Case b
            Case 0
                Return ""

            Case 1 To 9
                Return Trim(Str(b))

            Case Else
                Return "?"

        End Select

    End Function
End Module
End Namespace
