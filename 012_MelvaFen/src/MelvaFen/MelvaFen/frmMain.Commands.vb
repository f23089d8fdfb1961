' Ribbon commands of frmMain that act on the RichTextBox of the active frmDocument. Each edit,
' style, paragraph and colour handler gets the box through ActiveText and does nothing when no
' note is active. Style and paragraph handlers then call the document's
' UpdateSelectionCommandsState, which calls back into ShowSelectionState to refresh the ribbon.
' While ShowSelectionState fills the font lists, _isUpdating stops OnFontChanged from applying
' those values to the text. ribbonBar1 to ribbonBar4 are enabled only while an MDI child is
' active.
Imports System.IO
Imports DevComponents.DotNetBar
Imports Ect.Startup

Namespace MelvaFen.MelvaFen
Partial Public Class frmMain

    ''' <summary>
    ''' Fills the font list with the installed families.
    ''' </summary>
    Private Sub InitializeForm()
        For Each family As FontFamily In FontFamily.Families
            comboFont.Items.Add(family.Name)
        Next
    End Sub

    ''' <summary>
    ''' Nothing when no child is active or the active child is not a frmDocument; every handler that
    ''' uses it checks for this first.
    ''' </summary>
    Private ReadOnly Property ActiveText As RichTextBox
        Get
            Dim doc As frmDocument = TryCast(Me.ActiveMdiChild, frmDocument)
            If doc Is Nothing Then Return Nothing
            Return doc.richTextBox1
        End Get
    End Property

    ''' <summary>
    ''' Runs when a form is added to or removed from the MDI client, so the save commands and ribbon
    ''' groups follow the number of open notes.
    ''' </summary>
    Private Sub OnMdiClientControlsChanged(ByVal sender As Object, ByVal e As ControlEventArgs)
        UpdateSaveCommands()
        aggiornaGestionePittura()
    End Sub

    ''' <summary>
    ''' The editing and formatting groups work only while a document is open.
    ''' </summary>
    Private Sub aggiornaGestionePittura()
        Dim aperto As Boolean = Me.ActiveMdiChild IsNot Nothing
        ribbonBar1.Enabled = aperto
        ribbonBar2.Enabled = aperto
        ribbonBar3.Enabled = aperto
        ribbonBar4.Enabled = aperto
    End Sub

    ''' <summary>
    ''' Called by the active document when its selection changes; _isUpdating keeps the font lists
    ''' from applying the values they are shown.
    ''' </summary>
    Friend Sub ShowSelectionState(ByVal f As Font, ByVal alignment As HorizontalAlignment, ByVal bullet As Boolean)
        _isUpdating = True
        buttonFontBold.Checked = f.Bold
        buttonFontItalic.Checked = f.Italic
        buttonFontUnderline.Checked = f.Underline
        buttonFontStrike.Checked = f.Strikeout
        buttonAlignLeft1.Checked = alignment = HorizontalAlignment.Left
        buttonAlignCenter.Checked = alignment = HorizontalAlignment.Center
        buttonAlignRight.Checked = alignment = HorizontalAlignment.Right
        buttonBulletedList.Checked = bullet
        comboFont.SelectedItem = f.FontFamily.Name
        ' CInt rounds halves to even, so a 10.5-point font is shown as "10" and an 11.5-point font
        ' as "12".
        comboFontSize.SelectedItem = CStr(CInt(f.SizeInPoints))
        _isUpdating = False
    End Sub

    Private Sub OnNewExecuted(ByVal sender As Object, ByVal e As EventArgs) Handles AppCommandNew.Executed
        Dim doc As New frmDocument()
        doc.MdiParent = Me
        doc.Show()
    End Sub

    Private Sub OnOpenExecuted(ByVal sender As Object, ByVal e As EventArgs) Handles AppCommandOpen.Executed
        If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
        Dim doc As New frmDocument()
        doc.Text = Path.GetFileNameWithoutExtension(OpenFileDialog1.FileName)
        doc.MdiParent = Me
        doc.Show()
        ' The form is shown before the file loads. The load raises TextChanged, and OpenFile then
        ' sets DocumentChanged back to False, so a freshly opened note counts as unchanged.
        doc.OpenFile(OpenFileDialog1.FileName)
        doc.UpdateSelectionCommandsState()
    End Sub

    Private Sub OnSaveExecuted(ByVal sender As Object, ByVal e As EventArgs) Handles AppCommandSave.Executed
        Dim doc As frmDocument = TryCast(Me.ActiveMdiChild, frmDocument)
        If doc IsNot Nothing Then SaveDocument(doc)
    End Sub

    Private Sub OnSaveAsExecuted(ByVal sender As Object, ByVal e As EventArgs) Handles AppCommandSaveAs.Executed
        Dim doc As frmDocument = TryCast(Me.ActiveMdiChild, frmDocument)
        If doc Is Nothing OrElse SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then Return
        ' FileName is changed before saving, so later Save commands write to the new path.
        doc.FileName = SaveFileDialog1.FileName
        doc.SaveFile()
    End Sub

    Private Sub OnAboutClick(ByVal sender As Object, ByVal e As EventArgs) Handles aboutBox.Click
        SessionState.AboutForm.ShowDialog(Me)
    End Sub

    Private Sub OnFindClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFind.Click
        ' The box starts with the button's CommandParameter; an empty answer searches nothing.
        Dim testo As String = InputBox(buttonFind.Text, buttonFind.Text, CStr(buttonFind.CommandParameter))
        If testo <> "" Then SearchActiveDocument(testo)
    End Sub

    Private Sub OnEditClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonUndo.Click, buttonRedo.Click, buttonCut.Click, buttonCopy.Click, buttonPaste.Click, MenuContestualeCut.Click, MenuContestualeCopy.Click, MenuContestualePaste.Click, MenuContestualeSelectAll.Click
        Dim rtb As RichTextBox = ActiveText
        If rtb Is Nothing Then Return
        If sender Is buttonUndo Then
            rtb.Undo()
        ElseIf sender Is buttonRedo Then
            rtb.Redo()
        ElseIf sender Is buttonCut OrElse sender Is MenuContestualeCut Then
            rtb.Cut()
        ElseIf sender Is buttonCopy OrElse sender Is MenuContestualeCopy Then
            rtb.Copy()
        ElseIf sender Is buttonPaste OrElse sender Is MenuContestualePaste Then
            rtb.Paste()
        Else
            rtb.SelectAll()
        End If
    End Sub

    Private Sub OnFontStyleClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFontBold.Click, buttonFontItalic.Click, buttonFontUnderline.Click, buttonFontStrike.Click
        Dim rtb As RichTextBox = ActiveText
        If rtb Is Nothing OrElse rtb.SelectionFont Is Nothing Then Return
        ' Bold is the default, so buttonFontBold needs no test of its own.
        Dim stile As FontStyle = FontStyle.Bold
        If sender Is buttonFontItalic Then stile = FontStyle.Italic
        If sender Is buttonFontUnderline Then stile = FontStyle.Underline
        If sender Is buttonFontStrike Then stile = FontStyle.Strikeout
        ' Xor toggles only the clicked style: Bold plus Italic, clicked on Italic, becomes Bold
        ' alone.
        rtb.SelectionFont = New Font(rtb.SelectionFont, rtb.SelectionFont.Style Xor stile)
        CType(Me.ActiveMdiChild, frmDocument).UpdateSelectionCommandsState()
    End Sub

    Private Sub OnFontChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboFont.SelectedIndexChanged, comboFontSize.SelectedIndexChanged
        Dim rtb As RichTextBox = ActiveText
        ' _isUpdating is True while ShowSelectionState sets the combos, so the values shown are
        ' not written back into the selection.
        If _isUpdating OrElse rtb Is Nothing OrElse rtb.SelectionFont Is Nothing Then Return
        Dim f As Font = rtb.SelectionFont
        ' A list with nothing selected keeps the selection's own family or size. The style is
        ' always kept, so changing the size leaves bold text bold.
        Dim nome As String = If(comboFont.SelectedItem Is Nothing, f.FontFamily.Name, CStr(comboFont.SelectedItem))
        Dim dimensione As Single = If(comboFontSize.SelectedItem Is Nothing, f.SizeInPoints, CSng(comboFontSize.SelectedItem))
        rtb.SelectionFont = New Font(nome, dimensione, f.Style)
    End Sub

    Private Sub OnParagraphClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonAlignLeft1.Click, buttonAlignCenter.Click, buttonAlignRight.Click, buttonBulletedList.Click
        Dim rtb As RichTextBox = ActiveText
        If rtb Is Nothing Then Return
        If sender Is buttonBulletedList Then
            rtb.SelectionBullet = Not rtb.SelectionBullet
        ElseIf sender Is buttonAlignCenter Then
            rtb.SelectionAlignment = HorizontalAlignment.Center
        ElseIf sender Is buttonAlignRight Then
            rtb.SelectionAlignment = HorizontalAlignment.Right
        Else
            rtb.SelectionAlignment = HorizontalAlignment.Left
        End If
        CType(Me.ActiveMdiChild, frmDocument).UpdateSelectionCommandsState()
    End Sub

    Private Sub OnTextColorClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonTextForeColor.Click, buttonTextBackColor.Click
        Dim rtb As RichTextBox = ActiveText
        If rtb Is Nothing Then Return
        ' Only the colour of the clicked button is used, so the text colour and the background
        ' colour are set separately.
        If sender Is buttonTextForeColor Then
            rtb.SelectionColor = buttonTextForeColor.SelectedColor
        Else
            rtb.SelectionBackColor = buttonTextBackColor.SelectedColor
        End If
    End Sub

End Class
End Namespace
