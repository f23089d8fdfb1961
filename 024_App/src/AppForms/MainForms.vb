' The calibration editor's main window is CalibrationEditorUi.MainForm; the code reaches it also as
' MainWindow (My.Forms.MainWindow, AppForms.AppRoot.MainForms.MainWindow) and frmMDI.
Namespace AppForms.AppRoot
Module MainForms
    Public ReadOnly Property MainWindow As CalibrationEditorUi.MainForm
        Get
            Return My.Forms.MainForm
        End Get
    End Property
End Module
End Namespace

Namespace My
    Partial Friend Module MyProject
        Partial Friend NotInheritable Class MyForms
            Public ReadOnly Property MainWindow As CalibrationEditorUi.MainForm
                Get
                    Return MainForm
                End Get
            End Property
            Public ReadOnly Property frmMDI As CalibrationEditorUi.MainForm
                Get
                    Return MainForm
                End Get
            End Property
        End Class
    End Module
End Namespace
