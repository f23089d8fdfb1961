Namespace ChartState
''' <summary>The charts' shared state: the object whose curve the charts show ("" none).</summary>
Module ChartInitializer
    Public CurrentSelection As String = ""

    ''' <summary>The charts start with no object selected.</summary>
    Public Sub Initialize()
        CurrentSelection = ""
    End Sub
End Module
End Namespace
