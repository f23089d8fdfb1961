' Shows a small dialog with the name, description and full path of the database bound to form slot
' windowindex, reading the description from that database's WinCfgInfo table. The dialog closes on
' Escape, on OK, or when a timer sees the application closing or importing.
Namespace MelriZa
Public Class frmWprop
    Public windowindex As Integer
    Private Sub frmWprop_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Call CalneZa.EvneZa.Carico_lingua_form(AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, Me, MyBase.Name, False)
        Dim openFlag As Boolean
        Dim Filename As String
        Select Case windowindex
            Case Is > -1
                ' This runs only for a non-negative slot and builds the path as
                ' folder\name+extension from the trimmed parts; if the file is missing, the labels
                ' stay unchanged.
                Filename = Trim(MelriZaCommonModule.FormStates(windowindex).Databasepath) & "\" & Trim(MelriZaCommonModule.FormStates(windowindex).DatabaseName) & Trim(MelriZaCommonModule.FormStates(windowindex).DatabaseExtension)
                If System.IO.File.Exists(Filename) = True Then
                    Dim objdb As DorroLio.EFITBaseNET
                    objdb = New DorroLio.EFITBaseNET

                    DorroLio.EFIDbModule.EFIDbOpen(objdb, Filename, openFlag, "", False, False)
                    ' The first record of WinCfgInfo supplies the Descrizione field.
                    objdb.EFIDtbSetActiveTable("WinCfgInfo", 0, False)
                    val0.Text = Trim(MelriZaCommonModule.FormStates(windowindex).DatabaseName)
                    val1.Text = objdb.EFIDtbTableRecordSet("Descrizione")
                    val2.Text = Filename

                    objdb.Dispose()
                End If
        End Select

    End Sub

    Private Sub frmWprop_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Call Me.Close()
            Case Else
        End Select
    End Sub

    Private Sub ButtonOk_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOk.Click
        Me.Close()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Polling the shared flags lets the dialog close by itself during shutdown or import.
        If MelriZaCommonModule.IsClosing Or MelriZaCommonModule.IsImporting Then Call Me.Close()
    End Sub
End Class
End Namespace
