' Helper routines for device files, layout settings, images and acquisition windows.
' ReadDeviceFlags reads the encrypted and loggable flags, either from a .WDBX XML file through
' LoadDeviceXml or from fixed byte offsets in any other file. LoadDeviceXml detects encryption by
' checking whether the file starts with an XML declaration, decrypts if needed, and fills a
' DataSet. The splitter handler saves the expanded state and then re-lays out the tab pages. The
' remaining functions convert images to and from Base64, round to multiples of eight, parse
' numbers with Val and search the control cache by key.
Imports DorroLio
Imports RemoteDeviceManagementInterface
Imports TalvaLor
Imports CalneZa
Imports ECTSCLibrary
Imports DevComponents.DotNetBar

Namespace App.DeviceStatus
Partial Module CalibrationTools
    Public Function ReadDeviceFlags(fileName As String, ByRef encrypted As Boolean, ByRef loggable As Boolean) As Boolean
        Dim result As Boolean = True

        'default value
        encrypted = False
        ' Both flags start as False, so a caller that gets a False result still receives defined
        ' flag values.
        loggable = False

        If ((fileName = "") Or (fileName = "\")) Then
            result = False
        Else
            Dim extension As String
            extension = IO.Path.GetExtension(fileName)
            Select Case extension.ToUpper
                Case ".WDBX"

                    Dim ds1 As New DataSet
                    If LoadDeviceXml(fileName, ds1, encrypted) Then

                        Try
                            ' Reads the Loggable column of the first row of the Main table. If the
                            ' table, row or column is missing, the exception is swallowed and
                            ' loggable stays False, while result stays True.
                            loggable = ds1.Tables("Main").Rows(0)("Loggable")
                        Catch ex As Exception

                        End Try

                    Else
                        result = False
                    End If
                    ' LoadDeviceXml sets the DataSet to Nothing when ReadXml fails, so it is
                    ' checked before Dispose.
                    If ds1 IsNot Nothing Then ds1.Dispose()

                Case Else

                    Try
                        Using pone As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                            Dim posInt As Integer
                            posInt = 38
                            If (posInt < pone.Length) Then
                                pone.Position = posInt
                                ' Turns the byte into a character and then into a number with Val.
                                ' The number becomes the Boolean, so '1' gives True, while '0' or
                                ' any non-digit gives 0 and therefore False.
                                encrypted = CByte(Val(Chr(pone.ReadByte)))
                            Else
                                result = False
                            End If

                            ' The loggable byte is read even when the encrypted byte was out of
                            ' range. A file shorter than 39 bytes leaves both flags False.
                            posInt = 42
                            If (posInt < pone.Length) Then
                                pone.Position = posInt
                                loggable = CByte(Val(Chr(pone.ReadByte)))
                            Else
                                result = False
                            End If
                        End Using
                    Catch Ex As Exception
                        SuperDebugPrint("catch: " & Ex.Message)
                        result = False
                    End Try
            End Select
        End If

        Return result
    End Function


    ''' <summary>
    ''' Sposta il flag relativo al sostituire il pannello tra grafico o multi grafico
    ''' </summary>
    Public Sub OnSplitterExpandedChanged(sender As System.Object, e As DevComponents.DotNetBar.ExpandedChangeEventArgs)
        ' Settings are saved only after the form has loaded. Expand events raised while the form
        ' is being built are not written back.
        If (AppContext.AppContext.FormLoaded) Then

            Dim sharedData As EvmeLor = AppContext.AppContext.DeviceCatalog
            Dim remoteInterface As IRemoteDeviceManagementInterface = AppContext.AppContext.RemoteDeviceManager
            Dim alterDevice As DorroLio.EvmeLor.AlterDeviceEnum = AppContext.AppContext.AlterDeviceMode
            Dim deviceName As String = ClientHelpers.ClientUtilityModule.LastDeviceName

            ' Stores the new expanded state as a trimmed number string under the given section and
            ' key. The stored value is the result of BoolToInt01.
            sharedData.Salva_Settaggi(remoteInterface, alterDevice, deviceName, "FixedScreensExpandableSplitter", "Expanded", CStr(CInt(MathModule.BoolToInt01(e.NewExpandedValue))).Trim, False, False)

            ' The tab pages are re-laid out after saving so that the visible panel matches the new
            ' splitter state.
            MainWindow.MainWindowModule.LayoutTabPages()

        End If
    End Sub


    ''' <summary>
    ''' Reads the device XML file into a DataSet
    ''' </summary>
    Private Function LoadDeviceXml(fileName As String, ByRef xmlData As DataSet, ByRef encrypted As Boolean) As Boolean
        LoadDeviceXml = True
        encrypted = False
#Region "TRY1 ANTI LOCK"
        Dim streambiraff As IO.FileStream = Nothing
        Try
            xmlData = New DataSet

            Dim xmlErrore As Boolean = False
            Dim inizioContaTempoLettura As Long = My.Computer.Clock.TickCount

            ' The loop repeats as long as TryOpenFileStream returns True. Once more than 5000
            ' clock ticks (milliseconds) have passed since the start, it logs the file as locked
            ' and returns False.
            Do While TryOpenFileStream(fileName, streambiraff, IO.FileMode.Open, IO.FileAccess.Read)
                If My.Computer.Clock.TickCount - inizioContaTempoLettura > 5000 Then
                    InstantErrorLog("Device XML read - Can't open stream - file is locked:" & fileName, True)
                    xmlErrore = True
                    Return False
                End If
            Loop
            Try
                streambiraff.Position = 0
            Catch ex As Exception
                Try
                    streambiraff.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & fileName, True)
                End Try
                Return False
            End Try

            Dim sStr As String = ""

            Try
                Dim nl As Integer = 5
                ' VB arrays are declared by upper bound, so (5) gives 6 bytes. That is exactly the
                ' length of "<?xml ".
                Dim istringaTroncata(nl) As Byte
                Dim keyVariabile As String
                streambiraff.Read(istringaTroncata, 0, istringaTroncata.Length)
                keyVariabile = System.Text.Encoding.ASCII.GetString(istringaTroncata, 0, istringaTroncata.Length)
                ' Any file whose first six bytes are not "<?xml " is treated as encrypted,
                ' including a file shorter than six bytes.
                If keyVariabile <> "<?xml " Then 'cripto attivo
                    encrypted = True
                End If
                streambiraff.Position = 0
            Catch ex As Exception

            End Try

            If encrypted = True Then
                ' The content is read again through File.ReadAllText rather than from the open
                ' stream. The stream only served the header check and is closed later.
                sStr = IO.File.ReadAllText(fileName)
                Dim keyBytes As Byte() = CalneZa.BriraLix.cooler()
                ' Takes the first 100 bytes of the key as ASCII text and passes them through
                ' PULISCI_STRINGA before using them to decrypt.
                sStr = StringCipher.DecryptUTF8(sStr, PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(keyBytes, 0, 100), False))
            Else
                sStr = IO.File.ReadAllText(fileName, System.Text.Encoding.UTF8)
            End If


            Dim docXML As New System.Xml.XmlDocument
            ' With no resolver, the XML parser does not fetch external resources such as DTDs.
            docXML.XmlResolver = Nothing
            Try
                docXML.LoadXml(sStr)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                InstantErrorLog("Device XML read - LoadXml - Can't read db:" & fileName, True)
                Try
                    streambiraff.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " & ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & fileName, True)
                End Try
                Return False
            End Try
            Try
                ' The parsed document is loaded into the DataSet through a node reader. The stream
                ' is then closed, and on this path the function keeps its initial True result.
                xmlData.ReadXml(New System.Xml.XmlNodeReader(docXML))
                Try
                    streambiraff.Close()
                Catch ex3 As Exception
                    SuperDebugPrint("catch: " & ex3.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & fileName, True)
                End Try
            Catch ex2 As Exception
                ' On failure the caller's DataSet reference is cleared, so it must not be used
                ' after a False return.
                xmlData = Nothing
                SuperDebugPrint("catch: " & ex2.Message)
                InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & fileName, True)
                Try
                    streambiraff.Close()
                Catch ex3 As Exception
                    SuperDebugPrint("catch: " & ex3.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & fileName, True)
                End Try
                Return False
            End Try
        Catch ex As Exception
            Try
                If streambiraff IsNot Nothing Then streambiraff.Close()
            Catch ex1 As Exception
                SuperDebugPrint("catch: " & ex1.Message)
                InstantErrorLog("Device XML read - can't close stream:" & fileName, True)
            End Try
            Return False
        End Try
