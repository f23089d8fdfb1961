Imports System.IO

''' <summary>
''' The temporary files of the suite, kept in the ECT folder of the system's temp folder.
''' </summary>
Public NotInheritable Class FileSystem

    Private Sub New()
    End Sub

    Private Shared Function TempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ECT")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A new, empty file in the ECT temp folder, with a name no other file has.</summary>
    Public Shared Function GetECTTempFileName() As String
        Dim fileName As String = Path.Combine(TempFolder(), Guid.NewGuid().ToString("N") & ".tmp")
        File.Create(fileName).Dispose()
        Return fileName
    End Function

    ''' <summary>
    ''' True when a file can be written in the folder: a probe file is made there and deleted.
    ''' A missing folder, or one the user may not write in, gives False.
    ''' </summary>
    Public Shared Function HasWritePermissionOnDir(ByVal folder As String) As Boolean
        Dim probe As String = Path.Combine(folder, Guid.NewGuid().ToString("N") & ".tmp")
        Try
            File.Create(probe, 1, FileOptions.DeleteOnClose).Dispose()
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files of the ECT temp folder made at or after since, such as those of the
    ''' session that is closing. A file still in use is left.
    ''' </summary>
    Public Shared Sub DeleteTemporaryFilesSinceDate(ByVal since As DateTime)
        For Each fileName As String In Directory.GetFiles(TempFolder())
            If File.GetCreationTime(fileName) >= since Then
                Try
                    File.Delete(fileName)
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            End If
        Next
    End Sub

End Class

''' <summary>The running session of the program.</summary>
Public NotInheritable Class SessionInfo

    Public Shared ReadOnly Current As New SessionInfo

    ''' <summary>When the process started.</summary>
    Public ReadOnly StartTime As DateTime = Process.GetCurrentProcess().StartTime

    Private Sub New()
    End Sub

End Class

''' <summary>DataTable filter helpers.</summary>
Public NotInheritable Class Data

    Private Sub New()
    End Sub

    ''' <summary>
    ''' value as a literal inside a quoted DataTable filter: quotes are doubled and the
    ''' wildcards * and % and the brackets are enclosed in brackets.
    ''' </summary>
    Public Shared Function EscapeLikeValue(ByVal value As String) As String
        Dim result As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                Case "]"c, "["c, "%"c, "*"c
                    result.Append("[").Append(c).Append("]")
                Case "'"c
                    result.Append("''")
                Case Else
                    result.Append(c)
            End Select
        Next
        Return result.ToString
    End Function

End Class

''' <summary>A DLL loaded in a process: its file name and its folder.</summary>
Public Class [Module]

    Public ReadOnly ModuleName As String
    Public ReadOnly ModulePath As String

    Public Sub New(ByVal moduleName As String, ByVal modulePath As String)
        Me.ModuleName = moduleName
        Me.ModulePath = modulePath
    End Sub

End Class

''' <summary>The DLLs a process has loaded.</summary>
Public NotInheritable Class DllModules

    Private Sub New()
    End Sub

    Public Shared Function CollectModules(ByVal process As Process) As List(Of [Module])
        Dim result As New List(Of [Module])
        ' Mono gives the program's own file as every module's FileName; where the process's memory
        ' map can be read (Linux), the file each module was loaded from is taken from it.
        Dim mapFile As String = "/proc/" & process.Id & "/maps"
        Dim maps() As String = If(File.Exists(mapFile), File.ReadAllLines(mapFile), New String() {})
        For Each loaded As ProcessModule In process.Modules
            Dim fileName As String = loaded.FileName
            Dim mapped As String = Array.Find(maps, Function(line) line.EndsWith("/" & loaded.ModuleName))
            If mapped IsNot Nothing Then fileName = mapped.Substring(mapped.IndexOf("/"c))
            result.Add(New [Module](loaded.ModuleName, Path.GetDirectoryName(fileName)))
        Next
        Return result
    End Function

End Class
