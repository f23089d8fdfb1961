Namespace IxdeLio
Partial Class Values_Control
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GroupBoxGruppi As System.Windows.Forms.GroupBox
    Friend WithEvents Values_GroupsLayOut As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel110 As System.Windows.Forms.Panel
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Panel111 As System.Windows.Forms.Panel
    Friend WithEvents VALUES_AggiungiLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents VALUES_eliminaLinkAGruppo As System.Windows.Forms.Button
    Friend WithEvents Panel112 As System.Windows.Forms.Panel
    Friend WithEvents Panel113 As System.Windows.Forms.Panel
    Friend WithEvents Panel114 As System.Windows.Forms.Panel
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents Panel115 As System.Windows.Forms.Panel
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Values_Navigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Values_Navigator_Text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Values_Pulsante_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Values_Pulsante_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents Values_Pulsante_validazione As System.Windows.Forms.ToolStripButton
    Friend WithEvents VALUES_AvailableGroups As System.Windows.Forms.DataGridView
    Friend WithEvents tuttiGB As System.Windows.Forms.GroupBox
    Friend WithEvents VALUES_ALL As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Value As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents Values_pulsante_eredita As System.Windows.Forms.ToolStripButton
    Friend WithEvents Values_Groups As System.Windows.Forms.DataGridView
    Friend WithEvents Values_Pulsante_CompleteWithDevice As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents superLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MainSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents LayOut_Main_Split As System.Windows.Forms.SplitContainer
    Friend WithEvents GruppiPanel As System.Windows.Forms.Panel
    Friend WithEvents Values_pulsante_Esporta As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContextMenuStrip_Values As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MaviLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ValuesBar As ValnoTix.PropertyControl
End Class
End Namespace
