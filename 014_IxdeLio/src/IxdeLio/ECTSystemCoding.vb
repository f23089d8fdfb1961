Namespace IxdeLio
''' <summary>The editor's coding settings that the lists read.</summary>
Public Module ECTSystemCoding

    ''' <summary>True shows a variable's name and description rows in the editor's language only, False in every language.</summary>
    Public FilterVarDescLan As Boolean

End Module
End Namespace
