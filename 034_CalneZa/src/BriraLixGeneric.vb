''' <summary>
''' Collects general helpers: a fixed database version, splitting a table name into name, date and
''' time words, expanding {key} placeholders in file names from stored settings, key buffers filled
''' once by a native library and then cached, encrypted file reads and writes through
''' EFILibCrypt.dll, picking one of two rotating .ebk/.ebk2 backups by file time, a persisted logger
''' flag and workspace, and a check on whether a file is older than a known time. The key buffers
''' cache themselves in module fields on first use. The window class turns registered window
''' messages into .NET events.
''' </summary>
Public Module BriraLix
    ''' <summary>
    ''' Date of the latest version of "Generic Database"
    ''' </summary>
    ''' <returns>Specific version of the Database (update if you make changes)</returns>
    ''' <remarks></remarks>
    Public Function DeviceDatabaseEvolutionVersion() As VersionModule.MyVersion
        Dim versione As VersionModule.MyVersion
        versione.Major = 4
        versione.Minor = 12
        versione.Build = 459
        versione.Revision = 0
        Return versione
    End Function
#Region "Tabelle"
    ''' <summary>
    ''' Splits a name such as "Tabella 12-05 10:30" into name, date and time by scanning from the
    ''' right. If the mask checks return those words unchanged, this gives "Tabella", "12-05" and
    ''' "10:30"; with no matching words, the whole trimmed input becomes the name.
    ''' </summary>
    Public Sub IsolaPartiNomeTabella(ByVal NomeCompleto As String, ByRef NomeTabella As String, ByRef DataTabella As String, ByRef OraTabella As String)

        Const cifre As String = "0123456789:."
        Const cifreDATA As String = "0123456789-/"
        Dim i, j, lunghezza As Integer
        Dim carattere, parola As String
        Dim parolaprecedente As String
        Dim parolapre2 As String
        Dim parolaData As String

        NomeTabella = ""
        DataTabella = ""
        OraTabella = ""
        parolapre2 = ""
        parolaData = ""

        lunghezza = Len(NomeCompleto)
        If lunghezza = 0 Then Exit Sub
        parola = ""

        ' j ends as the smallest space position where a date or time word was taken, so the name
        ' is everything left of it; starting past the end keeps the whole string when nothing
        ' matches.
        j = lunghezza + 1
        For i = lunghezza To 1 Step -1
            carattere = Mid(NomeCompleto, i, 1)
            parola = carattere + parola

            ' Words are tested only when a space is reached, so the leftmost word, which has no
            ' space before it, is never taken as date or time.
            If Asc(carattere) = Asc(" ") Then
                parolaprecedente = PULISCI_STRINGA(parola).Trim
                If parolaprecedente <> "" Then
                    If parolapre2 = "" Then
                        ' Only the rightmost word that survives the mask over digits, ':' and '.'
                        ' becomes the time. Clearing parola stops the same word from also being
                        ' tested as a date below.
                        If MASCHERA_INPUT_STRINGA_CUSTOM(parolaprecedente, cifre, "") = parolaprecedente Then
                            parolapre2 = parolaprecedente
                            parola = ""
                            If j > i Then j = i
                        End If
                    End If
                End If
                '******************************************************
                '2 giri, così isola anche la data..
                '******************************************************
                If parolaprecedente <> "" And parola <> "" Then
                    ' A word is taken as the date only when the mask over digits, '-' and '/'
                    ' returns it unchanged. parola is reset only on a match, so a non-matching
                    ' word stays in the buffer and is tested again together with the words to its
                    ' left.
                    If parolaData = "" Then
                        If MASCHERA_INPUT_STRINGA_CUSTOM(parolaprecedente, cifreDATA, "") = parolaprecedente Then
                            parolaData = parolaprecedente
                            parola = ""
                            If j > i Then j = i
                        End If
                    End If
                End If
            End If
        Next i

        ' Copies characters 1 to j-1 one by one; when j is 1 the loop does not run and the name
        ' stays empty.
        For i = 1 To j - 1
            carattere = Mid(NomeCompleto, i, 1)
            NomeTabella = NomeTabella + carattere
        Next i

        NomeTabella = Trim(NomeTabella)
        DataTabella = Trim(parolaData)
        OraTabella = Trim(parolapre2)

    End Sub
#End Region
    ''' <summary>
    ''' Replaces each {KEY} placeholder with the stored setting loaded by
    ''' CaricaSettaggioGenericoDaRegistro. For example, "{Dir}\x.txt" becomes the stored value for
    ''' Dir followed by "\x.txt".
    ''' </summary>
    Public Function TranslatedFileName(ByVal stringa As String) As String
        Dim LL As Integer
        Dim P As Integer
        Dim MYCAT As String

        LL = 0
        P = 0
        ' The loop goes on while a '{' exists and the first '}' lies after the first '{'. Text
        ' inserted by a replacement is scanned again on the next pass.
        While InStr(stringa, "{") > 0 And InStr(stringa, "}") > InStr(stringa, "{")
            MYCAT = ""
            EstrapolaStringaFraDelimitatori(1, stringa, "{", "}", MYCAT, LL, P, False)
            ' Replace changes every occurrence of the same placeholder in one pass, not only the
            ' first.
            stringa = Replace(stringa, "{" + MYCAT + "}", CaricaSettaggioGenericoDaRegistro(MYCAT))
        End While
        Return stringa
    End Function

    Private bufferLocalw() As Byte
    Private bufferCooler() As Byte

    Private Declare Function getReadFileBufferSize Lib "EFILibCrypt.dll" (ByVal filename As String, ByRef size As UInt32) As Integer
    Private Declare Function readFile Lib "EFILibCrypt.dll" (ByVal filename As String, ByRef buffer As Byte, ByRef size As UInt32) As Integer
    Private Declare Function writeFile Lib "EFILibCrypt.dll" (ByVal filename As String, ByRef buffer As Byte, ByVal size As UInt32) As Integer
    Private Declare Function readFile Lib "EFILibCrypt.dll" (ByVal filename As String, ByRef data As Object, ByRef size As UInt32) As Integer
    Private Declare Function writeFile Lib "EFILibCrypt.dll" (ByVal filename As String, ByRef data As Object, ByVal size As UInt32) As Integer
    Private Declare Function getSeed Lib "EFILibCrypt.dll" () As UInt32
    Private Declare Function setKey Lib "EFILibCrypt.dll" (ByVal key As UInt32) As Integer
    Private Declare Sub i_w Lib "efiskN.dll" Alias "eiw" (ByVal indice As UInt16, ByRef buffer As Byte)
    Private Declare Function getPasswordKey Lib "efiskN.dll" Alias "sAkA" (ByVal seed As UInt32) As UInt32

    ''' <summary>
    ''' Loads the first buffer through CaricaChiave(0) on the first call and returns the cached
    ''' array afterwards. cooler does the same with CaricaChiave(1).
    ''' </summary>
    Public Function localw() As Byte()
        If bufferLocalw Is Nothing Then
            ReDim bufferLocalw(100)
            bufferLocalw = CaricaChiave(0)
        End If
        Return bufferLocalw
    End Function

    Public Function cooler() As Byte()
        If bufferCooler Is Nothing Then
            ReDim bufferCooler(100)
            bufferCooler = CaricaChiave(1)
        End If
        Return bufferCooler
    End Function

    ''' <summary>
    ''' Turns the type into an index for the native i_w routine: 0 gives 40012 and 1 gives 40013,
    ''' which is remapped to 40010.
    ''' </summary>
    Private Function CaricaChiave(ByVal tipo As UShort) As Byte()
        Dim bytesArray(100) As Byte

        ' UShort addition is overflow-checked, so a type above 25523 throws here and falls back to
        ' index 10.
        Try
            tipo = tipo + 40012
        Catch ex As Exception
            tipo = 10
        End Try
        If tipo = 40013 Then
            tipo = 40010
        End If
        ' Passing the first element by reference gives the native routine the start of the
        ' 101-byte array to fill.
        i_w(tipo, bytesArray(0))
        Return bytesArray
    End Function


#Region "ECT crypted file"
    ''' <summary>
    ''' Inizializza il cifraio per le operazioni di Read/Write
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProtectedFile_initialize() As Integer
        ' Chains three native calls: the library seed, a key derived from it, and setKey, and
        ' returns setKey's status code.
        Return (setKey(getPasswordKey(getSeed()))) 'This is vendor-specific code!!!
    End Function

    ''' <summary>
    ''' Legge e decifra dati cifrati durante il salvataggio.
    ''' </summary>
    ''' <param name="filename">nome file di lettura </param>
    ''' <param name="myObject">dato ottenuto</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProtectedFile_readObject(ByVal filename As String, ByRef myObject As Object) As Integer
        Dim len As UInt32
        ' The size query's own return code is ignored; the size it reports is passed straight to
        ' readFile.
        getReadFileBufferSize(filename, len)
        Return (readFile(filename, myObject, len))

    End Function

    ''' <summary>
    ''' utilizzata per cifrare e salvatare dati.
    ''' </summary>
    ''' <param name="filename">nome file di scrittura </param>
    ''' <param name="myObject">dato da scrivere</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProtectedFile_writeObject(ByVal filename As String, ByRef myObject As Object) As Integer
        Return writeFile(filename, myObject, CUInt(Len(myObject)))
    End Function

    ''' <summary>
    ''' Legge i dati con la funzione configurata
    ''' </summary>
    ''' <param name="filename">Nome file di lettura</param>
    ''' <param name="myBuffer">Buffer in cui inserire il dato</param>
    ''' <returns>il valore di ritorno della funzione di lettura</returns>
    ''' <remarks></remarks>
    Public Function ProtectedFile_readAllBytes(ByVal filename As String, ByRef myBuffer() As Byte) As Integer
        Dim len As UInt32
        getReadFileBufferSize(filename, len)
        ' Sizes the buffer to exactly the reported length before the native read writes into it
        ' from element 0.
        ReDim myBuffer(len - 1)
        Dim ret As Integer

        ' A zero length skips the read and reports -1.
        If (len > 0) Then
            ret = readFile(filename, myBuffer(0), len)
        Else
            ret = -1
        End If

        If (ret = 0) Then
            ReDim Preserve myBuffer(len - 1)

        End If
        Return ret
    End Function

    ''' <summary>
    ''' Scrive un buffer su file utilizzando la logica configurata
    ''' </summary>
    ''' <param name="filename">Nome file di scrittura</param>
    ''' <param name="myBuffer">Buffer da scrivere</param>
    ''' <returns>codice di ritorno della funzione sottostante</returns>
    ''' <remarks></remarks>
    Public Function ProtectedFile_writeAllBytes(ByVal filename As String, ByRef myBuffer() As Byte) As Integer
        ' Passes the first element and the array length, so the native side writes the whole
        ' buffer. An empty array throws IndexOutOfRangeException here.
        Return writeFile(filename, myBuffer(0), CUInt(myBuffer.Length))
    End Function
    'Gli user devono chiamare questi metodi senza sapere cosa fanno... basta che sappiano che salvano e leggono file
    ''' <summary>
    ''' Restituisce l'estensione del file di backup da sovrascrivere (il più vecchio)
    ''' </summary>
    ''' <param name="Filename">Nome file del registro</param>
    ''' <returns>nuova estensione</returns>
    ''' <remarks></remarks>
    Public Function BakOldExtension(ByVal Filename As String) As String
        ' Returns the backup extension to overwrite: a missing file is chosen first, otherwise the
        ' older one. Equal times give "ebk2".
        Dim FileNameEbk As String
        Dim Date1 As Date
        Dim Date1Valida As Boolean = False
        Dim FileNameEbk2 As String
        Dim Date2 As Date
        Dim Date2Valida As Boolean = False

        ' Replaces the last three characters, so "reg.dat" maps to "reg.ebk" and "reg.ebk2". A
        ' name shorter than three characters makes Left$ throw.
        FileNameEbk = Left$(Filename, Len(Filename) - 3) & "ebk"
        If System.IO.File.Exists(FileNameEbk) Then
            Date1 = FileDateTime(FileNameEbk)
            Date1Valida = True
        End If

        FileNameEbk2 = Left$(Filename, Len(Filename) - 3) & "ebk2"
        If System.IO.File.Exists(FileNameEbk2) Then
            Date2 = FileDateTime(FileNameEbk2)
            Date2Valida = True
        End If

        ' Neither file exists, so the first slot "ebk" is used.
        If Date1Valida = False And Date2Valida = False Then
            Return "ebk"
        ElseIf Date1Valida = True And Date2Valida = False Then
            Return "ebk2"
        ElseIf Date1Valida = False And Date2Valida = True Then
            Return "ebk"
        Else
            ' For example, ebk at 09:00 and ebk2 at 10:00 gives "ebk", the older one.
            If Date1 < Date2 Then
                Return "ebk"
            Else
                Return "ebk2"
            End If
        End If

    End Function
    ''' <summary>
    ''' Restituisce l'estensione del file di backup più recente
    ''' </summary>
    ''' <param name="Filename">Nome file del registro</param>
    ''' <returns>nuova estensione</returns>
    ''' <remarks></remarks>
    Public Function BakNewExtension(ByVal Filename As String) As String
        ' Returns the extension of the newest backup. When only one file exists it is chosen, when
        ' neither exists the result is "ebk", and equal times give "ebk2".
        Dim FileNameEbk As String
        Dim Date1 As Date
        Dim Date1Valida As Boolean = False
        Dim FileNameEbk2 As String
        Dim Date2 As Date
        Dim Date2Valida As Boolean = False

        FileNameEbk = Left$(Filename, Len(Filename) - 3) & "ebk"
        If System.IO.File.Exists(FileNameEbk) Then
            Date1 = FileDateTime(FileNameEbk)
            Date1Valida = True
        End If

        FileNameEbk2 = Left$(Filename, Len(Filename) - 3) & "ebk2"
        If System.IO.File.Exists(FileNameEbk2) Then
            Date2 = FileDateTime(FileNameEbk2)
            Date2Valida = True
        End If

        If Date1Valida = False And Date2Valida = False Then
            Return "ebk"
        ElseIf Date1Valida = True And Date2Valida = False Then
            Return "ebk"
        ElseIf Date1Valida = False And Date2Valida = True Then
            Return "ebk2"
        Else
            ' A strictly later ebk wins; otherwise ebk2 is returned.
            If Date1 > Date2 Then
                Return "ebk"
            Else
                Return "ebk2"
            End If
        End If

    End Function


#End Region

#Region "FreezeRay"
    ''' <summary>
    ''' Reads the persistent logger flag, defaulting to False. Any failure, including a value CBool
    ''' cannot convert, also yields False.
    ''' </summary>
    Public Function GetFreezeRayStatus() As Boolean
        Dim ris As Boolean = False
        Try
            ris = CBool(GetJalriRiaSettingRegistryValue("PesistentModeLoggerEnabled", False))         'richiede in ritorno true/false
        Catch ex As Exception
        End Try
        Return ris
    End Function
    ''' <summary>
    ''' Errors while storing the flag are swallowed, so the caller gets no sign that the write
    ''' failed.
    ''' </summary>
    Public Sub SetFreezeRayStatus(ByVal Status As Boolean)
        Try
            SetJalriRiaSettingRegistryValue("PesistentModeLoggerEnabled", Status)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The stored value is Windows-1252 text holding DataSet XML, kept as Base64. An empty value
    ''' gives an empty DataSet, and a decode or XML failure gives Nothing, so callers must handle
    ''' both.
    ''' </summary>
    Public Function GetFreezeRayWorkspace() As DataSet
        Dim ris As New DataSet
        Try
            Dim base64EncodedString As String
            base64EncodedString = CStr(GetJalriRiaSettingRegistryValue("PesistentModeLoggerWS", ""))

            If base64EncodedString <> "" Then
                'ritorna solo se il valore è valido
                Dim base64DecodedBytes() As Byte = Convert.FromBase64String(base64EncodedString)
                Dim retval As String = System.Text.Encoding.GetEncoding(1252).GetString(base64DecodedBytes)
                Dim sr As New IO.StringReader(retval)
                ris.ReadXml(sr)
            End If

        Catch ex As Exception
            ris = Nothing
        End Try

        Return ris
    End Function
    ''' <summary>
    ''' Imposta valore di workspace
    ''' </summary>
    ''' <param name="contenuto">contenuto</param>
    ''' <remarks></remarks>
    Public Sub SetFreezeRayWorkspace(ByVal contenuto As String)
        Try
            ' Reverses GetFreezeRayWorkspace: the text is encoded as Windows-1252, then Base64,
            ' before it is stored.
            Dim base64String As String = Convert.ToBase64String(System.Text.Encoding.GetEncoding(1252).GetBytes(contenuto))
            SetJalriRiaSettingRegistryValue("PesistentModeLoggerWS", base64String)
        Catch ex As Exception
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Returns True when the file exists and either the date check is off or the file is not older
    ''' than knownDate. The ByRef flag is reset to False first and set to True only for a stale
    ''' file.
    ''' </summary>
    Public Function ELFExists(ByVal nomefile As String, ByVal knownDate As Date, _
                              ByRef DataElfOriginalePiuRecente As Boolean, ByVal CheckELFDateEnable As Boolean) As Boolean
        Dim ritorno As Boolean
        Dim fileELFDate As Date

        'Init shared 
        DataElfOriginalePiuRecente = False

        If System.IO.File.Exists(nomefile) Then
            If CheckELFDateEnable Then
                fileELFDate = FileDateTime(nomefile)
                ' The difference is positive when knownDate is at least one second later. For
                ' example, a file at 10:00:00 with knownDate 10:00:05 gives 5, so the file is
                ' treated as outdated.
                If DateDiff(DateInterval.Second, fileELFDate, knownDate) > 0 Then
                    ''esiste già ed è più vecchio
                    SuperDebugPrint("elf vecchio!")
                    DataElfOriginalePiuRecente = True

                    ritorno = False 'viene portato a false, lo ricreo
                Else
                    ritorno = True  'è valido, non lo ricreo

                End If
            Else
                'ignoro la data 
                ritorno = True
            End If
        Else
            'non esiste
            ritorno = False
        End If
        Return ritorno

    End Function

End Module

#Region "Classe gestore del messaging a ChartingTool"
''' <summary>
''' A hidden native window that receives the registered WM_ECTDN_* messages and raises them as
''' events on the thread that owns the handle.
''' </summary>
Public Class clsChartingToolWindowMessaging
    Inherits System.Windows.Forms.NativeWindow
    Implements IDisposable

    Public Event NotifyRequest(ByVal flag As Integer)
    Public Event ChangeLanguageRequest(ByVal languageCode As Integer)
    Public Event ChangeWindowState(ByVal windowState As Integer)
    Public Event QuitAsSoonAsPossible()

    'Process windows messages.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg   'Switch on the type of windows message.
            ' Message 536 is consumed without raising an event and without being passed to the
            ' base window procedure.
            Case 536
            ' Each recognized message raises its event and is not forwarded to the base WndProc.
            Case WM_ECTDN_NOTIFY_REQUEST
                RaiseEvent NotifyRequest(EcuDialogNotificationFlags.NOTIFY_REQUEST)
            Case WM_ECTDN_LANGUAGE
                RaiseEvent ChangeLanguageRequest(m.WParam.ToInt32)
            Case WM_ECTDN_WINDOWSTATE
                RaiseEvent ChangeWindowState(m.WParam.ToInt32)
            Case WM_ECTDN_CLOSE
                RaiseEvent QuitAsSoonAsPossible()
            Case Else
                'Call the original WndProc method.
                MyBase.WndProc(m)
        End Select

    End Sub

    ''' <summary>
    ''' Shifts right 16 bits and masks; for &amp;H12345678 it returns &amp;H1234.
    ''' </summary>
    Public Function GetLoWord(ByVal l As Long) As Int32
        Return (l \ &H10000) And &HFFFF
    End Function

    ''' <summary>
    ''' Masks the low 16 bits; for &amp;H12345678 it returns &amp;H5678.
    ''' </summary>
    Public Function GetHiWord(ByVal l As Long) As Int32
        Return l And &HFFFF
    End Function

    Public Sub New(ByVal MyTitle As String)
        ' Runs before CreateHandle, so whatever it sets up is in place before WndProc can receive
        ' any message.
        Register_WM_ECTDN_x()

        Dim windowParams As New System.Windows.Forms.CreateParams()
        windowParams.Caption = MyTitle
        Me.CreateHandle(windowParams)

    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose

        ' After DestroyHandle the handle is zero, so a second Dispose does nothing.
        If Not Me.Handle.Equals(System.IntPtr.Zero) Then
            Try
                Me.DestroyHandle()
            Catch ex As InvalidCastException
                ' Mono's X11 back end destroys only the windows of controls: this one is released.
                Me.ReleaseHandle()
            End Try
        End If

    End Sub

End Class
#End Region
