Namespace IxdeLio
''' <summary>
''' The ELF symbols form's working state as its opener leaves it (ModIsActive and AlignLast in the form's second copy):
''' the changes panel shown (the values' and arrays' Complete with device set it), the last row made current.
''' </summary>
Module DbWorkingData

    Public Class i1QITa0qpm6hgLV7AUhX
        ''' <summary>The form opens with its changes panel (ModIsActive).</summary>
        Public Shared xtR0qdVVQHK As Boolean
        ''' <summary>The form opens on the table's last row (AlignLast).</summary>
        Public Shared tHZ0qFaTG64 As Boolean
    End Class

End Module
End Namespace
