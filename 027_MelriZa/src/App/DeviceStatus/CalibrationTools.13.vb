' Helpers for the device-status display that read live device values and render them as text, keep
' calibration records in step with their controls, and pick container icons.
' HasDuplicateDisplayNames and ResetCalibrationStateIfInactive both walk
' MelriZaCommonModule.ControlCache; the first leaves the clashing channel names in
' list_nomi_Canale for the caller. FormatVectorValues splits a comma-separated spec and calls
' ReadControlValue once for each "v(...)" key; ReadControlValue reads the bytes from the first
' device and formats them using a matching DataTable row. UpdateCalibrationPassage rebuilds a
' control's calibration record and notifies the main menu only when it changed. GetContainerIcon
' turns resource bitmaps into icons through OwnedIconFromBitmap.
Imports MelriZa
Imports MelriZaCommon
Namespace App.DeviceStatus
Partial Friend Module CalibrationTools
    ''' <summary>
    ''' Filled only by HasDuplicateDisplayNames: emptied at the start of each call and, on a clash,
    ''' replaced by the list of the two clashing full channel names. The fields after it are set
    ''' back to empty or zero by ResetCalibrationFields.
    ''' </summary>
    Public list_nomi_Canale As New List(Of String)
    Public CalibrationDescriptor As String
    Public AlphaLevel As Byte
    Public CalibrationSourceName As String
    Public BorderAlpha As Byte

    ''' <summary>
    ''' Returns True when two loaded, updatable controls have different full channel names but the
    ''' same base name. Control type 1 is skipped, and so are names that are blank after trimming.
    ''' For example, the entries "A.X"-&gt;"DB1" and "B.X"-&gt;"DB1" give True, with
    ''' list_nomi_Canale = {"A.X","B.X"}.
    ''' </summary>
    Public Function HasDuplicateDisplayNames() As Boolean
        ' Cleared first, so a False result always leaves the list empty and no earlier clash
        ' survives.
        list_nomi_Canale.Clear()

        Dim a_meno_di_due_canali_distinti_ci_sono As Boolean = False

        'costruisco una lista appoggio (non ho le dropdownlist dei canali, solo qaulli dei controlli
        Dim llista_nomi_ch_presi_dai_controlli As New Dictionary(Of String, String)
        ' Each ControlCache value is itself a collection of controls, so both levels are walked.
        For Each qCanale In MelriZaCommonModule.ControlCache.Values
            For Each qContr In qCanale.Values
                ' Controls whose window is not loaded are ignored, so a clash on a closed window
                ' does not count.
                If MelriZaCommonModule.FormStates(qContr.windowindex).Loaded = True Then
                    If qContr.CtrlAggiornabile = True Then
                        If qContr.tipo = 1 Then
                            Continue For
                        Else
                            Dim nome_canale_trimmato As String
                            nome_canale_trimmato = Trim(UCase(qContr.DbMisCompleto_get()))
                            ' Keys are upper-cased and trimmed, so "ch1 " and "CH1" are one entry.
                            ' The first control seen for a key keeps its base name, and later ones
                            ' are dropped.
                            If nome_canale_trimmato <> "" Then
                                If llista_nomi_ch_presi_dai_controlli.ContainsKey(nome_canale_trimmato) = False Then

                                    llista_nomi_ch_presi_dai_controlli.Add(nome_canale_trimmato, qContr.DbMisBasePuro_get())
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

        ' Each entry is compared with every entry, itself included, so the counter reaches 1 from
        ' the entry itself. A second match with the same base name is therefore a different full
        ' name.
        For Each qChiaveValoredaLista_ch In llista_nomi_ch_presi_dai_controlli
            Dim sQBasename As String
            sQBasename = qChiaveValoredaLista_ch.Value
            Dim counter_canli_coinvolti As Integer = 0
            Dim listchannels As New List(Of String)
            ' The inner scan stops at the second match, so list_nomi_Canale gets exactly two
            ' names, in dictionary order.
            For Each qCHK_ch In llista_nomi_ch_presi_dai_controlli
                If qCHK_ch.Value = sQBasename Then
                    counter_canli_coinvolti += 1

                    listchannels.Add(qCHK_ch.Key)
                    ' Reaching 2 ends both loops. The outer loop checks the flag below, so only
                    ' the first clash found is reported.
                    If counter_canli_coinvolti = 2 Then
                        'sciù, me li porto via
                        list_nomi_Canale = listchannels


                        a_meno_di_due_canali_distinti_ci_sono = True
                        Exit For
                    End If
                End If
            Next
            If a_meno_di_due_canali_distinti_ci_sono = True Then
                Exit For
            End If

        Next
        Return a_meno_di_due_canali_distinti_ci_sono
    End Function
    ''' <summary>
    ''' Expands a spec such as "fmt,v(key),text". Element 0 is the template passed to sprintf, and
    ''' each later element is one substitution slot. Slots written as "v(...)" are filled from the
    ''' device by ReadControlValue. Any other slot gets empty value, type and format strings but
    ''' keeps its raw text.
    ''' </summary>
    Public Function FormatVectorValues(ByVal sQTabAdr As String, ByVal PassedPassaggioDatiEditazionePagina As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal sQDbPure As String, ByVal sQrowDR As DataTable) As String
        Dim vettore As String()
        Dim numelementi As Integer
        Dim vrettificatovet() As String
        Dim versostringavar() As String
        Dim tiposostituende() As String
        Dim formatostring() As String
        Dim i As Integer

        ' Split on every comma, so a template or key that contains a comma is cut into extra
        ' elements.
        vettore = Split(sQTabAdr, ",")
        numelementi = vettore.Length
        ' With no slot after the template there is nothing to substitute, and an empty string is
        ' returned. Otherwise the four arrays get numelementi-1 entries, e.g. "t,v(a),b" gives 3
        ' elements and arrays indexed 0..1.
        If numelementi < 2 Then
            Return ""
        End If
        'ridimensiono i vettori in base al numero effettivo di sostituende da fare
        ReDim vrettificatovet(0 To (numelementi - 2))
        ReDim versostringavar(0 To (numelementi - 2))
        ReDim tiposostituende(0 To (numelementi - 2))
        ReDim formatostring(0 To (numelementi - 2))


        For i = 1 To UBound(vettore)
            'devo capire come è strutturata
            Dim Keyinvettaddr As String
            Keyinvettaddr = vettore(i)

            Dim substring As String
            substring = ""
            Dim start As Integer
            Dim endd As Integer
            ' The raw slot text is always kept, whether or not it holds a key, so slot i-1 lines
            ' up with vettore(i).
            vrettificatovet(i - 1) = Keyinvettaddr
            ' Pulls the text between "v(" and ")" into substring. An empty result is treated as a
            ' plain, non-key slot.
            CalneZa.StringModule.EstrapolaStringaFraDelimitatori(1, Keyinvettaddr, "v(", ")", substring, start, endd, True)
            If substring <> "" Then 'trovata una chiave
                'implemento solo triple key ufo (o select su nome canale) -> verranno poi considerate in base al tipo di out get/set troncatura del campo


                Dim vraddrv As String = ""
                Dim brettificato As String = ""
                Dim bformat As String = ""
                ' ReadControlValue fills three outputs for this slot: the hex address text, the
                ' converted value and the raw-string form. On an address or read failure all three
                ' are "#".
                ReadControlValue(substring, PassedPassaggioDatiEditazionePagina, sQDbPure, sQrowDR, vraddrv, brettificato, bformat)
                versostringavar(i - 1) = vraddrv
                tiposostituende(i - 1) = brettificato
                formatostring(i - 1) = bformat

            Else ' non è un comando
                versostringavar(i - 1) = ""
                tiposostituende(i - 1) = ""
                formatostring(i - 1) = ""
            End If

        Next
        ' The template and the four parallel arrays are handed over together; the order of the
        ' entries in each array is the slot order of the spec.
        Dim objstringbuilder As New CalneZa.Stringclass
        Return objstringbuilder.sprintf(vettore(0), vrettificatovet, versostringavar, tiposostituende, formatostring)

    End Function
    ''' <summary>
    ''' Reads one variable from the first device and returns, by reference, its hex text
    ''' (sQaddress), its converted value (brettificato) and a string decode of the raw bytes
    ''' (btipo). A leading "*" marks an array; array reads skip the row lookup. The conversion is
    ''' chosen from the single DataTable row that matches the key. With no unique match the raw hex
    ''' is returned and btipo is empty.
    ''' </summary>
    Public Sub ReadControlValue(ByVal sQTABADR As String, ByVal PassedPassaggioDatiEditazionePagina As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, ByVal sQDbPure As String, ByVal sQrowDR As DataTable, ByRef sQaddress As String, ByRef brettificato As String, ByRef btipo As String)
        Dim ScaleConv As GallaNor.ScaleConverter
        Dim CtrlWinTmp As New TalvaLor.CtrlWinClass

        ' The temporary control only carries the base name so its address helper can resolve
        ' sQTABADR; it is never shown.
        CtrlWinTmp.DbMisBasePuro_set(sQDbPure)

        Dim varlinkagloable As UInt64
        varlinkagloable = 0
        ' The address is worked out while sQTABADR may still start with "*"; the star is stripped
        ' only afterwards, for the row lookup.
        CtrlWinTmp.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, sQDbPure, MelriZaCommonModule.IsGridVisible, sQTABADR, 0)
        Dim Varok As Boolean
        Varok = False
        Dim isarray As Boolean = False

        If sQTABADR.StartsWith("*") Then
            isarray = True
        End If

        ' Every "*" is removed, not only the leading one, before the key is used in the Select
        ' filters.
        sQTABADR = Replace(sQTABADR, "*", "")

        ' "#" in all three outputs is the failure marker; the same marker is used when the device
        ' read fails below.
        If CtrlWinTmp.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) = False Then

            sQaddress = "#"
            brettificato = "#"
            btipo = "#"

            Exit Sub
        End If
        Dim tmpBuffer As Boolean
        tmpBuffer = False
        Dim tmparray() As Byte
        ReDim tmparray(-1)
        ' tmparray starts empty and is handed to the read; the bytes rendered later are taken from
        ' it. A negative return is treated as a failed read.
        If (AppContext.AppContext.Devices(0).ECTCommObj.SCO_ReadCAN_versioni(MelriZaCommonModule.IsGridVisible, sQDbPure,
                                                               CtrlWinTmp.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue(), CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), tmparray, tmpBuffer) < 0) Then

            sQaddress = "#"
            brettificato = "#"
            btipo = "#"

            Exit Sub
        End If

        ' A fresh converter is used. If no row supplies scaling parameters, it is still what the
        ' integer and float paths below use.
        ScaleConv = New GallaNor.ScaleConverter
        Dim is_the_original_string_switching_to_float As Boolean = False
        Dim scaledtype As Integer = 0
        ' Default display format when no row is matched; a matched row replaces it with its
        ' "Format" column.
        Dim output_format As String = "0.########"
        Dim adow As Byte = 0
        Dim q_selected_rows_brdcom() As DataRow = Nothing

        ' Devices flagged ElfOriented are looked up by FactoryName as a quoted string; others by a
        ' numeric TabAdr, unquoted.
        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).ElfOriented = True Then
            If isarray = False Then

                Dim select_qstr As String
                ' sQTABADR is placed between single quotes as it stands, so a quote inside the key
                ' changes the filter expression.
                select_qstr = "(FactoryName = '" + sQTABADR + "')"
                If sQrowDR.Columns.Contains("Validated") Then
                    select_qstr = select_qstr & " AND (Validated=true)"
                End If
                If sQrowDR.Columns.Contains("Open") Then
                    If PassedPassaggioDatiEditazionePagina.DeviceIsEncrypted = True Then
                        select_qstr = select_qstr & " AND (Open = True)"
                    End If
                End If
                q_selected_rows_brdcom = sQrowDR.Select(select_qstr)
                ' RiduciRigheInBaseACase2 may narrow the matches further; only an array of exactly
                ' one row is used below.
                CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(q_selected_rows_brdcom, "FactoryName", sQTABADR, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).ElfOriented)
            Else
                'pusho letteralmente la tabella in caso di array
                is_the_original_string_switching_to_float = True
            End If
        Else
            ' TabAdr is compared as a number, so sQTABADR must be numeric text here or
            ' DataTable.Select rejects the filter.
            Dim select_qstr As String = "(TabAdr=" + sQTABADR + ")"
            If sQrowDR.Columns.Contains("Open") Then
                If PassedPassaggioDatiEditazionePagina.DeviceIsEncrypted = True Then
                    select_qstr = select_qstr & " AND (Open = True)"
                End If
            End If
            q_selected_rows_brdcom = sQrowDR.Select(select_qstr)
        End If

        ' Zero rows or several rows leave the rendering flag False, which leads to the plain hex
        ' branch at the end. The one exception is the array case, which has already set the flag.
        If q_selected_rows_brdcom Is Nothing = False Then
            If q_selected_rows_brdcom.Length = 1 Then
                ' "Type" packs two bytes. For example Type = 1283 gives 1283 And 255 = 3 in the
                ' low byte, and scaledtype = (1283 \ 256) And 255 = 5, which selects the Case 1280
                ' branch below.
                Dim selected_type As Integer = CInt(Val(q_selected_rows_brdcom(0)("Type"))) And 255
                scaledtype = (CInt(Val(q_selected_rows_brdcom(0)("Type"))) \ 256) And 255
                ' Scaling parameters come from the "CalibrationScalings" table of the same
                ' DataSet, linked by "Channel_ScalingID". The rows table must therefore belong to
                ' a DataSet that holds that table.
                CalneZa.EvneZa.GetScalingParameters(q_selected_rows_brdcom(0), sQrowDR.DataSet.Tables("CalibrationScalings"), "Channel_ScalingID", ScaleConv)
                output_format = CStr(q_selected_rows_brdcom(0)("Format"))

                'devo prendere il tipo
                If q_selected_rows_brdcom(0).Table.Columns.Contains("ELFVarType") Then
                    ' ELFVarType 3 sends the value down the float path below. A missing column
                    ' counts as 0, which means the integer path.
                    adow = CByte(q_selected_rows_brdcom(0)("ELFVarType"))
                Else
                    adow = 0
                End If
                is_the_original_string_switching_to_float = True
            End If

        End If


        ' An array read reaches this branch with scaledtype 0 and adow 0 because no row was
        ' selected, so it takes the integer path with an unscaled converter.
        If is_the_original_string_switching_to_float = True Then
            Dim hexstring As String
            ' btipo is always decoded from the bytes in their read order, whatever the device byte
            ' order, for every scaled type.
            hexstring = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, tmparray)
            btipo = CalneZa.StringModule.STRING_FROM_HEX(hexstring, CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))

            ' The value is multiplied back by 256, so the cases 1280, 512, 768 and 1024 correspond
            ' to scaledtype 5, 2, 3 and 4.
            Select Case scaledtype * 256
                ' Only this case and the Case Else paths pass the device LSBMSB setting, so the
                ' hex follows the device byte order; cases 2, 3 and 4 keep the bytes as read.
                Case 1280
                    sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).LSBMSB, tmparray)
                    sQaddress = "0x" & sQaddress
                    brettificato = sQaddress
                Case 512
                    sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, tmparray)
                    sQaddress = "0x" & sQaddress
                    brettificato = sQaddress
                ' BIN_FROM_HEX receives the text with the "0x" prefix already added.
                Case 768
                    sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, tmparray)
                    sQaddress = "0x" & sQaddress
                    brettificato = CalneZa.StringModule.BIN_FROM_HEX(sQaddress)
                ' Here the string decode runs before "0x" is prepended, so STRING_FROM_HEX gets
                ' bare hex.
                Case 1024
                    sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), False, tmparray)
                    brettificato = CalneZa.StringModule.STRING_FROM_HEX(sQaddress, CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                    sQaddress = "0x" & sQaddress
                Case Else

                    ' adow 3 reads the buffer as a floating value, applies the scaling, and
                    ' formats it with output_format; sQaddress still shows the raw hex.
                    If adow = 3 Then
                        sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).LSBMSB, tmparray)
                        Dim vtemp As Double
                        Dim RealZ As Boolean
                        vtemp = CalneZa.MathModule.GeneralReadFloatDataFromBuffer(tmparray, CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).LSBMSB, RealZ)
                        vtemp = ScaleConv.IngOrigToScaledIng_X_Double(vtemp)
                        brettificato = CalneZa.StringModule.NUM_to_STRINGA_formato(vtemp, output_format)
                        sQaddress = "0x" & sQaddress
                    Else
                        ' Integer path: the hex in device order is parsed as an unsigned 64-bit
                        ' value. Text that does not parse, e.g. an empty buffer or more than 16
                        ' hex digits, is logged and treated as 0.
                        sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).LSBMSB, tmparray)
                        Dim vtemp2 As Double
                        Dim varulongdown As ULong
                        Try
                            varulongdown = CULng("&h" & sQaddress)
                        Catch ex As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                            varulongdown = 0
                        End Try

                        ' The last argument is True only when scaledtype is 1; the byte count
                        ' comes from the variable's CustomSize.
                        vtemp2 = ScaleConv.Bintoing_X(varulongdown, CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), (scaledtype = 1))
                        brettificato = CalneZa.StringModule.NUM_to_STRINGA_formato(vtemp2, output_format)
                        sQaddress = "0x" & sQaddress
                    End If
            End Select
        Else
            ' Fallback when no single row matched: both outputs are the hex text in device order
            ' with "0x", and btipo is cleared even though it may not have been set before.
            sQaddress = CalneZa.StringModule.FromOneBasedByteArrayToHexString(CtrlWinTmp.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(sQDbPure).LSBMSB, tmparray)
            brettificato = "0x" & sQaddress
            sQaddress = "0x" & sQaddress
            btipo = ""
        End If


    End Sub
    ''' <summary>
    ''' Clears the stored calibration text and counts, both in CalibrationLoader and in
    ''' CurrentConfig, when no control is both enabled for communication and updatable.
    ''' </summary>
    Public Sub ResetCalibrationStateIfInactive()
        Dim isvalidpresent As Boolean
        isvalidpresent = False
        ' Unlike HasDuplicateDisplayNames, this scan ignores whether the control's window is
        ' loaded.
        For Each qCanale In MelriZaCommonModule.ControlCache.Values
            For Each qContr In qCanale.Values
                If qContr.AbilitatoAllaComunicazione = True Then
                    If qContr.CtrlAggiornabile = True Then
                        isvalidpresent = True
                        ' Exit For leaves only the inner loop; the outer loop keeps running but
                        ' can only leave the flag True.
                        Exit For
                    End If
                End If
            Next
        Next
        If isvalidpresent = False Then
            Calibration.CalibrationLoader.StoredText = ""
            Calibration.CalibrationLoader.StoredCount = 0
            MelriZaCommonModule.CurrentConfig.CalibrationName = ""
            MelriZaCommonModule.CurrentConfig.CalibrationCount = 0

        End If

    End Sub
    ''' <summary>
    ''' Resets every calibration identification field in the module to empty text, and the two alpha
    ''' bytes to 0.
    ''' </summary>
    Public Sub ResetCalibrationFields()

        CalibrationDeviceName = ""
        CalibrationDescriptor = ""
        AlphaLevel = 0
        CalibrationObjectGuid = ""
        CalibrationSourceDevice = ""
        CalibrationSourceGuid = ""
        CalibrationSourceName = ""
        BorderAlpha = 0
        CachedKey = ""

    End Sub
    ''' <summary>
    ''' Returns the text between the first "(" and the first ")". For example "Speed(rpm)" gives
    ''' start 6 and endd 10, so Mid takes 10-6-1 = 3 characters from position 7, giving "rpm".
    ''' Without "(", text that starts with a digit becomes "" and any other text is returned
    ''' unchanged.
    ''' </summary>
    Public Function ExtractParenthesizedText(ByVal stringmixed_vartype As String) As String
        Dim cboxitemval As String = ""
        cboxitemval = stringmixed_vartype
        Dim start As Integer
        Dim endd As Integer
        start = InStr(cboxitemval, "(")
        endd = InStr(cboxitemval, ")")
        If start > 0 Then
            cboxitemval = Mid(cboxitemval, start + 1, (endd - start - 1))

        Else
            'se non c'è una parentesi, verifico se non è un numero
            If Len(cboxitemval) > 0 Then
                If IsNumeric(Left(cboxitemval, 1)) Then
                    cboxitemval = ""
                End If
            End If

        End If
        Return cboxitemval

    End Function
    ''' <summary>
    ''' Rebuilds the potentiometer calibration record for a control and, when it differs from the
    ''' record the control holds, swaps it in. Unless a download is in progress, the old record is
    ''' sent to the main menu with windowindex, then the new one with 1000.
    ''' </summary>
    Public Sub UpdateCalibrationPassage(ByVal CalibrazioneInDownload As Boolean, ByVal CtrlWinTmp As TalvaLor.CtrlWinClass, ByVal windowindex As Short)

        Dim inrescache As Boolean
        ' The potentiometer is found through the control's own windowindex, not the windowindex
        ' parameter, which is used only for the first notification.
        Dim TipologiaCalibrazione As Controllo_tipo_potenziometro = MelriZaCommonModule.ItemControllers(CtrlWinTmp.windowindex).FindPotentiometer(CtrlWinTmp.MyKeyInCollection, inrescache)
        Dim PassedPassaggioDatiEditazioneCalibrazione As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
        PassedPassaggioDatiEditazioneCalibrazione = Nothing

        Dim completedbname As String
        completedbname = CtrlWinTmp.DbMisCompleto_get()

        Dim multiidelfname As String
        multiidelfname = completedbname
        ' Only the file-name part of the full channel name, without extension, goes into the
        ' record.
        PassedPassaggioDatiEditazioneCalibrazione.FullDeviceNameWithMultiIDAndElf = System.IO.Path.GetFileNameWithoutExtension(multiidelfname)
        PassedPassaggioDatiEditazioneCalibrazione.CalibrationType = 1 'calibration pot
        PassedPassaggioDatiEditazioneCalibrazione.Descriptor = CtrlWinTmp.StoreDescriptorName
        PassedPassaggioDatiEditazioneCalibrazione.CalibrationIndex1based = 1

        PassedPassaggioDatiEditazioneCalibrazione.CalibrationStartAddress = TipologiaCalibrazione.iniziotabella
        PassedPassaggioDatiEditazioneCalibrazione.CalibrationSize = TipologiaCalibrazione.NumBytesTabella

        PassedPassaggioDatiEditazioneCalibrazione.DD_ByteUpdateDelay = CInt(TipologiaCalibrazione.POT_ByteUpdateDelay)
        PassedPassaggioDatiEditazioneCalibrazione.DD_PageSize = TipologiaCalibrazione.POT_PageSize

        ' An existing GUID is reused, so the record keeps its identity across rebuilds; a blank
        ' one gets a new GUID.
        If New String(CtrlWinTmp.CalibrazionePassaggio.ECTObjectGUID).Trim = "" Then
            PassedPassaggioDatiEditazioneCalibrazione.ECTObjectGUID = System.Guid.NewGuid.ToString
        Else
            PassedPassaggioDatiEditazioneCalibrazione.ECTObjectGUID = CtrlWinTmp.CalibrazionePassaggio.ECTObjectGUID
        End If

        PassedPassaggioDatiEditazioneCalibrazione.ECTModifierClientID = 3
        PassedPassaggioDatiEditazioneCalibrazione.StartTick = 0
        PassedPassaggioDatiEditazioneCalibrazione.Index = 0 '0 based 
        Dim byte_array_of_datum As Byte()
        ' Serialized before the comparison so the same bytes can later be loaded into the
        ' control's record.
        byte_array_of_datum = PassedPassaggioDatiEditazioneCalibrazione.ToByteArray

        ' Only the name, descriptor, start address, size, byte delay and page size are compared; a
        ' change in GUID, client ID, tick or index alone does not trigger an update.
        If New String(CtrlWinTmp.CalibrazionePassaggio.FullDeviceNameWithMultiIDAndElf).Trim <> New String(PassedPassaggioDatiEditazioneCalibrazione.FullDeviceNameWithMultiIDAndElf).Trim Or
                New String(CtrlWinTmp.CalibrazionePassaggio.Descriptor).Trim <> New String(PassedPassaggioDatiEditazioneCalibrazione.Descriptor).Trim Or
                CtrlWinTmp.CalibrazionePassaggio.CalibrationStartAddress <> PassedPassaggioDatiEditazioneCalibrazione.CalibrationStartAddress Or
                CtrlWinTmp.CalibrazionePassaggio.CalibrationSize <> PassedPassaggioDatiEditazioneCalibrazione.CalibrationSize Or
                CtrlWinTmp.CalibrazionePassaggio.DD_ByteUpdateDelay <> PassedPassaggioDatiEditazioneCalibrazione.DD_ByteUpdateDelay Or
                CtrlWinTmp.CalibrazionePassaggio.DD_PageSize <> PassedPassaggioDatiEditazioneCalibrazione.DD_PageSize Then

            If CalibrazioneInDownload = False Then
                'messaggio uguale a quello ricevuto in setcalibration del devicecom 
                CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(CtrlWinTmp.CalibrazionePassaggio, windowindex, Nothing)

            End If
            'sostituisco
            CtrlWinTmp.CalibrazionePassaggio = Nothing
            ' Cleared and then loaded from the serialized new record, so the control holds the
            ' values just built.
            CtrlWinTmp.CalibrazionePassaggio.FromByteArray(byte_array_of_datum)

            If CalibrazioneInDownload = False Then
                'require passaggio
                CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(PassedPassaggioDatiEditazioneCalibrazione, 1000, Nothing)

            End If

        End If


    End Sub
    ''' <summary>
    ''' Returns an icon for one container type from its log flag and link-log flag, which
    ''' ReadDeviceFlags reads from the device name. When IfNeededAddLogLinkToIcon is set,
    ''' TheNewFutureLogLinkDecision replaces the link-log flag. Types other than the four handled
    ''' return Nothing.
    ''' </summary>
    Public Function GetContainerIcon(ByVal ContainerType As DisplayFormStateClass.CONTAINER_TYPE,
                                       ByVal g_a_va_icon_sQDbPure As String,
                                       Optional ByVal IfNeededAddLogLinkToIcon As Boolean = False,
                                       Optional ByVal TheNewFutureLogLinkDecision As Boolean = False) As System.Drawing.Icon
        Dim waux As System.Drawing.Icon = Nothing
        Dim m_var_selected_channel_is_log As Boolean

        Dim m_var_selected_channel_is_link_Log As Boolean


        ' Each of the four Select blocks reacts to one container type only, so exactly one of them
        ' can assign waux.
        Select Case ContainerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                ' When the flags cannot be read, the plain icon of the type is used. Otherwise
                ' both flags set picks the "lock_log" image, only the log flag picks "lock", only
                ' the link-log flag picks "log", and neither picks the plain image.
                If ReadDeviceFlags(g_a_va_icon_sQDbPure, m_var_selected_channel_is_log, m_var_selected_channel_is_link_Log) = True Then
                    If IfNeededAddLogLinkToIcon = True Then
                        m_var_selected_channel_is_link_Log = TheNewFutureLogLinkDecision
                    End If

                    If m_var_selected_channel_is_log = True And m_var_selected_channel_is_link_Log = True Then
                        Dim q As Bitmap = My.Resources.display_lock_log
                        ' The returned icon owns a copy of the handle GetHicon creates, so
                        ' disposing the returned icon releases that copy.
                        waux = OwnedIconFromBitmap(q)
                    ElseIf m_var_selected_channel_is_log = True And m_var_selected_channel_is_link_Log = False Then
                        Dim t As Bitmap = My.Resources.display_lock

                        waux = OwnedIconFromBitmap(t)

                    ElseIf m_var_selected_channel_is_log = False And m_var_selected_channel_is_link_Log = True Then

                        Dim s As Bitmap = My.Resources.display_log
                        waux = OwnedIconFromBitmap(s)

                    Else
                        Dim s As Bitmap = My.Resources.display
                        waux = OwnedIconFromBitmap(s)
                    End If

                Else
                    Dim q As Bitmap = My.Resources.display
                    waux = OwnedIconFromBitmap(q)
                End If
            Case Else
        End Select

        ' Same flag-to-image mapping as above, using the "_link" variants of the display images.
        Select Case ContainerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS_LINK
                Dim m_var_selected_channel_is_log_liked As Boolean
                Dim m_var_selected_channel_is_link_Log_liked As Boolean
                If ReadDeviceFlags(g_a_va_icon_sQDbPure, m_var_selected_channel_is_log_liked, m_var_selected_channel_is_link_Log_liked) = True Then
                    If IfNeededAddLogLinkToIcon = True Then
                        'sostituisco il valore del log con quello desiderato del link
                        m_var_selected_channel_is_link_Log_liked = TheNewFutureLogLinkDecision
                    End If

                    If m_var_selected_channel_is_log_liked = True And m_var_selected_channel_is_link_Log_liked = True Then

                        Dim q As Bitmap = My.Resources.display_lock_log_link
                        waux = OwnedIconFromBitmap(q)

                    ElseIf m_var_selected_channel_is_log_liked = True And m_var_selected_channel_is_link_Log_liked = False Then
                        Dim t As Bitmap = My.Resources.display_lock_link
                        waux = OwnedIconFromBitmap(t)

                    ElseIf m_var_selected_channel_is_log_liked = False And m_var_selected_channel_is_link_Log_liked = True Then
                        Dim t As Bitmap = My.Resources.display_log_link
                        waux = OwnedIconFromBitmap(t)

                    Else
                        Dim t As Bitmap = My.Resources.display_link
                        waux = OwnedIconFromBitmap(t)

                    End If

                Else
                    Dim ww As Bitmap = My.Resources.display_link
                    waux = OwnedIconFromBitmap(ww)

                End If

            Case Else

        End Select

        ' Same mapping again, using the calibrazione images; a failed flag read gives the plain
        ' calibrazione icon.
        Select Case ContainerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS
                If ReadDeviceFlags(g_a_va_icon_sQDbPure, m_var_selected_channel_is_log, m_var_selected_channel_is_link_Log) = True Then
                    If IfNeededAddLogLinkToIcon = True Then
                        'sostituisco il valore del log con quello desiderato del link
                        m_var_selected_channel_is_link_Log = TheNewFutureLogLinkDecision
                    End If

                    If m_var_selected_channel_is_log = True And m_var_selected_channel_is_link_Log = True Then

                        Dim q As Bitmap = My.Resources.calibrazione_lock_log
                        waux = OwnedIconFromBitmap(q)

                    ElseIf m_var_selected_channel_is_log = True And m_var_selected_channel_is_link_Log = False Then

                        Dim t As Bitmap = My.Resources.calibrazione_lock


                        waux = OwnedIconFromBitmap(t)
                    ElseIf m_var_selected_channel_is_log = False And m_var_selected_channel_is_link_Log = True Then
                        Dim t As Bitmap = My.Resources.calibrazione_log
                        waux = OwnedIconFromBitmap(t)

                    Else
                        Dim qq As Bitmap = My.Resources.calibrazione

                        waux = OwnedIconFromBitmap(qq)
                    End If

                Else
                    Dim t As Bitmap = My.Resources.calibrazione

                    waux = OwnedIconFromBitmap(t)

                End If
            Case Else

        End Select
        ' Linked calibration containers use the "_link" variants of the calibrazione images,
        ' including on a failed flag read.
        Select Case ContainerType
            Case DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS_LINK

                Dim m_var_selected_channel_is_log_liked As Boolean
                Dim m_var_selected_channel_is_link_Log_liked As Boolean
                If ReadDeviceFlags(g_a_va_icon_sQDbPure, m_var_selected_channel_is_log_liked, m_var_selected_channel_is_link_Log_liked) = True Then
                    If IfNeededAddLogLinkToIcon = True Then
                        'sostituisco il valore del log con quello desiderato del link
                        m_var_selected_channel_is_link_Log_liked = TheNewFutureLogLinkDecision
                    End If

                    If m_var_selected_channel_is_log_liked = True And m_var_selected_channel_is_link_Log_liked = True Then
                        Dim q As Bitmap = My.Resources.calibrazione_lock_log_link
                        waux = OwnedIconFromBitmap(q)

                    ElseIf m_var_selected_channel_is_log_liked = True And m_var_selected_channel_is_link_Log_liked = False Then
                        Dim t As Bitmap = My.Resources.calibrazione_lock_link

                        waux = OwnedIconFromBitmap(t)

                    ElseIf m_var_selected_channel_is_log_liked = False And m_var_selected_channel_is_link_Log_liked = True Then
                        Dim t As Bitmap = My.Resources.calibrazione_log_link

                        waux = OwnedIconFromBitmap(t)
                    Else
                        Dim t As Bitmap = My.Resources.calibrazione_link

                        waux = OwnedIconFromBitmap(t)

                    End If
                Else
                    Dim t As Bitmap = My.Resources.calibrazione_link

                    waux = OwnedIconFromBitmap(t)

                End If
            Case Else

        End Select

        Return waux
    End Function

    ''' <summary>
    ''' Native call that frees an icon handle; used to release the handle Bitmap.GetHicon creates.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Converts a resource bitmap into a managed Icon that does not depend on the temporary native
    ''' handle, so callers may dispose it normally.
    ''' </summary>
    Private Function OwnedIconFromBitmap(ByVal bmp As Bitmap) As System.Drawing.Icon
        ' bmp is not disposed: My.Resources may hand the same bitmap out again.
        Dim hIcon As IntPtr = bmp.GetHicon
        Try
            ' Icon.FromHandle only wraps the handle without owning it, so the clone is returned.
            ' The wrapper is disposed by Using, and the handle is freed in Finally after the clone
            ' exists.
            Using tmp As System.Drawing.Icon = Drawing.Icon.FromHandle(hIcon)
                Return CType(tmp.Clone, System.Drawing.Icon)
            End Using
        Finally
            ' DestroyIcon is in user32, which only Windows has.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
        End Try
    End Function
End Module
End Namespace
