Namespace AppForms
    ''' <summary>
    ''' The programmer's forms as the pages reach them: MainFormContainer.frmMDI is the main
    ''' window.
    ''' </summary>
    Module AppContext
        Public ReadOnly Property MainFormContainer As MainFormHolder = New MainFormHolder

        Public NotInheritable Class MainFormHolder
            Public ReadOnly Property frmMDI As FormHost.MainForm
                Get
                    Return My.Forms.MainForm
                End Get
            End Property
        End Class
    End Module
End Namespace
