' Part of a user control that shows a calibration array as a grid, a vector view and a 3D chart.
' Mouse-down events from many child controls are re-raised as the single
' CalibrationArray_MouseDown_SWFMEA event, some of them only while SplitGridE2D is hidden. Key
' presses reach Form_Editor_KeyDown only once the FormStates entry at _currentIndex is flagged as
' fully loaded. A chart paint callback draws the BP values and lines after each paint.
' PreviousIndex toggles between 0 and 1 and sets whether BUTTON201 is shown as selected.
#Region " Option "

Option Explicit On
Option Strict Off
Option Compare Binary

#End Region

#Region " Imports "

Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Drawing
Imports System.Math
Imports DevComponents.Editors.DateTimeAdv



Imports ECTSCLibrary
Imports ECTSCLibrary.AsseX
Imports ECTSCLibrary.AsseY
Imports ECTSCLibrary.AsseZ
Imports ECTSCLibrary.GestBPs3D
Imports ECTSCLibrary.DefinitionsClassSurface
Imports ECTSCLibrary.RoutinesLibrary
Imports TalvaLor
Imports DorroLio
Imports ECTLowClassLibraryArrowClass
Imports ECTLowClassLibraryCommonClass
Imports ECTLowClassLibraryArrowClass.Utility
Imports Nevron.Chart
Imports Puzzle.NCalcLib



Imports GallaNor.Language

Imports RemoteDeviceManagementInterface

Imports ECTSCLibrary2.AsseXY
Imports ECTSCLibrary2.AsseX

Imports ECTWinFormDisplayLibrary
Imports Nevron.Chart.WinForm

Imports MelriZaCommon
Imports MenuChecks

