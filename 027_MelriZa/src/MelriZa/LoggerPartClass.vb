Imports System.IO
Imports TalvaLor

Namespace MelriZa
''' <summary>
''' One part of a log session being recorded: the channel table (one row a logged channel, the
''' MARKER last), the controls the values come from, the row being filled (Temp_Valori*), and the
''' rows written so far: times and raw records in memory streams for the MDF writer, engineering
''' values for the EBL file.
''' </summary>
Public Class LoggerPartClass
    Public Channels As New DataTable("Channels")
    Public Parte_DataInizio As Date
    Public Parte_DataFine As Date
    Public Parte_Records As Integer
    Public Parte_UTCOffsetInMinutes As Integer = CInt(TimeZoneInfo.Local.GetUtcOffset(Now).TotalMinutes)
    Public LogTriggerTimeTicks(-1) As Long
    Public TimeBinaryWriter As New BinaryWriter(New MemoryStream)
    Public DataBlockBinaryWriter As New BinaryWriter(New MemoryStream)
    Friend ReadOnly Times As New List(Of Double)
    Friend ReadOnly Values As New List(Of Double())
    Private ReadOnly controls As New List(Of CtrlWinClass)
    Private decu(0) As Double
    Private valL(0) As ULong
    Private valS(0) As String
    Private started As Boolean

    Public Sub New()
        For Each name In {"Name", "DisplayName", "DeviceName", "IDSymbolBase64", "Unit", "Format"}
            Channels.Columns.Add(name, GetType(String))
        Next
        For Each name In {"G1", "O1", "G2", "O2", "G3", "O3", "Minimum", "Maximum", "AverageSamplingRate", "MinimumSamplingRate", "MaximumSamplingRate"}
            Channels.Columns.Add(name, GetType(Double))
        Next
        For Each name In {"Signed", "IsNumeric", "IsFloat", "VariableSamplingRate", "Managed"}
            Channels.Columns.Add(name, GetType(Boolean))
        Next
        Channels.Columns.Add("Size", GetType(Integer))
        Channels.Columns.Add("EFIID", GetType(Long))
        Channels.Columns.Add("DataRecordCount", GetType(Integer))
    End Sub

    ''' <summary>The number of values of a row: the channels of the table, MARKER included.</summary>
    Public ReadOnly Property conteggioCanaliLoggati As Integer
        Get
            Return Channels.Rows.Count
        End Get
    End Property

    Public Property CurrentPartControls(ByVal index As Integer) As CtrlWinClass
        Get
            Return controls(index)
        End Get
        Set(ByVal value As CtrlWinClass)
            While controls.Count <= index
                controls.Add(Nothing)
            End While
            controls(index) = value
        End Set
    End Property

    ' The row being filled, one value a channel from 0 like acquisizione's arrays.
    Public ReadOnly Property Temp_ValoriDECU As Double()
        Get
            If decu.Length < conteggioCanaliLoggati Then ReDim Preserve decu(conteggioCanaliLoggati - 1)
            Return decu
        End Get
    End Property

    Public ReadOnly Property Temp_ValoriL As ULong()
        Get
            If valL.Length < conteggioCanaliLoggati Then ReDim Preserve valL(conteggioCanaliLoggati - 1)
            Return valL
        End Get
    End Property

    Public ReadOnly Property Temp_ValoriS As String()
        Get
            If valS.Length < conteggioCanaliLoggati Then ReDim Preserve valS(conteggioCanaliLoggati - 1)
            Return valS
        End Get
    End Property

    ''' <summary>
    ''' Adds a row: its time in seconds from the part's start, then each channel's raw value in its
    ''' size (the MDF record), and its engineering value.
    ''' </summary>
    Public Sub WriteBinaryDataToCurrentPart(ByVal row As acquisizione)
        If Not started Then
            Parte_DataInizio = row.Tempo_Date
            started = True
        End If
        Parte_DataFine = row.Tempo_Date
        Dim t As Double = (row.Tempo_Date - Parte_DataInizio).TotalSeconds
        TimeBinaryWriter.Write(t)
        DataBlockBinaryWriter.Write(t)
        Dim eng(Channels.Rows.Count - 1) As Double
        For i = 0 To Channels.Rows.Count - 1
            Dim ch = Channels.Rows(i)
            Dim size = CInt(ch("Size"))
            Dim raw As ULong = row.valoriL(i)
            DataBlockBinaryWriter.Write(BitConverter.GetBytes(raw), 0, size)
            If CBool(ch("IsFloat")) Then
                eng(i) = row.valoriDECU(i)
            Else
                eng(i) = New GallaNor.ScaleConverter(ch).Bintoing_X(raw, size, CBool(ch("Signed")))
            End If
        Next
        Times.Add(t)
        Values.Add(eng)
        Parte_Records += 1
    End Sub

    Public Sub CloseBinaryWriters()
        TimeBinaryWriter.Flush()
        DataBlockBinaryWriter.Flush()
    End Sub

    ''' <summary>The part as the log reader (ElneTix) holds it: the time channel first, then the channels.</summary>
    Friend Function ToReaderPart() As ElneTix.PartClass
        Dim part As New ElneTix.PartClass(ElneTix.CommonEnums.dataFileTypeEnum.EBL)
        part.Channels = Channels.Copy()
        Dim timeRow = part.Channels.NewRow()
        timeRow.ItemArray = {"Time", "Time", "", "", "s", "0.000", 1, 0, 0, 1, 1, 0, 0, 0, 0, 0, 0, False, True, True, False, True, 8, 0, Parte_Records}
        part.Channels.Rows.InsertAt(timeRow, 0)
        Dim count = part.Channels.Rows.Count
        ReDim part.CanaleTempi(count - 1)
        ReDim part.CoordinatePuntiCanale(count - 1)
        For c = 0 To count - 1
            Dim values(Parte_Records - 1) As Double
            For r = 0 To Parte_Records - 1
                values(r) = If(c = 0, Times(r), Me.Values(r)(c - 1))
            Next
            part.CanaleTempi(c) = New ElneTix.MemoryBasedChannel(Parte_Records)
            part.CanaleTempi(c).SetValues(Times.ToArray())
            part.CoordinatePuntiCanale(c) = New ElneTix.MemoryBasedChannel(Parte_Records)
            part.CoordinatePuntiCanale(c).SetValues(values)
            part.CoordinatePuntiCanale(c).SetEnabled(True)
        Next
        part.DataInizioParte = Parte_DataInizio
        part.DataFineParte = Parte_DataFine
        part.Duration = (Parte_DataFine - Parte_DataInizio).TotalSeconds
        Return part
    End Function
End Class
End Namespace
