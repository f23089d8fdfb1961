Namespace IxdeLio
''' <summary>
''' The ELF symbols form's working state as its opener leaves it (under the names the form's second copy gives them):
''' the changes panel shown (the values' and arrays' Complete with device set it), the last row made current.
''' </summary>
Module DbWorkingData

    Public Class ElfSymbolsCheckState
        ''' <summary>The form opens with its changes panel.</summary>
        Public Shared ModIsActive As Boolean
        ''' <summary>The form opens on the table's last row.</summary>
        Public Shared AlignLast As Boolean
    End Class

End Module
End Namespace
