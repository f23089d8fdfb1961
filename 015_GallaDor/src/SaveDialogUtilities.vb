Namespace Global.FileDialogModule

    ''' <summary>
    ''' The pane's file dialogs and the device-list manager (EvmeLor) its XML files are written
    ''' through. Chosen names come back trimmed.
    ''' </summary>
    Friend Module SaveDialogUtilities

        Public SharedStatus As DorroLio.EvmeLor

        ''' <summary>Asks for a database to open, from the DEVICE folder.</summary>
        Public Function ScegliFileOpen(ByRef Filename As String) As Boolean
            Return ChooseFile(New OpenFileDialog, Filename, "Open database", CalneZa.EvneZa.GET_Directory_Data_ECT("DEVICE"), "Databases (*.XML;*.SDBX;*.PRLX;*.DLIX;*.WDB;*.CDB)|*.XML;*.SDBX;*.PRLX;*.DLIX;*.WDB;*.CDB")
        End Function

        Public Function ImportfromDDBSecco(ByRef Filename As String) As Boolean
            Return ChooseFile(New OpenFileDialog, Filename, "Import from DDB", CalneZa.EvneZa.GET_Directory_Data_ECT("DEVICE"), "Device Data Files(*.DDB)|*.DDB")
        End Function

        Public Function ScegliFileSave(ByVal FileDialog As SaveFileDialog, ByRef Filename As String, ByVal Titolo As String, ByVal DefaultName As String, ByVal DefaultExt As String, ByVal DefaultDirectory As String, ByVal FilterString As String) As Boolean
            FileDialog.FileName = DefaultName
            FileDialog.DefaultExt = DefaultExt
            Return ChooseFile(FileDialog, Filename, Titolo, DefaultDirectory, FilterString)
        End Function

        Private Function ChooseFile(ByVal FileDialog As FileDialog, ByRef Filename As String, ByVal Titolo As String, ByVal DefaultDirectory As String, ByVal FilterString As String) As Boolean
            Using FileDialog
                FileDialog.Title = Titolo
                FileDialog.InitialDirectory = DefaultDirectory
                FileDialog.Filter = FilterString
                If FileDialog.ShowDialog() <> DialogResult.OK OrElse Trim(FileDialog.FileName) = "" Then Return False
                Filename = Trim(FileDialog.FileName)
                Return True
            End Using
        End Function

        ''' <summary>
        ''' Splits a file name NAME[.LANGUAGE].EXT: ext is EXT, lingua LANGUAGE (MonoFile when there is
        ''' none) and restotitolo what follows NAME, e.g. ".ITA.SDBX" or ".XML".
        ''' </summary>
        Public Sub ScomponiNomeFile(ByVal Nomefile As String, ByRef ext As String, ByRef lingua As String, ByRef restotitolo As String, ByRef MonoFile As Boolean)
            Dim parts() As String = IO.Path.GetFileName(Nomefile).Split("."c)
            ext = If(parts.Length > 1, parts(parts.Length - 1), "")
            lingua = If(parts.Length > 2, parts(parts.Length - 2), "")
            restotitolo = If(parts.Length > 1, "." & String.Join(".", parts, 1, parts.Length - 1), "")
            MonoFile = lingua = ""
        End Sub

    End Module
End Namespace
