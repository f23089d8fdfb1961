Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class Values_Control

    ''' <summary>Set while the panel rewrites its fields from the current record: the record's own change events wait.</summary>
    Private flag_dataSetChanging As Boolean

    ''' <summary>Sets the flag above and gives back its value before.</summary>
    Private Function SetFlagDataSetChanging(ByVal valore As Boolean) As Boolean
        Dim prima As Boolean = flag_dataSetChanging
        flag_dataSetChanging = valore
        Return prima
    End Function

    ''' <summary>The scaling ID of a record of the values (its column prefisso &amp; ScalingID).</summary>
    Private Function ScalingIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "ScalingID")
    End Function

    ''' <summary>The formula ID of a record of the values (its column prefisso &amp; FormulaID).</summary>
    Private Function FormulaIDFromRow(ByVal riga As DataRow, ByVal prefisso As String) As String
        Return StringaNonNull(riga, prefisso & "FormulaID")
    End Function

End Class
End Namespace
