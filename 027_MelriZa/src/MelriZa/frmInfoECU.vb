' Copies the report lines that CalibrationTools left in ExcludedTitles into a read-only multiline
' text box, refreshed each time the form loads.
Namespace MelriZa
''' <summary>
''' The page's device report (the popup's Info): the lines CalibrationTools.BuildReportLines
''' leaves in ExcludedTitles, from index 1.
''' </summary>
Public Class frmInfoECU
    Inherits Form

    ''' <summary>
    ''' With word wrap off and both scroll bars on, each report line stays on one row.
    ''' </summary>
    Private ReadOnly _report As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .WordWrap = False}

    Public Sub New()
        Text = AppContext.AppContext.LoadPhrase("frmInfoECU", "WINNAME", Nothing)
        Size = New Size(520, 400)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(_report)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim lines As New List(Of String)
        If App.DeviceStatus.CalibrationTools.ExcludedTitles IsNot Nothing Then
            ' Element 0 is skipped; an array holding only element 0, or no array at all, gives an
            ' empty report.
            For i As Integer = 1 To UBound(App.DeviceStatus.CalibrationTools.ExcludedTitles)
                lines.Add(App.DeviceStatus.CalibrationTools.ExcludedTitles(i))
            Next
        End If
        _report.Lines = lines.ToArray()
        MyBase.OnLoad(e)
    End Sub
End Class
End Namespace
