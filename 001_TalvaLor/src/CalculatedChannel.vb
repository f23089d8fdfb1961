' Turns a formula holding {device, channel} references into a calculated value built from live
' channel readings. SetFormula stores the text and calls GetChannelList. That method resolves each
' reference through devicesXmlObj and DeviceProperties, keeps an OnTheFlyChannel for it in
' channelList, and rewrites the reference as that channel's list index, giving parsedFormula.
' GetCalculatedChannelValue and VerificaCondizione then replace each index with the channel's last
' read value and pass the text to an Evaluator. The first returns the value; the second builds a
' display text. Both stay inert until SetFormula has succeeded, because isEnabled and
' parsedFormula gate them.
Imports DorroLio.EvmeLor
Imports CalneZa
Imports RemoteDeviceManagementInterface
Imports System.Windows.Forms
Imports TalvaLor.DeviceProperties

Public Class CalculatedChannel
    Implements IDisposable

    Protected disposed As Boolean = False
    ''' <summary>
    ''' Rebuilt for each referenced device in ColonnePerDW_Grafico. It is then passed to
    ''' DeviceProperties and to OnTheFlyChannel.InitAsChannel.
    ''' </summary>
    Private channelDataSet As DataSet
    Private xmlForceValue As String
    ''' <summary>
    ''' Holds the table flag from the last device read, and is forwarded to
    ''' Get_MainDevice_Properties_ByDeviceName.
    ''' </summary>
    Private deviceReadFlag As Boolean
    Private onLineMode As Boolean

    Private devicesXmlObj As DorroLio.EvmeLor
    Private commObj As SyneBex
    Private remotableInterface As IRemoteDeviceManagementInterface
    Private myLines As Generic.List(Of String)

    Private WithEvents Evaluator1 As New Evaluator
    Private WithEvents EvaluatorTest As New Evaluator

    Private sourceFormula As String
    ''' <summary>
    ''' Source formula with each {device, channel} reference replaced by {index into channelList}.
    ''' It stays empty unless GetChannelList completes every reference, and the evaluation methods
    ''' treat empty as nothing to evaluate.
    ''' </summary>
    Private parsedFormula As String
    Private lastCondition As String

    Public channelList As List(Of OnTheFlyChannel)
    Private stringList As List(Of String)

    Private isEnabled As Boolean
    ''' <summary>
    ''' Last value returned by GetCalculatedChannelValue. It is Nothing after SetFormula, or when
    ''' any channel had no successful read.
    ''' </summary>
    Public currentResult As Object
    Private disposedValue As Boolean

    Public Sub New(in_ECTDevicesXMLClassObj As DorroLio.EvmeLor,
            in_ECTCommObj As SyneBex,
            in_MyRemotableInterface As IRemoteDeviceManagementInterface,
            in_mylines As List(Of String))

        devicesXmlObj = in_ECTDevicesXMLClassObj
        commObj = in_ECTCommObj
        remotableInterface = in_MyRemotableInterface
        myLines = in_mylines
        onLineMode = False

        sourceFormula = ""
        parsedFormula = ""
        lastCondition = ""
        currentResult = Nothing
        stringList = New List(Of String)

        channelList = New List(Of OnTheFlyChannel)
        isEnabled = False

    End Sub

    ''' <summary>
    ''' Resets all parse state before reparsing, so a failed parse leaves parsedFormula empty and
    ''' isEnabled False, not the previous formula.
    ''' </summary>
    Public Sub SetFormula(ownerform As Form, in_On_Line_mode As Boolean, in_formula As String,
                          ForceStaticTableRead As Boolean,
                          AlterParameter As AlterDeviceEnum)

        onLineMode = in_On_Line_mode
        sourceFormula = in_formula
        parsedFormula = ""
        lastCondition = ""
        currentResult = Nothing
        stringList = New List(Of String)
        channelList = New List(Of OnTheFlyChannel)

        isEnabled = GetChannelList(ownerform, ForceStaticTableRead, AlterParameter)

    End Sub

    Public Property Enabled As Boolean
        Get
            Return isEnabled
        End Get
        Set(value As Boolean)
            isEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the channel definitions of one device into a fresh channelDataSet. It returns False
    ''' when the device read fails, which makes GetChannelList abandon the whole formula.
    ''' </summary>
    Private Function ColonnePerDW_Grafico(ByVal ownerform As Form, ByVal in_DeviceName As String, AlterParameter As AlterDeviceEnum) As Boolean

        'Nome device di cui serve la definizione dei canali
        'Creazione dell'array dei canali da leggere

        '##############################################################################
        'INIZIO creazione dell'array DenDataSet contenente nomi delle colonne e tipo
        '##############################################################################

        'preparazione manipolazione matrice: formazione matrice dei canali e matrice dei dati
        channelDataSet = New DataSet

        Dim readFlag As Boolean
        Dim tableFlag As Boolean

        If devicesXmlObj.MyReadXML_device_MACRO(ownerform, remotableInterface, AlterParameter, channelDataSet, in_DeviceName, readFlag, 0, Nothing, Nothing, 0, 0, True, tableFlag, Nothing, False) Then

            ' tableFlag and Xmlforce are recorded only on a successful read; on failure the
            ' previous values remain.
            deviceReadFlag = tableFlag

            xmlForceValue = devicesXmlObj.Xmlforce(in_DeviceName)

            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when every brace reference resolves to a channel with a nonzero byte
    ''' count. Any failure exits early with the default False, and channels added before the failure
    ''' stay in channelList.
    ''' </summary>
    Public Function GetChannelList(ByVal ownerform As Form,
                                   ForceStaticTableRead As Boolean,
                                   AlterParameter As AlterDeviceEnum) As Boolean

        channelList.Clear()

        Dim MinReadTimer As Boolean = False

        Dim ris As String
        ris = ""
        Dim formula As String
        formula = ""
        Dim j As Integer
        j = 1
        Dim k As Integer
        k = 0

        ' With no source formula the function returns False, so SetFormula leaves the channel
        ' disabled.
        If sourceFormula Is Nothing Then Exit Function

        formula = sourceFormula
        Do
            ' Scanning resumes from position j rather than restarting. Each replacement keeps its
            ' braces, so restarting would find the already rewritten {index} again.
            EstrapolaStringaFraDelimitatori(j, formula, "{", "}", ris, j, k, True)
            If j = 0 Then Exit Do

            Dim result() As String
            result = Split(ris, ",")

            ' Each reference must hold exactly two comma-separated parts, device then channel. For
            ' example, {A} or {A,B,C} fails the whole formula.
            If result.Length <> 2 Then Exit Function

            Dim mychannel As String
            mychannel = result(0).Trim
            Dim mydevicekeywithmultiple As String
            Dim mydeviceMainBaseComplete As String
            Dim mydeviceMainDev As String
            Dim mydeviceDescr As String

            ' The first part is resolved to an upper-cased device key. That key then yields the
            ' main device name whose channel table is loaded.
            mydevicekeywithmultiple = devicesXmlObj.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(mychannel).ToUpper
            mydeviceMainBaseComplete = ""
            mydeviceMainDev = ""
            mydeviceDescr = ""
            devicesXmlObj.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(mydevicekeywithmultiple,
                                                                                           mydeviceMainBaseComplete, mydeviceMainDev, mydeviceDescr)

            If ColonnePerDW_Grafico(ownerform, mydeviceMainDev, AlterParameter) = False Then
                Exit Function
            End If

            ''add fix if no static read iD is forced
            Dim IDForcedTmp As String = ""
            ' IDForcedTmp starts empty and is then used as the key into commObj.DevIDVAR to read
            ' the ElfOriented setting for this device.
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(devicesXmlObj, commObj, myLines, onLineMode,
                                                                    MinReadTimer, True,
                                                                    ForceStaticTableRead,
                                                                    channelDataSet, deviceReadFlag, mydeviceMainDev, IDForcedTmp)

            Dim ELF_oriented As Boolean
            ELF_oriented = commObj.DevIDVAR(IDForcedTmp).ElfOriented

            Dim mychan As String
            mychan = result(1).Trim
            ' A channel written as *7 becomes 7. A lone * or *X, where X is not numeric, is kept
            ' unchanged.
            If mychan.StartsWith("*") And mychan.Length > 1 Then
                If IsNumeric(mychan.Substring(1)) Then mychan = mychan.Substring(1)
            End If

            Dim ch As New OnTheFlyChannel(commObj)

            If ch.InitAsChannel(mychan, channelDataSet, mydevicekeywithmultiple, ELF_oriented, onLineMode) Then

                If ch.GetNBytes > 0 Then
                    channelList.Add(ch)
                    'sostituisce la stringa con il canale elaborato
                    SostituisciStringaUnaVolta(formula, "{" & ris & "}", "{" & Trim(CStr(channelList.Count - 1)) & "}")
                    channelDataSet.Dispose()
                Else
                    'tabella probabilmente non caricata correttamente
                    Exit Function
                End If

            Else
                Exit Function
            End If
        Loop Until j <= 0 Or False

        parsedFormula = formula

        GetChannelList = True

    End Function

    ''' <summary>
    ''' Any non-Boolean result, including Nothing from an unread channel or a disabled formula,
    ''' yields False. False therefore cannot tell "condition false" from "not evaluable".
    ''' </summary>
    Public Function GetCalculatedChannelBooleanResult(Optional ByRef condizioneAggiornata As String = "") As Boolean
        'selector risulta essere una condizione che va valutata

        Dim t1 = GetCalculatedChannelValue(condizioneAggiornata)
        If TypeOf t1 Is Boolean Then
            Return t1
        End If
        Return False
    End Function

    ''' <summary>
    ''' condizioneAggiornata receives the formula text with values substituted, even when evaluation
    ''' is skipped. It returns Nothing when disabled, when nothing is parsed, on an out-of-range
    ''' index, or when any channel's last read failed.
    ''' </summary>
    Public Function GetCalculatedChannelValue(Optional ByRef condizioneAggiornata As String = "") As Object

        'selector risulta essere una condizione che va valutata
        Dim result As Object
        result = Nothing

        Dim s As String
        s = ""

        If isEnabled = False Then
            Return result
        End If

        If parsedFormula Is Nothing Then
            Return result
        End If

        If parsedFormula = "" Then
            Return result
        End If

        Dim card_pos As Integer
        Dim scorrimento_stringa As Integer

        condizioneAggiornata = parsedFormula

        Dim TuttiValoriLetti = True

        Do
            'cerca eventuali indicazioni di RT che dicono dove prendere il valore
            EstrapolaStringaFraDelimitatori(1, condizioneAggiornata, "{", "}", s, card_pos, scorrimento_stringa, True)

            If card_pos = 0 Then Exit Do

            Dim cella As Integer = 0
            Dim s0 As String

            Try
                ' A conversion failure is logged and evaluation stops with Nothing.
                cella = Val(s)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return result
            End Try

            ' Indices come only from GetChannelList, but the text is checked anyway. An index
            ' outside channelList aborts without evaluating.
            If cella < 0 Or cella > channelList.Count - 1 Then
                Return result
            End If

            If channelList(cella).GetUEsitoUltimaLettura Then

                If channelList(cella).GetValueIsString Then

                    ' String values are wrapped in double quotes so the evaluator sees a string
                    ' literal.
                    s0 = """" & channelList(cella).GetUltimoValoreStringaLetto & """"

                Else
                    ' The format has no thousands separator and up to six decimals. Commas become
                    ' dots, so on a comma-decimal culture 3.14159265 gives "3,141593" and then
                    ' "3.141593", while 12 gives "12".
                    s0 = Replace(Format(channelList(cella).GetUltimoValoreNumericoLetto, "##############0.######"), ",", ".")
                End If
            Else
                ' A failed read leaves a # in the text, so lastCondition shows which channel was
                ' missing. Evaluation is then skipped.
                s0 = "#"
                TuttiValoriLetti = False
            End If

            SostituisciStringaUnaVolta(condizioneAggiornata, "{" & s & "}", s0)

        Loop Until card_pos <= 0

        lastCondition = condizioneAggiornata

        If TuttiValoriLetti = True Then
            Dim L As New List(Of String)
            ' Evaluator1 is used only here, so checks through VerificaCondizione's EvaluatorTest
            ' go to a separate instance.
            result = Evaluator1.Eval(condizioneAggiornata, L)
        End If

        currentResult = result
        Return result

    End Function

    ''' <summary>
    ''' Runs the same substitution as GetCalculatedChannelValue but writes a human-readable outcome
    ''' and leaves currentResult untouched. Empty output means disabled, X means no parsed formula,
    ''' and an early exit on a bad index leaves the caller's text unchanged.
    ''' </summary>
    Public Sub VerificaCondizione(ByRef OutputTextBox As String)
        Dim s As String
        s = ""

        If isEnabled = False Then
            OutputTextBox = ""
            Exit Sub
        End If

        If parsedFormula Is Nothing Then
            OutputTextBox = "X"
            Exit Sub
        End If

        If parsedFormula = "" Then
            OutputTextBox = "X"
            Exit Sub
        End If

        Dim card_pos As Integer
        Dim scorrimento_stringa As Integer
        Dim condizioneAggiornata As String = parsedFormula

        Dim TuttiValoriLetti = True

        Do
            'cerca eventuali indicazioni di RT che dicono dove prendere il valore
            EstrapolaStringaFraDelimitatori(1, condizioneAggiornata, "{", "}", s, card_pos, scorrimento_stringa, True)

            If card_pos = 0 Then Exit Do

            Dim cella As Integer = 0
            Dim s0 As String

            Try
                cella = Val(s)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Exit Sub
            End Try

            If cella < 0 Or cella > channelList.Count - 1 Then Exit Sub

            If channelList(cella).GetUEsitoUltimaLettura Then

                If channelList(cella).GetValueIsString Then

                    s0 = """" & channelList(cella).GetUltimoValoreStringaLetto & """"

                Else
                    s0 = Replace(Format(channelList(cella).GetUltimoValoreNumericoLetto, "##############0.######"), ",", ".")
                End If
            Else
                s0 = "#"
                TuttiValoriLetti = False
            End If

            SostituisciStringaUnaVolta(condizioneAggiornata, "{" & s & "}", s0)

        Loop Until card_pos <= 0

        lastCondition = condizioneAggiornata

        If TuttiValoriLetti = True Then
            Dim result As Object
            Dim L As New List(Of String)
            ' Messages collected in L take precedence over the result. A Nothing result with no
            ' messages is shown as ?.
            result = EvaluatorTest.Eval(condizioneAggiornata, L)
            If result Is Nothing Then
                If L.Count > 0 Then
                    OutputTextBox = StringModule.DaListaAStringaAcapo(L)
                    Exit Sub
                End If
                OutputTextBox = "?"
                Exit Sub
            End If
            If L.Count > 0 Then
                OutputTextBox = StringModule.DaListaAStringaAcapo(L)
                Exit Sub
            End If
            ' A Boolean result is shown after the substituted condition on a new line. Any other
            ' type is reported as not Boolean.
            If TypeOf result Is Boolean Then
                OutputTextBox = lastCondition
                If CBool(result) Then
                    OutputTextBox = OutputTextBox & vbCrLf & "Result = TRUE"
                    Exit Sub
                End If
                OutputTextBox = OutputTextBox & vbCrLf & "Result = FALSE"
                Exit Sub
            End If
            OutputTextBox = "Not boolean!"
        Else
            ' With an unread channel the substituted text, containing #, is shown instead of a
            ' result.
            OutputTextBox = lastCondition
        End If

    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only channelDataSet is released. The guard makes repeated Dispose calls harmless.
        If Not disposedValue Then
            If disposing Then
                If channelDataSet IsNot Nothing Then channelDataSet.Dispose()
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
