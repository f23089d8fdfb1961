Namespace IxdeLio
Partial Public Class ArrayContainerControl

    ''' <summary>The type lists of each array kind (the menu file's CalibrationObjectType rows, FilterTable).</summary>
    Private _dsTipiVariabileArray, _dsTipiArray1D, _dsTipiArray2D, _dsTipiArrayHibrid As DataTable

    ''' <summary>The type code of an array's record (its Type column).</summary>
    Private Function GetIDType_DataRow(ByVal riga As DataRow) As Integer
        Return CInt(riga("Type"))
    End Function

End Class
End Namespace
