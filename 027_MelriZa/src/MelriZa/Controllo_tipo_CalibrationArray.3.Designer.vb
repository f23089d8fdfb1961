Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.Dom
Imports Nevron.GraphicsCore
Imports TalvaLor
Imports CalneZa
Imports RemoteDeviceManagementStartStop

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    Dim _calibrationValues(30) As Double
    Dim CurrentCell As System.Windows.Forms.DataGridViewCell
    Dim LineColorActive As System.Drawing.Color = Color.FromArgb(0, 0, 255)
    Dim LineColorInactive As System.Drawing.Color = Color.FromArgb(255, 0, 0)
    Dim ValueLabel As System.Windows.Forms.Label
    ''nuova gestione animazione
    Dim grafico_collegato As OggettoDescrittoreClass = Nothing
    Dim PendingCount As Integer = 0
    Dim HeaderHeight As Integer = 1
    Dim _dataModified As Boolean
    Dim IsDirty As Boolean
    Dim _calibrationArrayState As SituazioneArrayCalibrazioneType = New SituazioneArrayCalibrazioneType()

    Public Valore_input_diretto_separatore As New System.Windows.Forms.ToolStripSeparator()
    Public Valore_input_diretto As New System.Windows.Forms.ToolStripTextBox()
    Public correzione_assoluta_valore_separatore As New System.Windows.Forms.ToolStripSeparator()
    Public correzione_assoluta_valore As New System.Windows.Forms.ToolStripTextBox()
    Public correzione_assoluta_valore_etichetta As New System.Windows.Forms.ToolStripLabel("+-")
    Public correzione_percentuale_valore_separatore As New System.Windows.Forms.ToolStripSeparator()
    Public correzione_percentuale_valore As New System.Windows.Forms.ToolStripTextBox()
    Public correzione_percentuale_valore_etichetta As New System.Windows.Forms.ToolStripLabel("%")
    Public correzione_1step_metodo_separatore As New System.Windows.Forms.ToolStripSeparator()
    Public correzione_1step_metodo_combo As New System.Windows.Forms.ToolStripComboBox()


    Public BP3D_Label As New System.Windows.Forms.Label()
    Public BP3D_TEXT As New System.Windows.Forms.ToolStripTextBox()

    Public Event CalibrationArray_MouseDown_SWFMEA As CalibrationArray_MouseDown_SWFMEAEventHandler

    Public EventsHandling As Boolean
    Public animation_requested As Boolean
    Dim _currentIndex As Integer
    Dim HasFocusOnGrid As Boolean = False

    Protected Overloads Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean
        Dim handled As Boolean = False
        Select Case m.Msg
            Case &H100
                Dim e As New System.Windows.Forms.KeyEventArgs(CType(m.WParam.ToInt32(), System.Windows.Forms.Keys))
                Me.GridArrow(CType(m.WParam.ToInt32(), System.Windows.Forms.Keys))
                Dim shi As Integer = 0
                If My.Computer.Keyboard.ShiftKeyDown Then shi = 1
                Form_Editor_KeyDown(e, e.KeyCode, shi)
                handled = Not TypeOf System.Windows.Forms.Control.FromHandle(m.HWnd) Is System.Windows.Forms.TextBoxBase
            Case &H101
                Dim e As New System.Windows.Forms.KeyEventArgs(CType(m.WParam.ToInt32(), System.Windows.Forms.Keys))
                handled = Not TypeOf System.Windows.Forms.Control.FromHandle(m.HWnd) Is System.Windows.Forms.TextBoxBase
        End Select
        If Not handled Then handled = MyBase.ProcessKeyPreview(m)
        Return handled
    End Function

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean

        Dim keyPressed As Keys = keyData And Keys.KeyCode
        Select Case keyPressed
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down

                Return True
            Case Else

                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    Public Sub GridArrow(ByVal e As Keys)

        If CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell Is Nothing Then Exit Sub
        Select Case e
            Case Keys.Left

                'tasto sinistro 
                If CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex > 0 Then
                    Try
                        CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell = _
                            CType(Grid_New, System.Windows.Forms.DataGridView).Rows(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex).Cells(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex - 1)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If

            Case Keys.Right
                'tasto destro 
                If CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex < CType(Grid_New, System.Windows.Forms.DataGridView).Columns.Count - 1 Then
                    Try
                        CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell = _
                            CType(Grid_New, System.Windows.Forms.DataGridView).Rows(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex).Cells(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex + 1)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If

            Case Keys.Up
                'tasto sopra
                If CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex > 0 Then
                    Try
                        CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell = _
                            CType(Grid_New, System.Windows.Forms.DataGridView).Rows(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex - 1).Cells(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            Case Keys.Down
                'tasto giu
                If CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex < CType(Grid_New, System.Windows.Forms.DataGridView).Rows.Count - 1 Then
                    Try
                        CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell = _
                            CType(Grid_New, System.Windows.Forms.DataGridView).Rows(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.RowIndex + 1).Cells(CType(Grid_New, System.Windows.Forms.DataGridView).CurrentCell.ColumnIndex)
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
        End Select

    End Sub

    Public Sub New(ByVal in_windowindex As Integer)

        Dim labelv3 As Label = New Label()
        labelv3.AutoSize = True
        labelv3.TextAlign = ContentAlignment.TopCenter

        ValueLabel = labelv3
        _currentIndex = in_windowindex

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        HasFocusOnGrid = False
        CurrentCell = Nothing
        _dataModified = False
        IsDirty = False
        animation_requested = True
        MelriZaCommonModule.FormStates(_currentIndex).Base.TabelType = 1
        LocalizeControls()
        SplitGridE3d.Panel2Collapsed = True
        SplitGridE2D.Panel2Collapsed = True


        If Not MelriZaCommonModule.FormStates(_currentIndex).VirtualBP Then
            MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph = New OnTheFlyChannel(AppContext.AppContext.Devices(0).ECTCommObj)
            MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph.InitAsChannel("", Nothing, "", False, False)
        End If

        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14"))
        DSCM_Module.sel01(ToolStripVettore.Items("BUTTON10"))


        Dim Editor_Dynamic_Point As String = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor_Dynamic_Edit_Point", "Enabled", False)
        If Editor_Dynamic_Point = "1" Or Editor_Dynamic_Point = "-1" Then
            MelriZaCommonModule.PreviousIndex = 1
        ElseIf Editor_Dynamic_Point = "0" Then
            MelriZaCommonModule.PreviousIndex = 0
        Else
            MelriZaCommonModule.PreviousIndex = 0
            AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
        End If


        SettaWorkingPointAlCaricamento()

        EventsHandling = True
        Me.Visible = False

        InizializzazioniGeneraliDelChart3d()
    End Sub
    Sub InizializzazioniGeneraliDelChart3d()

        Chart3d.Settings.ShapeRenderingMode = ShapeRenderingMode.None
        Chart3d.Controller.Tools.Add(New Nevron.Chart.Windows.NPanelSelectorTool)
        Chart3d.Controller.Tools.Add(New Nevron.Chart.Windows.NTrackballTool)

        Chart3d.Charts(0).Wall(ChartWallType.Left).Visible = False
        Chart3d.Charts(0).Wall(ChartWallType.Floor).Visible = False
    End Sub
End Class
End Namespace
