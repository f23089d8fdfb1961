''' <summary>
''' The progress window of a programming job: two titles, a status text, a progress bar and the bit rate of the
''' line. Esc asks the job to stop; the job reads and clears AbortRequested (InterruzioneDaUtente).
''' </summary>
Public Class ProgressForm
    Inherits Form

    Public ReadOnly Title1 As New Label With {.Dock = DockStyle.Top}
    Public ReadOnly Title2 As New Label With {.Dock = DockStyle.Top}
    Public ReadOnly TestoStato As New Label With {.Dock = DockStyle.Fill}
    Public ReadOnly TProgressBar As New ProgressBar With {.Dock = DockStyle.Bottom, .Maximum = 100}
    Public ReadOnly BitRateLabel As New Label With {.Dock = DockStyle.Bottom}
    Public Property AbortRequested As Boolean

    Public Property InterruzioneDaUtente As Boolean
        Get
            Return AbortRequested
        End Get
        Set(value As Boolean)
            AbortRequested = value
        End Set
    End Property

    Public Sub New()
        ClientSize = New Size(420, 140)
        StartPosition = FormStartPosition.CenterScreen
        KeyPreview = True
        Name = "ProgressForm"
        Controls.Add(TestoStato)
        Controls.Add(Title2)
        Controls.Add(Title1)
        Controls.Add(BitRateLabel)
        Controls.Add(TProgressBar)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then AbortRequested = True
        MyBase.OnKeyDown(e)
    End Sub
End Class
