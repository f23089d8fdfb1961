Imports System.Windows.Forms

Public Module DialogModule
    'N.B Passare in defaultext solo l'estensione senza il punto

    ''' <summary>
    ''' Finestra di dealog per l'apertura di un file
    ''' </summary>
    ''' <returns>True se è stato scelto un file;false se annullato</returns>
    ''' <remarks>
    ''' Le form ha l'attribute padre di ownerwin
    ''' Il nome di default per la finestra è dato in defaultname
    ''' L'estensione di default è data in defaultext
    ''' titolo frase visiluaizzata come titolo della finestra
    ''' Se voglio lavorare con un tipo di file specifico,allora è necessario definire prima di
    ''' chiamare la funzione oltre alla DefaultExt(nomeext) è necessario definire la defaultfilter
    ''' es dim tmx as string="*.tmx" DefaultFilter="File Tmx (*tmx)|*tmx"
    ''' Il valore di default ogni cosa *.*
    ''' </remarks>
    Public Function ApriFile(ByVal ownerform As Form, ByRef FileNames As String(), ByVal titolo As String, ByVal DefaultName As String, _
                ByVal DefaultExt As String, ByVal DefaultDirectory As String, Optional ByVal filtro As String = "", Optional ByVal MultiSelect As Boolean = False) As Boolean
        Dim dial As New OpenFileDialog

        dial.InitialDirectory = DefaultDirectory
        dial.FileName = DefaultName
        dial.Title = titolo
        dial.DefaultExt = DefaultExt
        dial.Multiselect = MultiSelect
        If filtro = "" Then
            ' DefaultExt must not contain the dot: "tmx" yields "File tmx (*.tmx)|*.tmx".
            dial.Filter = "File " & DefaultExt & " (*." & DefaultExt & ")|*." & DefaultExt
        Else
            dial.Filter = filtro
        End If
        dial.RestoreDirectory = True
        If dial.ShowDialog(ownerform) = Windows.Forms.DialogResult.OK Then
            If (Not MultiSelect) Then
                ' FileNames always comes back with at least one element; on cancel that element is
                ' "".
                ReDim FileNames(0)
                FileNames(0) = Trim(dial.FileName)
            Else
                Array.Resize(FileNames, dial.FileNames.Length)
                Array.Copy(dial.FileNames, FileNames, dial.FileNames.Length)
            End If
            ApriFile = True
        Else
            ReDim FileNames(0)
            FileNames(0) = ""
            ApriFile = False
        End If
        dial.Dispose()
    End Function


    'N.B Passare in defaultext solo l'estensione senza il punto
    ''' <summary>
    ''' Finestra per il salvataggio di un file
    ''' </summary>
    ''' <param name="ownerform">padre della finestra di dialog</param>
    ''' <returns>true se il salvataggio è confermato</returns>
    ''' <remarks>
    ''' Il nome casuale di defaultname
    ''' Il titolo della finestra dato in titolo
    ''' L'estensione e il filtro di default vanno dati nelle stringhe defaultext e defaultfilter
    ''' la directory di destinazione è data in defaultdirectory
    ''' </remarks>
    Public Function SalvaFile(ByVal ownerform As Form, ByRef FileName As String, ByVal titolo As String, ByVal DefaultName As String, _
            ByVal DefaultExt As String, ByVal DefaultFilter As String, ByVal DefaultDirectory As String, Optional ByVal OverwritePrompt As Boolean = False) As Boolean
        Dim dial As New SaveFileDialog
        dial.DefaultExt = DefaultExt
        dial.InitialDirectory = DefaultDirectory
        Try
            ' Any directory and extension in DefaultName are dropped and DefaultExt is appended,
            ' so "C:\out\report.txt" with "csv" gives "report.csv". If the path call throws, the
            ' name set so far is kept.
            dial.FileName = System.IO.Path.GetFileNameWithoutExtension(DefaultName)
            If DefaultExt <> "" Then dial.FileName = dial.FileName & "." & DefaultExt
        Catch

        End Try
        dial.Title = titolo
        dial.Filter = "File " & DefaultExt & " (*." & DefaultExt & ")|*." & DefaultExt
        Dim ns As Integer
        Dim nf As Integer
        If DefaultFilter <> "" Then
            dial.Filter = DefaultFilter
            Dim indice As Integer = 0
            Dim inizio As Integer = 1
            ' Walks DefaultFilter entry by entry and counts each extracted extension, so
            ' FilterIndex (which is 1-based) picks the entry whose extension equals DefaultExt
            ' ignoring case. If nothing matches, FilterIndex keeps its default.
            While True
                Dim ext As String = ""
                Call StringModule.EstrapolaStringaFraDelimitatori(inizio, DefaultFilter, "(*.", ")|", ext, ns, nf, True)
                If ext = "" Then
                    Exit While
                Else
                    indice += 1
                    If ext.ToUpper = DefaultExt.ToUpper Then
                        dial.FilterIndex = indice
                        Exit While
                    Else
                        If ns < 1 Then Exit While
                        inizio = nf + 1
                    End If
                End If
            End While
        End If
        ' The dialog does not check that the folder exists, so the returned path may point to a
        ' missing directory.
        dial.CheckPathExists = False
        dial.AddExtension = True
        dial.RestoreDirectory = True
        ' This defaults to False, so an existing file is accepted without confirmation unless the
        ' caller passes True.
        dial.OverwritePrompt = OverwritePrompt
        If dial.ShowDialog(ownerform) = Windows.Forms.DialogResult.OK Then
            FileName = Trim(dial.FileName)
            SalvaFile = True
        Else
            FileName = ""
            SalvaFile = False
        End If
        dial.Dispose()
    End Function

End Module
