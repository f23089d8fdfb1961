' Helpers for EFITBaseNET database files and the DataSet tables built from them. Opening a file
' tries a sequence of passwords and then the file's two backup copies, and a missing file can be
' recovered from a backup or an .Mdb. Other helpers read and write rows of the Settings table and
' read flag bytes from file headers. A second group copies a loaded database into a DataSet,
' migrates older programming tables into a MemoryMap table and builds a DeviceInformation report
' string from TabCanInfo. A third group binds tables and views to grids and list boxes, and writes
' binary images as Intel HEX text or as rows of decimal bytes; the module keeps no variables of
' its own, so state lives only in the files, DataSets and controls passed in.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports CalneZa
Namespace Global.DorroLio

Public Module EFIDbModule

    ''' <summary>
    ''' Win32 FindWindowA from user32: returns the handle of a top-level window matching the class
    ''' name and/or window title, or IntPtr.Zero when none matches; Nothing for either argument
    ''' means any.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    '******************* BLOCCO PER TESTARE/RECUPERARE FILEDB DEL BACKUP ******************
    'esempio se riesce alcune volte ma NON SEMPRE  a farmi ripristinare un PDB un TAB o XML di file rimasto con NOME.BAKNEW
    ' e aver cancel il NOME originale cmq error input output FILE NOT FFUND FOR INPUT OUTPUT
    Public Sub TentaConversioneEfidb(filoneEdb As String)
        ' Tries to bring back a missing database file. An .Mdb of the same name is converted with
        ' the external efidtbconv tool; otherwise the first existing of <name>.<NewBak> and
        ' <name>.<OldBak> is renamed to the original file name. dividi_nome_file fills perco,
        ' pnome and pext with the folder, the bare name and the extension.
        Dim perco As String = ""
        Dim pnome As String = ""
        Dim pext As String = ""

        ' A blank or whitespace-only name can't be split into a folder and a name, so it is logged
        ' and nothing on disk is touched.
        If Trim(filoneEdb) = "" Then
            SuperDebugPrint("Recupero IMPOSSIBILE nome file nullo")
            Exit Sub
        End If

        ' Only a missing file is recovered; an existing file is left as it is, even if it can't be
        ' opened.
        If File.Exists(filoneEdb) Then
            SuperDebugPrint("C'è già")
            Exit Sub
        End If


        dividi_nome_file(filoneEdb, perco, pnome, pext)

        ' The .Mdb check comes first, so when an .Mdb and backups both exist the backups are never
        ' used. After the converter is started the sub returns without checking whether the
        ' original file now exists.
        If File.Exists(perco & "\" & pnome & ".Mdb") Then

            ' Without the tool in the installation's Tools\efidtbconv folder, the recovery is only
            ' logged as impossible and the backups are not tried either.
            If File.Exists(EvneZa.GET_Directory_Installation_ECT & "\Tools\efidtbconv\efidtbconv.exe") Then
                ExecProcess(EvneZa.GET_Directory_Installation_ECT & "\Tools\efidtbconv\efidtbconv.exe", perco & "\" & pnome & ".Mdb", True)
                SuperDebugPrint("Recupero da MDB: " & pnome)
            Else
                SuperDebugPrint("Recupero da MDB IMPOSSIBILE a causa mancanza efidtbconv.exe: " & pnome)
            End If
            Exit Sub

        Else

            Dim EFIDtb As EFITBaseNET 'database efi
            Dim NewBak As String = ""
            Dim OldBak As String = ""

            ' The instance is disposed right after the two extension look-ups and is used for
            ' nothing else here.
            EFIDtb = New EFITBaseNET 'create or activate the database
            NewBak = BakNewExtension(filoneEdb)
            OldBak = BakOldExtension(filoneEdb)
            EFIDtb.Dispose()

            ' The newer backup wins over the older one. RenameFile takes a bare name, so the file
            ' stays in its folder and only takes the name of filoneEdb, e.g. C:\D\X.<NewBak>
            ' becomes C:\D\X.PDB; the earlier File.Exists check means that name is free.
            If File.Exists(perco & "\" & pnome & "." & NewBak) Then
                My.Computer.FileSystem.RenameFile(perco & "\" & pnome & "." & NewBak, System.IO.Path.GetFileName(filoneEdb))
                SuperDebugPrint("Recupero da " & NewBak & ": " & pnome)
                Exit Sub
            End If
            ' Reached only when no <NewBak> copy exists.
            If File.Exists(perco & "\" & pnome & "." & OldBak) Then
                My.Computer.FileSystem.RenameFile(perco & "\" & pnome & "." & OldBak, System.IO.Path.GetFileName(filoneEdb))
                SuperDebugPrint("Recupero da " & OldBak & ": " & pnome)
                Exit Sub
            End If

            SuperDebugPrint("Recupero IMPOSSIBILE: " & pnome)
        End If

        ' Reached only when no source was found, since every other branch returns first. A folder
        ' whose path ends in .WIN and that holds neither files nor subfolders is removed; the
        ' length test keeps a path that is only ".WIN" from matching.
        If Len(perco) > Len(".WIN") Then
            If perco.EndsWith(".WIN") Then
                If Directory.Exists(perco) Then
                    If Directory.GetFiles(perco).Length = 0 Then
                        If Directory.GetDirectories(perco).Length = 0 Then
                            ' Directory.Delete without the recursive flag removes only an empty
                            ' folder; any failure is logged and ignored.
                            Try
                                Directory.Delete(perco)

                            Catch ex As Exception
                                SuperDebugPrint("catch: " & ex.Message)
                            End Try
                        End If
                    End If
                End If
            End If
        End If

    End Sub


    'routine generica per verificare ed aggiungere il campo ad aun database aperto
    Public Function Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(db As DataSet, Nometabella As String, NomeCampo As String, tipo As Integer, Optional lunghezza As Integer = 0, Optional defaultValue As Object = Nothing) As Boolean
        ' Returns True when the column was already in the table and False when it had to be added,
        ' so a caller can tell whether the table changed. The table named Nometabella must already
        ' exist in db; the new column comes from AggiungiCampo with the type code tipo.
        Dim i As Integer

        If Not db.Tables(Nometabella).Columns.Contains(NomeCampo) Then
            db.Tables(Nometabella).Columns.Add(AggiungiCampo(NomeCampo, tipo))

            'se pgh un valore di default lo metto su tutte le righe
            If defaultValue IsNot Nothing Then
                ' Existing rows are filled only when a default is given; otherwise they keep the
                ' value the new column gives them. The 1-based counter is shifted by one for the
                ' 0-based Rows, e.g. three rows are written at indices 0, 1 and 2.
                If db.Tables(Nometabella).Rows.Count > 0 Then
                    For i = 1 To db.Tables(Nometabella).Rows.Count
                        db.Tables(Nometabella).Rows(i - 1)(NomeCampo) = defaultValue
                    Next
                End If
            End If

            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Opens NomeFile into dtb by trying passwords in turn; when all of them fail, it falls back to
    ''' the file's two backup copies, newest first, and returns True as soon as one load works. With
    ''' Ww set only Knooler is tried; otherwise the order is an empty password, then the local one,
    ''' then the main one. A file opened from a backup is saved back under NomeFile, so the backup's
    ''' contents replace the lost original. With NOCHECK False, EFIDtbUpdater is also run over the
    ''' loaded database.
    ''' </summary>
    Public Function EFIDbOpen(ByVal dtb As EFITBaseNET, ByVal NomeFile As String, ByVal ecode_ww As Boolean, Optional ByVal Knooler As String = "", Optional ByVal Ww As Boolean = False, Optional ByVal NOCHECK As Boolean = False) As Boolean
        Dim filext As String, filebak As String
        Dim tent As Integer
        Dim percore As String, filenome As String, filex As String
        Dim ambiantSuccess As Boolean
        Dim pw As String
        Dim NomeFileEDB As String

        Dim NewBak As String = ""
        Dim OldBak As String = ""

        ' Both keys come back as byte arrays and are turned into text below. Each array must hold
        ' at least 100 bytes, since GetString reads exactly that many.
        Dim localpw() As Byte = BriraLix.localw() ' password locale
        Dim mainpw() As Byte = cooler() ' password main

        ' The fixed 100-byte block is decoded as ASCII and passed through PULISCI_STRINGA to give
        ' the candidate password text.
        Dim mainp As String = PULISCI_STRINGA(System.Text.ASCIIEncoding.ASCII.GetString(mainpw, 0, 100)) ' password createor
        Dim locp As String = PULISCI_STRINGA(System.Text.ASCIIEncoding.ASCII.GetString(localpw, 0, 100)) ' password createor


        ' NomeFileEDB is the file actually tried in each round: first NomeFile, then the <NewBak>
        ' and <OldBak> copies beside it.
        NomeFileEDB = NomeFile 'il nome file originale es. XX.PDB

        ' tent counts the rounds: 0 for the original, 1 for the newer backup and 2 for the older
        ' one.
        tent = 0

' Each round restarts here with the password sequence reset to its first entry.
retry0:

        pw = ""
        EFIDbOpen = False
        ecode_ww = True

        If Ww Then
            pw = Knooler
        Else
            pw = ""
        End If

        ' After a failed load, modo selects the next password: 1 gives locp, 2 gives mainp and 3
        ' ends the loop. With Ww set the loop ends after the single attempt with Knooler.
        Dim modo As Integer = 0
        Do

            If dtb.EFIDtbLoad(NomeFileEDB, pw) Then
                ecode_ww = False
                EFIDbOpen = True
                Knooler = pw
                ' The updater is given the data directory and is disposed right after the update.
                If Not NOCHECK Then
                    Dim Efiup As New EFIDtbUpdater
                    Efiup.UpdateXdb(dtb, GET_Directory_Data_ECT)
                    Efiup.Dispose()
                End If

                ' In rounds 1 and 2 the data came from a backup file. Its file name is therefore
                ' set back to NomeFile and the database is marked changed and saved, which
                ' recreates the original file from the backup.
                If tent = 1 Or tent = 2 Then
                    dtb.EFIDtbSetDatabaseFileName(NomeFile)
                    dtb.DtbHasChanged = True
                    dtb.EFIDtbSave()
                End If

                EFIDbOpen = True
                Exit Function

            Else
                If Ww Then
                    Exit Do
                End If
            End If

            ' provo con le altre password
            modo = modo + 1
            If modo = 1 Then
                pw = locp
            ElseIf modo = 2 Then
                pw = mainp
            Else
                Exit Do
            End If
        Loop

        'cancello prima di provare a ripristinare eventualmente
        Try
            ' Reached only when every password failed for this round's file. That file is deleted
            ' before the next round, so a call that fails completely removes the original and both
            ' backups it tried; File.Delete raises no error for a file that is already missing.
            File.Delete(NomeFileEDB)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try


        ' Round 0 splits NomeFile once, and round 1 reuses percore and filenome to build the older
        ' backup name. For C:\D\X.PDB the rounds try C:\D\X.PDB, C:\D\X.<NewBak> and
        ' C:\D\X.<OldBak>, and after the third failure the function returns False.
        If tent = 0 Then
            'tentativo recupero da file .bak

            NewBak = BriraLix.BakNewExtension(NomeFile)
            OldBak = BriraLix.BakOldExtension(NomeFile)

            dividi_nome_file(NomeFile, percore, filenome, filex)
            NomeFileEDB = percore & "\" & filenome & "." & NewBak
            tent = tent + 1
            GoTo retry0

        ElseIf tent = 1 Then

            NomeFileEDB = percore & "\" & filenome & "." & OldBak
            tent = tent + 1
            GoTo retry0

        End If
        'problemi anche con i bak

        EFIDbOpen = False

    End Function

    ''' <summary>
    ''' Reads the byte at offset 38 and treats it as a decimal digit character. A byte 0x31 becomes
    ''' the text "1", Val gives 1 and CBool gives True, while '0', any non-digit, a file shorter
    ''' than 39 bytes or a file that can't be opened give False.
    ''' </summary>
    Public Function IsFrozenFile(filone As String) As Boolean
        Dim tipointero As Byte
        IsFrozenFile = False

        If filone = "" Then
            Exit Function
        End If

        Try
            ' FileMode.Open fails on a missing file; the exception is logged and tipointero keeps
            ' its starting value of 0.
            Using stream As New IO.FileStream(filone, FileMode.Open)
                Dim offset As Integer = 38
                If offset < stream.Length Then
                    stream.Position = offset
                    Using reader As BinaryReader = New BinaryReader(stream)
                        tipointero = Val(Chr(reader.ReadByte()))
                    End Using
                End If

            End Using
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)

        End Try

        IsFrozenFile = CBool(tipointero)

    End Function


    'carica un settaggio da un tProjectSettingsType in variabili
    Public Function EDBCaricaSettaggio(ByVal DtbSettaggio As EFITBaseNET, ByVal Sezione As String, ByVal Elemento As String, ByRef Trovato As Boolean) As String
        ' Scans the Settings table in order for the first record whose Section equals Sezione and
        ' whose Variable equals Elemento, then returns its Value and sets Trovato. With no match,
        ' or with an empty table, the result is the empty string and Trovato is False. Settings is
        ' left as dtb's active table, with the record cursor on the match or at the end, and later
        ' calls on the same object see that position.
        Dim ris As String = ""

        Trovato = False

        DtbSettaggio.EFIDtbSetActiveTable("Settings")
        If DtbSettaggio.EFIDtbTableRecordsCount = 0 Then Return ris

        DtbSettaggio.EFIDtbTableRecordsMoveFirst()
        While Not DtbSettaggio.EFIDtbTableRecordsEof
            If DtbSettaggio("Section") = Sezione Then
                If DtbSettaggio("Variable") = Elemento Then

                    'trovato
                    ris = DtbSettaggio("Value")
                    Trovato = True
                    Exit While
                End If
            End If

            DtbSettaggio.EFIDtbTableRecordsMoveNext()

        End While

        Return ris

    End Function

    'salva un settaggio su duna varibaile in un tProjectSettingsType
    Public Sub EDBSalvaSettaggio(ByVal DtbSettaggio As EFITBaseNET, ByVal Sezione As String, ByVal Elemento As String, ByVal VALORE As String, ByRef Trovato As Boolean)
        ' Writes VALORE into the Value field of the first Settings record that matches Sezione and
        ' Variable, then saves the whole database at once. No record is added when none matches:
        ' Trovato stays False, and a field rename or addition made on the way is not saved by this
        ' call.
        Dim IndCampo As Integer

        Trovato = False

        DtbSettaggio.EFIDtbSetActiveTable("Settings")
        ' An empty table returns before the field check, so its layout is left unchanged.
        If DtbSettaggio.EFIDtbTableRecordsCount = 0 Then Exit Sub

        ' A table that keeps the value in a field named Dato gets that field renamed to Value, at
        ' the position IndCampo receives from EFIDtbTableFieldExists. When neither field exists, a
        ' Value field of type 10 is added.
        If Not DtbSettaggio.EFIDtbTableFieldExists("Value") Then
            If DtbSettaggio.EFIDtbTableFieldExists("Dato", IndCampo) Then
                DtbSettaggio.EFIDtbRenameField(IndCampo, "Value")
            Else
                DtbSettaggio.EFIDtbTableAddField("Value", 10)
            End If
        End If

        DtbSettaggio.EFIDtbTableRecordsMoveFirst()
        While Not DtbSettaggio.EFIDtbTableRecordsEof
            If DtbSettaggio("Section") = Sezione Then
                If DtbSettaggio("Variable") = Elemento Then

                    'trovato
                    DtbSettaggio("Value") = VALORE
                    ' The save happens inside the loop on the first match only, so later matching
                    ' records are never touched.
                    DtbSettaggio.EFIDtbSave()
                    Trovato = True
                    Exit Sub
                End If
            End If

            DtbSettaggio.EFIDtbTableRecordsMoveNext()

        End While

    End Sub

    ' *********************************************************************************
    'GetXDbFlag()
    ' *********************************************************************************
    Public Function GetXDbFlag(ByVal FileNumber As Integer, ByVal Offset As Integer) As Integer
        ' Reads a single byte from a file already opened with FileOpen in binary mode. The legacy
        ' file functions count positions from 1, so seeking to 11 + Offset reads the byte at
        ' zero-based index 10 + Offset; for example, Offset 2 reads index 12. When LOF is shorter
        ' than that position, 0 is returned without reading.
        Dim FlagF As Byte

        FlagF = 0
        If LOF(FileNumber) >= (11 + Offset) Then
            Seek(FileNumber, 11 + Offset)
            FileGet(FileNumber, FlagF)
        End If
        GetXDbFlag = CInt(FlagF)
    End Function

    ' *********************************************************************************
    'sono numero 3
    ' *********************************************************************************
    Public Function DtbVersions(ByVal filone As String, ByRef v1 As Byte, ByRef v2 As Byte, ByRef v3 As Byte) As Boolean
        ' Fills v1, v2 and v3 through GetXDbFlag with the header bytes at zero-based indices 10,
        ' 11 and 12. A blank name returns False with all three at 0; any other name returns True,
        ' and a byte that lies past the end of a short file is left at 0. FreeFile supplies an
        ' unused file number, which FileClose releases before the function returns.
        Dim fileNumber As Integer
        v1 = 0
        v2 = 0
        v3 = 0

        If Trim(filone) = "" Then
            Return False
        End If

        fileNumber = FreeFile()
        FileOpen(fileNumber, filone, OpenMode.Binary)
        v1 = CByte(GetXDbFlag(fileNumber, 0))
        v2 = CByte(GetXDbFlag(fileNumber, 1))
        v3 = CByte(GetXDbFlag(fileNumber, 2))
        FileClose(fileNumber)
        Return True
    End Function

    ' *********************************************************************************
    'ritorna la grandezza di default per un campo
    ' *********************************************************************************
    Public Function DBEFIDefaultSize(ByVal tipo As Integer) As String
        ' Maps a field type code to its default size in bytes, returned as text: 1 and 2 give "1",
        ' 3 gives "2", 4 gives "4", 7 gives "8" and the string type 10 gives "255".
        Select Case tipo
            Case 1
                Return CStr(1)

            Case 2
                Return CStr(1)

            Case 3
                Return CStr(2)

            Case 4
                Return CStr(4)

            Case 7
                Return CStr(8)

            Case 10
                Return CStr(255)

            Case Else
                Return "0" 'vuol dire che lo richiedo poi all'utente

        End Select

    End Function

    ' *********************************************************************************
    '    EdbNPBBbuffer(Filename, BufferoneCharSenzaParola)
    '   ristituisce il buffer senza le prime 10  parole, e ritorna anche le 10 parole comne valore del resto
    ' *********************************************************************************
    Public Function EdbNPBBbuffer(ByVal Filename As String, ByRef BufferoneCharSenzaParola() As Byte) As Boolean

        ' The file starts with a 10-character decimal count, read here in code page 1252, followed
        ' by the payload bytes that are copied into BufferoneCharSenzaParola. For example, the
        ' header "0000000005" in a 20-byte file gives a 5-byte buffer holding file bytes 10 to 14.
        ' The copy happens only when the file is longer than count + 10 bytes; otherwise the
        ' caller's array is left as passed, and True is returned on every path that does not
        ' throw.
        Dim MyChar As String = "0"
        Dim myby(9) As Byte
        EdbNPBBbuffer = False 'settata false sarà un errore in caso di problemi

        Dim bytesr() As Byte = My.Computer.FileSystem.ReadAllBytes(Filename)

        Dim posizioneInput As Integer = 0
        Dim maxinput As Integer = bytesr.Length
        Dim tot_bytes_buffer As Integer

        ' A file of 10 bytes or fewer counts as a zero count. Val reads the leading digits and
        ' stops at the first other character, so a header such as "00012xxxxx" gives 12.
        If maxinput > 10 Then
            MyChar = System.Text.Encoding.GetEncoding(1252).GetString(bytesr, posizioneInput, 10)
            posizioneInput += 10
        Else
            MyChar = "0000000000"
        End If

        tot_bytes_buffer = Val(MyChar)

        If maxinput > (tot_bytes_buffer + 10) Then

            ' A count of 0 gives ReDim(-1), which is an empty array.
            ReDim BufferoneCharSenzaParola(tot_bytes_buffer - 1)

            Array.Copy(bytesr, posizioneInput, BufferoneCharSenzaParola, 0, BufferoneCharSenzaParola.Length)
            posizioneInput += BufferoneCharSenzaParola.Length
        End If

        Return True 'è tornato tutto bene
    End Function

    ''' <summary>
    ''' Returns the digit value of the character stored at Buffer(Indice): byte 0x33 gives 3, while
    ''' a non-digit or an index past the end gives 0. Indice is only read, never changed.
    ''' </summary>
    Public Function DtbGetFlag(ByRef Buffer() As Byte, ByRef Indice As Integer) As Byte

        If Indice < Buffer.Length Then
            DtbGetFlag = CByte(Val(Chr(CInt(Buffer(Indice)))))
        Else
            DtbGetFlag = 0
        End If
    End Function

    ' *********************************************************************************
    '    EdbNPBByte(Filename,Indexoffile)
    '   restituisce il byte di flag all'indice indicato del file
    ' *********************************************************************************
    Public Function EdbNPBByte(ByVal Filename As String, ByRef morso As Integer, ByRef Errore As Integer) As Byte

        ' Returns the digit flag at position morso of the payload read by EdbNPBBbuffer, and sets
        ' Errore to 0 on success. Any run-time error, such as an unreadable file, jumps to fatal,
        ' resumes at uscita and leaves the result 0 with Errore still 1.
        On Error GoTo fatal
        Dim mybytebuffer() As Byte
        ' When EdbNPBBbuffer does not replace this buffer, DtbGetFlag sees a single zero byte and
        ' gives 0 at any index.
        ReDim mybytebuffer(0)

        Errore = 1 'significa Che qualcosa è andato storto

        If EdbNPBBbuffer(Filename, mybytebuffer) Then
            EdbNPBByte = DtbGetFlag(mybytebuffer, morso)
            Errore = 0
            Exit Function
        End If

        EdbNPBByte = 0
        Exit Function
uscita:
        Exit Function
fatal:
        Resume uscita
    End Function

    ' *********************************************************************************
    '    IsEdbPP(Filename,Errore)
    '
    ' *********************************************************************************
    Public Function IsEdbPP(ByVal Filename As String, ByRef Errore As Integer) As Boolean

        ' XML, S3PDB and S3IDB extensions, compared in upper case, return False at once without
        ' reading the file or touching Errore. For any other extension the answer is whether
        ' payload byte 3 is the digit '1', and Errore tells whether the file could be read.
        Dim Estensone As String = UCase(GetExtension(Filename))
        If Estensone = ("XML") OrElse Estensone = ("S3PDB") OrElse Estensone = ("S3IDB") Then
            Return False
        End If

        Return EdbNPBByte(Filename, 3, Errore) = 1
    End Function

    Public Function VerificoEsistenzaCanlineSettings(ByRef db As DataSet) As Boolean
        ' Returns True when db already has a CANLineSettings table and False when it had to create
        ' one. A table created here has one BitRate column of type 4 and one row holding 1000, so
        ' Rows(0) always exists afterwards.
        Dim nomeTabella As String

        nomeTabella = ("CANLineSettings")
        VerificoEsistenzaCanlineSettings = True

        'verifica se esiste VIOLA
        If Not db.Tables.Contains(nomeTabella) Then
            ' tabella inesistente, la si crea e compila con default
            Dim tabStruttura As DataTable = db.Tables.Add(nomeTabella)
            tabStruttura.Columns.Add(AggiungiCampo("BitRate", 4))

            Dim riga As DataRow = tabStruttura.NewRow
            riga("BitRate") = CStr(1000) 'default per ora

            tabStruttura.Rows.Add(riga)

            Return False
        End If
    End Function

    ''' <summary>
    ''' Rebuilds MyDataSet from Mydb as DataTables with the database's table names. Every table is
    ''' copied when NomeTabellaRichieste is empty, otherwise only the tables it names, matched
    ''' case-sensitively by Array.IndexOf. Structure and records come from
    ''' EFIDtbTableGetRecordMatrix as 1-based arrays of field names, type codes and lengths, plus a
    ''' text matrix indexed (field, record).
    ''' </summary>
    Public Sub CaricaDatabaseTestoInDataSet(ByVal Mydb As EFITBaseNET, ByVal NomeTabellaRichieste() As String, ByRef MyDataSet As DataSet) 'carica tutto il database ovvero tutte le tabelle
        Dim Righero() As String
        Dim dt_righero As DataRow

        Dim Nomecampo As String
        Dim CampoLUNGHEZZA As Integer
        Dim ColonneTotali As Integer
        Dim RigheTotali As Integer
        Dim coldex As Integer
        Dim Valoreboolean As Boolean
        Dim ValoreSTRING As String
        Dim valoriRiga() As Object

        Dim NomeTabella As String
        Dim Tabelledb As Integer
        Dim XreOff As Integer

        Dim ima_str1(,) As String = {}  'definisce array  'inizializzo p.es. (2,3)
        Dim ima_str2(,) As String = {}  'definisce array

        Dim Nometab(-1) As String
        Dim TipoCampo() As Integer = {}
        Dim ValoreCampoLUnghezza() As Integer = {}

        ReDim ima_str1(0, 0)
        ReDim Nometab(0)
        ReDim TipoCampo(0)
        ReDim ValoreCampoLUnghezza(0)

        ' Clearing first means that tables from an earlier load disappear even when they are not
        ' requested again.
        MyDataSet.Tables.Clear()
        Tabelledb = Mydb.EFIDtbTablesCount

        ' Table indices run from 1 to EFIDtbTablesCount, and the same arrays are reused for every
        ' table.
        For XreOff = 1 To Tabelledb

            NomeTabella = Mydb.EFIDtbTableName(XreOff)

            If NomeTabellaRichieste.Length = 0 Or Array.IndexOf(NomeTabellaRichieste, NomeTabella) >= 0 Then
                ' carico tabella nel dataset solo nel caso ci sia nella lista oppure la lista è vuota

                Using tabStruttura As New DataTable(NomeTabella)

                    'attiva la taballa
                    Mydb.EFIDtbSetActiveTable(NomeTabella)



                    ' Records matrix (this function loads the record matrix)
                    Call Mydb.EFIDtbTableGetRecordMatrix(Nometab, TipoCampo, ValoreCampoLUnghezza, ima_str1, 0)

                    ' Columns are added in matrix order up to the first empty field name, and all
                    ' arrays are cut there. For example, names {unused, "A", "B", "", ...} give
                    ' columns A and B, and at coldex 3 every array is cut to upper bound 2.
                    For coldex = 1 To UBound(Nometab)

                        If Nometab(coldex) <> "" Then
                            'solo nel caso ci bia il nome campo nella tabella-database
                            If TipoCampo(coldex) = 10 Then 'Dtbstring
                                'aggiunto 13/12/2013 (correzzione bug creazione Fsh da UMT) corregge per tutti i casi sotto LINE0  DTBSTRING da -1 pasa a 255
                                If ValoreCampoLUnghezza(coldex) < 0 Then
                                    ' A negative string length becomes 255, the same size
                                    ' DBEFIDefaultSize gives for type 10.
                                    ValoreCampoLUnghezza(coldex) = 255
                                End If

                            End If

                            Call tabStruttura.Columns.Add(AggiungiCampo(Nometab(coldex), TipoCampo(coldex)))
                        Else

                            'redim 
                            ReDim Preserve Nometab(coldex - 1)
                            ReDim Preserve TipoCampo(coldex - 1)
                            ReDim Preserve ValoreCampoLUnghezza(coldex - 1)

                            ' ReDim Preserve can resize only the last dimension of an array. The
                            ' field dimension of ima_str1 is therefore shrunk by copying through
                            ' ima_str2 and back, which keeps the record dimension; index 0 of both
                            ' dimensions is not copied.
                            ReDim ima_str2(coldex - 1, UBound(ima_str1, 2))
                            For xre = 1 To coldex - 1
                                For Yre = 1 To UBound(ima_str1, 2)
                                    ima_str2(xre, Yre) = ima_str1(xre, Yre)
                                Next
                            Next

                            'redim 
                            ReDim ima_str1(coldex - 1, UBound(ima_str1, 2))
                            For xre = 1 To coldex - 1
                                For Yre = 1 To UBound(ima_str1, 2)
                                    ima_str1(xre, Yre) = ima_str2(xre, Yre)
                                Next
                            Next

                            Exit For 'esce
                        End If
                    Next

                    ' ColonneTotali now equals the number of columns in tabStruttura, and matrix
                    ' field k goes to DataRow column k - 1.
                    ColonneTotali = UBound(Nometab)

                    'Adding Records
                    For RigheTotali = 1 To UBound(ima_str1, 2)
                        dt_righero = tabStruttura.NewRow
                        For coldex = 1 To ColonneTotali

                            Select Case TipoCampo(coldex)
                                ' Type 1 text goes through CBool, which accepts True/False text
                                ' and numbers; any other text raises an exception, which is
                                ' logged, and False is stored instead.
                                Case 1
                                    Try
                                        dt_righero(coldex - 1) = CBool(ima_str1(coldex, RigheTotali))
                                    Catch ex As Exception
                                        SuperDebugPrint("catch: " & ex.Message)
                                        Valoreboolean = False
                                        dt_righero(coldex - 1) = Valoreboolean
                                    End Try
                                Case 10
                                    ValoreSTRING = ima_str1(coldex, RigheTotali)
                                    dt_righero(coldex - 1) = ValoreSTRING
                                ' Every other type code is read with Val, so "12.5" gives 12.5 and
                                ' text without leading digits, such as "abc", gives 0.
                                Case Else
                                    'da byte a U128
                                    dt_righero(coldex - 1) = Val(ima_str1(coldex, RigheTotali))
                            End Select


                        Next

                        tabStruttura.Rows.Add(dt_righero)

                    Next
                    MyDataSet.Tables.Add(tabStruttura)

                End Using

            End If
        Next

    End Sub

    'collega tabella a grigli voccio anche la DATAVIEW ,mi serve per glI STAMP di GRIGLIE!!
    Public Sub CollegaTabellaAGriglia_conOrdinamento(ByVal tab As DataTable, ByVal gri As DataGridView, coli As List(Of String))
        ' NomeTab identifica la tabella
        Dim Source As New BindingSource() 'cerco di collegare un bindingSource al posto di un datasource totale
        ' Binds tab to gri through a BindingSource over tab.DefaultView, sorted ascending on the
        ' names in coli that exist in tab, in list order. For example, coli {"B", "Z", "A"} with
        ' no column Z gives "B ASC, A ASC". When a sort applies, the rows are written back into
        ' tab in display order and the sort is removed, so the stored row order itself becomes the
        ' sorted one.
        Dim tabView As DataView
        Dim PosColonna As Integer
        Dim coln As String

        ' DefaultView is a single view shared by every binding of tab, so any other control bound
        ' to it sees this sort until it is cleared.
        tabView = tab.DefaultView

        Dim aggiuntaColonne As String = ""

        For Each coln In coli
            If tab.Columns.Contains(coln) Then
                If aggiuntaColonne <> "" Then
                    aggiuntaColonne = aggiuntaColonne & ", "
                End If
                aggiuntaColonne = aggiuntaColonne & coln & " " & "ASC"
            End If
        Next

        ' An empty string clears any sort the view already had.
        tabView.Sort = aggiuntaColonne

        Source.DataSource = tabView

        ' Clearing the columns first makes the grid build its columns again from the new source
        ' instead of keeping an old layout.
        gri.Columns.Clear()

        gri.DataSource = Source

        'ripristino interfaccia
        For PosColonna = 1 To gri.Columns.Count
            gri.Columns(PosColonna - 1).HeaderText = tab.Columns(PosColonna - 1).Caption
        Next

        If aggiuntaColonne <> "" Then

            ' Copying grid row i into table row i turns the sorted display order into the table's
            ' stored order. Clearing the sort afterwards therefore leaves the view showing that
            ' new stored order.
            CopiaDaGraficaADataTable(tab, gri)

            tab.DefaultView.Sort = ""

            'ripristino interfaccia
            For PosColonna = 1 To gri.Columns.Count
                gri.Columns(PosColonna - 1).HeaderText = tab.Columns(PosColonna - 1).Caption
            Next
        End If

    End Sub

    'collega tabella a grigli voccio anche la DATAVIEW ,mi serve per glI STAMP di GRIGLIE!!
    Public Sub CollegaViewAGriglia_conOrdinamento(ByVal tabView As DataView, ByVal gri As DataGridView, coli As List(Of String))
        ' NomeTab identifica la tabella
        Dim Source As New BindingSource() 'cerco di collegare un bindingSource al posto di un datasource totale
        ' Works like CollegaTabellaAGriglia_conOrdinamento, but on a view the caller supplies. The
        ' sort stays on tabView and nothing is written back to the table.
        Dim PosColonna As Integer


        Dim aggiuntaColonne As String = ""

        For Each coln In coli
            If tabView.Table.Columns.Contains(coln) Then
                If aggiuntaColonne <> "" Then
                    aggiuntaColonne = aggiuntaColonne & ", "
                End If
                aggiuntaColonne = aggiuntaColonne & coln & " " & "ASC"
            End If
        Next

        ' Setting the sort replaces any sort already on tabView, and an empty coli clears it.
        tabView.Sort = aggiuntaColonne

        ' Mono's binding source hands the view its own filter (none) when the view is set: it is given the view's.
        Source.Filter = tabView.RowFilter
        Source.DataSource = tabView

        gri.Columns.Clear()

        gri.DataSource = Source

        'ripristino interfaccia
        For PosColonna = 1 To gri.Columns.Count
            gri.Columns(PosColonna - 1).HeaderText = tabView.Table.Columns(PosColonna - 1).Caption
        Next

    End Sub

    'collega tabella a grigli voccio anche la DATAVIEW ,mi serve per glI STAMP di GRIGLIE!!
    Public Sub CollegaTabellaAGriglia_Semplificato(ByRef MyDataSet As DataSet, ByVal tab As DataTable, ByVal gri As DataGridView, Optional ByVal filtro As String = "", Optional visibleColumnNames As List(Of String) = Nothing)
        ' NomeTab identifica la tabella
        Dim Source As New BindingSource() 'cerco di collegare un bindingSource al posto di un datasource totale


        ' Binds tab's DefaultView to gri without sorting and without clearing the grid's columns
        ' first. A non-empty filtro is stored on tab.DefaultView and stays there after the call,
        ' while an empty one leaves any earlier filter in place. When visibleColumnNames is given,
        ' grid columns whose Name is not in it are hidden, and List.Contains compares names
        ' exactly.
        Dim tabView As DataView
        Dim PosColonna As Integer

        If filtro <> "" Then
            tab.DefaultView.RowFilter = filtro
        End If

        tabView = tab.DefaultView

        Source.DataSource = tabView

        gri.DataSource = Source

        'ripristino interfaccia
        For PosColonna = 1 To gri.Columns.Count
            ' Captions are matched by position, so grid column k is assumed to show table column
            ' k.
            gri.Columns(PosColonna - 1).HeaderText = tab.Columns(PosColonna - 1).Caption

            If visibleColumnNames IsNot Nothing AndAlso Not visibleColumnNames.Contains(gri.Columns(PosColonna - 1).Name) Then
                gri.Columns(PosColonna - 1).Visible = False
            End If

        Next
    End Sub

    'collega tabella a grigli voccio anche la DATAVIEW ,mi serve per glI STAMP di GRIGLIE!!
    Public Sub CollegaCOPIADITabellaAGriglia_Semplificato_RowFilter(ByVal Truetab As DataTable, ByVal gri As DataGridView, Rowfilter As String, Sortingstring As String)
        ' NomeTab identifica la tabella
        Dim tab As New DataTable
        ' The grid is bound to a copy, so the row filter and sort below never reach
        ' Truetab.DefaultView, and edits made in the grid stay in the copy.
        tab = Truetab.Copy
        CopyTables(Truetab, tab)

        Dim Source As New BindingSource() 'cerco di collegare un bindingSource al posto di un datasource totale
        Dim tabView As DataView
        Dim PosColonna As Integer

        tabView = tab.DefaultView
        ' The filter is applied even when empty, which shows every row; the sort is applied only
        ' when one is given, e.g. "Name ASC".
        tabView.RowFilter = Rowfilter
        If Sortingstring <> "" Then
            tabView.Sort = Sortingstring
        End If

        Source.DataSource = tabView

        gri.DataSource = Source

        'ripristino interfaccia
        For PosColonna = 1 To gri.Columns.Count
            gri.Columns(PosColonna - 1).HeaderText = tab.Columns(PosColonna - 1).Caption
        Next
    End Sub

    'collega tabella a pagina
    Public Sub CollegaTabellaALista(ByRef MyDataSet As DataSet, ByVal tab As DataTable, ByVal lista As ListBox, ByVal Campo As String, Optional ByVal Condizione As String = "")
        ' With no Condizione, the list box is bound to the whole table and shows Campo from each
        ' row. With a condition, the binding is dropped and the Campo values of the rows from
        ' tab.Select(Condizione) are added as plain items. Those items don't follow later changes
        ' to the table.
        Dim ric() As DataRow
        Dim ric_Count As Integer
        Dim i As Integer

        If Condizione = "" Then

            lista.DataSource = tab
            lista.DisplayMember = Campo

            Exit Sub
        End If

        ' con condizione prendo solo le righe soddisfacenti la condizione

        lista.DisplayMember = ""
        ' Items can't be changed while DataSource is set, so the binding is removed before
        ' Items.Clear.
        lista.DataSource = Nothing
        lista.Items.Clear()

        ric = tab.Select(Condizione)
        ric_Count = ric.Length

        For i = 0 To ric_Count - 1
            lista.Items.Add(ric(i)(Campo))
        Next

    End Sub

    'funzione che copia dalla grafica al dataset
    Public Sub CopiaDaGraficaADataTable(ByVal Tabella As DataTable, ByVal Griglia As DataGridView)
        ' Copies every cell value of Griglia into the same row and column position of Tabella. The
        ' grid needs at least as many rows and columns as the table, with grid column j showing
        ' table column j. All values are first collected into a copy of the table and only then
        ' written to Tabella, because a grid bound to a sorted view of Tabella reorders its rows
        ' as soon as a table value changes, and reading from it while writing would mix up rows.
        Dim i, j As Integer
        Dim colcount, rowcount As Integer
        Dim dtInput As DataTable

        Griglia.Visible = False

        dtInput = Tabella.Copy
        rowcount = dtInput.Rows.Count
        colcount = dtInput.Columns.Count

        For i = 1 To rowcount
            Dim rowDB As DataRow = Tabella.Rows(i - 1)

            For j = 1 To colcount
                dtInput.Rows(i - 1)(j - 1) = Griglia.Rows(i - 1).Cells(j - 1).Value
            Next
        Next

        For i = 1 To rowcount
            For j = 1 To colcount
                Tabella.Rows(i - 1)(j - 1) = dtInput.Rows(i - 1)(j - 1)
            Next
        Next

        Griglia.Visible = True
    End Sub

    'forza estensione
    Public Function Ddbforce(ByVal NomeCompleto As String) As String
        ' Returns the name in upper case with the extension forced to DDB: "c:\lib\cev.pdb" gives
        ' "C:\LIB\CEV.DDB", and a name already ending in .ddb is only upper-cased.
        Dim percore As String, filenome As String, filex As String

        dividi_nome_file(NomeCompleto, percore, filenome, filex)
        If UCase(filex) = ("DDB") Then
            Ddbforce = UCase(NomeCompleto)
        Else
            Ddbforce = UCase(percore & "\" & filenome & ".DDB")
        End If

    End Function

    '; ************************************************************************************************************
    ';   VerificaConsistenzaxDBFile
    ';   Es. VerificaConsistenzaxDBFile("C:\EcuTestportable\Lib\CEV.DDB")
    ';   valori di ritorno: True = corretto, False = inesistente o inconsistente (e cancellato)
    '; ************************************************************************************************************
    Public Function VerificaConsistenzaxDBFile(ByVal filone As String) As Boolean

        ' A file counts as consistent when EFIDbOpen can load it with the default password
        ' sequence; that open also runs the updater and may rebuild the file from a backup. On
        ' failure False is returned. EFIDbOpen's failure path has already deleted the file, and
        ' File.Delete raises no error when it is gone.
        If File.Exists(filone) Then

            'verifica se inconsistente e nel caso lo cancella
            Dim Dtb As EFITBaseNET 'new database
            Dtb = New EFITBaseNET
            If EFIDbOpen(Dtb, filone, Nothing, "", False) Then
                Dtb.Dispose()
                Return True
            Else
                Dtb.Dispose()
                File.Delete(filone)
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' One Intel HEX record before formatting: Size data bytes in memoryValue, record type 0 for
    ''' data or 4 for an extended linear address, and the checksum. Only the low 16 bits of
    ''' StartAddress are written out, and EndAddress is kept but not written. memoryValue is Nothing
    ''' until Init gives it 16 slots, the most data one record holds here.
    ''' </summary>
    Public Structure RigaType
        Public StartAddress As ULong
        Public EndAddress As ULong
        Public Size As UShort
        Public memoryValue() As Byte
        Public recordtype As Byte
        Public checkSum As Byte
        Public Sub Init()
            ReDim memoryValue(15)
        End Sub
    End Structure

    'funzione che converte i bin di cal in formato hex (separati da ; e con header)
    Public Function Bin2Hex(ByVal filetmp As String, ByVal filedestinazione As String, ByVal startAddress As ULong) As Integer
        ' Converts a binary image into Intel HEX text: data records of up to 16 bytes starting at
        ' startAddress, a type 04 record whenever the upper 16 address bits change, and the
        ' end-of-file record. Records are first collected in Righe through CreaRiga and
        ' CalcoloChecksumHEX, then formatted and written in one go. The return value stays 0 on
        ' every path, and errors reading or writing the files go to the caller.
        Dim testo As String

        Dim buf() As Byte
        Bin2Hex = 0

        buf = System.IO.File.ReadAllBytes(filetmp)

        ' conta numero di byte del buffer passato nel buffer riga
        Dim contaByte As Integer
        ' conta indice record attuale
        Dim contaRecord As Integer
        ' conta byte inseriti nel File HEX
        Dim countByteHex As ULong
        ' record address sul file HEX
        Dim addressHex As UInteger
        ' ultima pagina a 64kB inserita nel file HEX
        Dim LastHexPage As UShort
        ' pagina a 64Kb corrente sul file HEX
        Dim PageHex As UShort
        ' ultimi 16 bit dell'indirizzo
        Dim LOWAddress As UShort
        ' Indirizzo iniziale riga
        Dim IniAddressRiga As ULong
        Dim EndAddressRiga As ULong

        ' struttura dati riga
        Dim Righe(2 * buf.Length - 1) As RigaType
        ' Righe holds two slots per input byte, and the unused slots are cut off before writing. An
        ' empty image gives only the end-of-file record.
        Dim countRecord As Integer
        Dim BufferRiga(15) As Byte

        PageHex = 0

        ' Each input byte is stored at slot contaByte before any flush decision, so a page change
        ' has to move it to slot 0 of the next record.
        For addressBuf = 0 To buf.Length - 1

            ' qui vengono scelti e inseriti i valori nella riga
            BufferRiga(contaByte) = buf(addressBuf)

            ' indirizzo da usare come layer 32 bit di cui fare o meno il parsing
            addressHex = startAddress + addressBuf

            ' The first byte of a record fixes the record's address.
            If contaByte = 0 Then
                IniAddressRiga = addressHex
            End If
            ' fine riga il valore corrente andrà anche incluso in endAddressRiga
            EndAddressRiga = addressHex

            ' Addresses up to &HFFFF fit the 16-bit address field alone, and LastHexPage starts at
            ' 0, so an image that lies entirely below 64 KiB gets no type 04 record.
            If addressHex > &HFFFF Then

                ' ** ULTIMI 16 BIT **
                LOWAddress = CUShort(addressHex And &HFFFFUL)

                ' ** PRIMI 16 BIT **
                addressHex = addressHex >> 16
                ' PageHex holds the upper 16 bits of the address; for example, &H1FFF8 gives page
                ' 1 with low address &HFFF8.
                PageHex = CUShort(addressHex And &HFFFFUL)

                ' non sono usciti fuori dal 16-set-page
                If PageHex <> LastHexPage Then

                    ' se cambio pagina e le precedenti righe sono incomplete allora le completo
                    If contaByte > 0 Then
                        ' A record may not cross a page boundary, so the bytes gathered so far are
                        ' written as a short record. The current byte, already stored in the old
                        ' slot, then moves to slot 0 of a new record at the current address. For
                        ' example, startAddress &H1FFF8 with 16 bytes gives a page 1 record, 8
                        ' bytes at FFF8, a page 2 record and then 8 bytes at 0000.
                        CreaRiga(Righe, countRecord, contaByte, BufferRiga, IniAddressRiga, EndAddressRiga)
                        BufferRiga(0) = buf(addressBuf)
                        contaByte = 0
                        IniAddressRiga = startAddress + CULng(addressBuf)
                    End If

                    ' aggiunge record di layer superiore
                    countRecord = countRecord + 1
                    Righe(countRecord - 1).Init()
                    Righe(countRecord - 1).Size = 2
                    Righe(countRecord - 1).recordtype = 4
                    Righe(countRecord - 1).StartAddress = 0
                    Righe(countRecord - 1).EndAddress = 0

                    ' qui vengono scelti e inseriti i valori nella riga
                    ' quelli superiori ai 16 bit vengono aggiunti a parte in questo record
                    Dim str As String = Hex(PageHex).PadLeft(4, "0"c)
                    Righe(countRecord - 1).memoryValue(0) = CByte(Val("&h" & str.Substring(0, 2)))
                    Righe(countRecord - 1).memoryValue(1) = CByte(Val("&h" & str.Substring(2, 2)))
                    CalcoloChecksumHEX(Righe(countRecord - 1))

                    LastHexPage = PageHex
                End If
            End If

            'aggiornamento del puntatore sul buffer riga
            contaByte = contaByte + 1
            ' fine riga?
            If contaByte = 16 Then

                ' A full record of 16 bytes is flushed, and IniAddressRiga is set again once
                ' contaByte is back at 0.
                CreaRiga(Righe, countRecord, contaByte, BufferRiga, IniAddressRiga, EndAddressRiga)


                'nuova riga iniziata
                contaByte = 0


            End If

        Next

        'controlla se l'ultimo record è pieno
        If contaByte > 0 Then
            ' Whatever is left, fewer than 16 bytes, becomes the last data record.
            CreaRiga(Righe, countRecord, contaByte, BufferRiga, IniAddressRiga, EndAddressRiga)
        End If

        'Elimino tutte le righe annullate
        ReDim Preserve Righe(countRecord - 1)

        Dim numerot As Integer = 0
        testo = ""
        Dim line As String = ""
        For numerot = 0 To UBound(Righe)
            ' Each line is ':', the byte count, the low 16 address bits and the type, all as
            ' zero-padded upper-case hex, followed by the data bytes and the checksum. For
            ' example, a 3-byte record 01 02 03 at &H0010 reads :03001000010203E7.
            line = ":" & Right("00" & Hex(Righe(numerot).Size), 2) & Right(New String("0"c, 4) & Hex(Righe(numerot).StartAddress), 4) & Right("00" & Hex(Righe(numerot).recordtype), 2)
            'Memory Value
            Dim i As Integer
            For i = 0 To Righe(numerot).Size - 1
                line = line & Right("00" & Hex(Righe(numerot).memoryValue(i)), 2)
            Next
            line = line & Right("0000" & Hex(Righe(numerot).checkSum), 2)
            testo = testo & line & vbCrLf

        Next

        ' The end-of-file record is the only line without a trailing CRLF.
        line = ":00000001FF"
        testo = testo & line
        ' scrivo tab
        File.WriteAllText(filedestinazione, testo)

    End Function

    ''' <summary>
    ''' Appends one data record to Righe: Righe_Count grows by one, and the slot at Righe_Count - 1
    ''' gets the first indiceDiRiga bytes of BufferRiga, the addresses and its checksum. Righe is
    ''' passed ByVal, but arrays are reference types, so the records land in the caller's array; the
    ''' caller must have sized that array large enough.
    ''' </summary>
    Public Sub CreaRiga(ByVal Righe() As RigaType, ByRef Righe_Count As Integer, ByVal indiceDiRiga As Integer, ByVal BufferRiga() As Byte, ByVal StartAddressRiga As ULong, ByVal EndAddressRiga As ULong)

        Righe_Count = Righe_Count + 1
        Righe(Righe_Count - 1).Init()
        Righe(Righe_Count - 1).Size = CUShort(indiceDiRiga)
        Righe(Righe_Count - 1).recordtype = 0
        Righe(Righe_Count - 1).StartAddress = StartAddressRiga
        Righe(Righe_Count - 1).EndAddress = EndAddressRiga
        Dim i As Integer
        For i = 1 To Righe(Righe_Count - 1).Size
            Righe(Righe_Count - 1).memoryValue(i - 1) = BufferRiga(i - 1)
        Next

        CalcoloChecksumHEX(Righe(Righe_Count - 1))
    End Sub

    ' *********************************************************************************
    'CalcoloChecksum()
    'Input:
    '	ByRef riga		  	Struttura della riga
    'Output:				Checksum
    ' *********************************************************************************
    Public Sub CalcoloChecksumHEX(ByRef riga As RigaType)
        ' Intel HEX checksum: the byte count, the two low address bytes, the record type and every
        ' data byte are summed, and the low byte of the two's complement is stored. For example,
        ' count 3, address &H0010, type 0 and data 01 02 03 sum to &H19, and &HFFFF - &H19 + 1 =
        ' &HFFE7 leaves &HE7. The largest possible sum here is 16 + 2 × 255 + 4 + 16 × 255 = 4610,
        ' far below &HFFFF, so the subtraction never goes negative.
        Dim i As Integer
        Dim checksum As UInteger
        Dim Valore(1) As Byte

        checksum = 0

        'size
        checksum = checksum + riga.Size

        'Start Address
        Valore = BitConverter.GetBytes(riga.StartAddress)
        ' BitConverter gives the bytes low first, so indices 1 and 0 are the two bytes of the low
        ' 16 address bits. Higher bytes are left out, just as they are in the written address.
        For i = 1 To 0 Step -1
            checksum = checksum + CByte(Valore(i))
        Next

        'record type
        checksum = checksum + riga.recordtype

        'memory value
        For i = 0 To riga.Size - 1
            checksum = checksum + riga.memoryValue(i)
        Next

        'checksum a due byte di tipo due compliment
        checksum = CUInt(&HFFFF - checksum + 1)

        'resituisce il LSbyte
        Valore = BitConverter.GetBytes(checksum)
        riga.checkSum = Valore(0)

    End Sub

    ' *********************************************************************************
    '    ScriviFileTabella
    ' Es. ScriviFileTabella ( "c:\giango.tab" , BufferVaotabella )
    '   scrive un file tabella prendendo le tabella da un buffer di Byte di un Bin
    '           In caso di errore torna False
    '           in caso di succeso torna True
    ' *********************************************************************************
    Public Function ScriviFileTabellaDaBuffer(ByVal FILECOMPLETO As String, ByVal BufferTabella_0Based() As Byte) As Boolean

        ' Writes the buffer as text with eight values per line, each byte as its decimal value
        ' right-aligned in four characters, and every line ending in CRLF; the last line may be
        ' shorter. For example, bytes 1 to 8 give "   1   2   3   4   5   6   7   8". Any
        ' exception, including one from a Nothing buffer, returns False, while an empty buffer
        ' writes an empty file and returns True.
        Dim ir, ric_Count As Integer
        Try

            'MODIFICATO opzione 03/02/2021 scrive file più velocemente carican buffer temporaneo nella string builder
            ' e solo ogni 8 caratteri scrive chumk, posto vti tipo -32768 (pgh il massimo positivo è 32767 e poi inizierebbe i negativi)
            ' evito le chiamate a FORMAT e ST, poi scrivi file async, e carichi stringbuilder formato più velocemente (formato carico)

            'modificato BUFFER STRING SCRITTURA BINARIO, velocizzo di oltre 2000 volte conversione da 35 secondi a 0,016 (ci sono state 1.8 milione di pagine registrate)
            Dim strBuil As New System.Text.StringBuilder
            Dim strBuil_8 As New System.Text.StringBuilder
            For ir = 0 To UBound(BufferTabella_0Based)
                ' Str puts a leading space before a non-negative number, so 5 becomes " 5" and 255
                ' becomes " 255". Prefixing three spaces and keeping the last four characters
                ' gives "   5" and " 255".
                Dim f As String = "   " & Str(BufferTabella_0Based(ir)) 'pulisce da caratteri messi erroneamente anche se non dovrebbero venir caricati pgh String builder prima li pulisce
                strBuil_8.Append(Right(f, 4))
                ' The condition holds after every eighth byte, at indices 7, 15, 23 and so on.
                If ((ir + 1) Mod 8 = 0) Then
                    strBuil.Append(strBuil_8)
                    strBuil.Append(vbCrLf)
                    ' Setting Length to 0 empties the line builder so it can be reused for the
                    ' next line.
                    strBuil_8.Length = 0
                End If
            Next
            'scarica eventuali dati rimasti
            If strBuil_8.Length > 0 Then
                strBuil.Append(strBuil_8)
                strBuil.Append(vbCrLf)
                strBuil_8.Length = 0
            End If
            File.WriteAllText(FILECOMPLETO, strBuil.ToString)

            Return True

        Catch ex As Exception

        End Try

        Return False
    End Function

    ' *********************************************************************************
    'Custom Address Space () Return the final index
    ' *********************************************************************************
    Public Function CustomAddressSpace(mainmenu As DataSet, Linguasel As String, defaultindex As Integer, firstavailableindex As Integer, ByRef cancel As Boolean) As Integer
        ' Shows frmAddressSpace modally, seeded with the default index and the first available
        ' index, and returns the ResultIndex chosen there; cancel receives the dialog's cancel
        ' flag. The state object is handed over before CaricoValori, and the results are read
        ' after ShowDialog returns but before Dispose.
        Dim var As EvneZa.frmAddressSpace_var_type

        var = New EvneZa.frmAddressSpace_var_type
        var.FirstAvailableIndex = firstavailableindex
        var.DefaultIndex = defaultindex

        var.cancel = False

        With New frmAddressSpace
            .frmAddressSpace_var = var
            Call .CaricoValori(mainmenu, Linguasel)
            .ShowDialog()
            CustomAddressSpace = .frmAddressSpace_var.ResultIndex
            cancel = .frmAddressSpace_var.cancel
            .Dispose()
        End With
    End Function

    Public Function CreadeviceInformationDaTabCanInfo(ByVal db As DataSet, ByVal elfOriented As Boolean) As Boolean
        ' Builds the DeviceInformation table only when db lacks it, and returns True in that case;
        ' when the table exists, nothing changes and False is returned. The one row's
        ' ReportStructure is a format part of "<CanInfoDesc> %s" entries followed by
        ' ",v(<address>)" arguments. Each comes from a TabCanInfo row of type 0 or 1 whose address
        ' IndirizzoCanaleLegalePerInfo accepts. For example, with elfOriented False, no NewLine
        ' column and rows Ver at *100 and Date at *104, the result is "Ver %s\nDate
        ' %s\n,v(*100),v(*104)".
        Dim totstring As String
        Dim TotDato As String
        Dim precarica As String
        Dim XAControlla As String
        Dim dtTabCanInfo As DataTable
        Dim righeCanl As DataRow
        Dim i As Integer

        CreadeviceInformationDaTabCanInfo = False

        totstring = ""
        TotDato = ""
        precarica = ""


        If Not db.Tables.Contains("DeviceInformation") Then
            Dim tabStruttura As DataTable = db.Tables.Add("DeviceInformation")
            tabStruttura.Columns.Add(AggiungiCampo("ReportStructure", 10))
            ' The empty row is added at once, so Rows(0) exists even when TabCanInfo is missing;
            ' in that case ReportStructure becomes the empty string.
            tabStruttura.Rows.Add()

            CreadeviceInformationDaTabCanInfo = True

            If db.Tables.Contains("TabCanInfo") Then
                dtTabCanInfo = db.Tables("TabCanInfo")

                If dtTabCanInfo.Rows.Count > 0 Then
                    For i = 0 To dtTabCanInfo.Rows.Count - 1
                        righeCanl = dtTabCanInfo.Rows(i)

                        XAControlla = ""

                        Select Case CInt(righeCanl("CanTabProgType"))
                            Case 0, 1 '.can list

                                ' An XA_Address of "0" is replaced by the table address with a '*'
                                ' in front, e.g. 100 gives "*100". Without that column XAControlla
                                ' stays empty, and the row is then refused below.
                                If CStr(righeCanl("XA_Address")) = "0" Then
                                    If dtTabCanInfo.Columns.Contains("CanInfoTabAdr") Then
                                        XAControlla = "*" & CStr(righeCanl("CanInfoTabAdr"))
                                    End If

                                Else
                                    XAControlla = righeCanl("XA_Address")
                                End If

                                If IndirizzoCanaleLegalePerInfo(XAControlla, elfOriented) Then
                                    ' PAGESIZE rows, in any letter case, are left out of the
                                    ' report.
                                    If UCase(righeCanl("CanInfoDesc")) <> "PAGESIZE" Then
                                        totstring = totstring & righeCanl("CanInfoDesc") & " %s"

                                        'aggiunta 07/11/2019 in tabcaninfo la NewLine=true m000 oppure m001 metterà un invio \n
                                        If dtTabCanInfo.Columns.Contains("NewLine") Then
                                            ' The "\n" added here is a backslash followed by an n,
                                            ' two plain characters rather than a line break. With
                                            ' a NewLine column the break is added only where that
                                            ' field is true; without the column every entry ends
                                            ' with one.
                                            If CBool(righeCanl("NewLine")) Then
                                                totstring = totstring & "\n"
                                            End If
                                        Else
                                            totstring = totstring & "\n"
                                        End If

                                        TotDato = TotDato & ",v(" & XAControlla & ")"

                                    End If
                                End If

                            Case Else
                                'nulla per ora carica solo canlist
                        End Select
                    Next
                End If
            End If

            precarica = totstring & TotDato

            db.Tables("DeviceInformation").Rows(0)("ReportStructure") = precarica
        End If

    End Function

    Public Function IndirizzoCanaleLegalePerInfo(ByVal Testo As String, ByVal elfOriented As Boolean) As Boolean

        ' Accepts one address form per mode. With elfOriented, the text must be non-empty, must
        ' not start with '*' and its first character must not be something IsInt accepts. Without
        ' elfOriented, the text must be '*' followed by text that IsInt accepts, so "*" alone is
        ' refused.
        If elfOriented Then

            If Testo.StartsWith("*") Then
                Return False
            End If

            If Len(Testo) = 0 Then
                Return False
            End If

            If IsInt(Testo.Substring(0, 1)) Then
                Return False
            End If

        Else

            If Not Testo.StartsWith("*") Then
                Return False
            End If

            If Testo.Length < 2 Then
                Return False
            End If

            If Not IsInt(Testo.Substring(1, Testo.Length - 1)) Then
                Return False
            End If
        End If

        Return True
    End Function

    'routine che trasforma un nome da corrente menu a scheda (modificare le schede ecu con cio)
    Public Function Trasforma_CallerName(ByVal caller_menu As String) As String

        ' Only a name ending in the lower-case letters "menu" changes: those four letters become
        ' "_page", so "enginemenu" gives "engine_page". Any other name, including one ending in
        ' "Menu", comes back unchanged.
        If caller_menu.EndsWith("menu") Then
            Return caller_menu.Substring(0, caller_menu.Length - 4) & "_page"
        End If

        Return caller_menu
    End Function

    'da programma a ECT e LIOTEST
    Public Function GetSettingsTemplateDatabasename() As String
        ' Builds the path Templates\Template.PDBX under the installation folder; it does not check
        ' whether the file exists.
        Return GET_Directory_Installation_ECT() & "\" & "Templates\Template.PDBX"
    End Function

    'gets the name of the profiledatabase file for the selected user (DATA\USER\<utente>.USR\<utente>.PDBX)
    Public Function GetNameProfileDatabase(ByVal username As String) As String

        ' The whole path is upper-cased and trimmed at both ends, so user name "op1" gives
        ' ...\USER\OP1.USR\OP1.PDBX; spaces inside the name are kept.
        GetNameProfileDatabase = Trim(UCase(GET_Directory_Data_ECT() & "\USER\" & username & ".USR\" & username & ".PDBX"))

    End Function

    'salvataggio dello xml
    Public Sub SalvaMenuModificato(ByVal nome As String, ByVal menudb As DataSet)
        ' Only forwards its two arguments unchanged to salvaMenuInXML.
        Call salvaMenuInXML(nome, menudb)
    End Sub

    Public Sub VerificaMemoryMap(ByVal db As DataSet, ByRef Modificato As Boolean)
        ' Migrates older programming tables into MemoryMap. Each unmapped row of PrgKernelHeader,
        ' TabCanFW, TabCanMap, TabConfig and TabLearn creates or updates one MemoryMap row and is
        ' then marked Mapped, so a later call handles only rows added since. The n-th source row
        ' for an extension pairs with the n-th MemoryMap row whose ID is that extension; when
        ' there is no such row, a new one is appended. Modificato reports whether anything
        ' changed.
        Dim InsertedMapIds As Integer
        Dim ByteUpdateDelay As Long
        Dim R As Long

        Modificato = False

        ' ByteUpdateDelay is a running maximum starting at 15 across the TabCanMap, TabConfig and
        ' TabLearn rows handled in this call, so each row gets the largest delay seen so far. For
        ' example, delays 10, 40 and 20 give 15, 40 and 40.
        ByteUpdateDelay = 15

        If db.Tables.Contains("MemoryMap") Then
            ' A MemoryMap missing any of these seven columns is removed, so it is rebuilt from the
            ' source tables below.
            If Not db.Tables("MemoryMap").Columns.Contains("CalibrationType") _
                Or Not db.Tables("MemoryMap").Columns.Contains("LearnEnable") _
                Or Not db.Tables("MemoryMap").Columns.Contains("MaxShutDownTime") _
                Or Not db.Tables("MemoryMap").Columns.Contains("FuelLearnValueSize") _
                Or Not db.Tables("MemoryMap").Columns.Contains("mSecPauseAfterACK") _
                Or Not db.Tables("MemoryMap").Columns.Contains("XA_FlashStartAddress") _
                Or Not db.Tables("MemoryMap").Columns.Contains("Counter") Then
                db.Tables.Remove("MemoryMap")
            End If
        End If

        If Not db.Tables.Contains("MemoryMap") Then
            'if the table does not exist then insert all tables into the table
            EliminaCampoMapped(db, "PrgKernelHeader")
            EliminaCampoMapped(db, "TabCanFW")
            EliminaCampoMapped(db, "TabCanMap")
            EliminaCampoMapped(db, "TabLearn")
            EliminaCampoMapped(db, "TabConfig")

            Dim dtMasterTable As DataTable

            ' Type codes follow AggiungiCampoXML: without an explicit default, 1 defaults to
            ' False, 10 to "" and every other code to 0. Both ByteUpdateDelay columns default to
            ' 15.
            dtMasterTable = db.Tables.Add("MemoryMap")
            dtMasterTable.Columns.Add(AggiungiCampoXML("Counter", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("ID", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("ToDeviceVia", 4)) '0-means the device (flash does not exist) 1-via can 2-directly but flash segment
            dtMasterTable.Columns.Add(AggiungiCampoXML("FlashCodeStart", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("FlashCodeSize", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("ASCII_Format", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("Binary_Format", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("Editable", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("CalibrationType", 4)) 'vuoto significa che non è calibrabile 0. come main program, 1. calibration, normale 2. correzione learning 3. start 0e1
            dtMasterTable.Columns.Add(AggiungiCampoXML("TogetherWith", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_FlashStartAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_AMMStartAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_AMMStopAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_SizeValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_AMMStartAddress_PermanentWrite", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_AMMStopAddress_PermanentWrite", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_SizeValue_PermanentWrite", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("TestIdDevice", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("MaxShutDownTime", 4)) 'trasmesso by software
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ShutDownTimeAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("G1ScalingShutDownTime", 7))
            dtMasterTable.Columns.Add(AggiungiCampoXML("O1ScalingShutDownTime", 7))
            dtMasterTable.Columns.Add(AggiungiCampoXML("G2ScalingShutDownTime", 7))
            dtMasterTable.Columns.Add(AggiungiCampoXML("O2ScalingShutDownTime", 7))
            dtMasterTable.Columns.Add(AggiungiCampoXML("MaxSize", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("FileAddressType", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("SendStartAddressAndSize", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("SendSizeAfterACK", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("SendStartAddressAndSizeAfterACK", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("FWSelectorChar", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("TimeOutToCheckSum", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("PacketPacketuSecInterval", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("MaxDownloadBuffer", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("mSecPauseAfterACK", 7))
            dtMasterTable.Columns.Add(AggiungiCampoXML("ManualOffOn", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("AllowRetry", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("Comparison", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("OutputMode", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_PageSizeValue", 10)) 'sia vuoto sia un valore valgono per lettura e scrittura
            dtMasterTable.Columns.Add(AggiungiCampoXML("ByteUpdateDelay", 4, 15))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_PageSizeValue_PermanentWrite", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("ByteUpdateDelay_PermanentWrite", 4, 15))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetECUAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("LearnEnable", 1))
            dtMasterTable.Columns.Add(AggiungiCampoXML("FuelLearnValueSize", 4)) '0- 2 bytes 1- four byte
            dtMasterTable.Columns.Add(AggiungiCampoXML("TInjValueSize", 4)) '0- 2 bytes 1- four byte
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_LearnStartAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_LearnStopAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_LearnSizeValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("OffsetTInjLim", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("OffsetTInjLearn", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("NumBrkX", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("NumBrkY", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("NumBrkT", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("NumBrkXBoost", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("NumBrkYBoost", 4))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_EnableAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapBValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapCValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMap3DValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetActiveTinjMapByteValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetTypeMapValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_StartBoostAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XAV_OffsetBoostMapValue", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_DefaultStatusAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetFuelLearnAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetBoostLearnAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetKnockLearnAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ThrottlePositionLearnAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_ResetAllAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("XA_UpdateFuelLearnAddress", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("DescL0", 10))
            dtMasterTable.Columns.Add(AggiungiCampoXML("DescL1", 10))

            'put the modified stamp
            Modificato = True
        End If

        If db.Tables.Contains("PrgKernelHeader") Then
            ' Adding the column with every row False marks the whole table as still to be mapped.
            If Not db.Tables("PrgKernelHeader").Columns.Contains("Mapped") Then
                'adds the column in this case all rows are not mapped
                Call db.Tables("PrgKernelHeader").Columns.Add(AggiungiCampoXML("Mapped", 1))

                For Each riga As DataRow In db.Tables("PrgKernelHeader").Rows
                    riga("Mapped") = False
                Next

                'put the modified stamp
                Modificato = True
            End If

            ' Rows are handled in ID order, which fixes each row's position among the rows that
            ' share its extension.
            Dim rkhArray() As DataRow = db.Tables("PrgKernelHeader").Select("", "ID")
            For i As Integer = 0 To rkhArray.Length - 1
                Dim rkhRow As DataRow = rkhArray(i)
                Dim Extension As String = StringaNonNull(rkhRow, "Extension")

                If Not CBool(rkhRow("Mapped")) Then
                    Dim rowOfSameExtension As Integer = GetIDPosInStringList(db.Tables("PrgKernelHeader"), "Extension", CStr(rkhRow("Extension")), "ID", CInt(rkhRow("ID")))
                    Dim mmRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='" & CStr(rkhRow("Extension")) & "'")
                    Dim mmRow As DataRow

                    ' An existing n-th MemoryMap row with this ID is updated in place. Otherwise a
                    ' new row gets the next Counter and the extension as ID, and is added to the
                    ' table only at the end of the step.
                    If mmRowArray.Length > rowOfSameExtension Then
                        mmRow = mmRowArray(rowOfSameExtension)
                    Else
                        mmRow = db.Tables("MemoryMap").NewRow()
                        ' InsertedMapIds starts at 0 in every call and counts only the rows
                        ' inserted by this call, so Counter values restart at 1 each time.
                        InsertedMapIds = InsertedMapIds + 1
                        mmRow("Counter") = InsertedMapIds
                        mmRow("ID") = Extension
                    End If

                    ' Kernel rows always get direct flash and calibration type 0, even when the
                    ' MemoryMap row already existed.
                    mmRow("ToDeviceVia") = CByte(2)   'direct via flash at given address
                    mmRow("CalibrationType") = CByte(0)

                    ' Each mapped kernel row writes its EcuInfo over row 0 of PrgProgrammerHeader,
                    ' so with several unmapped rows the last in ID order wins. The column is added
                    ' as empty text when it is missing.
                    If db.Tables.Contains("PrgProgrammerHeader") Then
                        If db.Tables("PrgProgrammerHeader").Rows.Count > 0 Then
                            If Not db.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") Then
                                Dim col As New DataColumn("EcuInfo", Type.GetType("System.String"))
                                col.DefaultValue = ""
                                db.Tables("PrgProgrammerHeader").Columns.Add(col)
                            End If
                            db.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo") = rkhRow("EcuInfo")
                        End If
                    End If

                    mmRow("FlashCodeStart") = rkhRow("FlashCodeStart")
                    mmRow("FlashCodeSize") = rkhRow("FlashCodeSize")

                    If rkhRow.Table.Columns.Contains("Binary_Format") Then
                        mmRow("Binary_Format") = rkhRow("Binary_Format")
                    End If
                    mmRow("DescL0") = Extension 'this must be changed for the multi language support
                    mmRow("DescL1") = Extension

                    ' The row is added only when it was created above; an existing row is already
                    ' in the table.
                    If mmRowArray.Length <= rowOfSameExtension Then
                        'add a new mmRow only if we did create it before
                        db.Tables("MemoryMap").Rows.Add(mmRow)
                    End If

                    rkhRow("Mapped") = True

                    'put the modified stamp
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabCanFW") Then
            If Not db.Tables("TabCanFW").Columns.Contains("Mapped") Then
                'adds the column in this case all rows are not mapped
                Call db.Tables("TabCanFW").Columns.Add(AggiungiCampoXML("Mapped", 1))

                For Each riga As DataRow In db.Tables("TabCanFW").Rows
                    riga("Mapped") = False
                Next

                'put the modified stamp
                Modificato = True
            End If

            Dim rkhArray() As DataRow = db.Tables("TabCanFW").Select("", "ID")
            For i As Integer = 0 To rkhArray.Length - 1
                Dim rkhRow As DataRow = rkhArray(i)
                Dim Extension As String = StringaNonNull(rkhRow, "Extension")

                If Not CBool(rkhRow("Mapped")) Then
                    Dim rowOfSameExtension As Integer = GetIDPosInStringList(db.Tables("TabCanFW"), "Extension", CStr(rkhRow("Extension")), "ID", CInt(rkhRow("ID")))
                    Dim mmRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='" & CStr(rkhRow("Extension")) & "'")
                    Dim mmRow As DataRow

                    If mmRowArray.Length > rowOfSameExtension Then
                        mmRow = mmRowArray(rowOfSameExtension)
                    Else
                        mmRow = db.Tables("MemoryMap").NewRow()
                        InsertedMapIds = InsertedMapIds + 1
                        mmRow("Counter") = InsertedMapIds
                        mmRow("ID") = Extension

                        ' ToDeviceVia and CalibrationType are set only on new rows, so an existing
                        ' row keeps its values.
                        mmRow("ToDeviceVia") = CByte(1)   'via can
                        mmRow("CalibrationType") = CByte(0)
                    End If


                    ' Replace(".TAB", ".", "") yields "TAB", so firmware rows with MapInsideFw = 1
                    ' get TogetherWith "TAB".
                    If CInt(rkhRow("MapInsideFw")) = 1 Then
                        'da aggiornare con giusto valore non si sa ancora come trattarlo
                        mmRow("TogetherWith") = Replace(".TAB", ".", "")

                    Else
                        mmRow("TogetherWith") = ""
                    End If

                    mmRow("XA_FlashStartAddress") = rkhRow("XA_FWStartAddress")
                    mmRow("XA_AMMStartAddress") = ""
                    mmRow("XA_AMMStopAddress") = ""
                    mmRow("XAV_SizeValue") = ""
                    mmRow("TestIdDevice") = ContenutoCriticoIntero(rkhRow, "TestIdDevice")
                    If db.Tables("TabCanFW").Columns.Contains("MaxShutDownTime") Then
                        ' MaxShutDownTime falls back to 30 when the column is missing or when its
                        ' value reads as 0 through Val, as empty text does.
                        If Val(rkhRow("MaxShutDownTime")) = 0 Then
                            mmRow("MaxShutDownTime") = 30
                        Else
                            mmRow("MaxShutDownTime") = rkhRow("MaxShutDownTime")
                        End If
                    Else
                        mmRow("MaxShutDownTime") = 30
                    End If
                    mmRow("XA_ShutDownTimeAddress") = ContenutoCriticoStringa(rkhRow, "XA_ShutDownTimeAddress")
                    mmRow("G1ScalingShutDownTime") = ContenutoCriticoDouble(rkhRow, "G1ScalingShutDownTime")
                    mmRow("O1ScalingShutDownTime") = ContenutoCriticoDouble(rkhRow, "O1ScalingShutDownTime")
                    mmRow("G2ScalingShutDownTime") = ContenutoCriticoDouble(rkhRow, "G2ScalingShutDownTime")
                    mmRow("O2ScalingShutDownTime") = ContenutoCriticoDouble(rkhRow, "O2ScalingShutDownTime")
                    mmRow("MaxSize") = ContenutoCriticoIntero(rkhRow, "MaxLength")
                    mmRow("FileAddressType") = ContenutoCriticoIntero(rkhRow, "FileAddressType")
                    mmRow("SendStartAddressAndSize") = ContenutoCriticoIntero(rkhRow, "SendStartAddressAndLength")
                    mmRow("SendSizeAfterACK") = ContenutoCriticoIntero(rkhRow, "SendLengthAfterACK")
                    mmRow("SendStartAddressAndSizeAfterACK") = ContenutoCriticoIntero(rkhRow, "SendStartAddressAndLengthAfterACK")
                    mmRow("FWSelectorChar") = ContenutoCriticoStringa(rkhRow, "FWSelectorChar")
                    mmRow("TimeOutToCheckSum") = ContenutoCriticoIntero(rkhRow, "TimeOutToCheckSum")
                    mmRow("PacketPacketuSecInterval") = ContenutoCriticoIntero(rkhRow, "PacketPacketuSecInterval")
                    mmRow("MaxDownloadBuffer") = ContenutoCriticoIntero(rkhRow, "MaxDownloadBuffer")
                    mmRow("mSecPauseAfterACK") = ContenutoCriticoDouble(rkhRow, "mSecPauseAfterACK")
                    mmRow("ManualOffOn") = ContenutoCriticoBooleano(rkhRow, "ManualOffOn")
                    mmRow("AllowRetry") = ContenutoCriticoBooleano(rkhRow, "AllowRetry")
                    mmRow("DescL0") = ContenutoCriticoStringa(rkhRow, "Description")
                    mmRow("DescL1") = ContenutoCriticoStringa(rkhRow, "Description")

                    If mmRowArray.Length <= rowOfSameExtension Then
                        'add a new mmRow only if we did create it before
                        db.Tables("MemoryMap").Rows.Add(mmRow)
                    End If

                    rkhRow("Mapped") = True

                    'put the modified stamp
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabCanMap") Then
            If Not db.Tables("TabCanMap").Columns.Contains("Mapped") Then
                'adds the column in this case all rows are not mapped
                Call db.Tables("TabCanMap").Columns.Add(AggiungiCampoXML("Mapped", 1))

                For Each riga As DataRow In db.Tables("TabCanMap").Rows
                    riga("Mapped") = False
                Next

                'put the modified stamp
                Modificato = True
            End If

            Dim rmiArray() As DataRow = db.Tables("TabCanMap").Select("", "ID")
            For i As Integer = 0 To rmiArray.Length - 1
                Dim rmiRow As DataRow = rmiArray(i)

                If Not CBool(rmiRow("Mapped")) Then
                    Dim Extension As String
                    ' A blank Extension defaults to "TAB".
                    Extension = ContenutoCriticoStringa(rmiRow, "Extension")
                    If Extension = "" Then
                        Extension = Replace(".TAB", ".", "")
                    End If

                    ' The position here comes from GetIDPosInList on ID alone, not per extension
                    ' as in the two blocks above.
                    Dim rowOfSameExtension As Integer = GetIDPosInList(db.Tables("TabCanMap"), "ID", CInt(rmiRow("ID")))
                    Dim mmRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='" & Extension & "'")
                    Dim mmRow As DataRow

                    ' An existing row becomes calibration type 1 but keeps its ToDeviceVia. A new
                    ' row gets ToDeviceVia 0 without a flash map address and 1 with one.
                    If mmRowArray.Length > rowOfSameExtension Then
                        mmRow = mmRowArray(rowOfSameExtension)
                        mmRow("CalibrationType") = CByte(1)
                    Else
                        mmRow = db.Tables("MemoryMap").NewRow()
                        InsertedMapIds = InsertedMapIds + 1
                        mmRow("Counter") = InsertedMapIds
                        mmRow("ID") = Extension


                        If ContenutoCriticoStringa(rmiRow, "XA_FlashMapStartAddress") = "" Then
                            mmRow("ToDeviceVia") = CByte(0)   'absolutly nothing
                        Else
                            mmRow("ToDeviceVia") = CByte(1)
                        End If

                        mmRow("CalibrationType") = CByte(1)
                    End If

                    If CInt(rmiRow("MapInsideFw")) = 1 Then
                        mmRow("TogetherWith") = "BIN"
                    Else
                        mmRow("TogetherWith") = ""
                    End If

                    mmRow("XA_FlashStartAddress") = ContenutoCriticoStringa(rmiRow, "XA_FlashMapStartAddress")
                    mmRow("XA_AMMStartAddress") = rmiRow("XA_MapStartAddress")
                    mmRow("XA_AMMStopAddress") = rmiRow("XA_MapStopAddress")
                    mmRow("XAV_SizeValue") = rmiRow("XAV_MapLengthValue")
                    ' The permanent-write addresses start as copies of the normal map addresses.
                    mmRow("XA_AMMStartAddress_PermanentWrite") = rmiRow("XA_MapStartAddress")
                    mmRow("XA_AMMStopAddress_PermanentWrite") = rmiRow("XA_MapStopAddress")
                    mmRow("XAV_SizeValue_PermanentWrite") = rmiRow("XAV_MapLengthValue")
                    mmRow("Editable") = True

                    mmRow("XAV_PageSizeValue") = ContenutoCriticoStringa(rmiRow, "XAV_PageLengthValue")

                    mmRow("XAV_PageSizeValue_PermanentWrite") = ContenutoCriticoStringa(rmiRow, "XAV_PageLengthValue")
                    R = ContenutoCriticoIntero(rmiRow, "ByteUpdateDelay")
                    If R > ByteUpdateDelay Then
                        ByteUpdateDelay = R
                    End If
                    mmRow("ByteUpdateDelay") = ByteUpdateDelay

                    mmRow("TestIdDevice") = ContenutoCriticoIntero(rmiRow, "TestIdDevice")
                    mmRow("XA_ShutDownTimeAddress") = ContenutoCriticoStringa(rmiRow, "XA_ShutDownTimeAddress")
                    mmRow("G1ScalingShutDownTime") = ContenutoCriticoDouble(rmiRow, "G1ScalingShutDownTime")
                    mmRow("O1ScalingShutDownTime") = ContenutoCriticoDouble(rmiRow, "O1ScalingShutDownTime")
                    mmRow("G2ScalingShutDownTime") = ContenutoCriticoDouble(rmiRow, "G2ScalingShutDownTime")
                    mmRow("O2ScalingShutDownTime") = ContenutoCriticoDouble(rmiRow, "O2ScalingShutDownTime")
                    mmRow("MaxSize") = ContenutoCriticoIntero(rmiRow, "MaxLength")
                    mmRow("FileAddressType") = ContenutoCriticoIntero(rmiRow, "FileAddressType")
                    mmRow("SendStartAddressAndSize") = ContenutoCriticoIntero(rmiRow, "SendStartAddressAndLength")
                    mmRow("SendSizeAfterACK") = ContenutoCriticoIntero(rmiRow, "SendLengthAfterACK")
                    mmRow("SendStartAddressAndSizeAfterACK") = ContenutoCriticoIntero(rmiRow, "SendStartAddressAndLengthAfterACK")
                    mmRow("FWSelectorChar") = ContenutoCriticoStringa(rmiRow, "FWSelectorChar")
                    mmRow("TimeOutToCheckSum") = ContenutoCriticoIntero(rmiRow, "TimeOutToCheckSum")
                    mmRow("PacketPacketuSecInterval") = ContenutoCriticoIntero(rmiRow, "PacketPacketuSecInterval")
                    mmRow("MaxDownloadBuffer") = ContenutoCriticoIntero(rmiRow, "MaxDownloadBuffer")
                    ' Descriptions number the calibrations from 1 by position, so the first gives
                    ' "Calibration 1".
                    mmRow("DescL0") = "Calibration " & CStr(rowOfSameExtension + 1)
                    mmRow("DescL1") = "Calibration " & CStr(rowOfSameExtension + 1)

                    If mmRowArray.Length <= rowOfSameExtension Then
                        'add a new mmRow only if we did create it before
                        db.Tables("MemoryMap").Rows.Add(mmRow)
                    End If

                    rmiRow("Mapped") = True

                    'put the modified stamp
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabConfig") Then
            If Not db.Tables("TabConfig").Columns.Contains("Mapped") Then
                'adds the column in this case all rows are not mapped
                Call db.Tables("TabConfig").Columns.Add(AggiungiCampoXML("Mapped", 1))

                For Each riga As DataRow In db.Tables("TabConfig").Rows
                    riga("Mapped") = False
                Next

                'put the modified stamp
                Modificato = True
            End If

            Dim rmiArray() As DataRow = db.Tables("TabConfig").Select("", "ID")
            For i As Integer = 0 To rmiArray.Length - 1
                Dim rmiRow As DataRow = rmiArray(i)

                If Not CBool(rmiRow("Mapped")) Then
                    Dim Extension As String
                    Extension = ContenutoCriticoStringa(rmiRow, "Extension")
                    ' A blank Extension defaults to "ECF"; configuration rows become calibration
                    ' type 3 with no flash address.
                    If Extension = "" Then
                        Extension = Replace(".ECF", ".", "")
                    End If

                    Dim rowOfSameExtension As Integer = GetIDPosInList(db.Tables("TabConfig"), "ID", CInt(rmiRow("ID")))
                    Dim mmRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='" & Extension & "'")
                    Dim mmRow As DataRow

                    If mmRowArray.Length > rowOfSameExtension Then
                        mmRow = mmRowArray(rowOfSameExtension)
                        mmRow("CalibrationType") = CByte(3)
                    Else
                        mmRow = db.Tables("MemoryMap").NewRow()
                        InsertedMapIds = InsertedMapIds + 1
                        mmRow("Counter") = InsertedMapIds
                        mmRow("ID") = Extension

                        mmRow("ToDeviceVia") = CByte(0)
                        mmRow("CalibrationType") = CByte(3)
                    End If


                    mmRow("XA_FlashStartAddress") = ""
                    mmRow("XA_AMMStartAddress") = rmiRow("XA_MapStartAddress")

                    mmRow("XAV_SizeValue") = rmiRow("XAV_MapLengthValue")
                    mmRow("XA_AMMStartAddress_PermanentWrite") = rmiRow("XA_MapStartAddress")
                    mmRow("XAV_SizeValue_PermanentWrite") = rmiRow("XAV_MapLengthValue")
                    mmRow("Editable") = True
                    mmRow("XA_ResetECUAddress") = rmiRow("XA_ResetECUAddress")
                    R = ContenutoCriticoIntero(rmiRow, "ByteUpdateDelay")
                    If R > ByteUpdateDelay Then
                        ByteUpdateDelay = R
                    End If

                    mmRow("ByteUpdateDelay") = ByteUpdateDelay
                    mmRow("DescL0") = "Setup"
                    mmRow("DescL1") = "Setup"

                    If mmRowArray.Length <= rowOfSameExtension Then
                        'add a new mmRow only if we did create it before
                        db.Tables("MemoryMap").Rows.Add(mmRow)
                    End If

                    rmiRow("Mapped") = True

                    'put the modified stamp
                    Modificato = True
                End If
            Next
        End If

        ' Only the missing columns are added, and each addition counts as a change.
        If db.Tables.Contains("TabDownloadAddresses") Then
            If Not db.Tables("TabDownloadAddresses").Columns.Contains("ASCII") Then
                Call db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("ASCII", 4, 0))

                Modificato = True
            End If
            If Not db.Tables("TabDownloadAddresses").Columns.Contains("MaxDownloadBuffer") Then
                Call db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("MaxDownloadBuffer", 4, 8192))
                Modificato = True
            End If
            If Not db.Tables("TabDownloadAddresses").Columns.Contains("Comparison") Then
                Call db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("Comparison", 1, False))
                Modificato = True
            End If
        End If

        If db.Tables.Contains("TabLearn") Then
            If Not db.Tables("TabLearn").Columns.Contains("Mapped") Then
                'adds the column in this case all rows are not mapped
                Call db.Tables("TabLearn").Columns.Add(AggiungiCampoXML("Mapped", 1))

                For Each riga As DataRow In db.Tables("TabLearn").Rows
                    riga("Mapped") = False
                Next

                'put the modified stamp
                Modificato = True
            End If

            Dim rmiArray() As DataRow = db.Tables("TabLearn").Select("", "ID")
            For i As Integer = 0 To rmiArray.Length - 1
                Dim rmiRow As DataRow = rmiArray(i)

                If Not CBool(rmiRow("Mapped")) Then
                    ' Rows are mapped only when the table has XAV_MapStartAddress. Without that
                    ' column the row is still marked Mapped below, so it is never looked at again.
                    If db.Tables("TabLearn").Columns.Contains("XAV_MapStartAddress") Then
                        Dim Extension As String

                        Extension = ContenutoCriticoStringa(rmiRow, "Extension")
                        If Extension = "" Then
                            ' A blank Extension defaults to "LRN".
                            Extension = Replace(".LRN", ".", "")
                        End If

                        Dim rowOfSameExtension As Integer = GetIDPosInList(db.Tables("TabLearn"), "ID", CInt(rmiRow("ID")))
                        Dim mmRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='" & Extension & "'")
                        Dim mmRow As DataRow

                        If mmRowArray.Length > rowOfSameExtension Then
                            mmRow = mmRowArray(rowOfSameExtension)
                            mmRow("CalibrationType") = CByte(2)
                        Else
                            mmRow = db.Tables("MemoryMap").NewRow()
                            InsertedMapIds = InsertedMapIds + 1
                            mmRow("Counter") = InsertedMapIds
                            mmRow("ID") = Extension

                            mmRow("ToDeviceVia") = CByte(0)
                            mmRow("CalibrationType") = CByte(2)
                        End If


                        mmRow("XA_FlashStartAddress") = ""
                        mmRow("XA_AMMStartAddress") = rmiRow("XAV_MapStartAddress")
                        mmRow("XA_AMMStopAddress") = ""
                        mmRow("XAV_SizeValue") = rmiRow("XAV_MapLengthValue")
                        mmRow("XA_AMMStartAddress_PermanentWrite") = rmiRow("XAV_MapStartAddress")
                        mmRow("XAV_SizeValue_PermanentWrite") = rmiRow("XAV_MapLengthValue")
                        R = ContenutoCriticoIntero(rmiRow, "ByteUpdateDelay")
                        If R > ByteUpdateDelay Then
                            ByteUpdateDelay = R
                        End If

                        mmRow("ByteUpdateDelay") = ByteUpdateDelay

                        If mmRowArray.Length <= rowOfSameExtension Then
                            'add a new mmRow only if we did create it before
                            db.Tables("MemoryMap").Rows.Add(mmRow)
                        End If

                        ' Learning settings are also copied onto the MemoryMap row at the same
                        ' position among rows with ID "TAB", which gets LearnEnable True; when no
                        ' such row exists, this part is skipped. Both value sizes default to 1
                        ' when the source table lacks those columns.
                        Dim tabRowArray() As DataRow = db.Tables("MemoryMap").Select("ID='TAB'")
                        If tabRowArray.Length > rowOfSameExtension Then
                            mmRow = tabRowArray(rowOfSameExtension)
                            mmRow("LearnEnable") = True

                            If rmiRow.Table.Columns.Contains("FuelLearnValueSize") Then
                                mmRow("FuelLearnValueSize") = rmiRow("FuelLearnValueSize")
                            Else
                                mmRow("FuelLearnValueSize") = 1
                            End If


                            If rmiRow.Table.Columns.Contains("TInjValueSize") Then
                                mmRow("TInjValueSize") = rmiRow("TInjValueSize")
                            Else
                                mmRow("TInjValueSize") = 1
                            End If

                            mmRow("XA_LearnStartAddress") = rmiRow("XAV_MapStartAddress")
                            mmRow("XA_LearnStopAddress") = ""
                            mmRow("XAV_LearnSizeValue") = rmiRow("XAV_MapLengthValue")
                            mmRow("OffsetTInjLim") = ContenutoCriticoIntero(rmiRow, "OffsetTInjLim")
                            mmRow("OffsetTInjLearn") = ContenutoCriticoIntero(rmiRow, "OffsetTInjLearn")
                            mmRow("NumBrkX") = ContenutoCriticoIntero(rmiRow, "NumBrkX")
                            mmRow("NumBrkY") = ContenutoCriticoIntero(rmiRow, "NumBrkY")
                            mmRow("NumBrkT") = ContenutoCriticoIntero(rmiRow, "NumBrkT")
                            mmRow("NumBrkXBoost") = ContenutoCriticoIntero(rmiRow, "NumBrkXBoost")
                            mmRow("NumBrkYBoost") = ContenutoCriticoIntero(rmiRow, "NumBrkYBoost")
                            mmRow("XA_ResetAddress") = ContenutoCriticoStringa(rmiRow, "XA_ResetAddress")
                            mmRow("XA_EnableAddress") = ContenutoCriticoStringa(rmiRow, "XA_EnableAddress")
                            mmRow("XAV_OffsetTInjMapValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetTInjMapValue")
                            mmRow("XAV_OffsetTInjMapBValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetTInjMapBValue")
                            mmRow("XAV_OffsetTInjMapCValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetTInjMapCValue")
                            mmRow("XAV_OffsetTInjMap3DValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetTInjMap3DValue")
                            mmRow("XAV_OffsetActiveTinjMapByteValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetActiveTinjMapByteValue")
                            mmRow("XAV_OffsetTypeMapValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetTypeMapValue")
                            mmRow("XA_StartBoostAddress") = ContenutoCriticoStringa(rmiRow, "XA_StartBoostAddress")
                            mmRow("XAV_OffsetBoostMapValue") = ContenutoCriticoStringa(rmiRow, "XAV_OffsetBoostMapValue")
                            mmRow("XA_DefaultStatusAddress") = ContenutoCriticoStringa(rmiRow, "XA_DefaultStatusAddress")
                            mmRow("XA_ResetFuelLearnAddress") = ContenutoCriticoStringa(rmiRow, "XA_ResetFuelLearnAddress")
                            mmRow("XA_ResetBoostLearnAddress") = ContenutoCriticoStringa(rmiRow, "XA_ResetBoostLearnAddress")
                            mmRow("XA_ResetKnockLearnAddress") = ContenutoCriticoStringa(rmiRow, "XA_ResetKnockLearnAddress")
                            mmRow("XA_ThrottlePositionLearnAddress") = ContenutoCriticoStringa(rmiRow, "XA_ThrottlePositionLearnAddress")
                            mmRow("XA_ResetAllAddress") = ContenutoCriticoStringa(rmiRow, "XA_ResetAllAddress")
                            mmRow("XA_UpdateFuelLearnAddress") = ContenutoCriticoStringa(rmiRow, "XA_UpdateFuelLearnAddress")
                        End If

                    End If

                    rmiRow("Mapped") = True

                    'put the modified stamp
                    Modificato = True

                End If
            Next
        End If
        If Not db.Tables("MemoryMap").Columns.Contains("FuelLearnValueSize") Then
            db.Tables("MemoryMap").Columns.Add(AggiungiCampo("FuelLearnValueSize", 2))
            Modificato = True
        End If

        ' A MemoryMap kept from the first step can lack TInjValueSize, which is not among the
        ' seven marker columns; the column is added here with type code 2.
        If Not db.Tables("MemoryMap").Columns.Contains("TInjValueSize") Then
            db.Tables("MemoryMap").Columns.Add(AggiungiCampo("TInjValueSize", 2))
            Modificato = True
        End If

        ' In every calibration row (type 1), a zero value size is set to 1, the same default used
        ' above when TabLearn lacks the column.
        For Each mmrow As DataRow In db.Tables("MemoryMap").Rows
            If CInt(StringaNonNull(mmrow, "CalibrationType")) = 1 Then
                If CInt(StringaNonNull(mmrow, "FuelLearnValueSize")) = 0 Then
                    mmrow("FuelLearnValueSize") = "1"
                    Modificato = True
                End If
                If CInt(StringaNonNull(mmrow, "TInjValueSize")) = 0 Then
                    mmrow("TInjValueSize") = "1"
                    Modificato = True
                End If
            End If
        Next

        If Modificato Then
            ' AcceptChanges marks every row Unchanged, so the migrated data becomes the baseline
            ' for any later change tracking.
            db.AcceptChanges()
        End If

    End Sub

    'crea una colonna per la tabella xml con il valore di default secondo il tipo
    Public Function AggiungiCampoXML(ByVal NameV As String, ByVal TypeV As Integer, Optional ByVal DefaultValue As Object = Nothing) As DataColumn
        ' Builds a DataColumn whose .NET type comes from DBMsTypeName for the type code, with the
        ' name also used as the caption. Without DefaultValue the column defaults to False for
        ' type 1, "" for type 10 and 0 for every other code; a given DefaultValue is used as it
        ' is, e.g. 15 for ByteUpdateDelay.
        Dim tipoColonna As Type = Type.GetType(DBMsTypeName(TypeV))
        Dim colonna As New DataColumn(NameV, tipoColonna) With {.Caption = NameV}

        Select Case TypeV
            Case 1
                If DefaultValue Is Nothing Then
                    colonna.DefaultValue = False
                Else
                    colonna.DefaultValue = DefaultValue
                End If

            Case 10
                If DefaultValue Is Nothing Then
                    colonna.DefaultValue = ""
                Else
                    colonna.DefaultValue = DefaultValue
                End If

            Case Else
                If DefaultValue Is Nothing Then
                    colonna.DefaultValue = 0
                Else
                    colonna.DefaultValue = DefaultValue
                End If
        End Select

        Return colonna
    End Function

    ''' <summary>
    ''' Holds a profile's name, description and date, and nothing else.
    ''' </summary>
    Public Structure Profiledata
        Dim nameP As String
        Dim descriptionP As String
        Dim dateP As Date

    End Structure

End Module
End Namespace
