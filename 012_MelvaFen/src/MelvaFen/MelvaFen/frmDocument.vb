Imports System.IO
Imports DevComponents.DotNetBar

Namespace MelvaFen.MelvaFen
''' <summary>
''' One note of frmMain: an MDI child holding the RTF text of FileName in its RichTextBox.
''' </summary>
Partial Public Class frmDocument

    Public FileName As String = ""
    Public DocumentChanged As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads the file as RTF; a note that is not RTF (such as the empty one a new calibration
    ''' hands over) is loaded as plain text.
    ''' </summary>
    Public Sub OpenFile(ByVal path As String)
        Dim contenuto As String = File.ReadAllText(path)
        If contenuto.StartsWith("{\rtf") Then
            richTextBox1.Rtf = contenuto
        Else
            richTextBox1.Text = contenuto
        End If
        FileName = path
        DocumentChanged = False
    End Sub

    Public Sub SaveFile()
        File.WriteAllText(FileName, richTextBox1.Rtf)
        DocumentChanged = False
    End Sub

    Public Sub FormActivated()
        UpdateSelectionCommandsState()
    End Sub

    ''' <summary>
    ''' Shows the font, style and alignment of the selection on frmMain's ribbon.
    ''' </summary>
    Public Sub UpdateSelectionCommandsState()
        Dim main As frmMain = TryCast(Me.MdiParent, frmMain)
        Dim f As Font = richTextBox1.SelectionFont
        If main Is Nothing OrElse f Is Nothing Then Return
        main.ShowSelectionState(f, richTextBox1.SelectionAlignment, richTextBox1.SelectionBullet)
    End Sub

    Private Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles richTextBox1.TextChanged
        DocumentChanged = True
    End Sub

    Private Sub OnSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles richTextBox1.SelectionChanged
        UpdateSelectionCommandsState()
    End Sub

    Private Sub OnTextMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles richTextBox1.MouseUp
        If e.Button = MouseButtons.Right AndAlso TypeOf Me.MdiParent Is frmMain Then
            CType(Me.MdiParent, frmMain).EditContextMenu()
        End If
    End Sub

    ''' <summary>
    ''' Selects the next match of the searched text (the CommandParameter of the button that runs
    ''' the command) after the selection, going on from the top when none follows.
    ''' </summary>
    Private Sub OnFind(ByVal sender As Object, ByVal e As EventArgs) Handles CommandFind.Executed
        Dim testo As String = CStr(CType(sender, ButtonItem).CommandParameter)
        If String.IsNullOrEmpty(testo) Then Return
        Dim inizio As Integer = richTextBox1.SelectionStart + richTextBox1.SelectionLength
        Dim trovato As Integer = richTextBox1.Find(testo, Math.Min(inizio, richTextBox1.TextLength), RichTextBoxFinds.None)
        If trovato < 0 Then trovato = richTextBox1.Find(testo, 0, RichTextBoxFinds.None)
        If trovato >= 0 Then richTextBox1.Select(trovato, testo.Length)
        richTextBox1.Focus()
    End Sub

End Class
End Namespace
