Imports System.IO

''' <summary>
''' The result of a run without windows, written as Result.txt and Data.txt into each folder
''' given, where a production line's tools read it.
''' </summary>
Public NotInheritable Class Efinet

    Public Enum ResultEnumerator
        Success = 0
        ErrorOccured = 1
    End Enum

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Writes Result.txt (ResultN.txt for slot N above 0) holding the result's name into every
    ''' folder of both lists; the log folders are created when missing. True when every file
    ''' was written.
    ''' </summary>
    Public Shared Function PublishResultTxt(ByVal folders As List(Of String), ByVal logFolders As List(Of String), ByVal result As ResultEnumerator, ByVal slot As Integer) As Boolean
        Return Publish(FileName("Result", slot), result.ToString & vbCrLf, folders, logFolders)
    End Function

    ''' <summary>
    ''' Writes Data.txt (DataN.txt for slot N above 0): the message, then the table's column
    ''' names and each row, tab separated. True when every file was written.
    ''' </summary>
    Public Shared Function PublishDataTxt(ByVal message As String, ByVal table As DataTable, ByVal folders As List(Of String), ByVal logFolders As List(Of String), ByVal slot As Integer) As Boolean
        Dim text As New System.Text.StringBuilder
        text.AppendLine(message)
        If table IsNot Nothing AndAlso table.Columns.Count > 0 Then
            text.AppendLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each row As DataRow In table.Rows
                text.AppendLine(String.Join(vbTab, row.ItemArray.Select(Function(v) Convert.ToString(v))))
            Next
        End If
        Return Publish(FileName("Data", slot), text.ToString, folders, logFolders)
    End Function

    Private Shared Function FileName(ByVal name As String, ByVal slot As Integer) As String
        Return name & If(slot > 0, slot.ToString, "") & ".txt"
    End Function

    Private Shared Function Publish(ByVal fileName As String, ByVal text As String, ByVal folders As List(Of String), ByVal logFolders As List(Of String)) As Boolean
        Dim written As Boolean = True
        For Each folder As String In folders.Concat(logFolders)
            Try
                Directory.CreateDirectory(folder)
                File.WriteAllText(Path.Combine(folder, fileName), text)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                written = False
            End Try
        Next
        Return written
    End Function

End Class
