Imports CalneZa
Imports System.IO

Namespace MelriZa
''' <summary>
''' The session a LogClass records: its header, description, start and end, and its parts. The
''' EBL file is written as the log reader (ElneTix) reads it: version, session count, then the
''' session; the MDF file through MdfWriter from the current part.
''' </summary>
Public Class LoggerSessionClass
    Implements IDisposable

    Public Sessione_Intestazione As String = ""
    Public Sessione_Descrizione As String = ""
    Public Sessione_DataInizioSessione As Date
    Public Sessione_DataInizioSessione_Flag As Boolean
    Public Sessione_DataFineSessione As Date
    Public Sessione_ParteCorrente As Integer
    Public SessionParts As New List(Of LoggerPartClass)
    Private ReadOnly logMode As LogModeEnum
    Private savingWorker As Threading.Tasks.Task

    Public Sub New(ByVal mode As LogModeEnum, ByVal ebl As Boolean, ByVal etl As Boolean, ByVal mdf As Boolean, ByVal start As Date)
        logMode = mode
        Sessione_DataInizioSessione = start
        Sessione_DataFineSessione = start
    End Sub

    Public Sub AddPart(ByVal primafinestra As Integer, ByVal ultimafinestra As Integer, ByVal colonne(,) As Integer)
        SessionParts.Add(New LoggerPartClass)
        Sessione_ParteCorrente = SessionParts.Count - 1
    End Sub

    ''' <summary>The first row sets the session's start; every row its end.</summary>
    Public Sub SettaDateSessioneEparte(ByVal row As acquisizione)
        If Not Sessione_DataInizioSessione_Flag Then
            Sessione_DataInizioSessione = row.Tempo_Date
            Sessione_DataInizioSessione_Flag = True
        End If
        Sessione_DataFineSessione = row.Tempo_Date
    End Sub

    Public Sub FlushThemAll()
        For Each part In SessionParts
            part.CloseBinaryWriters()
        Next
    End Sub

    Public ReadOnly Property SavingWorkerISBusy As Boolean
        Get
            Return savingWorker IsNot Nothing AndAlso Not savingWorker.IsCompleted
        End Get
    End Property

    ''' <summary>The autosave: writes the EBL file in the background.</summary>
    Public Sub PrepareSavingWorker(ByVal fileName As String)
        If SavingWorkerISBusy Then Return
        Dim session = ToReaderSession()
        savingWorker = Threading.Tasks.Task.Run(Sub() WriteEBL(fileName, session))
    End Sub

    Public Function ScriviFileBinarioComplessivo(ByVal fileName As String) As Boolean
        Return WriteEBL(fileName, ToReaderSession())
    End Function

    Private Function ToReaderSession() As ElneTix.SessionClass
        Dim session As New ElneTix.SessionClass With {.intestazione = Sessione_Intestazione, .descrizione = Sessione_Descrizione,
            .dataInizioSessione = Sessione_DataInizioSessione, .dataFineSessione = Sessione_DataFineSessione}
        For Each part In SessionParts
            session.parti.Add(part.ToReaderPart())
        Next
        Return session
    End Function

    Private Shared Function WriteEBL(ByVal fileName As String, ByVal session As ElneTix.SessionClass) As Boolean
        Try
            Using writer As New BinaryWriter(New FileStream(fileName, FileMode.Create, FileAccess.Write))
                writer.Write(3)
                writer.Write(1)
                session.WriteToEBLFile(Nothing, writer)
            End Using
            Return True
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try
    End Function

    Public Function ScriviFileMDFComplessivo(ByVal fileName As String) As Boolean
        Try
            Dim part = SessionParts(Sessione_ParteCorrente)
            Dim writer As New MdfWriter(fileName, Sessione_Intestazione, (part.Parte_DataFine - part.Parte_DataInizio).TotalSeconds, part)
            Return writer.Write(New List(Of String), New List(Of String))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try
    End Function

    ' The parts stay: the log's stop, which follows its save, closes the current part's writers.
    Public Sub Dispose() Implements IDisposable.Dispose
        FlushThemAll()
    End Sub
End Class
End Namespace
