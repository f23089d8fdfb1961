Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    Public Const PROGRAMMER_ID_ECT As Integer = 1
    Public Const PROGRAMMER_ID_LCT As Integer = 2
    Public Const PROGRAMMER_ID_TCT As Integer = 3
    Public Const PROGRAMMER_ID_ZCT As Integer = 4
    Public Const PROGRAMMER_ID_WEBCONT As Integer = 5
    Public Const PROGRAMMER_ID_LDAS32 As Integer = 10
    Public Const PROGRAMMER_ID_EFINET As Integer = 20

    Private _dataFolder As String
    Private _closeMeHandler As CloseMeEventHandler
    Private _selectedDeviceName As String
    Private _isBusy As Boolean
    Private _isCollapsing As Boolean
    Private _hasNoChildren As Boolean
    Private _isBinaryDevice As Boolean
    Private _lastPath As String
    Private _lastFileName As String
    Private _encryptionKey As String
    Private _isInitialized As Boolean

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents MainContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents SplitFiles As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LayoutPercorso As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BinariETabelleSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBoxFirmware As System.Windows.Forms.GroupBox
    Friend WithEvents ContenitoreBinari As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiBInari As System.Windows.Forms.Panel
    Friend WithEvents ListaBin As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBoxCalibrazioniPrincipali As System.Windows.Forms.GroupBox
    Friend WithEvents ContenitoreTabelle As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiTabelle As System.Windows.Forms.Panel
    Friend WithEvents TabelleEDestinazioni As System.Windows.Forms.SplitContainer
    Friend WithEvents MainCalibrationList As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBoxListaDestTab As System.Windows.Forms.GroupBox
    Friend WithEvents MainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents indirizzo As ComboBox
    Friend WithEvents CalibrationSplitContainer As SplitContainer
    Friend WithEvents SetupCalibrationList As DataGridView
    Friend WithEvents GroupBoxCalibrazioniDiConfigurazione As GroupBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ComandiSetupTab As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents EncryptionKeyTimer As System.Windows.Forms.Timer
    Friend WithEvents ComandiBINLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ComandiTabLayout As TableLayoutPanel
    Friend WithEvents ComandiSetupTabLayout As TableLayoutPanel
    Friend WithEvents TrasmettiFirmware As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TrasmettiBinario As DevComponents.DotNetBar.ButtonX
    Friend WithEvents TreeDirectoryControl As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GridColumn1 As DevComponents.DotNetBar.SuperGrid.GridColumn
End Class
End Namespace
