' Handles parts of the log form: picking an output folder, picking a marker colour, and keeping at
' least one of the EBL, ETL and MDF check boxes ticked. The chosen folder is stored in
' _logDirectory and passed to RinfrescaOutputdirectoryValue; the chosen colour is kept only as
' MarkerColorPreview's back colour.
Imports TalvaLor
Imports DorroLio
Imports System.Drawing.Printing



Namespace MelriZa
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form


    Private Sub OnChooseDirectoryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutputDirectoryBrowse.Click
        Dim frmdlg As New FolderBrowserDialog
        frmdlg.Description = AppContext.AppContext.LoadPhrase("CmdOpenFile", "SAVE_LOGDIRECTORY_TITLE", Nothing)
        ' The dialog only starts at the current folder if it still exists on disk.
        If System.IO.Directory.Exists(_logDirectory) Then frmdlg.SelectedPath = _logDirectory
        Dim result As DialogResult = frmdlg.ShowDialog(My.Forms.frmMDI)
        If result = Windows.Forms.DialogResult.OK Then
            ' On Cancel, _logDirectory stays unchanged.
            _logDirectory = frmdlg.SelectedPath
            RinfrescaOutputdirectoryValue(_logDirectory)
        End If
    End Sub
    Private Sub OnChooseColorClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MarkerColorCommand.Click
        Dim frmdlg As New ColorDialog
        frmdlg.Color = MarkerColorPreview.BackColor
        Dim result As DialogResult = frmdlg.ShowDialog(My.Forms.frmMDI)
        If result = Windows.Forms.DialogResult.OK Then
            MarkerColorPreview.BackColor = frmdlg.Color
        End If
    End Sub

    Private Sub OnEnsureEblSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles EBL.CheckedChanged
        ' A hidden MDF counts as unticked. For example, with ETL unticked and MDF hidden,
        ' unticking EBL ticks it again. That re-raises this event, but the condition is then
        ' false.
        If Not EBL.Checked And Not ETL.Checked And (Not MDF.Checked Or Not MDF.Visible) Then EBL.Checked = True
    End Sub

    Private Sub OnEnsureEtlSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ETL.CheckedChanged
        If Not ETL.Checked And Not EBL.Checked And (Not MDF.Checked Or Not MDF.Visible) Then ETL.Checked = True
    End Sub

    Private Sub OnEnsureMdfSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles MDF.CheckedChanged
        ' While MDF is hidden, ETL becomes the fallback instead of MDF.
        If Not MDF.Visible Then
            If Not ETL.Checked And Not EBL.Checked Then ETL.Checked = True
        Else
            If Not ETL.Checked And Not EBL.Checked And Not MDF.Checked Then MDF.Checked = True
        End If
    End Sub

    Public Sub New(ByVal _locale_OggettoLog As LogClass)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        _currentLog = _locale_OggettoLog

    End Sub

End Class
End Namespace
