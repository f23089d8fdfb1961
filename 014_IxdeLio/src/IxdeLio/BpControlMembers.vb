Imports CalneZa
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class BpControl

    ''' <summary>The breakpoint's change is the device's: the editor marks it changed.</summary>
    Private Sub UpdateDB(ByVal modificato As Boolean)
        SetChangedflag(modificato)
    End Sub

    ''' <summary>The breakpoint's monotonicity ID (its Monotonicity column), 0 when it has none.</summary>
    Private Function GetMonotonicy(ByVal riga As DataRow) As Integer
        Return CInt(Val(StringaNonNull(riga, PrefissoCalibrations & "Monotonicity")))
    End Function

End Class
End Namespace
