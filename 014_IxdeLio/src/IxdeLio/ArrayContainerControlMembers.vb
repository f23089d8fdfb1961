Namespace IxdeLio
Partial Public Class ArrayContainerControl

    ''' <summary>The type lists of each array kind (the menu file's CalibrationObjectType rows, FilterTable).</summary>
    Private _dsTipiVariabileArray, _dsTipiArray1D, _dsTipiArray2D, _dsTipiArrayHibrid As DataTable

End Class
End Namespace
