Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>The display editor's selection rectangle, which the hook overlay covers (set by frmWinEditor).</summary>
    Public Class HookBounds
        Public minx As Integer
        Public miny As Integer
        Public maxx As Integer
        Public maxy As Integer
    End Class
    Public HookConfig As New HookBounds
    ''' <summary>The grid markers drawn on the hook overlay, one a cell, column by column.</summary>
    Private _activeHooks() As MelriZaCommon.MelriZaCommonModule.PixelMarker
End Module
End Namespace
