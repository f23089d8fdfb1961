Imports System.IO
Imports System.IO.Compression

Namespace CompressionP
''' <summary>
''' Packs and unpacks profile archives (.XIP, a ZIP file whose entries are paths relative to the
''' data folder). CaricaDati mode 0 packs the given files into the target (asked for when empty),
''' modes 1 (import) and 2 (open for changes) unpack an archive into the data folder. Unless
''' silent, the form then lists what was done.
''' </summary>
Public Class CompressionForm

    ''' <summary>
    ''' Raised after a pack with the folder the archive went to, and the extra-files folder.
    ''' </summary>
    Public Event RegistraPercorsoFileAggiuntivi(ByVal profilePath As String, ByVal extraFilesPath As String)

    Private ReadOnly ownerForm As Form

    Public Sub New(ByVal owner As Form)
        InitializeComponent()
        ownerForm = owner
    End Sub

    Public Sub CaricaDati(ByVal mode As Integer, ByVal dataDirectory As String, ByVal menuData As DataSet, ByVal product As String, ByVal fileList As List(Of String), ByVal hasExtraFiles As Boolean, ByVal archiveFile As String, ByVal profilePath As String, ByVal extraFilesPath As String, ByVal silent As Boolean, ByVal overwrite As Boolean)
        Dim baseDir As String = Path.GetFullPath(dataDirectory).TrimEnd("\"c, "/"c)
        If mode = 0 Then
            If archiveFile = "" Then
                Using dialog As New SaveFileDialog With {.Filter = "Compressed XIP files (*.XIP)|*.XIP", .DefaultExt = "XIP", .InitialDirectory = profilePath, .OverwritePrompt = True}
                    If dialog.ShowDialog(ownerForm) <> DialogResult.OK Then Exit Sub
                    archiveFile = dialog.FileName
                End Using
            End If
            If File.Exists(archiveFile) Then File.Delete(archiveFile)
            Using archive As ZipArchive = ZipFile.Open(archiveFile, ZipArchiveMode.Create)
                For Each fileName As String In fileList
                    Dim fullName As String = FindFile(fileName)
                    If fullName = "" Then Continue For
                    Dim entryName As String = Path.GetFileName(fullName)
                    If fullName.StartsWith(baseDir & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then entryName = fullName.Substring(baseDir.Length + 1)
                    archive.CreateEntryFromFile(fullName, entryName.Replace("\"c, "/"c))
                    ArchiveEntries.Items.Add(entryName)
                Next
            End Using
            RaiseEvent RegistraPercorsoFileAggiuntivi(Path.GetDirectoryName(archiveFile), extraFilesPath)
        Else
            Using archive As ZipArchive = ZipFile.OpenRead(archiveFile)
                For Each entry As ZipArchiveEntry In archive.Entries
                    If entry.Name = "" Then Continue For
                    Dim target As String = Path.GetFullPath(Path.Combine(baseDir, entry.FullName.Replace("\"c, "/"c).Replace("/"c, Path.DirectorySeparatorChar)))
                    ' An entry may not leave the data folder.
                    If Not target.StartsWith(baseDir & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Continue For
                    If File.Exists(target) And Not overwrite Then
                        If silent OrElse MsgBox(target, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Application.Info.Title) <> MsgBoxResult.Yes Then Continue For
                    End If
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    entry.ExtractToFile(target, True)
                    ArchiveEntries.Items.Add(entry.FullName)
                Next
            End Using
        End If
        ArchiveLabel.Text = archiveFile
        If Not silent Then Me.ShowDialog(ownerForm)
    End Sub

    ''' <summary>
    ''' The list holds upper-cased paths; on a case-sensitive file system the file on disk is
    ''' found by comparing names without case. Returns "" when there is none.
    ''' </summary>
    Private Function FindFile(ByVal fileName As String) As String
        If File.Exists(fileName) Then Return Path.GetFullPath(fileName)
        Dim dir As String = Path.GetDirectoryName(fileName)
        If dir Is Nothing OrElse dir = "" Then Return ""
        dir = FindDirectory(dir)
        If dir = "" Then Return ""
        For Each candidate As String In Directory.GetFiles(dir)
            If String.Compare(Path.GetFileName(candidate), Path.GetFileName(fileName), True) = 0 Then Return candidate
        Next
        Return ""
    End Function

    Private Function FindDirectory(ByVal dir As String) As String
        If Directory.Exists(dir) Then Return dir
        Dim parent As String = Path.GetDirectoryName(dir)
        If parent Is Nothing OrElse parent = "" Then Return ""
        parent = FindDirectory(parent)
        If parent = "" Then Return ""
        For Each candidate As String In Directory.GetDirectories(parent)
            If String.Compare(Path.GetFileName(candidate), Path.GetFileName(dir), True) = 0 Then Return candidate
        Next
        Return ""
    End Function

End Class
End Namespace
