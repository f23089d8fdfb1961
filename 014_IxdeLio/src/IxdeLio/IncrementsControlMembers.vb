Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>An object that uses an increment: its name, table, descriptor (calibration type), channel address or byte offset, and part (0 value, 1–3 breakpoints).</summary>
Public Class PunteggioOggetto
    Public Factory_name As String
    Public TableName As String
    Public Descriptor As String
    Public AddrOff As Integer
    Public AddrOff_Byte As Integer
    Public DimIndex As Integer
End Class

Partial Public Class IncrementsControl

    ''' <summary>Whether unused increments were deleted, and which, in this session.</summary>
    Private Changed_remover As Boolean
    Private Changed_remover_cause As String = ""

    ''' <summary>Stops (True) or frees the increment boxes' handlers while the code fills them; gives back the previous state.</summary>
    Private Function AttivaDisattivaEventi_UC(ByVal blocca As Boolean) As Boolean
        AttivaDisattivaEventi_UC = Bloccodone_eventi
        Bloccodone_eventi = blocca
    End Function

    ''' <summary>
    ''' A name for a new increment from its values: A_small_large for an absolute one (tipo 0), P_small_large for a percentage one
    ''' (a point as P, a minus as M), with _n added when an increment has it already.
    ''' </summary>
    Private Function NomeUnivocoIncremento(ByVal tipo As Integer, ByVal minimo As Double, ByVal massimo As Double, ByVal percMin As Double, ByVal percMax As Double) As String
        Dim valori As Double() = If(tipo = 1, {percMin, percMax}, {minimo, massimo})
        Dim nome As String = If(tipo = 1, "P", "A")
        For Each v As Double In valori
            nome &= "_" & NUM_to_STRINGA_decimali_significativi(v, 6, ".").Replace(".", "P").Replace("-", "M")
        Next
        Dim n As Integer = 1
        Dim proposto As String = nome
        While uTrovaRecord("Increments", "ID='" & proposto & "'", proposto, "")
            n += 1
            proposto = nome & "_" & n
        End While
        Return proposto
    End Function

    ''' <summary>An object moved to another increment: the list of the increment's objects is drawn again once all are moved, nothing more per object.</summary>
    Private Sub AggiornaItemsDaRules_remover(ByVal oggetto As DataRow)
    End Sub

    Private Sub SetQuotaItemInizio_Rules(ByVal aggiungi As Boolean, ByVal oggetto As DataRow, ByVal dati As DataSet, ByVal segna As Boolean)
        If segna Then SetChangedflag(True)
    End Sub

End Class

Partial Module CommonModule

    ''' <summary>Each object that uses increment idIncremento, part by part.</summary>
    Public Sub riempi_oggetti_IncrementID(ByVal idIncremento As String, ByVal lista As List(Of PunteggioOggetto))
        For Each uso As KeyValuePair(Of DataRow, Integer) In OggettiCollegati(DeviceDataSet, "IncrementID", idIncremento)
            lista.Add(New PunteggioOggetto With {.Factory_name = StringaNonNull(uso.Key, "FactoryName"), .TableName = uso.Key.Table.TableName, .Descriptor = StringaNonNull(uso.Key, "CalibrationTypeID"),
                .AddrOff = CInt(Val(StringaNonNull(uso.Key, "TabAdr"))), .AddrOff_Byte = CInt(Val(StringaNonNull(uso.Key, "OffsetByte"))), .DimIndex = uso.Value})
        Next
    End Sub

    ''' <summary>
    ''' Each row that uses the scaling, formula or increment id (tipo ScalingID, FormulaID, IncrementID), with the part of it that does:
    ''' a channel's or virtual channel's own column (part 0), a calibration object's value (0) or breakpoints (1–3).
    ''' </summary>
    Public Iterator Function OggettiCollegati(ByVal dati As DataSet, ByVal tipo As String, ByVal id As String) As IEnumerable(Of KeyValuePair(Of DataRow, Integer))
        For Each tabella As DataTable In dati.Tables
            Dim colonne As String() = {}
            If tabella.TableName = "Channels" OrElse tabella.TableName = "VirtualChannels" Then
                colonne = {tabella.TableName.TrimEnd("s"c) & "_" & tipo}
            ElseIf tabella.TableName.StartsWith("Calibration") AndAlso tabella.Columns.Contains("CalibrationTypeID") Then
                colonne = {"Var_" & tipo, "BreakPoint1_" & tipo, "BreakPoint2_" & tipo, "BreakPoint3_" & tipo}
            End If
            For parte As Integer = 0 To colonne.Length - 1
                If Not tabella.Columns.Contains(colonne(parte)) Then Continue For
                For Each riga As DataRow In tabella.Rows
                    If riga.RowState <> DataRowState.Deleted AndAlso StringaNonNull(riga, colonne(parte)) = id Then Yield New KeyValuePair(Of DataRow, Integer)(riga, parte)
                Next
            Next
        Next
    End Function

End Module
End Namespace
