Namespace IxdeLio
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ContenitoreCanali_EX As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PanelBarra As System.Windows.Forms.Panel
    Friend WithEvents ChannelsNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChannelsNavigator_AddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChannelsNavigator_CompleteWithDevice As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChannelsNavigator_DeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChannelsNavigator_Inherits As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChannelsNavigator_Validazione As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Channel As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents PanelDati As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStrip_Channel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents ChannelsNavigator_TSSizeChecker As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContenitoreCanali_split As System.Windows.Forms.SplitContainer
    Friend WithEvents tuttiGB As System.Windows.Forms.GroupBox
    Friend WithEvents CHANNELS_ALL As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBoxGruppi As System.Windows.Forms.GroupBox
    Friend WithEvents Values_GroupsLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel110 As System.Windows.Forms.Panel
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Panel111 As System.Windows.Forms.Panel
    Friend WithEvents CHANNELS_AggiungiLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents CHANNELS_eliminaLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents Panel112 As System.Windows.Forms.Panel
    Friend WithEvents CHANNELS_AvailableGroups As System.Windows.Forms.DataGridView
    Friend WithEvents Panel113 As System.Windows.Forms.Panel
    Friend WithEvents CHANNELS_Groups As System.Windows.Forms.DataGridView
    Friend WithEvents Panel114 As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Panel115 As System.Windows.Forms.Panel
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Filterlabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents FiltratoChannel As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ChannelsNavigator_Links As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExplorerLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ChannelsBar As ValnoTix.PropertyControl

End Class
End Namespace
