Imports DevComponents.Instrumentation

Namespace MelriZa
''' <summary>
''' The gauge of a display page (control type 5): a circular scale from the channel's minimum to
''' its maximum with its tick intervals, a pointer at the value read (moving over the gauge's delay)
''' and the value as text under the pivot. Clicks on the dial reach the page through the two events.
''' </summary>
Public Class Controllo_tipo_Gauge
    Inherits UserControl

    Public CtrlWinKey As String
    ''' <summary>The divider of the scale's labels (1, 10, 100...), as the polling computes it.</summary>
    Public Divider As Integer
    Public Event MyGauge_MouseDown_Event(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MyGauge_DoubleClick_Event(ByVal sender As Object, ByVal e As EventArgs)

    Private ReadOnly _gauge As New GaugeControl()
    Private ReadOnly _scale As GaugeCircularScale
    Private ReadOnly _pointer As New GaugePointer With {.Name = "Pointer"}
    Private ReadOnly _valueText As New GaugeText With {.Name = "Value", .Location = New PointF(0.5F, 0.75F)}

    Public Sub New()
        Size = New Size(120, 120)
        _scale = New GaugeCircularScale(_gauge)
        _gauge.CircularScales.Add(_scale)
        _scale.Pointers.Add(_pointer)
        _gauge.GaugeItems.Add(_valueText)
        _gauge.Size = Size
        Controls.Add(_gauge)
        AddHandler _gauge.MouseDown, Sub(s, e) RaiseEvent MyGauge_MouseDown_Event(s, e)
        AddHandler _gauge.DoubleClick, Sub(s, e) RaiseEvent MyGauge_DoubleClick_Event(s, e)
    End Sub

    Public Property MyGauge_ValueText As String
        Get
            Return _valueText.Text
        End Get
        Set(ByVal value As String)
            _valueText.Text = value
        End Set
    End Property

    Public Property MyGauge_Left As Integer
        Get
            Return _gauge.Left
        End Get
        Set(ByVal value As Integer)
            _gauge.Left = value
        End Set
    End Property

    Public Property MyGauge_Top As Integer
        Get
            Return _gauge.Top
        End Get
        Set(ByVal value As Integer)
            _gauge.Top = value
        End Set
    End Property

    Public Property MyGauge_Size As Size
        Get
            Return _gauge.Size
        End Get
        Set(ByVal value As Size)
            _gauge.Size = value
        End Set
    End Property

    ''' <summary>The scale from minimum to maximum with its minor and major tick intervals; the pointer takes delay seconds to reach a value.</summary>
    Public Sub Let_Gauge_MinMaxValuesRangesUnitTicks(ByVal control As TalvaLor.CtrlWinClass, ByVal minimum As Double, ByVal maximum As Double, ByVal labelDivider As Integer, ByVal delay As Double, ByVal minorTick As Double, ByVal majorTick As Double)
        _scale.MinValue = minimum
        _scale.MaxValue = maximum
        If minorTick > 0 Then _scale.MinorTickMarks.Interval = minorTick
        If majorTick > 0 Then _scale.MajorTickMarks.Interval = majorTick
        _pointer.DampeningSweepTime = delay
        _gauge.Invalidate()
    End Sub

    Public Sub Let_Gauge_Pointer_Value(ByVal control As TalvaLor.CtrlWinClass, ByVal value As Double)
        _pointer.Value = value
    End Sub
End Class
End Namespace
