' A user control, hidden at first, shows a title, a value and an auxiliary text in three text
' controls, and outside code places, sizes, shows and styles each one through its own setter. Each
' setter writes only when the new value differs from the current one. All three boxes share the
' same behaviour: entering or double-clicking moves the caret to the end, gaining focus hides the
' caret, and the mouse wheel stores its delta in ActiveTabIndex. The value text is set through
' MyValueText, which keeps the plain string and shows it with a trailing space.
Imports CalneZa.FontModule
Imports MelriZaCommon

Namespace MelriZa
Public Class Controllo_tipo_misura
    Public CtrlWinKey As String
    Public comando_image_index, Comandi_image_type As Byte
    Public CommandIndex As Integer = 3


    ''' <summary>
    ''' InitializeComponent must run first because the designer creates MyTitle, MyValue and
    ''' MyAuxiliaryText there. The two image fields then start at 255, the largest Byte value, and
    ''' the control stays hidden until a caller sets Visible.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Comandi_image_type = 255
        comando_image_index = 255
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Select starts at the end of the text and the length past the end is clamped, so the caret
    ''' sits after the last character with nothing selected. For "Peso" the caret lands at position
    ''' 4.
    ''' </summary>
    Private Sub MyTitle_Enter(sender As Object, e As EventArgs) Handles MyTitle.Enter
        Dim LenTitle As Integer = MyTitle.Text.Length
        MyTitle.Select(LenTitle, LenTitle)
    End Sub

    ''' <summary>
    ''' A double-click would normally select a word, so the caret is moved back to the end of the
    ''' text.
    ''' </summary>
    Private Sub MyTitle_DoubleClick(sender As Object, e As EventArgs) Handles MyTitle.DoubleClick
        Dim LenTitle As Integer = MyTitle.Text.Length
        MyTitle.Select(LenTitle, LenTitle)
    End Sub

    Private Sub MyValue_Enter(sender As Object, e As EventArgs) Handles MyValue.Enter
        Dim LenValue As Integer = MyValue.Text.Length
        MyValue.Select(LenValue, LenValue)
    End Sub

    Private Sub MyValue_DoubleClick(sender As Object, e As EventArgs) Handles MyValue.DoubleClick
        Dim LenValue As Integer = MyValue.Text.Length
        MyValue.Select(LenValue, LenValue)
    End Sub

    Private Sub MyAuxiliaryText_Enter(sender As Object, e As EventArgs) Handles MyAuxiliaryText.Enter
        Dim LenTitle As Integer = MyAuxiliaryText.Text.Length
        MyAuxiliaryText.Select(LenTitle, LenTitle)
    End Sub

    Private Sub MyAuxiliaryText_DoubleClick(sender As Object, e As EventArgs) Handles MyAuxiliaryText.DoubleClick
        Dim LenTitle As Integer = MyAuxiliaryText.Text.Length
        MyAuxiliaryText.Select(LenTitle, LenTitle)
    End Sub

    ''' <summary>
    ''' Holds the value exactly as the caller passed it, without the display space, so the getter
    ''' returns what was set.
    ''' </summary>
    Private mValueText As String
    Public Property MyValueText As String
        Get
            Return mValueText
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting ""
            ' while the field is still Nothing changes nothing. Setting "12.5" stores "12.5" and
            ' shows "12.5 ", and setting it again does nothing.
            If mValueText <> value Then
                mValueText = value
                MyValue.Text = value & " "
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each GotFocus handler passes the focused box's window handle to HideCaret, so no caret
    ''' blinks there while the Enter handlers still move it to the end.
    ''' </summary>
    Private Sub MyAuxiliaryText_GotFocus(sender As Object, e As EventArgs) Handles MyAuxiliaryText.GotFocus
        HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    Private Sub MyValue_GotFocus(sender As Object, e As EventArgs) Handles MyValue.GotFocus
        HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    Private Sub MyTitle_GotFocus(sender As Object, e As EventArgs) Handles MyTitle.GotFocus
        HideCaret(CInt(CType(sender, Control).Handle))
    End Sub

    ''' <summary>
    ''' The three boxes and the control itself all write the same e.Delta, typically +120 or -120
    ''' per notch, so the result does not depend on which child is under the pointer.
    ''' </summary>
    Private Sub MyAuxiliaryText_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyAuxiliaryText.MouseWheel
        ActiveTabIndex = e.Delta
    End Sub

    Private Sub MyValue_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyValue.MouseWheel
        ActiveTabIndex = e.Delta
    End Sub

    Private Sub MyTitle_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyTitle.MouseWheel
        ActiveTabIndex = e.Delta
    End Sub

    Private Sub Controllo_tipo_misura_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyBase.MouseWheel
        ActiveTabIndex = e.Delta
    End Sub
#Region " Set Value Proprieties "
    ''' <summary>
    ''' Every setter in this region compares before assigning, so calling it on each layout pass
    ''' with unchanged values causes no resize, move or redraw.
    ''' </summary>
    Public Sub ControlWidth(WidthParam As Integer)
        If Me.Width <> WidthParam Then Me.Width = WidthParam
    End Sub
    Public Sub ControlHeight(HeightParam As Integer)
        If Me.Height <> HeightParam Then Me.Height = HeightParam
    End Sub
    Public Sub ControlTop(TopParam As Integer)
        If Me.Top <> TopParam Then Me.Top = TopParam
    End Sub
    Public Sub ControlLeft(LeftParam As Integer)
        If Me.Left <> LeftParam Then Me.Left = LeftParam
    End Sub
    Public Sub MyTitleVisible(VisibleParam As Boolean)
        If MyTitle.Visible <> VisibleParam Then MyTitle.Visible = VisibleParam
    End Sub
    Public Sub MyTitleText(TextParam As String)
        If MyTitle.Text <> TextParam Then MyTitle.Text = TextParam
    End Sub
    Public Sub MyTitleWidth(WidthParam As Integer)
        If MyTitle.Width <> WidthParam Then MyTitle.Width = WidthParam
    End Sub
    Public Sub MyTitleHeight(HeightParam As Integer)
        If MyTitle.Height <> HeightParam Then MyTitle.Height = HeightParam
    End Sub
    Public Sub MyTitleTop(TopParam As Integer)
        If MyTitle.Top <> TopParam Then MyTitle.Top = TopParam
    End Sub
    Public Sub MyTitleLeft(LeftParam As Integer)
        If MyTitle.Left <> LeftParam Then MyTitle.Left = LeftParam
    End Sub
    ''' <summary>
    ''' Font_Is_Identical decides whether the fonts match, and only when they differ is the result
    ''' of FontCopy assigned instead of the caller's Font object.
    ''' </summary>
    Public Sub MyTitleFont(ByVal FontParam As Font)
        If Not DialogService.MessageBoxHelper.Font_Is_Identical(MyTitle.Font, FontParam) Then MyTitle.Font = FontCopy(FontParam)
    End Sub

    Public Sub MyValueVisible(VisibleParam As Boolean)
        If MyValue.Visible <> VisibleParam Then MyValue.Visible = VisibleParam
    End Sub
    Public Sub MyValueWidth(WidthParam As Integer)
        If MyValue.Width <> WidthParam Then MyValue.Width = WidthParam
    End Sub
    Public Sub MyValueHeight(HeightParam As Integer)
        If MyValue.Height <> HeightParam Then MyValue.Height = HeightParam
    End Sub
    Public Sub MyValueTop(TopParam As Integer)
        If MyValue.Top <> TopParam Then MyValue.Top = TopParam
    End Sub
    Public Sub MyValueLeft(LeftParam As Integer)
        If MyValue.Left <> LeftParam Then MyValue.Left = LeftParam
    End Sub
    Public Sub MyValueFont(ByVal FontParam As Font)
        If Not DialogService.MessageBoxHelper.Font_Is_Identical(MyValue.Font, FontParam) Then MyValue.Font = FontCopy(FontParam)
    End Sub

    Public Sub MyAuxiliaryTextVisible(VisibleParam As Boolean)
        If MyAuxiliaryText.Visible <> VisibleParam Then MyAuxiliaryText.Visible = VisibleParam
    End Sub
    ''' <summary>
    ''' Unlike the value box, the title and auxiliary texts are shown exactly as given, with no
    ''' trailing space.
    ''' </summary>
    Public Sub MyAuxiliaryTextText(TextParam As String)
        If MyAuxiliaryText.Text <> TextParam Then MyAuxiliaryText.Text = TextParam
    End Sub
    Public Sub MyAuxiliaryTextWidth(WidthParam As Integer)
        If MyAuxiliaryText.Width <> WidthParam Then MyAuxiliaryText.Width = WidthParam
    End Sub
    Public Sub MyAuxiliaryTextHeight(HeightParam As Integer)
        If MyAuxiliaryText.Height <> HeightParam Then MyAuxiliaryText.Height = HeightParam
    End Sub
    Public Sub MyAuxiliaryTextTop(TopParam As Integer)
        If MyAuxiliaryText.Top <> TopParam Then MyAuxiliaryText.Top = TopParam
    End Sub
    Public Sub MyAuxiliaryTextLeft(LeftParam As Integer)
        If MyAuxiliaryText.Left <> LeftParam Then MyAuxiliaryText.Left = LeftParam
    End Sub
    Public Sub MyAuxiliaryTextFont(ByVal FontParam As Font)
        If Not DialogService.MessageBoxHelper.Font_Is_Identical(MyAuxiliaryText.Font, FontParam) Then MyAuxiliaryText.Font = FontCopy(FontParam)
    End Sub
#End Region
'====================================================================================
End Class
End Namespace
