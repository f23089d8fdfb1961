' Turns template strings such as "%s,v(name),v(name)" into text by reading each named variable
' from the first communication device, looking up its description row in a DataTable and scaling
' and formatting the raw bytes. FormatValueTemplate splits the template and calls
' ReadFormattedValue once per argument, then hands the format and four parallel result arrays to
' sprintf. Separate helpers pick a window icon from a container type plus lock and log flags, and
' cut the text out of parentheses. The module also clears shared update and selection state. Two
' senders build a calibration edit descriptor, compare it with the one stored on a control or
' calibration window, and send edit commands only when it has changed.
Imports TalvaLor, DorroLio
Imports CalneZa
Imports MelriZa

Namespace App.DeviceWorkspace
Partial Friend Module CalibrationWindowLoader


    ''' <summary>
    ''' The first comma-separated piece is the format and every later piece is one argument; for
    ''' "%s,v(c3.ch2.v1.Value),x" the arrays get two slots, slot 0 filled from the device read and
    ''' slot 1 holding source "x" with empty location, number and text.
    ''' </summary>
    Public Function FormatValueTemplate(ByVal s As String, ByVal udbdddp As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal proxyobjectid As String, ByVal mytable As System.Data.DataTable) As String
        ' si aspetta una stringa del tipo
        ' "%s,v(c3.ch2.v1.Value),v(c3.ch3.v1.Value)"
        Dim ss() As String
        ' Splitting on every comma means neither the format nor any argument can contain a comma
        ' of its own.
        ss = Split(s, ",")
        ' A template with no arguments, e.g. "%s" alone, gives an empty string rather than the
        ' bare format.
        If ss.Length < 2 Then
            Return ""
        End If

        ' Upper bound ss.Length - 2 gives exactly one slot per argument, so slot i - 1 always
        ' lines up with ss(i).
        Dim sources(ss.Length - 2) As String
        Dim locations(ss.Length - 2) As String
        Dim numberValues(ss.Length - 2) As String
        Dim textValues(ss.Length - 2) As String
        Dim startPos As Integer
        Dim endPos As Integer

        For i As Integer = 1 To UBound(ss)
            Dim myone As String
            Dim myvar As String

            myone = ss(i)
            ' myvar is cleared before the extraction call, so if the call leaves it empty the
            ' argument takes the Else branch and gets three empty strings.
            myvar = ""
            sources(i - 1) = myone
            EstrapolaStringaFraDelimitatori(1, myone, "v(", ")", myvar, startPos, endPos, True)
            If myvar <> "" Then
                Dim location As String
                Dim contenuto_in_numero As String
                Dim contenuto_in_stringa As String
                location = ""
                contenuto_in_numero = ""
                contenuto_in_stringa = ""
                ' ReadFormattedValue fills the three ByRef strings; on a bad address or a failed
                ' read they come back as "#", which then shows up in the formatted output.
                ReadFormattedValue(myvar, udbdddp, proxyobjectid, mytable, location, contenuto_in_numero, contenuto_in_stringa)
                locations(i - 1) = location
                numberValues(i - 1) = contenuto_in_numero
                textValues(i - 1) = contenuto_in_stringa
            Else
                locations(i - 1) = ""
                numberValues(i - 1) = ""
                textValues(i - 1) = ""
            End If
        Next

        Dim formatter As New CalneZa.Stringclass
        Dim result As String

        ' The raw argument text goes to sprintf alongside the three read results, so the format
        ' can refer to the argument itself as well as to its values.
        result = formatter.sprintf(ss(0), sources, locations, numberValues, textValues)

        Return result
    End Function


    ''' <summary>
    ''' Reads the variable named in b and returns three strings through ByRef parameters: hexValue
    ''' with a "0x" prefix, numberValue formatted by display type, scaling and format, and textValue
    ''' decoded from the bytes. Address or read failure sets all three to "#"; a lookup that finds
    ''' no single description row gives raw hex for both hex and number and an empty text.
    ''' </summary>
    Public Sub ReadFormattedValue(ByVal b As String, ByVal udbdddp As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal proxyobjectid As String, ByVal mytable As System.Data.DataTable, ByRef hexValue As String, ByRef numberValue As String, ByRef textValue As String)
        Dim ctrlWin As CtrlWinClass
        Dim rawValue As System.UInt64
        Dim rawHex As String

        ' Scaling parameters, reset below to 1, 0, 0, 1; they keep those defaults on the starred
        ' path, where no row is read.
        Dim m, n, l, c332 As Double

        Dim rowFound As Boolean
        Dim displayType As Integer
        Dim valueFormat As String 'formato originario del valore nel vettore registri '
        Dim elfVarType As Byte
        Dim foundRows() As System.Data.DataRow
        Dim filter As String
        Dim isStarred As Boolean
        Dim floatReadFlag As Boolean

        ctrlWin = New CtrlWinClass
        ctrlWin.DbMisBasePuro_set(proxyobjectid)
        ' Address and size are resolved for the active version before anything else; AddressIsOk
        ' below checks the result before any bytes are read.
        ctrlWin.VarAddressAndSize.CalcolaIndirizzoASize(AppConfig.MainForm.CommDevices(0).ECTCommObj, proxyobjectid, AppData.ApplicationState.ActiveVersion, b, 0)
        isStarred = False
        ' A leading "*" skips the table lookup on ELF-oriented devices and counts as a found row,
        ' so the value goes through the Case Else integer path with displayType 0, elfVarType 0
        ' and default scaling.
        If b.StartsWith("*") Then
            isStarred = True
        End If
        ' Replace strips every "*" in the name, not only the leading one, before the name is used
        ' in any filter.
        b = Replace(b, "*", "")
        If ctrlWin.VarAddressAndSize.AddressIsOk(AppData.ApplicationState.ActiveVersion) = False Then
            numberValue = "#"
            hexValue = "#"
            textValue = "#"

            Exit Sub
        End If

        Dim DataReadArray() As Byte
        ReDim DataReadArray(-1)
        Dim readCompleted As Boolean
        Dim ret As Integer
        ' CustomSize bytes are read from the resolved read-only address into DataReadArray; a
        ' negative return means failure.
        ret = AppConfig.MainForm.CommDevices(0).ECTCommObj.SCO_ReadCAN_versioni(AppData.ApplicationState.ActiveVersion, proxyobjectid, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(AppData.ApplicationState.ActiveVersion).ReadOnlyAddressValue, ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), DataReadArray, readCompleted)
        If ret < 0 Then
            numberValue = "#"
            hexValue = "#"
            textValue = "#"

            Exit Sub
        End If

        ' default '
        m = 1
        n = 0
        l = 0
        c332 = 1


        rowFound = False
        displayType = 0
        ' Default number format, used unless a matching row supplies its own Format.
        valueFormat = "0.########"
        elfVarType = 0
        foundRows = Nothing

        ' ELF-oriented devices are looked up by FactoryName; all other devices are looked up by
        ' the table address carried in b.
        If AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).ElfOriented = True Then

            If isStarred = False Then
                ' Single quotes are doubled so the name stays inside the filter literal; a name
                ' a'b becomes 'a''b'.
                filter = "(FactoryName = '" + b.Replace("'", "''") + "')"
                If mytable.Columns.Contains("Validated") = True Then
                    ' The Validated condition is added only when the table has that column, and
                    ' the Open condition only when the column exists and the device is encrypted.
                    filter = filter + " AND (Validated=true)"
                End If
                If mytable.Columns.Contains("Open") = True Then
                    If udbdddp.DeviceIsEncrypted = True Then
                        filter = filter + " AND (Open = True)"
                    End If
                End If

                ' Whatever this call leaves in foundRows counts further down only if exactly one
                ' row remains.
                foundRows = mytable.Select(filter)
                ' riduciamo le righe se ne rimane solo una per quel Name '
                CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(foundRows, "FactoryName", b, AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).ElfOriented)
            Else

                rowFound = True

            End If
        Else
            ' usiamo direttamente il tabaddress corrente nella query della Datatable '
            filter = "(TabAdr=" + b + ")"
            If mytable.Columns.Contains("Open") = True Then
                If udbdddp.DeviceIsEncrypted = True Then
                    filter = filter + " AND (Open = True)"
                End If
            End If
            foundRows = mytable.Select(filter)
        End If

        ' Zero rows or several rows leave rowFound False unless the name was starred, which leads
        ' to the raw-hex fallback at the end.
        If Not foundRows Is Nothing Then
            If foundRows.Length = 1 Then
                ' displayType is the second byte of Type: Type 1280 gives 5, and Type 515 gives
                ' Int(2.01) = 2. A Type that Val cannot read as a number gives 0.
                displayType = CInt(Int(Val(foundRows(0).Item("Type")) / 256)) And &HFF
                ' The scaling row is found through Channel_ScalingID in the CalibrationScalings
                ' table of the same DataSet; the same m, l, n, c332 order is passed to both
                ' scaling calls below.
                CalneZa.EvneZa.GetScalingParameters(foundRows(0), mytable.DataSet.Tables("CalibrationScalings"), "Channel_ScalingID", m, l, n, c332)
                valueFormat = foundRows(0).Item("Format")
                ' Rows from tables without an ELFVarType column are treated as type 0, which keeps
                ' them off the float path.
                If foundRows(0).Table.Columns.Contains("ELFVarType") = True Then
                    elfVarType = CByte(foundRows(0).Item("ELFVarType"))
                Else
                    elfVarType = 0
                End If
                rowFound = True
            End If
        End If
        If rowFound = True Then
            ' textValue is always decoded from the bytes in buffer order (flag False), whatever
            ' branch fills the other two strings.
            rawHex = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), False, DataReadArray)
            textValue = STRING_FROM_HEX(rawHex, ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion))

            ' Multiplying back by 256 compares only the second byte of Type, so Type 515 lands in
            ' Case 512. Cases 1280 and 512 both show hex; 768 gives a binary string; 1024 gives
            ' decoded text; any other value is scaled as a number.
            Select Case (displayType * 256)
                Case 1280
                    ' Here the hex follows the device's LSBMSB byte-order setting, whereas Case
                    ' 512 always passes False.
                    hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).LSBMSB, DataReadArray)
                    hexValue = "0x" + hexValue
                    numberValue = hexValue
                Case 512
                    hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), False, DataReadArray)
                    hexValue = "0x" + hexValue
                    numberValue = hexValue
                Case 768
                    hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), False, DataReadArray)
                    ' adesso abbiamo la stringa: ciappiamola come hex '
                    hexValue = "0x" + hexValue
                    ' BIN_FROM_HEX receives the string with its "0x" prefix already added.
                    numberValue = BIN_FROM_HEX(hexValue)
                Case 1024
                    hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), False, DataReadArray)
                    ' STRING_FROM_HEX gets the hex before the prefix is added, so these two lines
                    ' must stay in this order.
                    numberValue = STRING_FROM_HEX(hexValue, ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion))
                    ' nella stringa risultato mettiamo il prefisso Hex '
                    hexValue = "0x" + hexValue
                Case Else
                    ' ELF variable type 3 takes the float path: the buffer is decoded by
                    ' GeneralReadFloatDataFromBuffer in device byte order, then scaled with the
                    ' row's parameters.
                    If elfVarType = 3 Then
                        ' trattasi di float
                        hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).LSBMSB, DataReadArray)
                        Dim floatValue As Double

                        floatValue = AppConfig.MainForm.CommDevices(0).ECTCommObj.GeneralReadFloatDataFromBuffer(DataReadArray, ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).LSBMSB, floatReadFlag)
                        floatValue = CalneZa.EvneZa.IngOrigToScaledIng_X_Double(floatValue, m, l, n, c332)
                        numberValue = NUM_to_STRINGA_formato(floatValue, valueFormat)
                        hexValue = "0x" + hexValue

                    Else
                        hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).LSBMSB, DataReadArray)
                        Dim scaledValue As Double
                        Try
                            ' The "&h" prefix makes CULng parse the hex string; if the conversion
                            ' throws, for example on more than 16 hex digits, the error is printed
                            ' and the value becomes 0.
                            rawValue = CULng("&h" + hexValue)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            rawValue = 0
                        End Try
                        ' The last argument is True only when displayType is 1; the byte size is
                        ' passed along with the four scaling parameters.
                        scaledValue = CalneZa.EvneZa.Bintoing_X(rawValue, m, l, n, c332, ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), displayType = 1)
                        numberValue = NUM_to_STRINGA_formato(scaledValue, valueFormat)
                        hexValue = "0x" + hexValue
                    End If

            End Select
        Else
            ' Fallback for a name with no single matching row: number and hex both carry the
            ' unscaled "0x" hex in device byte order, and the text is left empty.
            hexValue = FromOneBasedByteArrayToHexString(ctrlWin.VarAddressAndSize.VarSource.CustomSize(AppData.ApplicationState.ActiveVersion), AppConfig.MainForm.CommDevices(0).ECTCommObj.DevIDVAR(proxyobjectid).LSBMSB, DataReadArray)
            numberValue = "0x" + hexValue
            hexValue = "0x" + hexValue
            textValue = ""
        End If

    End Sub


    ''' <summary>
    ''' Clears the pending update name and index and the edit context only when no control in
    ''' CtrlWinList is both enabled for communication and updatable; an empty list therefore always
    ''' clears them.
    ''' </summary>
    Public Sub ResetUpdateStateIfIdle()
        Dim foundone As Boolean = False
        For Each d As CtrlWinClass In AppData.ApplicationState.CtrlWinList
            If d.AbilitatoAllaComunicazione = True Then
                If d.CtrlAggiornabile = True Then
                    foundone = True
                    ' A single active updatable control is enough to keep the state, so the scan
                    ' stops at the first one.
                    Exit For
                End If
            End If
        Next

        If foundone = False Then
            UpdateStatus.PendingName = ""
            UpdateStatus.PendingIndex = 0

            AppData.ApplicationState.DtbEditContext.EditedName = ""
            AppData.ApplicationState.DtbEditContext.EditedIndex = 0
        End If

    End Sub


    ''' <summary>
    ''' Puts the module's remembered table, descriptor, caption, engine and footer values back to
    ''' empty strings or Nothing.
    ''' </summary>
    Public Sub ResetLastSelection()
        FirstLabel = ""
        LastTableName = ""
        LastDescriptorType = Nothing
        CaptionText = ""
        EngineStatus = ""
        EngineDatabasePath = ""
        FooterText = ""
        LastElfType = Nothing
        DefaultTitle = ""
    End Sub


    ''' <summary>
    ''' Releases the unmanaged icon handle that Bitmap.GetHicon creates.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' Builds an Icon from a resource bitmap; a clone is returned rather than the icon wrapping
    ''' hIcon, and the Finally block destroys that handle even if cloning throws.
    ''' </summary>
    Private Function IconFromBitmap(ByVal bmp As System.Drawing.Bitmap) As System.Drawing.Icon
        Dim hIcon As IntPtr = bmp.GetHicon()
        Try
            Return CType(System.Drawing.Icon.FromHandle(hIcon).Clone(), System.Drawing.Icon)
        Finally
            ' bmp is not disposed: My.Resources hands the same bitmap out again. DestroyIcon is in
            ' user32, which only Windows has.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
        End Try
    End Function


    ''' <summary>
    ''' Chooses one of four icons from the lock and log flags, per container type: plain, link,
    ''' calibration and calibration link. If TryReadFlags fails, the plain icon of that family is
    ''' used. When useexternaldebuglogstate is True, the caller's value replaces only the log flag,
    ''' never the lock flag. Any other container type returns Nothing.
    ''' </summary>
    Public Function GetContainerIcon(ByVal containerType As DisplayFormStateClass.CONTAINER_TYPE, ByVal mydbmiscompleto As String, Optional ByVal useexternaldebuglogstate As Boolean = False, Optional ByVal myexternaldebuglogstatevalue As Boolean = False) As System.Drawing.Icon
        ' aggiustiamo l'icona '
        Dim debugLockActive As Boolean
        Dim debugLogLoaded As Boolean
        Dim mydebuglockactive As Boolean
        Dim mydebuglogloaded As Boolean
        Dim resultIcon As System.Drawing.Icon
        Dim bmp1 As System.Drawing.Bitmap
        Dim bmp2 As System.Drawing.Bitmap
        Dim bmp3 As System.Drawing.Bitmap
        Dim bmp4 As System.Drawing.Bitmap
        Dim bmp5 As System.Drawing.Bitmap

        resultIcon = Nothing

        Select Case containerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                ' The external log override is applied only after the flags were read
                ' successfully; on failure the override is ignored.
                If TryReadFlags(mydbmiscompleto, debugLockActive, debugLogLoaded) = True Then
                    If useexternaldebuglogstate = True Then
                        debugLogLoaded = myexternaldebuglogstatevalue
                    End If
                    If debugLockActive = True And debugLogLoaded = True Then
                        bmp1 = My.Resources.Display_Lock_Log
                        resultIcon = IconFromBitmap(bmp1)
                    Else
                        If debugLockActive = True And debugLogLoaded = False Then
                            bmp2 = My.Resources.Display_Lock
                            resultIcon = IconFromBitmap(bmp2)
                        Else
                            If debugLockActive = False And debugLogLoaded = True Then
                                bmp3 = My.Resources.Display_Log
                                resultIcon = IconFromBitmap(bmp3)
                            Else
                                bmp4 = My.Resources.Display
                                resultIcon = IconFromBitmap(bmp4)
                            End If
                        End If
                    End If

                Else
                    bmp5 = My.Resources.Display
                    resultIcon = IconFromBitmap(bmp5)
                End If


            Case DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS_LINK
                ' Link containers read their flags from the linked identifier that
                ' ResolveLinkedDbMis returns, not from the one passed in.
                If TryReadFlags(AppEnvironment.DisplayMode.ResolveLinkedDbMis(mydbmiscompleto), mydebuglockactive, mydebuglogloaded) = True Then
                    If useexternaldebuglogstate = True Then
                        mydebuglogloaded = myexternaldebuglogstatevalue
                    End If
                    If mydebuglockactive = True And mydebuglogloaded = True Then
                        Dim bmp11 As System.Drawing.Bitmap
                        bmp11 = My.Resources.Display_Lock_Log_Link
                        resultIcon = IconFromBitmap(bmp11)
                    Else
                        If mydebuglockactive = True And mydebuglogloaded = False Then
                            Dim bmp12 As System.Drawing.Bitmap
                            bmp12 = My.Resources.Display_Lock_Link
                            resultIcon = IconFromBitmap(bmp12)
                        Else
                            If mydebuglockactive = False And mydebuglogloaded = True Then
                                Dim bmp13 As System.Drawing.Bitmap
                                bmp13 = My.Resources.Display_Log_Link
                                resultIcon = IconFromBitmap(bmp13)
                            Else
                                Dim bmp14 As System.Drawing.Bitmap
                                bmp14 = My.Resources.Display_Link
                                resultIcon = IconFromBitmap(bmp14)
                            End If
                        End If
                    End If

                Else
                    Dim bmp14 As System.Drawing.Bitmap
                    bmp14 = My.Resources.Display_Link
                    resultIcon = IconFromBitmap(bmp14)
                End If
        End Select

        ' A second Select on the same value; containerType matches at most one case across both
        ' blocks, so only one assignment of resultIcon ever runs.
        Select Case containerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS
                If TryReadFlags(mydbmiscompleto, debugLockActive, debugLogLoaded) = True Then
                    If useexternaldebuglogstate = True Then
                        debugLogLoaded = myexternaldebuglogstatevalue
                    End If
                    If debugLockActive = True And debugLogLoaded = True Then
                        Dim bmp6 As System.Drawing.Bitmap
                        bmp6 = My.Resources.Calibrazione_Lock_Log
                        resultIcon = IconFromBitmap(bmp6)
                    Else
                        If debugLockActive = True And debugLogLoaded = False Then
                            Dim bmp7 As System.Drawing.Bitmap
                            bmp7 = My.Resources.Calibrazione_Lock
                            resultIcon = IconFromBitmap(bmp7)
                        Else
                            If debugLockActive = False And debugLogLoaded = True Then
                                Dim bmp8 As System.Drawing.Bitmap
                                bmp8 = My.Resources.Calibrazione_Log
                                resultIcon = IconFromBitmap(bmp8)
                            Else
                                Dim bmp9 As System.Drawing.Bitmap
                                bmp9 = My.Resources.Calibrazione
                                resultIcon = IconFromBitmap(bmp9)
                            End If
                        End If
                    End If

                Else
                    Dim bmp10 As System.Drawing.Bitmap
                    bmp10 = My.Resources.Calibrazione
                    resultIcon = IconFromBitmap(bmp10)
                End If

            Case DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS_LINK
                ' The link case again resolves the linked identifier first, using the same
                ' separate flag variables as the display link case.
                If TryReadFlags(AppEnvironment.DisplayMode.ResolveLinkedDbMis(mydbmiscompleto), mydebuglockactive, mydebuglogloaded) = True Then
                    If useexternaldebuglogstate = True Then
                        mydebuglogloaded = myexternaldebuglogstatevalue
                    End If
                    If mydebuglockactive = True And mydebuglogloaded = True Then
                        Dim bmp11 As System.Drawing.Bitmap
                        bmp11 = My.Resources.Calibrazione_Lock_log_link
                        resultIcon = IconFromBitmap(bmp11)
                    Else
                        If mydebuglockactive = True And mydebuglogloaded = False Then
                            Dim bmp12 As System.Drawing.Bitmap
                            bmp12 = My.Resources.Calibrazione_lock_link
                            resultIcon = IconFromBitmap(bmp12)
                        Else
                            If mydebuglockactive = False And mydebuglogloaded = True Then
                                Dim bmp13 As System.Drawing.Bitmap
                                bmp13 = My.Resources.Calibrazione_log_link
                                resultIcon = IconFromBitmap(bmp13)
                            Else
                                Dim bmp14 As System.Drawing.Bitmap
                                bmp14 = My.Resources.Calibrazione_link
                                resultIcon = IconFromBitmap(bmp14)
                            End If
                        End If
                    End If
                Else
                    Dim bmp14 As System.Drawing.Bitmap
                    bmp14 = My.Resources.Calibrazione_link
                    resultIcon = IconFromBitmap(bmp14)
                End If

        End Select
        ' Nothing for any container type not handled in the two Select blocks.
        Return resultIcon
    End Function


    ''' <summary>
    ''' Returns the text between the first "(" and the first ")"; "abc(12)" gives InStr positions 4
    ''' and 7, so Mid(result, 5, 2) = "12". Without "(", the source comes back unchanged unless its
    ''' first character is numeric: "abc" stays "abc", "3x" gives "", and "" stays "".
    ''' </summary>
    Public Function ExtractParenthesizedText(ByVal source As String) As String
        Dim posOpen As Integer
        Dim posClose As Integer

        Dim result As String
        result = ""

        result = source

        posOpen = InStr(result, "(")
        posClose = InStr(result, ")")
        If posOpen > 0 Then
            result = Mid(result, posOpen + 1, posClose - posOpen - 1)
        Else
            If Len(result) > 0 Then
                If IsNumeric(Left(result, 1)) Then result = ""
            End If
        End If

        Return result

    End Function


    ''' <summary>
    ''' Builds an edit descriptor from the control's potentiometer table settings and compares it
    ''' with the one stored in ctrlWin on six fields: device name, descriptor, start address, size,
    ''' byte delay and page size. Only when one differs is the stored descriptor replaced; the GUID,
    ''' client ID, tick and index play no part in the comparison. suppressSend updates the stored
    ''' state without sending either command.
    ''' </summary>
    Public Sub SendControlCalibrationData(ByVal suppressSend As Boolean, ByVal ctrlWin As CtrlWinClass, ByVal closeCommand As Short)

        Dim found As Boolean
        Dim potControl As Controllo_tipo_potenziometro
        Dim editData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        Dim dbMisCompleto As String
        Dim elfedName As String
        Dim dataBytes As Byte()

        ' The potentiometer control is looked up in the control's own display window by its
        ' collection key.
        potControl = AppData.ApplicationState.DisplayWindows(ctrlWin.windowindex).GetPotentiometerControl(ctrlWin.MyKeyInCollection, found)

        editData = New CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        dbMisCompleto = ctrlWin.DbMisCompleto_get
        elfedName = AppConfig.MainForm.DeviceTable.GetDevice_ElfedName(dbMisCompleto)
        ' Only the file name without extension of the ELF-ed device name is kept.
        editData.FullDeviceName = System.IO.Path.GetFileNameWithoutExtension(elfedName)
        editData.CalibrationType = 1
        editData.Descriptor = ctrlWin.StoreDescriptorName
        editData.CalibrationIndex1based = 1
        editData.CalibrationStartAddress = potControl.iniziotabella
        editData.CalibrationSize = potControl.NumBytesTabella
        editData.DD_ByteUpdateDelay = potControl.POT_ByteUpdateDelay
        editData.DD_PageSize = potControl.POT_PageSize
        ' An existing non-blank GUID is reused, so a changed descriptor still carries the same
        ' object identity; a new GUID is made only when none was stored.
        If New String(ctrlWin.CalibrazionePassaggio.ECTObjectGUID).Trim() = "" Then
            editData.ECTObjectGUID = Guid.NewGuid.ToString.ToCharArray
        Else
            editData.ECTObjectGUID = ctrlWin.CalibrazionePassaggio.ECTObjectGUID
        End If
        editData.ECTModifierClientID = 3
        editData.StartTick = 0
        editData.Index = 0

        ' The bytes are taken before any send, so the stored copy built from them matches what is
        ' sent as the new descriptor.
        dataBytes = editData.ToByteArray

        If (New String(ctrlWin.CalibrazionePassaggio.FullDeviceName).Trim() <> New String(editData.FullDeviceName).Trim()) Or (New String(ctrlWin.CalibrazionePassaggio.Descriptor).Trim() <> New String(editData.Descriptor).Trim()) Or (ctrlWin.CalibrazionePassaggio.CalibrationStartAddress <> editData.CalibrationStartAddress) Or (ctrlWin.CalibrazionePassaggio.CalibrationSize <> editData.CalibrationSize) Or (ctrlWin.CalibrazionePassaggio.DD_ByteUpdateDelay <> editData.DD_ByteUpdateDelay) Or (ctrlWin.CalibrazionePassaggio.DD_PageSize <> editData.DD_PageSize) Then

            If suppressSend = False Then
                CommandSender.SendEditCommand(ctrlWin.CalibrazionePassaggio, closeCommand, Nothing)
            End If

            ctrlWin.CalibrazionePassaggio = New CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
            ' Filling a fresh object from bytes leaves ctrlWin holding its own instance instead of
            ' sharing editData.
            ctrlWin.CalibrazionePassaggio.FromByteArray(dataBytes)

            If suppressSend = False Then
                CommandSender.SendEditCommand(editData, 1000, Nothing)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Same change check as SendControlCalibrationData, but for a calibration window's selected
    ''' table, with no way to suppress sending. A missing device file gives an empty device name.
    ''' The old descriptor gets command 1100, and only if it has a GUID; the new one is always sent
    ''' with 1000 when something changed.
    ''' </summary>
    Public Sub SendDeviceCalibrationData(ByVal deviceIndex As Integer)
        Dim editData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        Dim elfedName As String
        Dim fileExists As Boolean

        editData = New CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        ' File.Exists returns False rather than throwing for an empty or invalid path, which sends
        ' the name-empty branch.
        fileExists = System.IO.File.Exists(AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.DeviceCompleFileName_full)
        If fileExists = True Then
            elfedName = AppConfig.MainForm.DeviceTable.GetDevice_ElfedName(AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.DeviceCompleFileName_full)
            editData.FullDeviceName = System.IO.Path.GetFileNameWithoutExtension(elfedName)
        Else
            editData.FullDeviceName = ""
        End If
        editData.CalibrationType = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.DescriptorCategory
        editData.Descriptor = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.Descriptor
        editData.CalibrationIndex1based = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.Calibration1BasedIndex
        editData.CalibrationStartAddress = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue
        editData.CalibrationSize = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.num_bytes_tabella
        editData.DD_ByteUpdateDelay = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.DD_ByteUpdateDelay
        editData.DD_PageSize = AppData.ApplicationState.CalibrationWindows(deviceIndex).Base.DD_PageSize
        editData.ECTObjectGUID = Guid.NewGuid.ToString.ToCharArray
        ' The GUID stored on the window wins when it is non-blank, so repeated changes keep one
        ' identity.
        If New String(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.ECTObjectGUID).Trim = "" Then
            editData.ECTObjectGUID = Guid.NewGuid.ToString.ToCharArray
        Else
            editData.ECTObjectGUID = AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.ECTObjectGUID
        End If
        editData.ECTModifierClientID = 3
        editData.StartTick = 0
        editData.Index = 0

        ' The same six fields are compared; with no difference nothing is sent and the stored
        ' descriptor stays as it is.
        If (New String(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.FullDeviceName).Trim <> New String(editData.FullDeviceName).Trim) Or (New String(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.Descriptor).Trim <> New String(editData.Descriptor).Trim) Or (AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.CalibrationStartAddress <> editData.CalibrationStartAddress) Or (AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.CalibrationSize <> editData.CalibrationSize) Or (AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.DD_ByteUpdateDelay <> editData.DD_ByteUpdateDelay) Or (AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.DD_PageSize <> editData.DD_PageSize) Then

            ' The close for the previous descriptor is skipped when that descriptor has a blank
            ' GUID.
            If New String(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then
                CommandSender.SendEditCommand(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio, 1100, Nothing)
            End If

            AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio = New CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
            ' The byte round trip gives the window its own descriptor instance, and that stored
            ' copy, not editData, is what is sent.
            Dim editBytes As Byte() = editData.ToByteArray
            AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio.FromByteArray(editBytes)
            CommandSender.SendEditCommand(AppData.ApplicationState.CalibrationWindows(deviceIndex).CalibrazionePassaggio, 1000, Nothing)
        End If
    End Sub


End Module
End Namespace
