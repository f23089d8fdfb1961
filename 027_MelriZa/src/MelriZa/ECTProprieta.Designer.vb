Imports System.Drawing.Printing
Imports ECTGraph
Imports GallaNor.ECTIOStrumenti
Imports System.Resources
Imports ECTLowClassLibrary.clsErroriCatchNeiThread
Imports CalneZa.EvneZa
Imports TalvaLor.ClsObjectSerialize
Imports System.Reflection
Imports ECTLowClassLibrary.ClsTipiPerComputerNonDefiniti
Imports TalvaLor.ClsLimitazioneEditGridCalibrateDB
Imports TalvaLor.ClsGridViewPanelParameter
Imports TalvaLor.ClsCalibrazione
Imports TalvaLor.ClsSCPanelParameter
Imports Nevron.Chart
Imports CalneZa.Costanti
Imports TalvaLor.ClsTestoConParametri
Imports DorroLio.ClsBindings
Imports DorroLio.ClsCalibrateDBFile
Imports MelriZa
Imports MenuHelpers
Imports PropertiesPanel
Imports MelriZaCommon
Imports App.DeviceStatus

Namespace MelriZa
  Partial Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    Private _isLoaded As Boolean = False
    Private _isDirty As Boolean
    Public tolleranzadouble As Double = 0.0001
    Private colValue As Byte = 0
    Private _defaultMode As Byte = 1
    Private _mainGrid As CalneZa.DBDataGridView
    Private _scalingGrid As CalneZa.DBDataGridView
    Private _appearanceGrid As CalneZa.DBDataGridView
    Private _limitsGrid As CalneZa.DBDataGridView
    Private GridLedPanel As CalneZa.DBDataGridView
    Private _sliderGrid As CalneZa.DBDataGridView

    Public Sub AzioneSuCellaGriglia_Valore(ByVal grid As CalneZa.DBDataGridView, ByVal Riga As Integer, ByVal Colonna As Integer)
      Dim colonna_changeValueManuale As Integer
      If Not (_isDirty) Then
        _isDirty = True
        colonna_changeValueManuale = Colonna
        If colonna_changeValueManuale = Me.colValue Then
          Select Case grid.Name
            Case "LookGrid"
              Select Case Riga
                Case 1, 3, 5, 7, 9
                Case 11
                  FormController.ColumnVisibility(11) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())

                Case 13
                  FormController.ColumnVisibility(13) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())

              End Select


            Case "ScalingGrid"
              FormController.RowVisibility(Riga) = False
              Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())

            Case "LedGrid"
              Select Case Riga
                Case 4, 6
                Case Else
                  FormController.OptionFlags(Riga) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
              End Select

            Case "CommandGrid"
              Select Case Riga
                Case 3, 4
                  FormController.GroupFlags(Riga) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
              End Select

            Case "PotGrid"
              Select Case Riga
                Case 1, 9, 10, 11, 12
                Case Else
                  FormController.SelectionFlags(Riga) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
              End Select
            Case "CustomSliderSettingsGrid"
              Select Case Riga
                Case 3
                  FormController.TabFlags(Riga) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
              End Select
            Case "MainSettingsGrid"
              Select Case Riga
                Case 0, 1
                Case Else
                  FormController.ClickableSlots(Riga) = False
                  Me.Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
              End Select
          End Select
        End If
        _isDirty = False
      End If
    End Sub

    Public Sub New()
      InitializeComponent()
    End Sub

    Private Sub CheckBoxValue_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
      Dim grid As CalneZa.DBDataGridView = CType(sender, CalneZa.DBDataGridView)
      If grid.IsCurrentCellDirty Then
        Dim wasenabled As Boolean
        wasenabled = Me.Enabled
        Me.Enabled = False
        Try
          grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
          Dim T As Type = grid.Rows(grid.CurrentCell.RowIndex).Cells(grid.CurrentCell.ColumnIndex).GetType
          If T.Name = "DataGridViewComboBoxCell" Or T.Name = "DataGridViewCheckBoxCell" Then
            Dim xy As New Point(grid.CurrentCellAddress.X, grid.CurrentCellAddress.Y)
            grid.CurrentCell = Nothing
            grid.CurrentCell = grid.Rows(xy.Y).Cells(xy.X)
          End If
        Catch ex As Exception
          CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        Me.Enabled = wasenabled
      End If
    End Sub

    Public Sub RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
      If MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).CountSelected() = 1 Then
        Me._mainGrid.Rows(10).Visible = Not FormController.ActiveControl.AlignToDB
        Me._mainGrid.Rows(8).Visible = (Not FormController.ActiveControl.AlignToDB) And (FormController.ActiveControl.CustomFormat <> "T")
      Else
        Me._mainGrid.Rows(10).Visible = False
        Me._mainGrid.Rows(8).Visible = False
      End If
      If _scalingGrid IsNot Nothing Then
        Me._scalingGrid.Rows(2).Visible = Not FormController.ActiveControl.AlignToDB
        Me._scalingGrid.Rows(6).Visible = Not FormController.ActiveControl.AlignToDB
        Me._scalingGrid.Rows(4).Visible = Not FormController.ActiveControl.AlignToDB
        Me._scalingGrid.Rows(8).Visible = Not FormController.ActiveControl.AlignToDB
        Me._scalingGrid.Rows(10).Visible = Not FormController.ActiveControl.AlignToDB
        Me._scalingGrid.Rows(12).Visible = Not FormController.ActiveControl.AlignToDB And Not (FormController.ActiveControl.tipo = 4)
        Me._scalingGrid.Rows(14).Visible = Not FormController.ActiveControl.AlignToDB
      End If
      If _appearanceGrid IsNot Nothing Then
        Me._appearanceGrid.Rows(3).Visible = Not FormController.ActiveControl.AlignToDB
        Me._appearanceGrid.Rows(5).Visible = Not FormController.ActiveControl.AlignToDB
        Me._appearanceGrid.Rows(7).Visible = Not FormController.ActiveControl.AlignToDB
        Me._appearanceGrid.Rows(9).Visible = Not FormController.ActiveControl.AlignToDB
      End If
      If GridLedPanel IsNot Nothing Then
        Me.GridLedPanel.Rows(9).Visible = Not FormController.ActiveControl.AlignToDB
        Me.GridLedPanel.Rows(7).Visible = Not FormController.ActiveControl.AlignToDB
        Me.GridLedPanel.Rows(3).Visible = Not FormController.ActiveControl.AlignToDB
        Me.GridLedPanel.Rows(5).Visible = Not FormController.ActiveControl.AlignToDB
      End If
      If _limitsGrid IsNot Nothing Then
        Me._limitsGrid.Rows(6).Visible = Not FormController.ActiveControl.AlignToDB
        Me._limitsGrid.Rows(8).Visible = Not FormController.ActiveControl.AlignToDB
      End If

    End Sub
    Public Sub RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
      If _sliderGrid IsNot Nothing Then
        _sliderGrid.Rows(1).Visible = FormController.ActiveControl.CustomSliderManagement
        _sliderGrid.Rows(2).Visible = FormController.ActiveControl.CustomSliderManagement
        _sliderGrid.Rows(3).Visible = FormController.ActiveControl.CustomSliderManagement
        _sliderGrid.Rows(4).Visible = FormController.ActiveControl.CustomSliderManagement
      End If
    End Sub

  End Class
End Namespace
Namespace MenuHelpers
  Module MenuItemResolver
    Public Function ResolveMenuItem(ByVal wizard_MenuDefinition_str As String, ByVal parametri_str As String) As String
      Dim OutMenuItem_str As String = ""
      Dim menuDefinition_str As String = ""
      menuDefinition_str = "L" & Trim(Str(MelriZaCommonModule.ThresholdLevel))
      OutMenuItem_str = CalneZa.EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, wizard_MenuDefinition_str, menuDefinition_str, parametri_str, "", Nothing, False)
      Return OutMenuItem_str
    End Function

  End Module

End Namespace
