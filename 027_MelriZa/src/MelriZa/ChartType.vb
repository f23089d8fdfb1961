Namespace MelriZa
''' <summary>
''' The calibration-array window's 2D chart (CtrlWinClass.TwoDChartType): 0 none, 1 curve (BUTTON11),
''' 2 histogram (BUTTON12), 3 multi-axis (BUTTON13), as the toolbar's checks read them.
''' </summary>
Public Enum ChartType As Integer
    NoPlot = 0
    PlotCurve = 1
    PlotIstogram = 2
    PlotMultiAxis = 3
End Enum
End Namespace
