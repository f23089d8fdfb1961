' Offers file-system helpers: directory creation and removal, file copy and delete, path
' splitting, name validation, encoding lookup, probing DLLs, and showing text in a viewer. Most
' helpers swallow exceptions and report failure through an empty string, False or a default value
' rather than throwing. CopyDirectory is the exception: it raises DirectoryNotFoundException. The
' DLL helpers pair each load call with FreeLibrary. ShowTextContentInDefaultApplicationOrMelvaFen
' writes a temporary file and passes it to ShowTextfileInDefaultApplicationOrMelvaFen, which waits
' for the viewer before the file is deleted.
Imports System.IO
Imports System.Text
Public Module FileModule
    Public Sub SafeMakeDir(ByVal cartella As String)
        Try
            ' Any failure, such as an invalid path or denied access, is ignored, so callers cannot
            ' tell whether the directory exists afterwards.
            My.Computer.FileSystem.CreateDirectory(cartella)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SafeKill(ByVal Filename As String)
        Try
            ' File.Delete does not throw for a missing file, and other failures are swallowed, so
            ' this never reports an error.
            File.Delete(Filename)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub dividi_nome_file(ByVal nome_completo_in As String, ByRef Percorso As String, ByRef FILEname As String, ByRef Estensione As String)
        ' The input is trimmed first, so a string of only spaces takes the empty branch and clears
        ' all three outputs.
        nome_completo_in = Trim(nome_completo_in)

        If (nome_completo_in = "") Then
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End If

        ' If a Path method throws, for example on invalid characters, all three outputs are
        ' cleared together rather than left partly filled.
        Try
            Percorso = Path.GetDirectoryName(nome_completo_in)
            Estensione = Path.GetExtension(nome_completo_in)
            FILEname = Path.GetFileNameWithoutExtension(nome_completo_in)
        Catch
            Percorso = ""
            FILEname = ""
            Estensione = ""
            Exit Sub
        End Try

        ' Only the leading dot is removed: "C:\dir\report.txt" gives Percorso "C:\dir", FILEname
        ' "report" and Estensione "txt".
        If Len(Estensione) > 1 AndAlso Left(Estensione, 1) = "." Then
            Estensione = Right(Estensione, Len(Estensione) - 1)
        End If
    End Sub
    Public Function GetTemporaryDirectory() As String
        Return Path.GetTempPath
    End Function
    Public Function GetFileWithoutExt(ByVal nome_completo_in As String) As String
        ' An empty string returns at once; any exception from Path.GetFileNameWithoutExtension
        ' propagates to the caller.
        If nome_completo_in = "" Then Return ""

        Return Path.GetFileNameWithoutExtension(nome_completo_in)

    End Function
    Public Function GetExtension(ByVal FileName As String) As String
        If FileName = "" Then Return ""

        Dim r1 As String = Path.GetExtension(FileName)


        ' Strips the dot and then upper-cases the result, so "photo.jpeg" gives "JPEG";
        ' GetFileExtWithoutDot does the same without changing case.
        If Len(r1) > 1 AndAlso Left(r1, 1) = "." Then
            r1 = Right(r1, Len(r1) - 1)
        End If
        Return UCase(r1)


    End Function
    Public Function GetPath(ByVal filename As String) As String
        Try
            ' Exceptions from GetDirectoryName are mapped to an empty string.
            Return Path.GetDirectoryName(filename)
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Function AvailableDrive(ByVal drive As String) As Boolean
        For Each primo_drive As System.IO.DriveInfo In My.Computer.FileSystem.Drives
            Dim nome_primo_drive As String = primo_drive.Name
            ' Each drive name is passed through SostituisciStringa with a backslash and an empty
            ' string, then compared with drive after trimming and upper-casing both sides.
            SostituisciStringa(nome_primo_drive, "\", "")
            If nome_primo_drive.ToUpper.Trim = drive.ToUpper.Trim Then Return True
        Next
        Return False
    End Function
    Public Sub DeleteTree(ByVal BaseFolder As String)
        Try
            Dim strFolder As String 'folders
            Dim strFile As String 'files
            ' Files in each subfolder are deleted before the recursive call, and the base folder's
            ' own files are deleted last, because RmDir removes only an empty folder.
            For Each strFolder In Directory.GetDirectories(BaseFolder)
                For Each strFile In Directory.GetFiles(strFolder) 'if you have files need to be deleted
                    My.Computer.FileSystem.DeleteFile(strFile)  'delete which file you want
                Next
                DeleteTree(strFolder)  'make a recursive call to this procedure for SubDirectories
            Next
            For Each strFile In Directory.GetFiles(BaseFolder)
                My.Computer.FileSystem.DeleteFile(strFile)
            Next
            Microsoft.VisualBasic.FileSystem.RmDir(BaseFolder)
        Catch ex As Exception

        End Try
    End Sub
    Public Function File_SafeDelete(ByVal NomeCompletoFile As String) As Boolean
        Try
            ' Returns True for a file that does not exist, because File.Delete does not throw in
            ' that case.
            File.Delete(NomeCompletoFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function File_SafeCopy(ByVal NomeSorgente As String, ByVal NomeTarget As String, ByVal overwriteflag As Boolean) As Boolean
        Try
            ' Returns False on any failure, including an existing target when overwriteflag is
            ' False.
            File.Copy(NomeSorgente, NomeTarget, overwriteflag)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function GetFileVersion(ByVal myfile As String) As String


        ' GetVersionInfo throws for a missing file; FileVersion can be Nothing when the file has
        ' no version resource.
        Dim myver As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(myfile)
        Dim result As String = myver.FileVersion

        Return result
    End Function

    Public Function IsValidFileNameOrPath(ByVal name As String) As Boolean
        ' Determines if the name is Nothing.  
        If name Is Nothing Then
            Return False
        End If

        ' Determines if there are bad characters in the name.
        For Each badChar As Char In System.IO.Path.GetInvalidPathChars
            ' Only the invalid path characters are checked, so a character valid in a path but not
            ' in a file name still passes.
            If InStr(name, badChar) > 0 Then
                Return False
            End If
        Next

        ' The name does not contain bad characters.  
        Return True
    End Function
    Public Function FilenameIsAValidWindowsFileName(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False
        ' Determines if there are bad characters in the name.
        Try

            ' Intersect treats the string as a sequence of characters; an empty name has no
            ' intersection and returns True.
            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Rejects the name when StringModule.caratteri_proibiti returns True for it against the set of
    ''' letters, digits, space, hyphen and underscore, then also rejects invalid file-name
    ''' characters.
    ''' </summary>
    Public Function DeviceFileNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Applies exactly the same two checks as DeviceFileNameIsOK.
    ''' </summary>
    Public Function DisplayContainerNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Applies exactly the same two checks as DeviceFileNameIsOK.
    ''' </summary>
    Public Function DisplayGroupNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies exactly the same two checks as DeviceFileNameIsOK.
    ''' </summary>
    Public Function ProfileNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Applies exactly the same two checks as DeviceFileNameIsOK.
    ''' </summary>
    Public Function TabNameIsOK(ByVal fileName As String) As Boolean
        If fileName Is Nothing Then Return False

        If StringModule.caratteri_proibiti(fileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then Return False

        Try

            Return Not fileName.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()

        Catch
            Return False
        End Try

    End Function

    Public Function FileIsInUse(filename As String) As Boolean

        Dim result As Boolean = False
        Try
            ' Opening with FileShare.None fails if any other handle is open on the file; any
            ' exception gives True, so a missing file also reports as in use.
            Dim fs As FileStream = File.Open(filename, FileMode.Open, FileAccess.Read, FileShare.None)
            fs.Close()
            fs.Dispose()
            result = False
        Catch ex As IOException
            result = True
        Catch ex As Exception
            result = True
        End Try

        Return result
    End Function
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)
        Dim SourceDir As New DirectoryInfo(SourcePath)
        Dim DestDir As New DirectoryInfo(DestPath)


        If SourceDir.Exists Then

            ' Make sure the destination exists.
            If Not DestDir.Parent.Exists Then
                Throw New DirectoryNotFoundException("Destination directory does not exist: " & DestDir.Parent.FullName)
            Else
                If Not DestDir.Exists Then DestDir.Create()
            End If

            ' Copy all files from the source folder.
            Dim File As FileInfo
            For Each File In SourceDir.GetFiles()

                If Overwrite Then
                    ' This will overwrite files existing in the destination folder.
                    File.CopyTo(Path.Combine(DestDir.FullName, File.Name), True)
                Else
                    ' This does not overwrite files existing in the destination folder,
                    ' or copies a file if it did not exist in the source folder.
                    If Not System.IO.File.Exists(Path.Combine(DestDir.FullName, File.Name)) Then File.CopyTo(Path.Combine(DestDir.FullName, File.Name), False)
                End If

            Next

            ' Dimension a temporary DirectoryInfo.
            Dim dir As DirectoryInfo

            ' Recursively copy all folders from the source folder.
            ' (This part of the code does not execute if there are no
            ' subdirectories in the source folder.)
            For Each dir In SourceDir.GetDirectories()

                ' Each subfolder is copied into a same-named folder under the destination, passing
                ' Overwrite unchanged.
                CopyDirectory(dir.FullName, Path.Combine(DestDir.FullName, dir.Name), Overwrite)

            Next dir

        Else

            ' Source path does not exist!
            Throw New DirectoryNotFoundException("Source directory does not exist: " & SourceDir.FullName)

        End If

    End Sub
    Public Function GetFileExtWithoutDot(ByVal sFile As String) As String

        ' Strips only the leading dot and keeps the original case: "a.Txt" gives "Txt".
        If sFile = "" Then Return ""

        Dim r1 As String = Path.GetExtension(sFile)


        If Len(r1) > 1 AndAlso Left(r1, 1) = "." Then
            r1 = Right(r1, Len(r1) - 1)
        End If
        Return r1


    End Function
    Public Function GetFileAndExt(ByVal sFile As String) As String

        Return Path.GetFileName(sFile)

    End Function
    Public Function IsFileReadOnly(ByVal FileName As String) As Boolean
        Try
            Dim FI As New System.IO.FileInfo(FileName)
            ' Returns False if the FileInfo cannot be created or read.
            Return FI.IsReadOnly

        Catch final As Exception
            Return False
        End Try
    End Function
    Public Function OldEcbClientDll() As Boolean
        ' Starts as True, so a DLL that is not found, or has no readable version, counts as old.
        Dim risultato As Boolean = True
        Dim versione As String = ""
        Try
            versione = FileModule.GetFileVersion(Loaded_DLL_FullPath("ecbclientdll.dll"))
        Catch ex As Exception

        End Try
        If versione <> "" Then
            Try
                ' Only the major version counts: "3.1.0" gives Val("3") = 3 > 2, so the result
                ' becomes False; "2.9.9" stays True.
                If Val(Split(versione, ".")(0)) > 2 Then risultato = False
            Catch ex As Exception

            End Try
        End If
        Return risultato
    End Function
    Public Function Loaded_DLL_FullPath(ByVal dllname As String) As String
        Dim r1 As String = ""
        Try
            ' The call is bound to LoadLibraryA, so this loads the DLL if needed; the reference is
            ' released by FreeLibrary below.
            Dim Module_Handle As IntPtr = GetModuleHandle(dllname)
            If Module_Handle <> IntPtr.Zero Then
                Dim listamoduli As New List(Of ECTSCLibrary2.Module)
                listamoduli = ECTSCLibrary2.DllModules.CollectModules(Process.GetCurrentProcess)
                For Each modulo As ECTSCLibrary2.Module In listamoduli
                    ' Only the module name is lower-cased, so a match happens only when dllname is
                    ' passed in lower case.
                    If modulo.ModuleName.ToLower = dllname Then
                        ' The full path is built from the module's path and name; r1 stays empty
                        ' when no module matches or any step throws.
                        r1 = IO.Path.Combine(modulo.ModulePath, modulo.ModuleName)
                        Exit For
                    End If
                Next


                FreeLibrary(Module_Handle)
            End If
        Catch ex As Exception

        End Try
        Return r1
    End Function
    ''' <summary>
    ''' The declared name GetModuleHandle is bound to LoadLibraryA: each call loads the DLL, or adds
    ''' a reference if already loaded, and returns zero on failure. Callers must balance it with
    ''' FreeLibrary.
    ''' </summary>
    Private Declare Function GetModuleHandle Lib "Kernel32.dll" Alias "LoadLibraryA" (ByVal p0 As String) As IntPtr
    Private Declare Function GetProcAddress Lib "Kernel32.dll" (ByVal p0 As IntPtr, ByVal p1 As String) As UIntPtr

    Private Declare Function FreeLibrary Lib "kernel32" (ByVal p0 As IntPtr) As Boolean
    Public Function FunctionExists_in_DLL(ByVal dllname As String, ByVal functionname As String) As Boolean
        Dim Risultato As Boolean = False
        Try

            ' Loading the DLL can run its initialisation code, even when the function is not
            ' found.
            Dim Module_Handle As IntPtr = GetModuleHandle(dllname)
            If Module_Handle <> IntPtr.Zero Then
                ' A zero address from GetProcAddress means the export is absent; a DLL that fails
                ' to load also yields False.
                If GetProcAddress(Module_Handle, functionname) = UIntPtr.Zero Then
                    Risultato = False
                Else
                    Risultato = True
                End If
                FreeLibrary(Module_Handle)
            End If
        Catch ex As Exception

        End Try
        Return Risultato
    End Function
    Public Function GetEncodingFromName(ByVal encodingName As String) As Encoding
        Dim els() As EncodingInfo = System.Text.Encoding.GetEncodings()

        ' Prodotto il risultato della query procedere al confronto
        For Each el As EncodingInfo In els
            ' Individuato il nome dell'Encoding lo traduco in un oggetto
            ' System.Text.Encoding e restituisco il risultato al chiamante
            Dim e As System.Text.Encoding = el.GetEncoding()
            ' Names are compared case-insensitively, so "UTF-8" and "utf-8" both match; an unknown
            ' name falls back to Encoding.ASCII.
            If String.Compare(el.Name, encodingName, True) = 0 Then Return e
        Next

        ' Nel caso non sia stato individuato alcun risultato valido 
        ' restituisco un valore di default
        Return Encoding.ASCII
    End Function
    Public Function GetEncodingNameFromCodePage(ByVal encodingCodePage As Integer) As Encoding
        Dim els() As EncodingInfo = System.Text.Encoding.GetEncodings()

        ' Prodotto il risultato della query procedere al confronto
        For Each el As EncodingInfo In els
            ' Individuato il nome dell'Encoding lo traduco in un oggetto
            ' System.Text.Encoding e restituisco il risultato al chiamante
            Dim e As System.Text.Encoding = el.GetEncoding()
            ' For example 65001 returns UTF-8; an unknown code page falls back to Encoding.ASCII
            ' instead of failing.
            If el.CodePage = encodingCodePage Then Return e
        Next

        ' Nel caso non sia stato individuato alcun risultato valido 
        ' restituisco un valore di default
        Return Encoding.ASCII
    End Function
    Public Function ShowTextContentInDefaultApplicationOrMelvaFen(ByVal contenuto As String) As Boolean
        Dim risultato As Boolean = False


        Dim tempfile As String = ""
        Try
            ' GetTempFileName creates an empty .tmp file; it is renamed to .TXT so that the
            ' default application is chosen by extension.
            tempfile = System.IO.Path.GetTempFileName
            System.IO.File.Move(tempfile, System.IO.Path.GetDirectoryName(tempfile) & "\" & System.IO.Path.GetFileNameWithoutExtension(tempfile) & ".TXT")
            tempfile = System.IO.Path.GetDirectoryName(tempfile) & "\" & System.IO.Path.GetFileNameWithoutExtension(tempfile) & ".TXT"
        Catch ex As Exception
            ' If creating or renaming the temporary file fails, it returns False without showing
            ' anything.
            Return risultato
        End Try

        If tempfile <> "" Then
            Try
                System.IO.File.WriteAllText(tempfile, contenuto)
                ' Passes True so the call waits for the viewer to exit before the file is deleted
                ' below.
                risultato = ShowTextfileInDefaultApplicationOrMelvaFen(tempfile, True)
            Catch ex As Exception

            End Try
        End If

        ' The temporary file is removed whether or not display succeeded; a delete failure is
        ' ignored.
        If System.IO.File.Exists(tempfile) Then
            Try
                System.IO.File.Delete(tempfile)
            Catch ex As Exception

            End Try
        End If
        Return risultato
    End Function
    Public Function ShowTextfileInDefaultApplicationOrMelvaFen(ByVal filename As String, ByVal waitforexit As Boolean) As Boolean
        ' Starts as True and becomes False only when the fallback viewer itself throws; if its
        ' executable is missing, True is still returned.
        Dim risultato As Boolean = True
        Try
            Dim ph As Process = Process.Start(filename)
            ' Any exception while starting or waiting, including the case where no process handle
            ' is returned, moves on to the fallback viewer.
            If waitforexit Then ph.WaitForExit()
        Catch ex As Exception
            Try
                ' The fallback is the viewer executable in the Bin folder under the data
                ' directory, run with the file name quoted so paths containing spaces stay one
                ' argument.
                If IO.File.Exists(IO.Path.Combine(GET_Directory_Data_ECT(""), "Bin", "MelvaFen.exe")) Then ExecProcess(IO.Path.Combine(GET_Directory_Data_ECT(""), "Bin", "MelvaFen.exe"), " /SLAVEMODE /HIDDENNAME """ & filename & """", waitforexit)
            Catch ex2 As Exception
                risultato = False
            End Try
        End Try
        Return risultato
    End Function
End Module