#End Region

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Same signature as a MouseDown handler, so forwarded events keep the original child control
    ''' as sender and the original mouse arguments.
    ''' </summary>
    Public Delegate Sub CalibrationArray_MouseDown_SWFMEAEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Delegate Sub KeyDownPreEventHandler(sender As Object, e As KeyEventArgs)

    Public Structure PointXZ
        Dim x As Integer
        Dim z As Integer
    End Structure

    Public Structure ToolbarItemAuxInfo
        Dim Visible As Boolean
        Dim Enabled As Boolean
    End Structure

    ''' <summary>
    ''' Holds a two-dimensional grid of point3d values together with a minimum and maximum for each
    ''' axis.
    ''' </summary>
    Public Structure TypeDati3d
        Dim matrix3d(,) As point3d
        Dim x_min As Double
        Dim y_min As Double
        Dim z_min As Double
        Dim x_max As Double
        Dim y_max As Double
        Dim z_max As Double
    End Structure

    Public Structure point3d
        Dim X As Double
        Dim z As Double
        Dim y As Double
    End Structure

    Private Sub ForwardMouseDownFromPanel(sender As Object, e As MouseEventArgs) Handles Chart3d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub HandleEditorKeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)

        Dim i_KeyCode As Integer = e.KeyCode
        ' e.Shift is a Boolean, and CInt(True) is -1 in Visual Basic, so Abs turns it into 1;
        ' False stays 0.
        Dim i_Shift As Integer = Abs(CInt(e.Shift))
        '
        Dim i_live_screen As Integer = _currentIndex

        ' Keys are ignored until the completely-loaded flag is set for the screen at
        ' _currentIndex.
        If Not FormStates(i_live_screen).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub

        Form_Editor_KeyDown(e, i_KeyCode, i_Shift)

    End Sub

    Private Sub HandleNoOpEvent2(sender As Object, e As EventArgs) Handles StripGrafico.Click

    End Sub

    ''' <summary>
    ''' Places the chart below Menu3d so that it fills the rest of Panel2; for example, a panel
    ''' height of 400 and a menu height of 25 give Top 25 and Height 375.
    ''' </summary>
    Private Sub LayoutChart3d(sender As System.Object, e As System.EventArgs) Handles SplitGridE3d.Resize
        Chart3d.Left = 0
        Chart3d.Top = Menu3d.Height
        Chart3d.Width = SplitGridE3d.Panel2.Width
        Chart3d.Height = SplitGridE3d.Panel2.Height - Menu3d.Height
    End Sub

    ''' <summary>
    ''' Flips PreviousIndex between 0 and 1, so any value other than 0 (for example 2) becomes 0 and
    ''' selects the button. The button is then selected when the new value is 0 and deselected when
    ''' it is 1.
    ''' </summary>
    Public Sub AlternaFollowsWorkingPoint()

        If PreviousIndex = 0 Then
            PreviousIndex = 1
        Else
            PreviousIndex = 0
        End If

        If PreviousIndex = 0 Then
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON201"))
        Else
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON201"))
        End If

    End Sub


    ''' <summary>
    ''' Applies the current PreviousIndex to BUTTON201 without changing it, using the same rule as
    ''' AlternaFollowsWorkingPoint.
    ''' </summary>
    Public Sub SettaWorkingPointAlCaricamento()

        If PreviousIndex = 0 Then
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON201"))
        Else
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON201"))
        End If

    End Sub


    Private Sub HandleToolStripItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles Menu3d.ItemClicked

    End Sub

    Private Sub HandleLoadIdle(sender As Object, e As EventArgs) Handles Chart3d.Click

    End Sub

    Private Sub HandleNoOpPaint(sender As Object, e As PaintEventArgs) Handles LayOutVettore.Paint

    End Sub


    ''' <summary>
    ''' Runs after each chart panel paint, in this order: draws the BP values, then the BP lines,
    ''' then recalculates the chart layout.
    ''' </summary>
    Private Class ChartRefreshPaintCallback
        Inherits NPaintCallback
        Dim MP As Controllo_tipo_CalibrationArray
        Sub New(ByVal M As Controllo_tipo_CalibrationArray)
            MP = M
        End Sub


        Public Overrides Sub OnAfterPaint(ByVal panel As NPanel, ByVal e As NPanelPaintEventArgs)
            MP.Chart3D_MostraValoriDeiBP()
            MP.Chart3D_MostraLineeDeiBP_Controllo()
            MP.Chart3d.RecalcLayout()

        End Sub
    End Class

    ''' <summary>
    ''' Every member is empty, so installing this callback adds nothing after a paint.
    ''' </summary>
    Private Class EmptyChartPaintCallback
        Inherits NPaintCallback
        Sub New(ByVal M As Controllo_tipo_CalibrationArray)

        End Sub

        Public Overrides Sub OnAfterPaint(ByVal panel As NPanel, ByVal e As NPanelPaintEventArgs)

        End Sub

        Public Sub one(ByVal value As Integer)

        End Sub


    End Class

    Private Sub RequestGridRefresh(sender As System.Object, e As System.EventArgs) Handles Grid_New.VisibleChanged
        ' Runs on both show and hide, marking the current screen's grid as needing a refresh.
        FormStates(_currentIndex).MandatoryGridRefresh = True
    End Sub

    Private Sub HandleEmptyPaint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles SplitGridE3d.Paint

    End Sub

    Private Sub ForwardMouseDownIfNotE2dTable(sender As Object, e As MouseEventArgs) Handles vettore2.MouseDown

        ' While the E2D split is visible, mouse-down on this control is not forwarded.
        If Not SplitGridE2D.Visible Then RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)

    End Sub

    Private Sub PaintTopLeftHeaderText(sender As Object, e As PaintEventArgs) Handles Grid_New.Paint

        Dim grid As DevComponents.DotNetBar.Controls.DataGridViewX = CType(sender, DevComponents.DotNetBar.Controls.DataGridViewX)

        Dim x As Single = 5
        ' Centres the font vertically in the header row; for example, a header height of 30 and a
        ' font height of 14 give 1 + 15 - 7 = 9.
        Dim y As Single = 1 + ((grid.ColumnHeadersHeight / 2) - (grid.ColumnHeadersDefaultCellStyle.Font.Height / 2))
        ' Any exception from converting or drawing the top-left header text is swallowed, so the
        ' grid's paint continues without the text.
        Try
            Dim txt As String = CStr(grid.TopLeftHeaderCell.Value)
            e.Graphics.DrawString(txt, grid.ColumnHeadersDefaultCellStyle.Font, System.Drawing.Brushes.Black, x, y)
        Catch ex As Exception
        End Try

    End Sub


    Private Sub ForwardMouseDownIfNotE2dPanel(sender As Object, e As MouseEventArgs) Handles Panel1.MouseDown
        If Not SplitGridE2D.Visible Then RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub ForwardMouseDownIfNotE2d(sender As Object, e As MouseEventArgs) Handles LayOutVettore.MouseDown
        If Not SplitGridE2D.Visible Then RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    ''' <summary>
    ''' Unlike the vettore2, Panel1 and LayOutVettore handlers, this one and the next two forward
    ''' mouse-down unconditionally, whatever the E2D split's visibility.
    ''' </summary>
    Private Sub ForwardMouseDownFromGrid(sender As Object, e As MouseEventArgs) Handles MenuStrip2d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub ForwardMouseDownFromChart(sender As Object, e As MouseEventArgs) Handles Menu3d.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub ForwardMouseDownFromHeader(sender As Object, e As MouseEventArgs) Handles ToolStripVettore.MouseDown
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub HandleNoOpLoad(sender As Object, e As EventArgs) Handles vettore2.Click

    End Sub
End Class

End Namespace
