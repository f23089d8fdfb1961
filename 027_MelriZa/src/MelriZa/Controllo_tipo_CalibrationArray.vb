' Declares the designer-managed half of a Windows Forms user control; its other members are in
' other partial declarations of the same class. The Dispose override releases the designer
' component container and then always hands off to the base control. Everything else is shared
' state, reachable from every partial of the class and, for the Public fields, from outside code:
' grid position indexes, timing counters, chart bounds and cursor values, paired sets of animation
' values, watermark indexes and byte arrays. Fields with no initializer start at zero, False or
' Nothing until some code assigns them.
Imports CalneZa
Imports CalneZa.EvneZa
Imports TalvaLor

Namespace MelriZa
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class Controllo_tipo_CalibrationArray
        Inherits System.Windows.Forms.UserControl

        'UserControl esegue l'overload del metodo Dispose per pulire l'elenco dei componenti.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Try/Finally makes MyBase.Dispose run even if disposing the container throws, so the
            ' base control's handle and resources are still released.
            Try
                ' Managed components are touched only when disposing is True, because on the
                ' finalizer path (False) they may already be collected. A Nothing container, as
                ' when the designer added no components, is skipped.
                If disposing AndAlso Components IsNot Nothing Then
                    Components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Richiesto da Progettazione
        Private Components As System.ComponentModel.IContainer

        ''' <summary>
        ''' WithEvents lets other partial declarations attach handlers to this tooltip through
        ''' Handles clauses.
        ''' </summary>
        Friend WithEvents SuperTooltip1 As DevComponents.DotNetBar.SuperTooltip

#Region "Dichiarazione variabili controlli griglia"
        Private ActiveRowIndex As Integer
        Private SelectedColumnIndex As Integer

#End Region

#Region "Proprieta parziali"
        Private ElapsedTicks As Long
        Private Descrittore As OggettoDescrittoreClass
        Private LastTickA As Long
        Private LastTickB As Long
        Private LastTickC As Long
        Private LastTickD As Long
        Private IsRefreshing As Boolean
#End Region

#Region "Menu sostituzione dati"
        'Varibili menu enmu tool strip sostituzione dati
#End Region

#Region "Menu editing 3D "
#End Region

        ''' <summary>
        ''' Being a Const, this False is compiled into every expression that reads it. Branches
        ''' guarded by it are fixed at build time, and callers in other assemblies keep the old
        ''' value until they are rebuilt.
        ''' </summary>
        Public Const modifica_calibrazione_abilitata As Boolean = False

#Region "control variables"
        Public CtrlWinKey As String       ' stringa chiave windows control
        Public animation_referenceOK As Boolean
        Public animation_activeVar As Boolean
#End Region

        Private ScaleFactor As Double
        Private DecimalPlaces As Short

        ''' <summary>
        ''' These arrays are declared without bounds, so each is Nothing until assigned. Code that
        ''' reads them must assign them first or check for Nothing.
        ''' </summary>
        Public Tabella_array_bp1() As Byte
        Public Tabella_array_bp2() As Byte
        Public Tabella_array_valori() As Byte

        Private VETTORE_VISUALIZZATO As ContenutoArray
        Private _arrayFlag As Boolean
        Private ImageList As ImageList
        Public Stability As ECTConst.ArrayStabilitylevels
        Private IsChartReady As Boolean
        Private IsSelectionChanged As Boolean
        Private VisibleRowCount As Integer
        Public colore_linea_cursore As Integer
        Public colore_linea_valorecorrente As Integer
        Public colore_linea_attiva_strip As Integer
        Public colore_linee_disattive_strip As Integer
        ''' <summary>
        ''' This two-dimensional array is also Nothing until it is allocated with bounds for both
        ''' dimensions.
        ''' </summary>
        Private CellIndexGrid As Integer(,)

#Region "variabili controllo 2D "
        Private IsMouseCaptured As Boolean

        ''' <summary>
        ''' These timestamps are UInt64. Under Visual Basic's default overflow checking, subtracting
        ''' a larger value from a smaller one raises OverflowException, so differences must be taken
        ''' as later minus earlier.
        ''' </summary>
        Private FirstTimestamp As UInt64
        Private LastTimestamp As UInt64
        Private ThresholdLow As Integer
        Private ThresholdHigh As Integer
        Private RefreshInterval As Integer
        Private IsAutoScroll As Boolean

        Private FrameStamp As UInt64
        Private FrameStampPrevious As UInt64
        Private PositionIndex As Integer
        Private OffsetBreakpoint1 As Integer
        Private ScrollOffset As Integer
        Private SplitterDistance As Integer
        Private IsHighlighted As Boolean
