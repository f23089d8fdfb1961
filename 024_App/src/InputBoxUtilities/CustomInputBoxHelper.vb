' Wraps the custom input dialog in one call that fills in its fields, shows it modally over the
' MDI form and returns the entered text.
Imports System.Windows.Forms

Namespace InputBoxUtilities

    Module CustomInputBoxHelper

        ''' <summary>
        ''' Returns the result without trailing spaces and reports cancellation through the ByRef
        ''' cancel, which is set to False before the dialog opens.
        ''' </summary>
        Public Function ShowInputBox(ByVal Prompt As String, ByVal titolo As String, ByVal note As String, ByVal [default] As String, ByRef cancel As Boolean, Optional ByVal multiline As Boolean = False, Optional ByVal ParolaMode As Boolean = False) As String

            Dim dlg As New CalneZa.frmCustomInputBox
            dlg.frmCustomInputBox_var.Prompt = Prompt
            dlg.frmCustomInputBox_var.note = note
            dlg.frmCustomInputBox_var.titolo = titolo
            dlg.frmCustomInputBox_var.default_Renamed = [default]
            dlg.frmCustomInputBox_var.defaultLength = Len([default])
            dlg.frmCustomInputBox_var.cancel = False
            dlg.frmCustomInputBox_var.multiline = multiline
            dlg.frmCustomInputBox_var.ParolaMode = ParolaMode

            ' Applies the current settings and the input box style before the dialog is shown.
            dlg.caricoValori(CurrentSettings, InputBoxDefaults.InputBoxStyle)


            dlg.ShowDialog(MainForms.Forms.frmMDI)

            Dim ret As String = RTrim(dlg.frmCustomInputBox_var.Risultato)
            cancel = dlg.frmCustomInputBox_var.cancel

            ' The result is read before disposal because the dialog is disposed before the
            ' function returns.
            dlg.Dispose()

            ShowInputBox = ret

        End Function

    End Module

End Namespace
