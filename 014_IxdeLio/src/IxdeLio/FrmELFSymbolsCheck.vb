' Part of a Windows Forms form: it releases the designer's component container when disposed,
' holds the form's controls as event-bound fields, and keeps private state for the class's
' methods. That state is a set of boolean guard flags, two ELF variable lists, source and
' destination byte buffers, an array of error indexes with a current error index, and an address
' range. Public string constants fix the column names used for the structured and brute lists.
Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base Dispose still runs if disposing the components
        ' throws.
        Try
            ' The components are only released when disposing is True, meaning an explicit Dispose
            ' call. The container can be Nothing if the designer never created one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, so assigning a new control to a
    ''' field moves its handlers to the new instance.
    ''' </summary>
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Panel_label As Panel
    Friend WithEvents Panel_size As Panel
    Friend WithEvents Panel_Scroll As Panel
    Friend WithEvents Panel_UseMaxSize As Panel
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TimerChiusura As Timer
    Friend WithEvents TYPES_LIST As ComboBox
    Friend WithEvents Dimensionslayout As TableLayoutPanel
    Friend WithEvents BreakPoint2_Count As DevComponents.Editors.IntegerInput
    Friend WithEvents BreakPoint2_CountPlusSign As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents SizeEqual As Label
    Friend WithEvents BreakPoint1_CountPlusSign As Label
    Friend WithEvents BreakPoint1_CountPlusValue As DevComponents.DotNetBar.LabelX
    Friend WithEvents BreakPoint2_CountPlusValue As DevComponents.DotNetBar.LabelX
    Friend WithEvents ValueCountResult As DevComponents.DotNetBar.LabelX
    Friend WithEvents NByteSingleValueMultiplier As DevComponents.DotNetBar.LabelX
    Friend WithEvents SuperEqual As DevComponents.DotNetBar.LabelX
    Friend WithEvents SizeResult As DevComponents.DotNetBar.LabelX
    Friend WithEvents TypeLayout As TableLayoutPanel
    Friend WithEvents Label_Type As Label
    Friend WithEvents EquiSpacedCheckBox As CheckBox
    Friend WithEvents BreakPoint1_Count As DevComponents.Editors.IntegerInput
    Friend WithEvents bp1panel As Panel
    Friend WithEvents bp2panel As Panel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Label2 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents multibyte As DevComponents.DotNetBar.LabelX
    Friend WithEvents Label_Equispaced As Label

    ''' <summary>
    ''' The flags below all start as False until code sets them.
    ''' </summary>
    Private _symbolNames As List(Of String)
    Private _isLoading As Boolean
    Private _isUpdating As Boolean
    Private _isSearching As Boolean
    Private _isClosing As Boolean
    Private _dataChanged As Boolean
    Private _structuredList As ListaVariabiliElfe
    Private _bruteList As ListaVariabiliElfe
    Private _sizeChanging As Boolean
    ''' <summary>
    ''' Starts at 0, as Integer fields do, until it is assigned.
    ''' </summary>
    Private _currentErrorIndex As Integer
    Private _sourceBytes As Byte()
    Private _destinationBytes As Byte()
    Private _errorIndexes As Integer()

    ''' <summary>The device table whose names the form checks against the ELF and fills from it (Channels, CalibrationValues ...), set before the form is made (its constructor reads it).</summary>
    Public Shared CurrentTable As DataTable
    ''' <summary>The calibration type (its ID) whose objects are checked, "" for all; its address range bounds the ELF variables offered.</summary>
    Public SelectedTable As String = ""
    ''' <summary>
    ''' The start address starts at 0 and the end address at Long.MaxValue. Until they are set, the
    ''' range therefore admits every non-negative address.
    ''' </summary>
    Private SelectedTableStartAddress As Long
    Private SelectedTableEndAddress As Long = Long.MaxValue
    Private ShowTabAdrFieldInGrid As Boolean
    Private RealTimeSearchEnabled As Boolean

    ''' <summary>
    ''' The structured and brute sets share the same five names ("Used", "FactoryName", "Address",
    ''' "NByte", "ELFVarType"). Only the structured set also has "arrayelementscount" and
    ''' "lastElement".
    ''' </summary>
    Public Const Structured_Colonna_VAR_Used As String = "Used"
    Public Const Structured_Colonna_VAR_name As String = "FactoryName"
    Public Const Structured_Colonna_VAR_address As String = "Address"
    Public Const Structured_Colonna_VAR_size As String = "NByte"
    Public Const Structured_Colonna_VAR_ArrayElementsCount As String = "arrayelementscount"
    Public Const Structured_Colonna_VAR_ELFVarType As String = "ELFVarType"
    Public Const Structured_Colonna_VAR_lastElement As String = "lastElement"

    Public Const Brute_Colonna_VAR_Used As String = "Used"
    Public Const Brute_Colonna_VAR_name As String = "FactoryName"
    Public Const Brute_Colonna_VAR_address As String = "Address"
    Public Const Brute_Colonna_VAR_size As String = "NByte"
    Public Const Brute_Colonna_VAR_ELFVarType As String = "ELFVarType"
End Class
End Namespace
