Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>
    ''' The load state of a display window (NotLoaded, Loading, Loaded, Normal) and the kind of
    ''' page it shows.
    ''' </summary>
    Public Enum LoadStatus
        None = 0
        NotLoaded
        Loading
        Loaded
        Normal
        Standard
        CSU
        LDA
        HorizontalView
        VerticalView
        MultiDisplay
        SCADAEDITORMODE
        UMBOUNDED
        AggregatoreControlliMisurePotenziometriQuad
    End Enum
End Module
End Namespace
