''' <summary>
''' Collects file, folder and DLL helpers that other parts of the program call, with no shared state
''' between calls. Most helpers wrap a System.IO call so that a failure becomes an empty string,
''' False or a silent no-op instead of an exception, though CopyDirectory, GetFileVersion and
''' AvailableDrive let errors through. The path-splitting helpers share one rule: a leading dot is
''' stripped from the extension. The DLL helpers load a library through the kernel32 declarations at
''' the end of the module and free it before returning, and OldEcbClientDll chains
''' Loaded_DLL_FullPath and GetFileVersion to judge the DLL by its major version number.
''' </summary>
Public Module FileModule

    Public Sub SafeMakeDir(ByVal cartella As String)
        Try
            ' CreateDirectory also builds any missing parent folders and does nothing if the
            ' folder already exists, so only errors such as a bad path or missing rights reach the
            ' empty Catch.
            My.Computer.FileSystem.CreateDirectory(cartella)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub SafeKill(ByVal Filename As String)
        Try
            System.IO.File.Delete(Filename)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns its three parts through the ByRef arguments, and all three are blanked when the
    ''' input is empty or the path cannot be parsed. For example, " C:\dir\a.txt " is trimmed and
    ''' gives Percorso "C:\dir", FILEname "a" and Estensione "txt".
    ''' </summary>
    Public Sub dividi_nome_file(ByVal nome_completo_in As String, ByRef Percorso As String, _
                ByRef FILEname As String, ByRef Estensione As String)
        nome_completo_in = Trim(nome_completo_in)
        If nome_completo_in = "" Then
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End If
        Try
            Percorso = System.IO.Path.GetDirectoryName(nome_completo_in)
            Estensione = System.IO.Path.GetExtension(nome_completo_in)
            FILEname = System.IO.Path.GetFileNameWithoutExtension(nome_completo_in)
        Catch
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End Try
        ' GetExtension returns the extension with its dot, such as ".txt", and this check keeps
        ' only the text after the dot.
        If Len(Estensione) > 1 Then
            If Left(Estensione, 1) = "." Then
                Estensione = Right(Estensione, Len(Estensione) - 1)
            End If
        End If
    End Sub

    Public Function GetTemporaryDirectory() As String
        Return System.IO.Path.GetTempPath
    End Function

    Public Function GetSystemDirectoryVB() As String
        Return Environment.SystemDirectory
    End Function

    Public Function GetFileWithoutExt(ByVal nome_completo_in As String) As String
        If nome_completo_in = "" Then
            GetFileWithoutExt = ""
        Else
            GetFileWithoutExt = System.IO.Path.GetFileNameWithoutExtension(nome_completo_in)
        End If
    End Function

    ''' <summary>
    ''' Unlike GetFileExtWithoutDot, the result is upper-cased, so "report.Pdf" gives "PDF". A name
    ''' with no extension gives "".
    ''' </summary>
    Public Function GetExtension(ByVal FileName As String) As String
        Dim temp As String
        If FileName = "" Then
            GetExtension = ""
        Else
            temp = System.IO.Path.GetExtension(FileName)
            If Len(temp) > 1 Then
                If Left(temp, 1) = "." Then
                    temp = Right(temp, Len(temp) - 1)
                End If
            End If
            GetExtension = UCase(temp)
        End If
    End Function

    Public Function GetPath(ByVal filename As String) As String
        Try
            ' GetDirectoryName returns Nothing for a root such as "C:\", and only an exception is
            ' turned into "".
            GetPath = System.IO.Path.GetDirectoryName(filename)
        Catch ex As Exception
            GetPath = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Compares each drive's name, after passing it through SostituisciStringa, with the argument.
    ''' The comparison ignores case and surrounding spaces, and the loop stops at the first match.
    ''' </summary>
    Public Function AvailableDrive(ByVal drive As String) As Boolean
        For Each value As System.IO.DriveInfo In My.Computer.FileSystem.Drives
            Dim temp As String = value.Name
            SostituisciStringa(temp, "\", "")
            If temp.ToUpper.Trim = drive.ToUpper.Trim Then
                AvailableDrive = True
                Exit Function
            End If
        Next
        AvailableDrive = False
    End Function

    ''' <summary>
    ''' Works depth first: the files in each subfolder are deleted, then the recursive call empties
    ''' the subfolder and removes it. After that the base folder's own files go and RmDir removes
    ''' the base folder, which only works once it is empty. Any error stops the whole walk silently.
    ''' </summary>
    Public Sub DeleteTree(ByVal BaseFolder As String)
        Try
            Dim myfolder As String, myfile As String
            For Each myfolder In System.IO.Directory.GetDirectories(BaseFolder)
                For Each myfile In System.IO.Directory.GetFiles(myfolder)
                    My.Computer.FileSystem.DeleteFile(myfile)
                Next
                DeleteTree(myfolder)
            Next
            For Each myfile In System.IO.Directory.GetFiles(BaseFolder)
                My.Computer.FileSystem.DeleteFile(myfile)
            Next
            RmDir(BaseFolder)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' File.Delete does not throw for a file that does not exist, so a missing file also returns
    ''' True. False means that an error such as a locked file, a bad path or missing rights
    ''' occurred.
    ''' </summary>
    Public Function File_SafeDelete(ByVal NomeCompletoFile As String) As Boolean
        Try
            System.IO.File.Delete(NomeCompletoFile)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function File_SafeCopy(ByVal NomeSorgente As String, ByVal NomeTarget As String, ByVal overwriteflag As Boolean) As Boolean
        Try
            System.IO.File.Copy(NomeSorgente, NomeTarget, overwriteflag)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Function GetFileVersion(ByVal myfile As String) As String
        ' GetVersionInfo throws if the file is missing. FileVersion is Nothing when the file has
        ' no version resource, and callers comparing it with "" treat that as empty.
        Return FileVersionInfo.GetVersionInfo(myfile).FileVersion
    End Function

    ''' <summary>
    ''' Checks only the characters that are invalid anywhere in a path, not the stricter file-name
    ''' set, so an empty string returns True and Nothing returns False.
    ''' </summary>
    Public Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        If name Is Nothing Then
            IsValidFileNameOrPath = False
            Exit Function
        End If
        For Each badChar As Char In System.IO.Path.GetInvalidPathChars
            If InStr(name, badChar) > 0 Then
                IsValidFileNameOrPath = False
                Exit Function
            End If
        Next
        IsValidFileNameOrPath = True
    End Function

    Public Function FilenameIsAValidWindowsFileName(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False
        ' Determines if there are bad characters in the name.
        Try

            ' Intersect treats the string as a sequence of characters, so any single character
            ' shared with the invalid file-name set makes the result False. An empty name returns
            ' True.
            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try


    End Function
    Public Function DisplayContainerNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        ' The same allow-list of letters, digits, space, hyphen and underscore is passed to
        ' caratteri_proibiti here and in ProfileNameIsOK and TabNameIsOK, and a True result
        ' rejects the name before the invalid-character test runs.
        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    Public Function ProfileNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    Public Function TabNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    Public Function FileIsInUse(ByVal filename As String) As Boolean
        Dim handle As System.IO.FileStream = Nothing
        Dim temp As Boolean = False
        Try
            ' Opening with FileShare.None fails if any other handle is open on the file. Because
            ' every exception yields True, a missing file or a denied access is also reported as
            ' in use.
            handle = System.IO.File.Open(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
            handle.Close()
            handle.Dispose()
            temp = False
        Catch ioEx As System.IO.IOException
            temp = True
        Catch ex As Exception
            temp = True
        End Try
        Return temp
    End Function

    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)

        Dim SourceDir As New System.IO.DirectoryInfo(SourcePath)
        Dim DestDir As New System.IO.DirectoryInfo(DestPath)

        ' Files come first and subfolders are handled by recursion with the same Overwrite flag,
        ' so the whole tree is mirrored under DestPath.
        If SourceDir.Exists Then

            ' Only the last level of the destination is created, so its parent, if any, must already exist.
            ' Recursive calls pass this check because DestDir exists by then.
            If DestDir.Parent IsNot Nothing AndAlso Not DestDir.Parent.Exists Then
                Throw New System.IO.DirectoryNotFoundException _
                    ("Destination directory does not exist: " & DestDir.Parent.FullName)
            End If

            If Not DestDir.Exists Then
                DestDir.Create()
            End If

            For Each fileitem As System.IO.FileInfo In SourceDir.GetFiles
                If Overwrite Then
                    fileitem.CopyTo(System.IO.Path.Combine _
                        (DestDir.FullName, fileitem.Name), True)
                Else
                    ' With Overwrite False, files that already exist at the destination are
                    ' skipped rather than raising the error that CopyTo would throw.
                    If Not System.IO.File.Exists(System.IO.Path.Combine _
                        (DestDir.FullName, fileitem.Name)) Then
                        fileitem.CopyTo(System.IO.Path.Combine _
                            (DestDir.FullName, fileitem.Name), False)
                    End If
                End If
            Next

            For Each folderitem As System.IO.DirectoryInfo In SourceDir.GetDirectories
                CopyDirectory(folderitem.FullName, System.IO.Path.Combine _
                    (DestDir.FullName, folderitem.Name), Overwrite)
            Next

        Else
            ' Unlike the other helpers in this module, a missing source is raised to the caller
            ' instead of being swallowed.
            Throw New System.IO.DirectoryNotFoundException _
                ("Source directory does not exist: " & SourceDir.FullName)
        End If

    End Sub


    Public Function GetFileExtWithoutDot(ByVal sFile As String) As String
        If sFile = "" Then
            GetFileExtWithoutDot = ""
        Else
            Dim temp As String
            temp = System.IO.Path.GetExtension(sFile)
            If Len(temp) > 1 Then
                If Left(temp, 1) = "." Then
                    temp = Right(temp, Len(temp) - 1)
                End If
            End If
            GetFileExtWithoutDot = temp
        End If
    End Function

    Public Function GetFileAndExt(ByVal sFile As String) As String
        ' Returns the name with its extension and no folder, so "C:\a\b.txt" gives "b.txt".
        Return System.IO.Path.GetFileName(sFile)
    End Function

    Public Function IsFileReadOnly(ByVal FileName As String) As Boolean
        Try
            Dim myfileinfo As New System.IO.FileInfo(FileName)
            Return myfileinfo.IsReadOnly
        Catch ex As Exception
            ' Any exception while reading the attribute yields False rather than propagating.
            Return False
        End Try
    End Function

    Public Function OldEcbClientDll() As Boolean
        OldEcbClientDll = True
        Dim fileversion As String
        Dim dllpath As String = Loaded_DLL_FullPath("ecbclientdll.dll")
        If dllpath = "" Then Exit Function
        fileversion = GetFileVersion(dllpath)
        If fileversion = "" Then Exit Function
        Try
            Dim temp As String() = Split(fileversion, ".")
            If Val(temp(0)) > 2 Then
                OldEcbClientDll = False
            End If
        Catch ex As Exception
        End Try
    End Function


    Public Function Loaded_DLL_FullPath(ByVal dllname As String) As String
        Dim dllHandle As IntPtr
        Loaded_DLL_FullPath = ""
        ' LoadLibrary adds a reference, so the DLL is certain to be in the module list while the
        ' list is read. The FreeLibrary call below removes only that reference, which leaves a DLL
        ' the process had already loaded still in place.
        dllHandle = LoadLibrary(dllname)
        If dllHandle <> IntPtr.Zero Then
            Dim C1 As New List(Of ECTSCLibrary2.Module)
            C1 = ECTSCLibrary2.DllModules.CollectModules(Process.GetCurrentProcess())
            For Each mymodule As ECTSCLibrary2.Module In C1
                ' Only the module name is lower-cased before the comparison, so a match needs
                ' dllname to be passed in lower case.
                If mymodule.ModuleName.ToLower = dllname Then
                    Loaded_DLL_FullPath = System.IO.Path.Combine(mymodule.ModulePath, mymodule.ModuleName)
                    Exit For
                End If
            Next
            FreeLibrary(dllHandle)
        End If
    End Function

    Public Function FunctionExists_in_DLL(ByVal dllname As String, ByVal functionname As String) As Boolean
        Dim dllHandle As IntPtr
        Dim addr As UIntPtr
        FunctionExists_in_DLL = False
        dllHandle = LoadLibrary(dllname)
        If dllHandle <> IntPtr.Zero Then
            ' A zero address means the library has no export by that name. A library that fails to
            ' load also gives False.
            addr = GetProcAddress(dllHandle, functionname)
            If addr = UIntPtr.Zero Then
                FunctionExists_in_DLL = False
            Else
                FunctionExists_in_DLL = True
            End If
            FreeLibrary(dllHandle)
        End If
    End Function


    ''' <summary>
    ''' The Ansi declarations pass strings as ANSI, which GetProcAddress needs because export names
    ''' are ANSI only.
    ''' </summary>
    Private Declare Ansi Function LoadLibrary Lib "Kernel32.dll" Alias "LoadLibraryA" (ByVal dllname As String) As IntPtr

    Private Declare Ansi Function GetProcAddress Lib "Kernel32.dll" (ByVal handle As IntPtr, ByVal procedureName As String) As UIntPtr

    Private Declare Ansi Function FreeLibrary Lib "kernel32" (ByVal handle As IntPtr) As Boolean


End Module
