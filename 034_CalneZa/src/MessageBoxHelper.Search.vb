Partial Public Module MessageModule

    Partial Public NotInheritable Class MessageBoxHelper

        ''' <summary>True when value lies in first..last, both included.</summary>
        Public Shared Function IsBetween(ByVal first As Double, ByVal value As Double, ByVal last As Double) As Boolean
            Return value >= first AndAlso value <= last
        End Function

        ''' <summary>A search text as a Like pattern that finds it anywhere in a name.</summary>
        Public Shared Function ToLikePattern(ByVal text As String) As String
            Return "*" & text & "*"
        End Function
    End Class
End Module
