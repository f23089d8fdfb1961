' Turns a formula that names device channels in braces into a value computed from the latest
' readings of those channels. SetFormula stores the text and calls GetChannelList. GetChannelList
' loads each named device's dataset and properties, creates one OnTheFlyChannel per placeholder
' and rewrites the placeholder as that channel's list index, so "{Dev1, T1} > 20" becomes "{0} >
' 20". GetCalculatedChannelValue and VerificaCondizione later replace each index with the
' channel's last read value and hand the text to an Evaluator. The first returns the result and
' the second builds a readable report. SetFormula must run first, and until it succeeds Enabled is
' False and no result is produced.
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule


Public Class CalculatedChannel
    Implements IDisposable

    Protected disposed As Boolean = False
    ''' <summary>
    ''' Holds the dataset of the device being parsed; MainDeviceUpdateDatasetByMACRO replaces it for
    ''' each placeholder, and it is disposed once the channel built from it is in channelList.
    ''' </summary>
    Dim Dataset_variable_To_read As DataSet
    Dim formulaCalcolata As String
    ''' <summary>
    ''' Filled by the MACRO read and passed on to GetMainDevicePropertiesByDeviceIndex for the same
    ''' device.
    ''' </summary>
    Dim enableMultiMACRO As Boolean ' var di appoggio
    Dim is_online As Boolean ' var di appoggio
    Private xECT_SharedData As EvmeLor
    Private xECT_LocalCommunication As SyneBex
    Private MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface
    Private mylinesComments As List(Of String)
    '-----------------------------------
    Dim WithEvents Evaluator1 As New Evaluator
    Dim WithEvents EvaluatorTest As New Evaluator
    Dim formula As String ' dichiarazione e variabili e loro composizione + formula da valutare
    ''' <summary>
    ''' The formula after GetChannelList, with every placeholder replaced by "{n}", where n is an
    ''' index into channelList; it stays empty when parsing fails.
    ''' </summary>
    Dim CondizionePreProgrammaPrimaDiValutazione As String
    ''' <summary>
    ''' The last text produced by substituting channel values into the prepared formula, kept even
    ''' when some readings failed.
    ''' </summary>
    Dim CondizionePronta As String
    ''' <summary>
    ''' Position in this list is the number written inside the braces of the prepared formula, so
    ''' entries must not be reordered or removed after parsing.
    ''' </summary>
    Public channelList As List(Of OnTheFlyChannel)
    Private listaProblemiIstanziazione As List(Of String)
    '--------addon singoli canali E..
    Private mEnabledMainDevice As Boolean
    ''' <summary>
    ''' Last value returned by GetCalculatedChannelValue, or Nothing when a reading failed; early
    ''' exits leave it unchanged.
    ''' </summary>
    Public currentResult As Object ' calculated value!

    ''' <summary>
    ''' Only stores collaborators and clears state, so no channel exists and nothing can be
    ''' evaluated until SetFormula is called.
    ''' </summary>
    Sub New(ByVal in_ECTDevicesXMLClassObj As EvmeLor, ByVal in_ECTCommObj As SyneBex, ByVal in_MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal in_mylines As List(Of String)) 'ok
        xECT_SharedData = in_ECTDevicesXMLClassObj
        xECT_LocalCommunication = in_ECTCommObj
        MyRemotableInterface = in_MyRemotableInterface
        mylinesComments = in_mylines
        is_online = False
        formula = ""
        CondizionePreProgrammaPrimaDiValutazione = ""
        CondizionePronta = ""
        currentResult = Nothing
        listaProblemiIstanziazione = New List(Of String)
        channelList = New List(Of OnTheFlyChannel)
        mEnabledMainDevice = False
    End Sub

    ''' <summary>
    ''' Resets all parse and result state before calling GetChannelList, because that method reads
    ''' formula and appends to channelList; the parse result becomes Enabled.
    ''' </summary>
    Public Sub SetFormula(ownerform As Form, ByVal in_On_Line_mode As Boolean, ByVal in_formula As String, ForceStaticTableRead As Boolean) 'ok
        is_online = in_On_Line_mode
        formula = in_formula
        CondizionePreProgrammaPrimaDiValutazione = ""
        CondizionePronta = ""
        currentResult = Nothing
        listaProblemiIstanziazione = New List(Of String)
        channelList = New List(Of OnTheFlyChannel)
        mEnabledMainDevice = GetChannelList(ownerform, ForceStaticTableRead)
    End Sub
    Property Enabled As Boolean
        Get
            Return mEnabledMainDevice
        End Get
        Set(value As Boolean)
            mEnabledMainDevice = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the device's MACRO data into a fresh dataset through the shared data object and
    ''' reports whether the read succeeded; on success it also records whether several MACROs are
    ''' active.
    ''' </summary>
    Private Function MainDeviceUpdateDatasetByMACRO(ownerform As Form, ByVal DevName As String) As Boolean
        Dataset_variable_To_read = New DataSet
        Dim readCheck As Boolean
        Dim multiMacroActive As Boolean
        If xECT_SharedData.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, Dataset_variable_To_read, xECT_SharedData.GetDevice_MainIndex(DevName), readCheck, 0, False, False, 0, 0, True, multiMacroActive, False, False) Then
            ' enableMultiMACRO diventa true se c'e' piu' di un macro attivo in vendor e device...
            enableMultiMACRO = multiMacroActive
            formulaCalcolata = xECT_SharedData.xmlforce(DevName)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True only when every placeholder yields a channel with a nonzero byte count, and
    ''' stores the prepared formula only in that case. A formula without braces passes unchanged,
    ''' and a Nothing formula returns False.
    ''' </summary>
    Public Function GetChannelList(ownerform As Form, ForceStaticTableRead As Boolean) As Boolean
        Dim res, EncodeTypeBOOL As Boolean
        res = False
        channelList.Clear()
        '--DEVICES----------------------------------------------------------------------------------------------------------------------------------------
        Dim Uscita_variabile_At_index As Integer
        Uscita_variabile_At_index = -1
        Dim SavVariabileDaCalcolare As String = ""
        ' The scan resumes from the position returned by the previous extraction. A rewritten
        ' token such as "{0}" still has braces, and if it were read again it would split into one
        ' key and make the parse fail.
        Dim LastPos As Integer = 1
        Dim posizione_delimitatore_destro As Integer = 0 ' se extract garantisce che abbia trovato una coppia di determinatori su tutto il primo argomento
        '-------------------------------------------------------------------------------------------------------
        'loop
        '--------------------------------------------
        If Not IsNothing(formula) Then
            Dim tempformula As String = formula 'premessa: la formula distrugge le sue vbles se messa in EndCList..e Tforce
            Do
                'sotto deve sempre per l'iteraz successiva partire da LastPos per spostarsi avanti fino a fin di stringa!
                EstrapolaStringaFraDelimitatori(LastPos, tempformula, "{", "}", SavVariabileDaCalcolare, LastPos, posizione_delimitatore_destro, True)
                If LastPos = 0 Then Exit Do ' EXIT DO quando LastPos = 0

                'PER ESEMPIO  dev 1,mis1 > SPLIT prende 1 e mis1
                Dim keys() As String
                ' "Dev1, T1" splits into "Dev1" and " T1"; a text with no comma or with extra
                ' commas gives a key count other than two and aborts the whole parse.
                keys = Split(SavVariabileDaCalcolare, ",") '<varname>,{<dev name>,<meas_name>} nella variabile che ritorno cdevice è il nome 
                If keys.Length = 2 Then
                    Dim cdevice As String = keys(0).Trim
                    xECT_SharedData.GetDevice_MainIndex(cdevice)
                    If MainDeviceUpdateDatasetByMACRO(ownerform, cdevice) Then
                        '---------------------------------------------------------------
                        'diventa il channel asspcoato al cname e al proprio dataset
                        '------------------------------------------------------------
                        Dim gicheck As Boolean
                        Dim dindex As Integer = xECT_SharedData.GetDevice_MainIndex(cdevice)
                        Dim dcode As String = "" ' non mi serve ma il metodo me li restituisce
                        ' Fills dcode for the device index, and that code is needed on the next
                        ' line to look up the device's encoding flag.
                        DeviceProperties.GetMainDevicePropertiesByDeviceIndex(xECT_SharedData, xECT_LocalCommunication, mylinesComments, is_online, gicheck, True, ForceStaticTableRead, Dataset_variable_To_read, enableMultiMACRO, dcode, dindex)

                        EncodeTypeBOOL = xECT_LocalCommunication.DevIDVAR(dcode).ElfOriented

                        Dim varchannel As String = keys(1).Trim 'ok

                        ' A leading star is dropped only when a number follows, so "*12" becomes
                        ' "12" while "*abc" and a lone "*" are kept as written.
                        If varchannel.StartsWith("*") And varchannel.Length > 1 AndAlso IsNumeric(varchannel.Substring(1)) Then
                            varchannel = varchannel.Substring(1)
                        End If

                        Dim aach As New OnTheFlyChannel(xECT_LocalCommunication)

                        If aach.InitAsChannel(varchannel, Dataset_variable_To_read, EncodeTypeBOOL, is_online) Then
                            ' A channel that reports zero bytes is treated as unreadable and fails
                            ' the whole formula instead of being skipped.
                            If aach.GetNBytes > 0 Then
                                channelList.Add(aach)

                                ' The new channel's index is what the placeholder becomes, so the
                                ' first channel added gives "{0}", the second "{1}", and so on.
                                Uscita_variabile_At_index = channelList.Count - 1
                                'sotto cerca in tempformula e sostituisci con riferimento
                                'substitution
                                SostituisciStringaUnaVolta(tempformula, "{" & SavVariabileDaCalcolare & "}", "{" & Trim(CStr(Uscita_variabile_At_index)) & "}")
                                '--------------------------------------------
                                Dataset_variable_To_read.Dispose()
                            Else
                                Return res
                            End If
                        Else
                            Return res
                        End If
                    Else
                        Return res
                    End If
                Else
                    Return res
                End If
            Loop While LastPos > 0

            CondizionePreProgrammaPrimaDiValutazione = tempformula
            res = True
        End If
        Return res
    End Function
    ''' <summary>
    ''' Any non-Boolean outcome gives False, including Nothing from a disabled channel, a failed
    ''' reading or a bad index.
    ''' </summary>
    Public Function GetCalculatedChannelBooleanResult(Optional ByRef condizioneAggiornata As String = "") As Boolean ' ok
        Dim risultato As Object
        risultato = GetCalculatedChannelValue(condizioneAggiornata)
        If TypeOf risultato Is Boolean Then
            Return CBool(risultato)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gives Nothing when disabled, when no prepared formula exists, when an index is out of range,
    ''' or when any channel's last reading failed. Otherwise it gives whatever Evaluator1 returns
    ''' for the substituted text. The ByRef argument receives that text.
    ''' </summary>
    Public Function GetCalculatedChannelValue(Optional ByRef condizioneAggiornata As String = "") As Object
        Dim Uscita As Object
        Dim LastPos As Integer
        Dim posizione_delimitatore_destro As Integer
        Uscita = Nothing
        Dim singolaSubstring As String = ""
        If mEnabledMainDevice = False Then
            Return Uscita
        End If
        If CondizionePreProgrammaPrimaDiValutazione Is Nothing Then
            Return Uscita
        End If
        If CondizionePreProgrammaPrimaDiValutazione = "" Then
            Return Uscita
        End If
        condizioneAggiornata = CondizionePreProgrammaPrimaDiValutazione
        Dim AllDevicesGot As Boolean = True
        Do
            'sotto deve sempre per l'iteraz successiva partire da LastPos per spostarsi avanti fino a fin di stringa!
            EstrapolaStringaFraDelimitatori(1, condizioneAggiornata, "{", "}", singolaSubstring, LastPos, posizione_delimitatore_destro, True)
            If LastPos = 0 Then Exit Do ' EXIT DO quando LastPos = 0
            Dim idx As Integer = 0
            Try
                idx = Val(singolaSubstring)  'Indice riferito alla lista
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return Uscita
            End Try

            ' An index outside channelList stops evaluation with Nothing and leaves currentResult
            ' as it was.
            If idx < 0 Or idx > channelList.Count - 1 Then
                Return Uscita
            End If
            Dim strValue As String
            If channelList(idx).GetUEsitoUltimaLettura() = True Then
                If channelList(idx).GetValueIsString = True Then
                    ' String readings are wrapped in double quotes so the evaluator sees a string
                    ' literal rather than bare text.
                    strValue = """" & channelList(idx).GetUltimoValoreStringaLetto() & """"
                Else
                    ' Gives at most six decimals, and any comma decimal separator becomes a dot,
                    ' so 3.5 formatted as "3,5" under a comma locale reaches the evaluator as
                    ' "3.5".
                    strValue = Replace(Format(channelList(idx).GetUltimoValoreNumericoLetto(), "##############0.######"), ",", ".")
                End If
            Else
                ' A failed reading is shown as "#" in the text and blocks evaluation, so the
                ' result becomes Nothing.
                strValue = "#"
                AllDevicesGot = False
            End If

            SostituisciStringaUnaVolta(condizioneAggiornata, "{" & singolaSubstring & "}", strValue)
        Loop While LastPos > 0

        CondizionePronta = condizioneAggiornata
        If AllDevicesGot Then
            Dim listadelimpicche As New List(Of String)
            ' Uses its own Evaluator instance, separate from the one VerificaCondizione uses; any
            ' messages collected in the list are discarded here.
            Uscita = Evaluator1.Eval(condizioneAggiornata, listadelimpicche)
        End If
        currentResult = Uscita
        Return Uscita
    End Function


    ''' <summary>
    ''' Follows the same substitution as GetCalculatedChannelValue but writes a report into the
    ''' ByRef string instead of returning a value. It writes "" when disabled and "X" with no
    ''' prepared formula. On a bad index it returns without touching the string.
    ''' </summary>
    Sub VerificaCondizione(ByRef OutputTextBox As String)  'ok
        Dim singolaSubstring As String = ""
        Dim LastPos As Integer
        Dim posizione_delimitatore_destro As Integer
        If mEnabledMainDevice = False Then
            OutputTextBox = ""
            Return
        End If
        If CondizionePreProgrammaPrimaDiValutazione Is Nothing Then
            OutputTextBox = "X"
            Return
        End If
        If CondizionePreProgrammaPrimaDiValutazione = "" Then
            OutputTextBox = "X"
            Return
        End If
        Dim TempValutandoTutta As String
        'premessa: la formula calcolata distrutta ad ogni ciclo
        TempValutandoTutta = CondizionePreProgrammaPrimaDiValutazione
        Dim AllDevicesGot As Boolean = True
        'variables
        Do
            'sotto deve sempre per l'iteraz successiva partire da LastPos per spostarsi avanti fino a fin di stringa!
            EstrapolaStringaFraDelimitatori(1, TempValutandoTutta, "{", "}", singolaSubstring, LastPos, posizione_delimitatore_destro, True)
            If LastPos = 0 Then Exit Do ' EXIT DO quando LastPos = 0
            '-------------APPROCCIO CON ROWINDEX = CHANNELLIST INDEX--------------------------------------------------------------------------
            Dim idx As Integer = 0
            Try
                idx = Val(singolaSubstring)  'Indice riferito alla lista
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return
            End Try

            If idx < 0 Or idx > channelList.Count - 1 Then
                Return
            End If
            Dim strValue As String
            If channelList(idx).GetUEsitoUltimaLettura() = True Then
                If channelList(idx).GetValueIsString = True Then
                    strValue = """" & channelList(idx).GetUltimoValoreStringaLetto() & """"
                Else
                    strValue = Replace(Format(channelList(idx).GetUltimoValoreNumericoLetto(), "##############0.######"), ",", ".")
                End If
            Else
                strValue = "#"
                AllDevicesGot = False
            End If
            ' sostituisce il commando=valore ritornato perche letto dal diagramma canali{>>>NNN<<<}
            SostituisciStringaUnaVolta(TempValutandoTutta, "{" & singolaSubstring & "}", strValue)
        Loop While LastPos > 0
        CondizionePronta = TempValutandoTutta
        'end variables
        If AllDevicesGot Then
            Dim res As Object
            Dim listadelimpicche As New List(Of String)
            res = EvaluatorTest.Eval(TempValutandoTutta, listadelimpicche)
            ' Evaluator messages take priority whether or not a result came back; "?" means no
            ' result and no message.
            If res Is Nothing Then
                If listadelimpicche.Count > 0 Then
                    OutputTextBox = DaListaAStringaAcapo(listadelimpicche)
                Else
                    OutputTextBox = "?"
                End If
            Else
                If listadelimpicche.Count > 0 Then
                    OutputTextBox = DaListaAStringaAcapo(listadelimpicche)
                Else
                    If TypeOf res Is Boolean Then
                        ' The report shows the substituted expression followed by a line stating
                        ' the Boolean result.
                        OutputTextBox = CondizionePronta
                        '--
                        If CBool(res) Then
                            OutputTextBox = OutputTextBox & vbCrLf & "Result = TRUE"
                        Else
                            OutputTextBox = OutputTextBox & vbCrLf & "Result = FALSE"
                        End If
                        '--
                    Else
                        OutputTextBox = "Not boolean!"
                    End If
                End If
            End If
        Else
            ' When a reading failed no evaluation is attempted, and the substituted text with its
            ' "#" markers is shown so the failing channel can be spotted.
            OutputTextBox = CondizionePronta
        End If
    End Sub
    '----------------------------------------------------------------
    ' Dispose Function
    '----------------------------------------------------------------
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls harmless; only the dataset from the latest parse is
        ' released here.
        If Not Me.disposedValue Then
            If disposing Then
                If Dataset_variable_To_read IsNot Nothing Then
                    Dataset_variable_To_read.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' Finalization is suppressed because managed resources have already been released and no
        ' finalizer work remains.
        GC.SuppressFinalize(Me)
    End Sub
End Class
