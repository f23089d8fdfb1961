' Keeps the per-window control list of the device workspace consistent and fills each control's
' settings from its measurement database file. Controls live in the shared
' AppData.ApplicationState.ControlList and are matched to a window by windowindex.
' LoadControlConfiguration reads one channel row into the Dtb* fields and, unless told not to,
' mirrors them into the Custom* fields through the Set*IfChanged helpers, OR-ing each "changed"
' result into the caller's vData_Changed flag. The color helpers depend on LoadDisplayColors first
' writing the shared color values that they then compare against. Other routines handle ordering,
' IDs, schema fields, background, window deactivation and duplicate detection.
Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Gives every updatable control of window indicewin a unique write order, then compacts the
    ''' orders to 1..n when gaps exist. Example: IDs 4, 6, 8 with orders 0, 2, 2. Pass one sets 0 to
    ''' 4, so max=4 and conta=3. Pass two moves ID 6 to 5. ID 8 then has no match. Pass three sorts
    ''' [2,4,5] and renumbers ID 8, 4, 6 to 1, 2, 3.
    ''' </summary>
    Public Sub RenumberWindowOrder(ByVal indicewin As Integer)

        ' conta counts the updatable controls in the window; max tracks the highest order seen and
        ' is then reused as the next free order value.
        Dim conta As Integer = 0
        Dim max As Integer = 0

        For Each buf As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
            If buf.windowindex = indicewin Then
                If buf.CtrlAggiornabile Then
                    ' An unset order (0) takes the control ID as its starting position.
                    If buf.OrdineScritturaPerLogStoreEChart = 0 Then buf.OrdineScritturaPerLogStoreEChart = buf.ID
                    If max < buf.OrdineScritturaPerLogStoreEChart Then max = buf.OrdineScritturaPerLogStoreEChart
                    conta += 1
                End If
            End If
        Next


        ' Each control is compared with every other updatable control in the same window. When two
        ' share an order, the first one reached moves above the current max. By the time the
        ' second one is visited, its partner has already moved, so it keeps its value.
        For Each buf As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
            If buf.windowindex = indicewin Then
                If buf.CtrlAggiornabile Then
                    For Each buf1 As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
                        If buf1.windowindex = indicewin Then
                            If buf1.CtrlAggiornabile Then
                                If buf.ID <> buf1.ID Then
                                    If buf.OrdineScritturaPerLogStoreEChart = buf1.OrdineScritturaPerLogStoreEChart Then
                                        ' Values above max collide with nothing already assigned,
                                        ' so each bump yields a unique order.
                                        max += 1
                                        buf.OrdineScritturaPerLogStoreEChart = max
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next

        ' With n unique orders, a maximum above n means gaps exist. A maximum equal to n means the
        ' orders are already 1..n, so no compaction is needed.
        If max > conta Then
            Dim tempVet As New List(Of Integer)
            tempVet.Clear()

            For Each buf As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
                If buf.windowindex = indicewin Then
                    If buf.CtrlAggiornabile Then tempVet.Add(buf.OrdineScritturaPerLogStoreEChart)
                End If
            Next


            tempVet.Sort()

            ' Sorted position a becomes order a+1, and the control holding tempVet(a) is looked up
            ' by its current value. Every sorted value is at least a+1, and every earlier
            ' assignment is at most a, so a lookup never hits a control that was already
            ' renumbered.
            For a = 0 To tempVet.Count - 1
                For Each buf As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
                    If buf.windowindex = indicewin Then
                        If buf.CtrlAggiornabile Then
                            If buf.OrdineScritturaPerLogStoreEChart = tempVet.Item(a) Then
                                buf.OrdineScritturaPerLogStoreEChart = a + 1
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Loads one control's channel definition from its database file. Types 2, 4, 5 and 6 read it
    ''' from the Channels table into the Dtb* fields. Type 1 is skipped entirely. When
    ''' RipristinoColoriDatiStatici is False, the Dtb* values are copied into the Custom* fields.
    ''' vData_Changed is only ever OR-ed, so it accumulates changes across calls and is never
    ''' cleared here.
    ''' </summary>
    Public Sub LoadControlConfiguration(ByRef Ctrl As TalvaLor.CtrlWinClass, _
                           ByVal RipristinoColoriDatiStatici As Boolean, ByRef vData_Changed As Boolean)

        Dim NomeFileDbMis As String = ""
        Dim ElfOriented As Boolean
        Dim f_row As DataRowView()
        Dim index_var As String
        Dim l_DataTable As DataTable
        Dim l_DataView As DataView
        Dim temp_Check As String

        Select Case Ctrl.tipo
            Case 1
                Exit Sub
            Case Else
        End Select

        ' Nothing is loaded when the control has no database path or the file is absent.
        If Trim(Ctrl.DbMisCompleto_get()) = "" Then Exit Sub

        NomeFileDbMis = Ctrl.DbMisCompleto_get
        If Not System.IO.File.Exists(NomeFileDbMis) Then Exit Sub


        ' setCurrentDtb prepares the window's dataset for this file. When it returns False, the
        ' control is left untouched.
        If AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).setCurrentDtb(AppConfig.MainForm.IdxApparecchiaturaGestita, _
                                    AppConfig.MainForm.IdxSezioneGestita, NomeFileDbMis, AppConfig.MainForm.DeviceTable) Then


            ElfOriented = AppConfig.MainForm.DeviceGroups(0).ECTCommObj.DevIDVAR(Ctrl.DbMisBasePuro_get).ElfOriented
            With AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso

                Select Case Ctrl.tipo
                    Case 5 'EnumInput
                    Case Else


                        ' VB's Or is not short-circuit, so both color helpers always run even when
                        ' vData_Changed is already True. Type 5 skips the color update.
                        vData_Changed = vData_Changed Or ApplyTitleColors(AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, Ctrl)

                        vData_Changed = vData_Changed Or ApplyValueColors(AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, Ctrl)

                End Select



                temp_Check = ""
                Select Case Ctrl.tipo
                    Case 2, 4, 5, 6
                        temp_Check = "Channels"

                        ' Both branches below end with f_row holding the candidate rows for the
                        ' control. The copy step runs only when exactly one row is found.
                        l_DataTable = .Dataset.Tables(temp_Check)
                        l_DataView = AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).CurrentChannelBaseView(AppConfig.MainForm.DeviceGroups(0).ECTCommObj.DevIDVAR(Ctrl.DbMisBasePuro_get).ElfOriented)
                        ' Rows are located by factory name for ElfOriented devices and by table
                        ' address otherwise. Type 6 accepts only rows with an odd Type, and the
                        ' other types accept only rows with an even Type.
                        If ElfOriented Then
                            Dim RowFilter As String
                            If Ctrl.tipo = 6 Then
                                ' Single quotes in the name are doubled so the name stays a valid
                                ' literal in the RowFilter expression.
                                RowFilter = "FactoryName = '" + Replace(Ctrl.VarAddressAndSize.VarSource.FactoryName, "'", "''") + "' AND (Type % 2 = 1)"
                            Else
                                RowFilter = "FactoryName = '" + Replace(Ctrl.VarAddressAndSize.VarSource.FactoryName, "'", "''") + "' AND ((Type % 2 = 0))"
                            End If

                            ' The Validated and Open conditions are added only when those columns
                            ' exist, so older tables without them still match. Open rows are
                            ' required only for encrypted devices.
                            If l_DataTable.Columns.Contains("Validated") Then
                                RowFilter += " AND (Validated=true)"
                            End If


                            If l_DataTable.Columns.Contains("Open") Then
                                If .DeviceIsEncrypted Then
                                    RowFilter += " AND (Open = True)"
                                End If
                            End If

                            l_DataView.RowFilter = RowFilter

                            ' FindRows searches on the sort column, so Sort must name the same
                            ' column the key refers to.
                            l_DataView.Sort = "FactoryName"
                            f_row = l_DataView.FindRows(New Object() {Ctrl.VarAddressAndSize.VarSource.FactoryName})
                            Call CalneZa.CommonModuleAC.RiduciRigheInBaseACase2(f_row, "FactoryName", Ctrl.VarAddressAndSize.VarSource.FactoryName, ElfOriented)
                        Else
                            ' Str puts a leading space before non-negative numbers; the filter
                            ' expression parses it as a number.
                            index_var = "TabAdr =" + Str(Ctrl.VarAddressAndSize.VarSource.StaticTableIndex)

                            If l_DataTable.Columns.Contains("Open") Then
                                If .DeviceIsEncrypted Then
                                    index_var += " AND (Open = True)"
                                End If
                            End If

                            l_DataView.RowFilter = index_var

                            l_DataView.Sort = "TabAdr"
                            f_row = l_DataView.FindRows(New Object() {Str(Ctrl.VarAddressAndSize.VarSource.StaticTableIndex)})
                        End If


                        ' Zero matches, or several, leave every field unchanged.
                        If f_row.Length = 1 Then
                            ' Trim(Str(n)) drops the leading space Str adds, giving column names
                            ' such as "VarNameL0" and "DescL1". Language slots 0 and 1 are both
                            ' read.
                            Call SetStringIfChanged(Ctrl.DtbTitle(0), CType(f_row(0)("VarNameL" + Trim(Str(0))), String))
                            Call SetStringIfChanged(Ctrl.DtbTitle(1), CType(f_row(0)("VarNameL" + Trim(Str(1))), String))
                            Call SetStringIfChanged(Ctrl.DtbDescription(0), CType(f_row(0)("DescL" + Trim(Str(0))), String))
                            Call SetStringIfChanged(Ctrl.DtbDescription(1), CType(f_row(0)("DescL" + Trim(Str(1))), String))

                            ' The Dtb* setters' results are discarded, so refreshing them alone
                            ' never raises vData_Changed.
                            Call SetIntIfChanged(Ctrl.DtbChannelIndex, CType(f_row(0)("TabAdr"), Integer))


                            ' The graph limits are optional columns. A missing column or a DBNull
                            ' value keeps the previous limit.
                            If l_DataTable.Columns.Contains("MinGraph") Then
                                If Not IsDBNull(f_row(0)("MinGraph")) Then Call SetDoubleIfChanged(Ctrl.DtbLimMinimumIng, CType(f_row(0)("MinGraph"), Double))
                            End If


                            If l_DataTable.Columns.Contains("MaxGraph") Then
                                If Not IsDBNull(f_row(0)("MaxGraph")) Then Call SetDoubleIfChanged(Ctrl.DtbLimMaximumIng, CType(f_row(0)("MaxGraph"), Double))
                            End If


                            Call SetStringIfChanged(Ctrl.DtbFormat, CType(f_row(0)("Format"), String))

                            Call SetStringIfChanged(Ctrl.DtbAuxiliaryText, CType(f_row(0)("Unit"), String))

                            Dim temp_G1 As Double = 0
                            Dim temp_G2 As Double = 0
                            Dim temp_O1 As Double = 0
                            Dim temp_O2 As Double = 0

                            ' Gains and offsets are resolved through the CalibrationScalings table
                            ' via the row's Channel_ScalingID. Each starts at 0 in case the call
                            ' leaves it unset.
                            Call CalneZa.EvneZa.GetScalingParameters(f_row(0), _
                                             AppData.ApplicationState.DisplayFormStates(Ctrl.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), _
                                             "Channel_ScalingID", temp_G1, temp_O1, temp_G2, temp_O2)

                            Call SetDoubleIfChanged(Ctrl.DtbG1, temp_G1)
                            Call SetDoubleIfChanged(Ctrl.DtbG2, temp_G2)
                            Call SetDoubleIfChanged(Ctrl.DtbO1, temp_O1)
                            Call SetDoubleIfChanged(Ctrl.DtbO2, temp_O2)

                            Call SetULongIfChanged(Ctrl.DtbDatoDefaultInBinario_positivo, CType(f_row(0)("Default"), ULong))

                            ' A missing WriteDefaultValueIfDisabled column counts as False and is
                            ' stored as 0.
                            Call SetShortIfChanged(Ctrl.DtbSpedDefaultSeDisab, CalneZa.MathModule.BoolToInt01(CalneZa.DataSetUtilitiesModule.BoolFieldIfExists(f_row(0), "WriteDefaultValueIfDisabled", False)))

                            ' Type 1 is folded into 0. Then any type that IsSigned reports as
                            ' signed is stored as 256.
                            Ctrl.DtbConversionANDType = CType(f_row(0)("Type"), Integer)
                            If Ctrl.DtbConversionANDType = 1 Then Ctrl.DtbConversionANDType = 0 'Come Signed

                            If CalneZa.EvneZa.IsSigned(Ctrl.DtbConversionANDType) Then Ctrl.DtbConversionANDType = 256

                            Ctrl.CorrectionTypeDaDDBReadOnly = CType(f_row(0)("CorrectionType"), Integer)

                            ' Every step from here copies a Dtb* value into its Custom*
                            ' counterpart and records whether it changed.
                            If Not RipristinoColoriDatiStatici Then
                                ' Only SlowEnum sources have their static table index synced to
                                ' the channel index just read.
                                If Ctrl.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.SlowEnum Then
                                    vData_Changed = vData_Changed Or SetIntIfChanged(Ctrl.VarAddressAndSize.VarSource.StaticTableIndex, Ctrl.DtbChannelIndex)
                                End If

                                ' Type 4 keeps its own format.
                                If Not (Ctrl.tipo = 4) Then

                                    vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomFormat, Ctrl.DtbFormat)

                                End If


                                vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomG1, Ctrl.DtbG1)
                                vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomG2, Ctrl.DtbG2)
                                vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomO1, Ctrl.DtbO1)
                                vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomO2, Ctrl.DtbO2)

                                ' Only types 2 and 5 report limit changes. Other types get the
                                ' limits assigned silently, without affecting vData_Changed.
                                Select Case Ctrl.tipo
                                    Case 2, 5
                                        vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomLimMaximumIng, Ctrl.DtbLimMaximumIng)
                                        vData_Changed = vData_Changed Or SetDoubleIfChanged(Ctrl.CustomLimMinimumIng, Ctrl.DtbLimMinimumIng)
                                    Case Else
                                        Ctrl.CustomLimMaximumIng = Ctrl.DtbLimMaximumIng
                                        Ctrl.CustomLimMinimumIng = Ctrl.DtbLimMinimumIng
                                End Select


                                vData_Changed = vData_Changed Or SetIntIfChanged(Ctrl.CustomConversionANDType, Ctrl.DtbConversionANDType)

                                ' Title and description come from the slot for the current
                                ' language index.
                                vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomTitle, Ctrl.DtbTitle(AppData.ApplicationState.LanguageIndex))
                                vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomDescription, Ctrl.DtbDescription(AppData.ApplicationState.LanguageIndex))

                                vData_Changed = vData_Changed Or SetByteIfChanged(Ctrl.UMisEn, 1)

                                ' The potentiometer limits are converted from engineering to
                                ' binary units using the Custom gains and offsets copied just
                                ' above. These steps must therefore stay after those copies.
                                If Ctrl.tipo = 6 Then

                                    Dim byteFiltrati As Integer

                                    byteFiltrati = AppConfig.MainForm.DeviceGroups(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(Ctrl, AppConfig.MainForm.DeviceGroups(0).ECTCommObj.DevIDVAR(Ctrl.DbMisBasePuro_get).ElfOriented)
                                    vData_Changed = vData_Changed Or SetULongIfChanged(Ctrl.PotLimMinBinario_positivo, CalneZa.EvneZa.Ingtobin_X(Ctrl.DtbLimMinimumIng, Ctrl.CustomG1, Ctrl.CustomO1, Ctrl.CustomG2, Ctrl.CustomO2, byteFiltrati, CalneZa.EvneZa.IsSigned(Ctrl.CustomConversionANDType), False))
                                    vData_Changed = vData_Changed Or SetULongIfChanged(Ctrl.PotLimMaxBinario_positivo, CalneZa.EvneZa.Ingtobin_X(Ctrl.DtbLimMaximumIng, Ctrl.CustomG1, Ctrl.CustomO1, Ctrl.CustomG2, Ctrl.CustomO2, byteFiltrati, CalneZa.EvneZa.IsSigned(Ctrl.CustomConversionANDType), False))

                                    vData_Changed = vData_Changed Or SetShortIfChanged(Ctrl.CustomSpedDefaultSeDisab, Ctrl.DtbSpedDefaultSeDisab)
                                    vData_Changed = vData_Changed Or SetULongIfChanged(Ctrl.CustomDatoDefaultInBinario_positivo, Ctrl.DtbDatoDefaultInBinario_positivo)

                                End If

                                ' Within the channel types handled here, types 2, 5 and 6 take the
                                ' unit text as auxiliary text, and type 4 does not.
                                Select Case Ctrl.tipo

                                    Case 11, 2
                                        vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomAuxiliaryText, Ctrl.DtbAuxiliaryText)
                                    Case 6
                                        vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomAuxiliaryText, Ctrl.DtbAuxiliaryText)
                                    Case 5

                                        vData_Changed = vData_Changed Or SetStringIfChanged(Ctrl.CustomAuxiliaryText, Ctrl.DtbAuxiliaryText)

                                    Case 3, 4
                                    Case Else
                                End Select
                            End If

                        End If

                End Select

            End With
        Else
            ' errore
        End If

    End Sub

    ''' <summary>
    ''' Replaces the variable only when the new text differs in an ordinal, case-sensitive
    ''' comparison. It returns whether it replaced. Nothing is treated as an empty string, so a
    ''' Nothing value against "" reports no change.
    ''' </summary>
    Public Function SetStringIfChanged(ByRef variabile As String, ByVal valore As String) As Boolean
        If valore Is Nothing Then valore = ""
        Dim update As Boolean
        update = Not variabile.Equals(valore)
        If update Then variabile = valore
        Return update
    End Function

    ''' <summary>
    ''' Differences of 0.0001 or less are ignored, leaving the variable untouched. For example, 1.0
    ''' to 1.00005 returns False. Larger differences are always assigned, but they report False when
    ''' the new value is at or beyond ±Single.MaxValue. NaN fails the comparison, so it is never
    ''' assigned.
    ''' </summary>
    Public Function SetDoubleIfChanged(ByRef variabile As Double, ByVal valore As Double) As Boolean
        Dim update As Boolean
        If Math.Abs(variabile - valore) > 0.0001 Then
            variabile = valore
            If variabile > 0 Then
                If variabile >= Single.MaxValue Then
                    update = False
                Else
                    update = True
                End If
            ElseIf variabile < 0 Then
                If variabile <= -Single.MaxValue Then
                    update = False
                Else
                    update = True
                End If
            Else
                update = True
            End If
            Return update
        End If
        Return False
    End Function

    ''' <summary>
    ''' Exact comparison. It assigns and returns True only on a difference. The ULong, Short and
    ''' Byte versions below follow the same rule.
    ''' </summary>
    Public Function SetIntIfChanged(ByRef variabile As Integer, ByVal valore As Integer) As Boolean
        Dim update As Boolean
        update = Not (variabile = valore)
        If update Then variabile = valore
        Return update
    End Function

    Public Function SetULongIfChanged(ByRef variabile As ULong, ByVal valore As ULong) As Boolean
        Dim update As Boolean
        update = Not (variabile = valore)
        If update Then variabile = valore
        Return update
    End Function

    Public Function SetShortIfChanged(ByRef variabile As Short, ByVal valore As Short) As Boolean
        Dim update As Boolean
        update = Not (variabile = valore)
        If update Then variabile = valore
        Return update
    End Function

    Public Function SetByteIfChanged(ByRef variabile As Byte, ByVal valore As Byte) As Boolean
        Dim update As Boolean
        update = Not (variabile = valore)
        If update Then variabile = valore
        Return update
    End Function


    ''' <summary>
    ''' Reloads the shared colors from the dataset, then copies the title colors into the control.
    ''' It returns True if either color differed.
    ''' </summary>
    Public Function ApplyTitleColors(ByVal datasetIN As DataSet, ByRef Ctrl As TalvaLor.CtrlWinClass) As Boolean

        Dim update As Boolean = False
        LoadDisplayColors(datasetIN)

        If Not Ctrl.CustomTitleForeColor = AppData.ApplicationState.TitleForeColor Then
            Ctrl.CustomTitleForeColor = AppData.ApplicationState.TitleForeColor
            update = True
        End If

        If Not Ctrl.CustomTitleBackColor = AppData.ApplicationState.TitleBackColor Then
            Ctrl.CustomTitleBackColor = AppData.ApplicationState.TitleBackColor
            update = True
        End If

        Return update
    End Function


    ''' <summary>
    ''' Same pattern as ApplyTitleColors for the value colors. It reloads the dataset colors again,
    ''' so the two calls do not depend on each other's order.
    ''' </summary>
    Public Function ApplyValueColors(ByVal datasetIN As DataSet, ByRef Ctrl As TalvaLor.CtrlWinClass) As Boolean

        Dim update As Boolean = False
        LoadDisplayColors(datasetIN)

        If Not Ctrl.CustomValueForecolor = AppData.ApplicationState.ValueForeColor Then
            Ctrl.CustomValueForecolor = AppData.ApplicationState.ValueForeColor
            update = True
        End If

        If Not Ctrl.CustomValueBackcolor = AppData.ApplicationState.ValueBackColor Then
            Ctrl.CustomValueBackcolor = AppData.ApplicationState.ValueBackColor
            update = True
        End If

        Return update

    End Function


    ''' <summary>
    ''' Overwrites the four shared color values from the first row of the TabCan table. Any column
    ''' that is missing falls back to its default color. If a column is present, the table must have
    ''' at least one row.
    ''' </summary>
    Public Sub LoadDisplayColors(ByVal cds As DataSet)
        With cds

            If .Tables("TabCan").Columns.Contains("ColoreTestoMisure") Then AppData.ApplicationState.TitleForeColor = CInt(.Tables("TabCan").Rows(0)("ColoreTestoMisure")) Else AppData.ApplicationState.TitleForeColor = AppData.ApplicationState.DefaultTitleForeColor
            If .Tables("TabCan").Columns.Contains("ColoreSfondoMisure") Then AppData.ApplicationState.TitleBackColor = CInt(.Tables("TabCan").Rows(0)("ColoreSfondoMisure")) Else AppData.ApplicationState.TitleBackColor = AppData.ApplicationState.DefaultTitleBackColor
            If .Tables("TabCan").Columns.Contains("ColoreTestoValori") Then AppData.ApplicationState.ValueForeColor = CInt(.Tables("TabCan").Rows(0)("ColoreTestoValori")) Else AppData.ApplicationState.ValueForeColor = AppData.ApplicationState.DefaultValueForeColor
            If .Tables("TabCan").Columns.Contains("ColoreSfondoValori") Then AppData.ApplicationState.ValueBackColor = CInt(.Tables("TabCan").Rows(0)("ColoreSfondoValori")) Else AppData.ApplicationState.ValueBackColor = AppData.ApplicationState.DefaultValueBackColor

        End With

    End Sub

    ''' <summary>
    ''' The result is one more than the highest ID in the window, so an empty window yields 1. IDs
    ''' freed by removed controls are not reused below the maximum.
    ''' </summary>
    Public Function NextControlId(ByVal indicewin As Integer) As Integer
        Dim max As Integer = 0

        For Each Ctrl As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
            If Ctrl.windowindex = indicewin Then
                If Ctrl.ID > max Then max = Ctrl.ID
            End If
        Next

        Return max + 1

    End Function


    ''' <summary>
    ''' Adds any of the five graph and bit fields that table 0 lacks. Each added name goes into
    ''' dtbContrCorr. It returns True if at least one field was added. Existing fields are never
    ''' altered.
    ''' </summary>
    Public Function EnsureGraphFields(ByVal TAB_BASE_DTB_WRITABLE As DorroLio.EFITBaseNET, _
                                    ByRef dtbContrCorr As List(Of String)) As Boolean

        Dim something_changed As Boolean = False

        If Not TAB_BASE_DTB_WRITABLE.EFIDtbTableFieldExists("ControlGraphColor", 0) Then
            TAB_BASE_DTB_WRITABLE.EFIDtbTableAddField("ControlGraphColor", DorroLio.EFIDtbDataType.Longint_, 0)
            dtbContrCorr.Add("ControlGraphColor")
            something_changed = True
        End If

        If Not TAB_BASE_DTB_WRITABLE.EFIDtbTableFieldExists("LowerBound", 0) Then
            TAB_BASE_DTB_WRITABLE.EFIDtbTableAddField("LowerBound", DorroLio.EFIDtbDataType.Numeric_, 0)
            dtbContrCorr.Add("LowerBound")
            something_changed = True
        End If

        If Not TAB_BASE_DTB_WRITABLE.EFIDtbTableFieldExists("UpperBound", 0) Then
            TAB_BASE_DTB_WRITABLE.EFIDtbTableAddField("UpperBound", DorroLio.EFIDtbDataType.Numeric_, 0)
            dtbContrCorr.Add("UpperBound")
            something_changed = True
        End If


        If Not TAB_BASE_DTB_WRITABLE.EFIDtbTableFieldExists("BitSequence", 0) Then
            TAB_BASE_DTB_WRITABLE.EFIDtbTableAddField("BitSequence", DorroLio.EFIDtbDataType.TextualString_, 255)
            dtbContrCorr.Add("BitSequence")
            something_changed = True
        End If


        If Not TAB_BASE_DTB_WRITABLE.EFIDtbTableFieldExists("BitIndex", 0) Then
            TAB_BASE_DTB_WRITABLE.EFIDtbTableAddField("BitIndex", DorroLio.EFIDtbDataType.TextualString_, 255)
            dtbContrCorr.Add("BitIndex")
            something_changed = True
        End If

        Return something_changed

    End Function


    ''' <summary>
    ''' Restyles the host control. The back color is written only when it differs. The background
    ''' image is cleared when a window with the current name exists, or in tabbed mode.
    ''' </summary>
    Public Sub ApplyBackground(ByVal backgr As Image)

        If HostControl IsNot Nothing Then

            If HostControl.BackColor <> System.Drawing.Color.FromArgb(141, 171, 229) Then HostControl.BackColor = Color.FromArgb(141, 171, 229)


            ' The background image is left out whenever at least one window carries the current
            ' name.
            If CountWindowsWithCurrentName() > 0 Then 'avoid background image
                If HostControl.BackgroundImage IsNot Nothing Then HostControl.BackgroundImage = Nothing
            Else
                ' In tabbed layout mode, the image is removed and the active tab page, if one has
                ' a key, reactivates its tabbed documents.
                If AppData.ApplicationState.TabbedLayoutMode = 1 Then

                    If Not HostControl.BackgroundImage Is Nothing Then HostControl.BackgroundImage = Nothing
                    If AppEnvironment.DisplayMode.ActiveTabPageKey() <> "" Then
                        Dim uctc As MelriZa.UserControlTabContainer
                        uctc = FindPageByKey(AppEnvironment.DisplayMode.ActiveTabPageKey())
                        If uctc IsNot Nothing Then uctc.AttivaDocumentiTabbati()

                    End If
                Else
                    ' An existing image is kept even if backgr is different. Only an empty
                    ' background is filled.
                    If HostControl.BackgroundImage Is Nothing Then

                        HostControl.BackgroundImage = backgr
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' DisplayForms is indexed in parallel with DisplayFormStates. Each loaded entry's form is set
    ''' inactive.
    ''' </summary>
    Public Sub DeactivateLoadedWindows()

        Dim j As Integer

        For j = 0 To UBound(AppData.ApplicationState.DisplayFormStates)
            If AppData.ApplicationState.DisplayFormStates(j).Loaded Then
                AppData.ApplicationState.DisplayForms(j).SetActive(False)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Windows are deactivated and, for a pending action 1, the active window's controls are
    ''' refreshed. Both happen before the flags are cleared. The flags and status are reset even
    ''' when nothing was enabled.
    ''' </summary>
    Public Sub ResetPendingState()
        If IsEnabled Then
            DeactivateLoadedWindows()
            If ActiveWindowAction = 1 Then AppData.ApplicationState.DisplayForms(ActiveWindowIndex).RefreshControls(0, 0, True)
        End If
        ActiveWindowAction = 0
        IsEnabled = False
        IsDirty = False
        Call AppConfig.MainForm.UpdateStatus()
    End Sub

    ''' <summary>
    ''' Returns True when two different database paths in use map to the same base value. In that
    ''' case DuplicateControlNames is replaced by the list of those two paths. Otherwise it returns
    ''' False with the list empty.
    ''' </summary>
    Public Function FindDuplicateControlNames() As Boolean

        DuplicateControlNames.Clear()
        FindDuplicateControlNames = False

        'prima raccogliamo i dlg files presenti nei widget attivi.
        Dim listFound = New Dictionary(Of String, String)

        ' Only updatable, non-static controls in loaded windows are considered.
        For Each crtl As TalvaLor.CtrlWinClass In AppData.ApplicationState.ControlList
            If AppData.ApplicationState.DisplayFormStates(crtl.windowindex).Loaded Then
                If crtl.CtrlAggiornabile Then
                    If crtl.tipo <> DorroLio.EFIControlType.StaticData_ Then

                        ' Paths are trimmed and uppercased, so differences only in case or
                        ' surrounding spaces count as one file. Each path keeps the base value of
                        ' the first control seen with it.
                        Dim mydlg As String = Trim(UCase(crtl.DbMisCompleto_get()))
                        If Not mydlg = "" Then
                            If Not listFound.ContainsKey(mydlg) Then
                                listFound.Add(mydlg, crtl.DbMisBasePuro_get())
                            End If
                        End If
                    End If

                End If
            End If
        Next

        ' For each base value, the paths sharing it are counted. The search stops at the second
        ' match, so only the first pair found is reported.
        For Each myLP In listFound
            Dim myAlias = myLP.Value
            Dim countFound As Integer = 0
            Dim listFoundKeys As New List(Of String)
            For Each myCheck In listFound
                If (myCheck.Value = myAlias) Then
                    countFound += 1
                    listFoundKeys.Add(myCheck.Key)
                    If countFound = 2 Then
                        DuplicateControlNames = listFoundKeys
                        Return True
                    End If
                End If
            Next

        Next

    End Function

End Module
End Namespace
