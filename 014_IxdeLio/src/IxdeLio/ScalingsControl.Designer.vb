Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents SCALINGTYPE_1 As System.Windows.Forms.RadioButton
    Friend WithEvents SCALINGTYPE_2 As System.Windows.Forms.RadioButton
    Friend WithEvents Scaling_formula_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingParametersLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel34 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_G2 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel32 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_O2 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel30 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_G1 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_O1 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Scaling_limits_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingLimitsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel47 As System.Windows.Forms.Panel
    Friend WithEvents LimitTypeLabel As System.Windows.Forms.Label
    Friend WithEvents Panel48 As System.Windows.Forms.Panel
    Friend WithEvents LIMITMODELabel As System.Windows.Forms.Label
    Friend WithEvents Panel49 As System.Windows.Forms.Panel
    Friend WithEvents labelesp As System.Windows.Forms.Label
    Friend WithEvents Panel50 As System.Windows.Forms.Panel
    Friend WithEvents LabelESBPRANGE As System.Windows.Forms.Label
    Friend WithEvents Panel51 As System.Windows.Forms.Panel
    Friend WithEvents LimitTypeList As System.Windows.Forms.ComboBox
    Friend WithEvents SCALING_LIMIT_CODE As System.Windows.Forms.TextBox
    Friend WithEvents Panel52 As System.Windows.Forms.Panel
    Friend WithEvents LimitModeList As System.Windows.Forms.ComboBox
    Friend WithEvents SCALING_LIMIT_MODE As System.Windows.Forms.TextBox
    Friend WithEvents Panel53 As System.Windows.Forms.Panel
    Friend WithEvents Panel54 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_LIMIT_BPRANGE As System.Windows.Forms.TextBox
    Friend WithEvents BPRANGEList As System.Windows.Forms.ComboBox
    Friend WithEvents ScalingsNavigator As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorCountItem1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorMoveFirstItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Scalings_Navigator_text As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingNavigatorMoveNextItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Scalings_Navigator_Aggiungi As System.Windows.Forms.ToolStripButton
    Friend WithEvents Scalings_Navigator_Elimina As System.Windows.Forms.ToolStripButton
    Friend WithEvents ScalingIDGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ScalingIDNameLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_ID As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Panel55 As System.Windows.Forms.Panel
    Friend WithEvents labeltype As System.Windows.Forms.Label
    Friend WithEvents Panel56 As System.Windows.Forms.Panel
    Friend WithEvents SCALING_TYPE As System.Windows.Forms.Label
    Friend WithEvents ReferenceList As System.Windows.Forms.GroupBox
    Friend WithEvents SCALING_LIMIT_BPCOUNT As System.Windows.Forms.TextBox
    Friend WithEvents ScalingScenariosLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cerca As System.Windows.Forms.ToolStripLabel
    Friend WithEvents RICERCATO_Scaling As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BUTTON_CHANGESCALINGNAME As System.Windows.Forms.Button
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ScalingFormulaPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ScalingRelatedObjectsList As System.Windows.Forms.DataGridView
    Friend WithEvents Scalings_Navigator_EliminaInutilizzati As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button_Edit_Scaling As System.Windows.Forms.Button
    Friend WithEvents ScalingsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SCALINGTYPE_1E As System.Windows.Forms.RadioButton
    Friend WithEvents Scaling_enumerators_data_group As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private stateFlag As Boolean

End Class
End Namespace
