Imports CalneZa.StringModule

Namespace IxdeLio
Partial Module DeviceModule

    ''' <summary>The device is checked against an ELF when its ELFData names one.</summary>
    Public ReadOnly Property Using_ELF_For_Validation As Boolean
        Get
            Return DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.Tables.Contains("ELFData") AndAlso DeviceDataSet.Tables("ELFData").Rows.Count > 0 _
                AndAlso StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName") <> ""
        End Get
    End Property

    ''' <summary>The editor opens a device of the list (not a new one).</summary>
    Public Const DeviceOpeningExistingMode As Boolean = True

    ''' <summary>A report shown in a read-only text box, so that its text can be selected and copied.</summary>
    Public Sub MostraMessageBoxConPossibiltaDiCopiareTestoErrore(ByVal testo As String)
        Using finestra As New Form With {.Text = My.Application.Info.Title, .Size = New Size(640, 420), .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False}
            finestra.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .Text = testo})
            finestra.ShowDialog(SharedVars.CurrentForm)
        End Using
    End Sub

End Module
End Namespace
