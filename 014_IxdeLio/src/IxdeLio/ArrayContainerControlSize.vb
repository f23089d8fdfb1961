Namespace IxdeLio
Partial Public Class ArrayContainerControl

    ' The counts of the theoretical size (AggiornaSizeTeoricaArray), from the current record's breakpoints
    ' (BreakPointN_Count), one entry a breakpoint: a shared axis or a curve its points, a map or a cuboid the
    ' values of a row (axis 1) and its rows (axis 2), as the ELF check counts a cuboid.
    Private Function ArrayArrayFix1BindingSource() As BindingSource
        Return BreakPointList(1)
    End Function

    Private Function ArrayArray1BindingSource() As BindingSource
        Return BreakPointList(1)
    End Function

    Private Function ArrayArray2RowBindingSource() As BindingSource
        Return BreakPointList(1)
    End Function

    Private Function ArrArray2RowBindingSource() As BindingSource
        Return BreakPointList(2)
    End Function

    Private Function ArrayArray3RowBindingSource() As BindingSource
        Return BreakPointList(1)
    End Function

    Private Function ArrArray3RowBindingSource() As BindingSource
        Return BreakPointList(2)
    End Function

    Private Function BreakPointList(ByVal asse As Integer) As BindingSource
        Dim riga As DataRow = CType(MyNavigator.BindingSource.Current, DataRowView).Row
        Dim colonna As String = "BreakPoint" & asse & "_Count"
        Dim conta As Integer = If(riga.Table.Columns.Contains(colonna) AndAlso Not IsDBNull(riga(colonna)), CInt(riga(colonna)), 0)
        Return New BindingSource(New Object(conta - 1) {}, "")
    End Function

    ''' <summary>
    ''' An array's theoretical size in bytes, by the ELF check's rule (FrmELFSymbolsCheck.DimensionsValueChanged): the
    ''' steps of a row times its rows (when it has rows), and one value more a breakpoint of each axis unless it is
    ''' equispaced or of a type that keeps none (the shared axes' 60, 61 and the 62–75 kinds), each value
    ''' nByteSingleValue bytes.
    ''' </summary>
    Private Function TheoreticalArraySize(ByVal passiRiga As Integer, ByVal righe As Integer, ByVal passoColonna As Integer, ByVal nByte As Integer, ByVal nByteSingleValue As Integer, ByVal equiSpaced As Boolean, ByVal tipo As Integer) As Integer
        Dim valori As Integer = passiRiga * Math.Max(righe, 1)
        If Not equiSpaced AndAlso Array.IndexOf(New Integer() {60, 61, 62, 63, 64, 65, 67, 68, 72, 73, 74, 75}, tipo) < 0 Then valori += passiRiga + righe
        Return valori * nByteSingleValue
    End Function

End Class
End Namespace
