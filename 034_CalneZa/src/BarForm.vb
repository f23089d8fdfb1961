' A progress form whose ProgressPanel shows a green bar under a gray cover, with a count label and
' an optional message row. Load sets the maximum to 100 in count style. Callers then feed values
' through UpdateNumber, which moves the gray cover, repaints the panel and rewrites the label.
' SetMessage shares the same busy flag, so either call is dropped while the other is running.
' Pressing Escape sets EscapeInProgressBar for callers to read.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
''' <summary>
''' Classe gestione Progress Bar
''' </summary>
Public Class BarForm
    Private mg As Graphics
    Private mFont As Font
    ''' <summary>
    ''' Percentage text drawn inside the panel, such as "25 %"; it stays Nothing until the first
    ''' accepted UpdateNumber.
    ''' </summary>
    Private m_iLastPercentageForDraw As String
    ''' <summary>
    ''' Gray cover rectangle; its X moves right as progress grows, so the green strip beneath shows
    ''' from the left edge up to X.
    ''' </summary>
    Private mRectPieno As Rectangle
    Private mRectVuoto As Rectangle
    Public EscapeInProgressBar As Boolean
    Private mMAx As Integer
    Private mNumberFieldStep As Integer
    Private m_iLastPercentage As Integer
    Private mMessage As String
    Private semafornumberString As String
    Private mIsPercentage As Boolean
    ''' <summary>
    ''' Busy flag shared by UpdateNumber and SetMessage; Application.DoEvents can re-enter them, and
    ''' a nested call returns at once without drawing.
    ''' </summary>
    Private inSemaforoUpdate As Boolean

    Public Sub MoveMe(ByVal offsetx As Integer, ByVal offsety As Integer)
        Me.Top += offsety
        Me.Left += offsetx
    End Sub

    Public Sub Abilitazione(ByVal abilitazione As Boolean)
        MyNumber.Enabled = abilitazione
        MyMessage.Enabled = abilitazione
        Me.Enabled = abilitazione
        ' KeyPreview lets the form's KeyDown handler see Escape even while a child control has
        ' focus.
        Me.KeyPreview = True
    End Sub

    Public Sub GetMax(ByRef maxOut As Integer, ByRef percentagestyleOut As Boolean)
        maxOut = mMAx
        percentagestyleOut = mIsPercentage
    End Sub

    Public Sub SetMax(ByVal maxIn As Integer, ByVal percentagestyleIn As Boolean)
        mMAx = maxIn
        mIsPercentage = percentagestyleIn
    End Sub

    Public Function GetCurrentNUmber() As Integer
        Return m_iLastPercentage
    End Function
    Public Sub UpdateNumber(ByVal NumberIn1 As Integer, Optional ByVal NumberIn2 As Integer = -1)

        If inSemaforoUpdate = True Then Exit Sub
        inSemaforoUpdate = True

        ' Values outside 0..mMAx leave the bar alone but still reach the label. Example: mMAx 200,
        ' bar width 400, value 50 gives X = 100 and the text "25 %".
        If NumberIn1 >= 0 And NumberIn1 <= mMAx Then
            If NumberIn1 <> m_iLastPercentage Then
                m_iLastPercentage = NumberIn1
                mRectPieno.X = m_iLastPercentage / mMAx * mRectVuoto.Width

                m_iLastPercentageForDraw = correggiamax100((m_iLastPercentage / mMAx) * 100) & " %"

                Me.ProgressPanel.Refresh()
                Application.DoEvents()

            End If
        End If

        Dim numberString1 As String
        If NumberIn2 > -1 Then
            ' With value 30, NumberIn2 15 and count style with max 100, the label reads "30(15 %)
            ' / 100".
            numberString1 = Format(NumberIn1, "0") & "(" & Format(NumberIn2, "0") & " %)"
        Else
            numberString1 = Format(NumberIn1, "0")
        End If


        Dim numberString As String
        If mIsPercentage = True Then
            numberString = numberString1 & " %"
        Else
            numberString = numberString1 & " / " & Trim(Str(mMAx))
        End If

        ' The label is updated only when its text changes, so repeated identical values skip the
        ' redraw and DoEvents.
        If numberString <> semafornumberString Then
            semafornumberString = numberString
            Me.MyNumber.Text = semafornumberString
            Me.MyNumber.Update()
            Me.MyNumber.Refresh()
            Application.DoEvents()
        End If

        inSemaforoUpdate = False


    End Sub

    ''' <summary>
    ''' limita il valore della progress bar a 100
    ''' </summary>
    ''' <param name="valore"></param>
    ''' <returns></returns>
    Function correggiamax100(ByVal valore As Integer) As Integer
        ' Values above 100 are capped at 100; lower values pass through unchanged.
        If valore > 100 Then valore = 100
        Return valore
    End Function

    Private Sub BarForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub BarForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If mg IsNot Nothing Then
            mg.Dispose()
            mg = Nothing
        End If
        If mFont IsNot Nothing Then
            mFont.Dispose()
            mFont = Nothing
        End If
    End Sub

    Private Sub BarForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.Escape
                EscapeInProgressBar = True

        End Select
    End Sub

    Private Sub BarForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        EscapeInProgressBar = False

        ' Defaults are a maximum of 100 in count style, so the panel text is drawn and the label
        ' reads "n / 100".
        Me.SetMax(100, False)
        mNumberFieldStep = 0
        MyNumber.Text = ""
        MyMessage.Text = ""

        Me.MyNumberVisibility(True)
        Me.MyMessageVisibility(False)

        mFont = New Font("Arial", 10, FontStyle.Bold)
        ' Both rectangles start as full-width 25-pixel strips at X 0, so the gray cover hides all
        ' of the green until progress moves it.
        mRectPieno = New Rectangle(0, 0, Me.Width, 25)
        mRectVuoto = New Rectangle(0, 0, Me.Width, 25)

    End Sub

    Public Sub SetMessage(ByVal message As String)

        If inSemaforoUpdate = True Then Exit Sub
        inSemaforoUpdate = True

        mMessage = message

        If Me.MyMessage.Text <> mMessage Then
            Me.MyMessage.Text = mMessage

            Me.MyMessage.Refresh()
        End If

        inSemaforoUpdate = False

    End Sub

    Public Sub MyNumberVisibility(visibility As Boolean)
        If visibility = True Then
            ' Row 1 holds the number; a height of 0 hides it without removing it.
            MyLayOut.RowStyles(1).Height = 25
        Else
            MyLayOut.RowStyles(1).Height = 0
        End If
    End Sub
    Public Sub MyMessageVisibility(visibility As Boolean)
        If visibility = True Then
            MyLayOut.RowStyles(0).Height = 75
        Else
            MyLayOut.RowStyles(0).Height = 0
        End If
    End Sub

    Public Sub New(ByVal title As String)
        MyBase.New()
        Me.Text = title
        InitializeComponent()
    End Sub


    Private Sub ProgressPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ProgressPanel.Paint

        ' mg is created once, used only to size the text, and released in Disposed.
        If mg Is Nothing Then mg = Me.CreateGraphics()

        Using pennello As LinearGradientBrush = New LinearGradientBrush(mRectVuoto, Color.White, Color.Green, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(pennello, mRectVuoto)
        End Using
        Using pennello As LinearGradientBrush = New LinearGradientBrush(mRectPieno, Color.White, Color.Gray, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(pennello, mRectPieno)
        End Using

        ' The percentage text is drawn only in count style, centred across the form width at y 5.
        If mIsPercentage = False Then
            Dim sz As SizeF = DimensionestringaGenerico(mg, m_iLastPercentageForDraw, mFont)
            e.Graphics.DrawString(m_iLastPercentageForDraw, mFont, Brushes.White, CInt(Me.Width / 2 - sz.Width / 2), 5)
        End If
    End Sub
End Class