#End Region
    End Function

    Public Function ImageToBase64(ByVal image As Image) As String
        If (image Is Nothing) Then Return Nothing
        Dim converter As ImageConverter
        converter = New ImageConverter()
        Dim imageBytes() As Byte
        imageBytes = CType(converter.ConvertTo(image, GetType(Byte())), Byte())
        ' InsertLineBreaks wraps the Base64 output every 76 characters. Base64ToImage accepts
        ' this, because FromBase64String ignores whitespace.
        Return Convert.ToBase64String(imageBytes, Base64FormattingOptions.InsertLineBreaks)
    End Function

    Public Function Base64ToImage(ByVal base64 As String) As Image
        If String.IsNullOrWhiteSpace(base64) Then Return Nothing
        ' Input that is not valid Base64 raises a FormatException here, and it is not caught.
        Dim byteArray As Byte() = Convert.FromBase64String(base64)
        If (Not (byteArray Is Nothing)) Then
            Dim tempConverter As ImageConverter = New ImageConverter()
            ' TryCast returns Nothing when the converter yields something other than an Image.
            Dim tempBmp As Image = TryCast(tempConverter.ConvertFrom(byteArray), Image)
            Return tempBmp
        End If
        Return Nothing
    End Function

    Public Function SnapToNearestEightMultiple(ByVal value As Integer) As Integer
        ' Integer division truncates, so for 11 lower is 8 and upper is 16. The distances are 3
        ' and 5, so the result is 8. For 12 both distances are 4, and since the comparison is
        ' strict the tie goes to upper, giving 16.
        Dim lower As Integer = (value \ 8) * 8
        Dim upper As Integer = lower + 8
        Return If(Math.Abs(value - lower) < Math.Abs(value - upper), lower, upper)
    End Function

    ''' <summary>
    ''' Computes the same result as SnapToNearestEightMultiple.
    ''' </summary>
    Public Function SnapToNearestEightValue(ByVal value As Integer) As Integer
        Dim lower As Integer = (value \ 8) * 8
        Dim upper As Integer = lower + 8
        Return If(Math.Abs(value - lower) < Math.Abs(value - upper), lower, upper)
    End Function

    ''' <summary>
    ''' Casts a string to double
    ''' </summary>
    Public Function ParseDouble(ByVal text As String) As Double
        ' Val reads only the leading numeric part and always uses '.' as the decimal separator,
        ' whatever the culture. "12.5abc" gives 12.5 and an empty string gives 0.
        Return Val(text)
    End Function

    ''' <summary>
    ''' Find a control acquisition window looking for the key in collection. Return True if the window was found 
    ''' </summary>
    Public Function FindControlByKey(ByVal key As String, Optional ByRef found As Boolean = False) As CtrlWinClass
        found = False
        ' Each ControlCache value is itself a dictionary of windows. The first window whose key
        ' matches, in enumeration order, is returned.
        For Each windowGroup As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each ctrlWin As CtrlWinClass In windowGroup.Values
                If ctrlWin.MyKeyInCollection = key Then
                    found = True
                    Return ctrlWin
                End If
            Next
        Next
        ' When no key matches, a new empty CtrlWinClass is returned instead of Nothing, so callers
        ' must check found to tell the two cases apart.
        Return New CtrlWinClass
    End Function
End Module
End Namespace
