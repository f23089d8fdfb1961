' Declares part of a Windows Forms user control: its designer-managed child controls, a few
' private state fields, and the Dispose override that releases the component container before the
' base control. The controls are declared WithEvents, so their events can be bound with Handles
' clauses on the same class.
Namespace ZenteVex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The Finally block makes the base Dispose run even if disposing the component container
        ' throws, so the base control is still cleaned up.
        Try
            ' Components are released only on an explicit dispose (disposing True), not during
            ' finalization; the Nothing check skips the call when no container exists.
            If disposing AndAlso _components IsNot Nothing Then _components.Dispose()

        Finally
            MyBase.Dispose(disposing)

        End Try

    End Sub

    'Richiesto da Progettazione Windows Form

    Friend WithEvents ListaDevice As AdvancedDataGridView.TreeGridView
    Friend WithEvents LowContainer As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Executepanel As System.Windows.Forms.Panel
    Friend WithEvents ReceiveCommand As DevComponents.DotNetBar.ButtonX
    Friend WithEvents T4 As System.Windows.Forms.Label
    Friend WithEvents ListePanel As System.Windows.Forms.Panel
    Friend WithEvents ListeSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents DescriptorsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListaSourcetab As System.Windows.Forms.CheckedListBox
    Friend WithEvents info As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can touch these controls
    ''' directly without marshalling.
    ''' </summary>
    Friend WithEvents MyTimer As System.Windows.Forms.Timer
    Friend WithEvents LayoutPercorso As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents indirizzo As System.Windows.Forms.ComboBox
    Friend WithEvents PathContainer As System.Windows.Forms.GroupBox
    Friend WithEvents DescriptorContainer As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TreeDirectoryControl As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Read_MD5_Layout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CheckMD5Command As DevComponents.DotNetBar.ButtonX
    Friend WithEvents GridColumn1 As DevComponents.DotNetBar.SuperGrid.GridColumn

#Region "Dichiarazioni"

    Private _pathText As String
    Private _addressText As String

    Private _isBusy As Boolean

    Private _closeMeHandler As CloseMeEventHandler

    Private _hasNoChildren As Boolean

#End Region

End Class
End Namespace