#End Region

#Region "variabili controllo 3d"
        Private LastRedrawStamp As UInt64
        Private LastUpdateStamp As UInt64
        Private MarkerIndex As Integer
        Private MarkerCount As Integer
        Private CursorColumn As Integer
        Private IsCursorVisible As Boolean
#End Region

#Region "Sezione grafico"
        Private ViewportWidth As Integer
        Private num_BP_2_step As Integer
        Private ViewportOffset As Integer
        Private ByteBuffer As Byte()

        Private IsInitialized As Boolean
        Private IsResizing As Boolean
        Private IsPrinting As Boolean
        Private BlockStartIndex As Integer
        Private ChartOffsetY As Integer
        Private ChartPadding As Integer

        Public CURSOREX As Double
        Public CURSOREX_INDEX As Integer
        Public ValGraficoMin As Double
        Public ValGraficoMax As Double
        Public AssexGraficoMin As Double
        Public AssexGraficoMax As Double

        ''' <summary>
        ''' The pre-prefixed fields form a second set parallel to the fields below, with the same
        ''' column, row, breakpoint-value and value types. This lets a previous point and a current
        ''' point be held at the same time.
        ''' </summary>
        Public ChartVar_animated_pre_C_BP As Integer
        Public ChartVar_animated_pre_R_BP As Integer
        Public ChartVar_animated_pre_C_BP_Val As Double
        Public ChartVar_animated_pre_R_BP_Val As Double
        Public ChartVar_animated_pre_C_Val As Double
        Public ChartVar_animated_pre_R_Val As Double
        Public ChartVar_ValidAnimationPoint As Boolean

        Public ChartVar_animated_C_BP As Integer
        Public ChartVar_animated_R_BP As Integer
        Public ChartVar_animated_C_BP_Val As Double
        Public ChartVar_animated_R_BP_Val As Double
        Public ChartVar_animated_C_Val As Double
        Public ChartVar_animated_R_Val As Double
        Public ChartVar_bp_C_corrente As Integer
        Public ChartVar_bp_R_corrente As Integer
        Public ChartVar_animated_2D_BP As Integer
        Public ChartVar_animated_2D_BP_Val As Double
        Public ChartVar_animated_2D_Val As Double
        Public ChartVar_bp_2D_corrente As Integer
#End Region

        'Variable used on 3d editing chart for all watermarks
        Public Index_Of_3d_Edit_watermark As Integer
        Public Index_Of_3d_WorkingPoint_watermark As Integer
        Public Index_Of_3d_EditingPointBP1_watermark As Integer
        Public Index_Of_3d_EditingPointBP2_watermark As Integer
        Public Index_Of_3d_WorkingPointBP1_watermark As Integer
        Public Index_Of_3d_WorkingPointBP2_watermark As Integer
        'variable to manage point selected on the 2D/3d grid for the current setting
        Public extern_current_x_index As Integer
        ''' <summary>
        ''' These indexes are Public, so outside code can set them directly, and nothing in this
        ''' declaration limits their range.
        ''' </summary>
        Public extern_current_z_index As Integer

        Private ExternalIndex As Integer
        Public Dati3d As TypeDati3d

    End Class
End Namespace
