' Binds one calibration window's control to a calibration variable described in a DataSet, filling
' both the control and the window's shared state from the matching rows. LoadCalibrationData first
' resolves the window's calibration type descriptor: by exact ID, then by category, and asks the
' user when several types match. It then loads the window's formula variables once and picks
' exactly one variable row, by factory name when the device is ElfOriented and by byte offset
' otherwise. The control's tipo decides what is copied next: display fields and scaling for 103
' and 110, or detached row copies for 104 and 105. Any failed lookup jumps to one exit that
' returns False and leaves behind whatever state was already written.
Imports TalvaLor, DorroLio
Imports CalneZa
Imports CalneZa.CommonModuleAC

Namespace DeviceWindows
    Partial Friend Class CalibrationLayout

        ''' <summary>
        ''' Returns True once the control and window Index are fully set up, and False on the first
        ''' failed lookup. ParCtrlWinClass is passed ByRef and changed in place. ParDt is the
        ''' variable table that rows are selected from and whose schema the detached copies take.
        ''' ParDs supplies the CalibrationTypes, CalibrationScalings, CalibrationFormulas,
        ''' Increments and CalibrationSharedAxes tables. Changes made before a failure are not
        ''' undone, so a False result can still leave a changed descriptor, device name or control.
        ''' </summary>
        Public Function LoadCalibrationData(ByVal ParFrm As System.Windows.Forms.Form, ByRef ParCtrlWinClass As CtrlWinClass, ByVal ParDt As DataTable, ByVal ParDs As DataSet, ByVal Index As Integer, ByVal ParControl As String) As Boolean
            ' An empty control name fails before any state is touched, because it is needed right
            ' away as the key into the device's variable collection.
            If ParControl = "" Then GoTo Errore
            ' The device name always comes from connection 0, looked up by ParControl. This holds
            ' even though the control's own base name is only replaced with ParControl further
            ' down.
            AppContext.AppState.CalibrationWindows(Index).Base.Devicename = AppContext2.AppContext.Connections(0).ECTCommObj.DevIDVAR(ParControl).GetDevicename()
            Dim szTitolo As String = Common.WindowManager.GetWindowHotSpotName(ParCtrlWinClass)
            ' The window's hotspot title and Index are handed to the address resolver before any
            ' lookup. The table start address read later through
            ' IndirizzoAssolutoInizioTabSelezionata is taken after this call.
            AddressResolver.AddressResolver.SelectTableAddress(Index, szTitolo)
            Dim foundrows() As DataRow
            Dim laddr As Long = 0
            ' Tries the descriptor as an exact CalibrationTypes ID first. The filter is built by
            ' plain string concatenation, so the descriptor text becomes part of the expression.
            foundrows = ParDs.Tables("CalibrationTypes").Select("ID = '" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "'")

            ' Fallback when the stored descriptor matches no type: search by the window's
            ' DescriptorCategory instead. No match fails. One match is adopted silently. Several
            ' matches open a selection dialog.
            If foundrows.Length = 0 Then
                Dim foundrows2i() As DataRow
                foundrows2i = ParDs.Tables("CalibrationTypes").Select("Category = " & AppContext.AppState.CalibrationWindows(Index).Base.DescriptorCategory.ToString)
                Dim lenfoundrows2i As Integer = foundrows2i.Length
                If lenfoundrows2i = 0 Then GoTo Errore
                If lenfoundrows2i = 1 Then
                    ' With a single candidate, its ID becomes the new descriptor.
                    ' StatoDatiModificati is set so the window records that its data changed.
                    AppContext.AppState.CalibrationWindows(Index).Base.Descriptor = foundrows2i(0)("ID")
                    foundrows = ParDs.Tables("CalibrationTypes").Select("ID = '" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "'")
                    AppContext.AppState.CalibrationWindows(Index).StatoDatiModificati = True
                ElseIf lenfoundrows2i > 1 Then
                    Dim pattocar As String
                    ' The file extension passed to the selection dialog depends on the category.
                    ' Category 2 gives .LDS, category 3 gives .CDS, and every other category,
                    ' including 0, gives .DES.
                    Select Case AppContext.AppState.CalibrationWindows(Index).Base.DescriptorCategory
                        Case 2
                            pattocar = ".LDS"
                        Case 3
                            pattocar = ".CDS"
                        Case Else
                            pattocar = ".DES"
                    End Select
                    Dim risString As String = ""
                    ' Only a DialogResult.OK result replaces the descriptor. On cancel, foundrows
                    ' stays empty and the check below makes the method return False.
                    If SelectCalibrationType(AppContext.AppState.CalibrationWindows(Index).Base.DescriptorCategory, AppContext.AppState.CalibrationWindows(Index).Base.Calibration1BasedIndex(), pattocar, "", risString, ParDs, Index, ParCtrlWinClass.VarAddressAndSize.VarSource.FactoryName, "") = Windows.Forms.DialogResult.OK Then
                        AppContext.AppState.CalibrationWindows(Index).Base.Descriptor = risString
                        foundrows = ParDs.Tables("CalibrationTypes").Select("ID = '" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "'")
                        AppContext.AppState.CalibrationWindows(Index).StatoDatiModificati = True
                    End If
                End If
            End If

            ' Reached with foundrows empty when the exact ID missed and the chosen fallback
            ' produced nothing usable.
            If foundrows.Length = 0 Then GoTo Errore

            ' This ElfOriented lookup keys on the control's base name as it was on entry.
            ' DbMisBasePuro_set replaces that name with ParControl further down, so the later
            ' ElfOriented checks can consult a different device variable.
            If AppContext2.AppContext.Connections(0).ECTCommObj.DevIDVAR(ParCtrlWinClass.DbMisBasePuro_get).ElfOriented Then
                Dim Acstringa As String
                Acstringa = CType(foundrows(0)("Address"), String)
                ' For ELF-oriented devices, laddr holds the calibration type's own start address
                ' parsed from its Address column. Otherwise it stays 0 and is never used.
                laddr = ValTollerante_EsaDecSeparatori(Acstringa)
            End If

            ' Captures the selected table's absolute start address up front. Only the non-ELF
            ' branch at the end uses it, adding the control's stored CalibrationOffset to it.
            Dim save_laddr As ULong = AppContext.AppState.CalibrationWindows(Index).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()

            ' Formula variables are loaded at most once per window. The dictionary is replaced
            ' only while FormuleCaricate is False. If the loader reports failure, the next call
            ' starts again with a fresh, empty dictionary.
            If AppContext.AppState.CalibrationWindows(Index).FormuleCaricate = False Then
                AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule = New System.Collections.Generic.Dictionary(Of String, CalibrationValueStructureAndContent)()
                ' The formula set is keyed by the descriptor as resolved above. Changing the
                ' descriptor after formulas are already loaded does not reload them.
                AppContext.AppState.CalibrationWindows(Index).FormuleCaricate = LoadCalibrationFormulas(ParFrm, AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, AppContext.AppState.CalibrationWindows(Index).Base.Descriptor)
            End If

            Dim dr() As DataRow = {}


            ' Chooses how the variable row is found: ELF-oriented devices match on FactoryName,
            ' others on the control's byte offset. Both also require the resolved
            ' CalibrationTypeID.
            If AppContext2.AppContext.Connections(0).ECTCommObj.DevIDVAR(ParCtrlWinClass.DbMisBasePuro_get).ElfOriented Then

                Dim FactoryName As String = ParCtrlWinClass.VarAddressAndSize.VarSource.FactoryName
                ' Example filter for factory name X and descriptor Y, with both optional columns
                ' present and an encrypted device: (FactoryName='X') AND (CalibrationTypeID='Y')
                ' AND (Validated=true) AND (Open = True).
                Dim selectfilter1 As String = "(FactoryName='" & FactoryName & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')"
                ' The Validated condition is added only when the variable table has that column,
                ' so older schemas without it still match.
                If ParDt.Columns.Contains("Validated") Then
                    selectfilter1 = selectfilter1 + " AND (Validated=true)"
                End If
                If ParDt.Columns.Contains("Open") Then
                    ' Open rows are required only when the device is encrypted and the column
                    ' exists. Unencrypted devices match open and closed rows alike.
                    If AppContext.AppState.CalibrationWindows(Index).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                        selectfilter1 = selectfilter1 + " AND (Open = True)"
                    End If
                End If
                dr = ParDt.Select(selectfilter1)
                ' The matched rows are passed, with the factory name, to RiduciRigheInBaseACase2
                ' before the single-row check. The non-ELF path has no such step.
                RiduciRigheInBaseACase2(dr, "FactoryName", FactoryName, True)
            Else
                Dim offset As Integer = ParCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset
                ' Example: with CalibrationOffset 104 and descriptor Y, the filter is
                ' (OffsetByte=104) AND (CalibrationTypeID='Y').
                Dim selectfilter1 As String = "(OffsetByte=" & offset & ") AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')"
                If ParDt.Columns.Contains("Open") Then
                    If AppContext.AppState.CalibrationWindows(Index).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                        selectfilter1 = selectfilter1 + " AND (Open = True)"
                    End If
                End If
                dr = ParDt.Select(selectfilter1)
            End If

            ' Exactly one variable row is required. Zero matches and duplicate matches both fail,
            ' and everything below reads dr(0).
            If dr.Length <> 1 Then GoTo Errore

            ' From here on, the control's base name is ParControl. All later ElfOriented lookups,
            ' in the tipo branches and in the address step, use it.
            ParCtrlWinClass.DbMisBasePuro_set(ParControl)

            ParCtrlWinClass.CtrlAggiornabile = True

            Dim DbMisComplete As String = ""
            Dim DbMisBase As String = ""
            Dim DbMisConv As String = ""
            ' Splits the window's full device file name into the complete, base and conversion
            ' names. The control receives all three together on the next line.
            AppContext2.AppContext.FileNameHelper.GetBaseAndCompletoFromUnknown(AppContext.AppState.CalibrationWindows(Index).Base.DeviceCompleFileName_full, DbMisComplete, DbMisBase, DbMisConv)

            ParCtrlWinClass.DbMis_set(DbMisComplete, DbMisBase, DbMisConv)

            ' Only tipo 103, 110, 104 and 105 get type-specific setup. Any other tipo skips
            ' straight to the address step and still returns True.
            Select Case ParCtrlWinClass.tipo

                Case 103, 110
                    ' The conversion flags are rebuilt from zero, not or-ed into an old value.
                    ' Example: Signed = True and Type = 50 gives 0 Or 256 Or 1024 = 1280. Signed =
                    ' False and Type = 3 gives 0.
                    ParCtrlWinClass.DtbConversionANDType = 0
                    If CType(dr(0).Item("Signed"), Boolean) Then
                        ParCtrlWinClass.DtbConversionANDType = ParCtrlWinClass.DtbConversionANDType Or 256
                    End If

                    Select Case CType(dr(0).Item("Type"), Integer)
                        Case 6, 50
                            ParCtrlWinClass.DtbConversionANDType = ParCtrlWinClass.DtbConversionANDType Or 1024
                    End Select

                    ' ELFVarType is optional in the schema. When the column is missing, the
                    ' control gets 0.
                    If dr(0).Table.Columns.Contains("ELFVarType") Then
                        ParCtrlWinClass.DtbELFVarType = CType(dr(0).Item("ELFVarType"), Byte)
                    Else
                        ParCtrlWinClass.DtbELFVarType = 0
                    End If
                    ' Every Dtb value read from the database is mirrored into its Custom
                    ' counterpart, so the control starts with its customised settings equal to the
                    ' stored ones.
                    ParCtrlWinClass.CustomConversionANDType = ParCtrlWinClass.DtbConversionANDType

                    ' Titles and descriptions are read for language indices 0 and 1 only, from
                    ' columns VarNameL0/DescL0 and VarNameL1/DescL1. The Custom text picks one of
                    ' these by mglLinguaBase.
                    ParCtrlWinClass.DtbTitle(0) = CType(dr(0).Item("VarNameL" & Trim(Str(0))), String)
                    ParCtrlWinClass.DtbDescription(0) = CType(dr(0).Item("DescL" & Trim(Str(0))), String)

                    ParCtrlWinClass.DtbTitle(1) = CType(dr(0).Item("VarNameL" & Trim(Str(1))), String)
                    ParCtrlWinClass.DtbDescription(1) = CType(dr(0).Item("DescL" & Trim(Str(1))), String)

                    ParCtrlWinClass.CustomTitle = ParCtrlWinClass.DtbTitle(AppContext.AppState.mglLinguaBase)
                    ParCtrlWinClass.CustomDescription = ParCtrlWinClass.DtbDescription(AppContext.AppState.mglLinguaBase)

                    ParCtrlWinClass.DtbFormat = CType(dr(0).Item("Var_Format"), String)
                    ParCtrlWinClass.CustomFormat = ParCtrlWinClass.DtbFormat

                    Dim foundrows1() As DataRow
                    ' Use the Select method to find all rows matching the filter.
                    foundrows1 = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(dr(0).Item("Var_ScalingID"), String) & "')")
                    If foundrows1.Length > 0 Then
                        ParCtrlWinClass.DtbG1 = CType(foundrows1(0).Item("G1"), Double)
                        ParCtrlWinClass.CustomG1 = ParCtrlWinClass.DtbG1
                        ParCtrlWinClass.DtbO1 = CType(foundrows1(0).Item("O1"), Double)
                        ParCtrlWinClass.CustomO1 = ParCtrlWinClass.DtbO1
                        ParCtrlWinClass.DtbG2 = CType(foundrows1(0).Item("G2"), Double)
                        ParCtrlWinClass.CustomG2 = ParCtrlWinClass.DtbG2
                        ParCtrlWinClass.DtbO2 = CType(foundrows1(0).Item("O2"), Double)
                        ParCtrlWinClass.CustomO2 = ParCtrlWinClass.DtbO2
                    End If


                    ' A formula overrides the plain scaling only when exactly one formula row
                    ' matches both the variable's formula ID and the descriptor. Zero or several
                    ' matches keep the scaling values just copied.
                    If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                        Dim gsfoundrowsf() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(dr(0).Item("Var_FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                        If gsfoundrowsf.Length = 1 Then
                            ' GetFormulaScaling receives the formula text, the window's formula
                            ' variables, the single-value byte width and the signedness from the
                            ' conversion flags. It is handed the control's Dtb gain and offset
                            ' properties as its last four arguments.
                            GetFormulaScaling(CType(gsfoundrowsf(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(dr(0).Item("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, ParCtrlWinClass.DtbG1, ParCtrlWinClass.DtbO1, ParCtrlWinClass.DtbG2, ParCtrlWinClass.DtbO2)
                            ' The Custom gains and offsets are copied again from the Dtb ones
                            ' after the formula call, so both sets stay equal.
                            ParCtrlWinClass.CustomG1 = ParCtrlWinClass.DtbG1
                            ParCtrlWinClass.CustomO1 = ParCtrlWinClass.DtbO1
                            ParCtrlWinClass.CustomG2 = ParCtrlWinClass.DtbG2
                            ParCtrlWinClass.CustomO2 = ParCtrlWinClass.DtbO2
                        End If
                    End If

                    ' The editing limits come straight from Var_MinEdit and Var_MaxEdit, and the
                    ' Custom limits start equal to them.
                    ParCtrlWinClass.DtbLimMinimumIng = CType(dr(0).Item("Var_MinEdit"), Double)
                    ParCtrlWinClass.CustomLimMinimumIng = ParCtrlWinClass.DtbLimMinimumIng


                    ParCtrlWinClass.DtbLimMaximumIng = CType(dr(0).Item("Var_MaxEdit"), Double)
                    ParCtrlWinClass.CustomLimMaximumIng = ParCtrlWinClass.DtbLimMaximumIng


                    ' NByte is always stored on the control. Only ELF-oriented devices also write
                    ' it as the main variable's designed and custom size in the variable source.
                    ParCtrlWinClass.DtbNByte = CType(dr(0).Item("NByte"), Integer)
                    If AppContext2.AppContext.Connections(0).ECTCommObj.DevIDVAR(ParCtrlWinClass.DbMisBasePuro_get).ElfOriented Then
                        ParCtrlWinClass.VarAddressAndSize.VarSource.VariableDesignedSize(AppContext.AppState.MainVariable) = ParCtrlWinClass.DtbNByte
                        ParCtrlWinClass.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) = ParCtrlWinClass.DtbNByte
                    End If

                    ParCtrlWinClass.DtbAuxiliaryText = CType(dr(0).Item("Var_Unit"), String)
                    ParCtrlWinClass.CustomAuxiliaryText = ParCtrlWinClass.DtbAuxiliaryText

                    ' The display colours, title position, unit-text position and font are reset
                    ' to application defaults, not read from the row.
                    ParCtrlWinClass.CustomTitleForeColor = AppContext.AppState.DefaultTitleForeColor
                    ParCtrlWinClass.CustomTitleBackColor = AppContext.AppState.DefaultTitleBackColor
                    ParCtrlWinClass.CustomValueForecolor = AppContext.AppState.DefaultValueForeColor
                    ParCtrlWinClass.CustomValueBackcolor = AppContext.AppState.DefaultValueBackColor

                    ParCtrlWinClass.CustomTitlePosition = 1
                    ParCtrlWinClass.CustomAuxiliaryTextPosition = 1
                    ParCtrlWinClass.Fonte = AppContext.AppState.DefaultFont

                Case 104

                    ' Titles and descriptions are filled the same way as for tipo 103 and 110.
                    ' This branch sets no conversion flags, limits or sizes on the control.
                    ParCtrlWinClass.DtbTitle(0) = CType(dr(0).Item("VarNameL" & Trim(Str(0))), String)
                    ParCtrlWinClass.DtbDescription(0) = CType(dr(0).Item("DescL" & Trim(Str(0))), String)

                    ParCtrlWinClass.DtbTitle(1) = CType(dr(0).Item("VarNameL" & Trim(Str(1))), String)
                    ParCtrlWinClass.DtbDescription(1) = CType(dr(0).Item("DescL" & Trim(Str(1))), String)

                    ParCtrlWinClass.CustomTitle = ParCtrlWinClass.DtbTitle(AppContext.AppState.mglLinguaBase)
                    ParCtrlWinClass.CustomDescription = ParCtrlWinClass.DtbDescription(AppContext.AppState.mglLinguaBase)

                    'Datarow valori
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow = ParDt.NewRow()
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.ItemArray = dr(0).ItemArray.Clone()

                    ' Types 62, 64 and 67 take their breakpoint definition from the
                    ' CalibrationSharedAxes table. Other types read it from the variable row
                    ' itself.
                    Select Case CType(dr(0).Item("Type"), Integer)
                        Case 62, 64, 67
                            AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased = True
                        Case Else
                            AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased = False
                    End Select

                    ' Types 72 and 74 mark VirtualBP. For these, no breakpoint scaling or formula
                    ' rows are built below.
                    Select Case CType(dr(0).Item("Type"), Integer)
                        Case 72, 74
                            AppContext.AppState.CalibrationWindows(Index).VirtualBP = True
                        Case Else
                            AppContext.AppState.CalibrationWindows(Index).VirtualBP = False
                    End Select

                    Dim foundrows1() As DataRow
                    ' No length check guards this lookup: the next lines read foundrows1(0), so a
                    ' missing scaling ID raises an exception instead of returning False.
                    foundrows1 = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(dr(0).Item("Var_ScalingID"), String) & "')")

                    'Datarow scaling
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow = ParDs.Tables("CalibrationScalings").NewRow()
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.ItemArray = foundrows1(0).ItemArray.Clone()

                    If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                        Dim gsfoundrowsf() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(dr(0).Item("Var_FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                        If gsfoundrowsf.Length = 1 Then
                            'Datarow Formula 
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormulaVDataRow = ParDs.Tables("CalibrationFormulas").NewRow()
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormulaVDataRow.ItemArray = gsfoundrowsf(0).ItemArray.Clone()
                            Dim scalG1 As Double, scalO1 As Double, scalG2 As Double, scalO2 As Double
                            ' The byte width comes from the copied values row, and the signedness
                            ' from the control's CustomConversionANDType as it stands on entry,
                            ' since this branch never rebuilds it.
                            GetFormulaScaling(CType(gsfoundrowsf(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, scalG1, scalO1, scalG2, scalO2)

                            If Not (AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow Is Nothing) Then
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("G1") = scalG1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("O1") = scalO1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("G2") = scalG2
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("O2") = scalO2
                            End If
                        End If
                    End If


                    If ParDt.DataSet.Tables.Contains("Increments") Then
                        ' An increment row is copied only when the variable names a non-empty
                        ' Var_IncrementID that matches exactly one Increments row. Otherwise the
                        ' window's increment row is left as it was.
                        If StringaNonNull(dr(0).Item("Var_IncrementID")) <> "" Then
                        Dim gsfoundrowsi() As DataRow = ParDs.Tables("Increments").Select("(ID='" & CType(dr(0).Item("Var_IncrementID"), String) & "')")
                        If gsfoundrowsi.Length = 1 Then
                            'Datarow Increment
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementIncrementVDataRow = ParDs.Tables("Increments").NewRow()
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementIncrementVDataRow.ItemArray = gsfoundrowsi(0).ItemArray.Clone()
                        End If
                        End If
                    End If

                    ' The first breakpoint's columns share this prefix. Example: the scaling
                    ' lookup below reads column BreakPoint1_ScalingID, and the shared-axes lookup
                    ' reads BreakPoint1_FactoryName.
                    Dim snBpFieldPrefix As String = "BreakPoint1_"

                    If AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased Then

                        'Datarow BreakPoint1
                        Dim foundrowsBreakPoint() As DataRow = {}

                        'Copio la configurazione presente su db x la variabile selezionata
                        foundrowsBreakPoint = ParDs.Tables("CalibrationSharedAxes").Select("FactoryName='" & CType(dr(0).Item(snBpFieldPrefix & "FactoryName"), String) & "'")
                        If foundrowsBreakPoint.Length = 0 Then GoTo Errore
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow = ParDt.NewRow()
                        ' Only the columns present in both rows are copied. The new row keeps
                        ' ParDt's schema, so the prefixed column names used below work for both
                        ' branches.
                        CopyMatchingColumns(foundrowsBreakPoint(0), AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow)

                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix = snBpFieldPrefix
                    Else
                        'Datarow valori
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow = ParDt.NewRow()
                        ' Without shared axes, the breakpoint data lives in the variable row
                        ' itself, so the breakpoint row is another detached clone of the values
                        ' row.
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.ItemArray = AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.ItemArray.Clone()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix = snBpFieldPrefix
                    End If

                    If Not AppContext.AppState.CalibrationWindows(Index).VirtualBP Then

                        'Datarow Scaling BreakPoint1
                        Dim foundrows1Bp1() As DataRow = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix & "ScalingID"), String) & "')")
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow = ParDs.Tables("CalibrationScalings").NewRow()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.ItemArray = foundrows1Bp1(0).ItemArray.Clone()

                        If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                            Dim gsfoundrowsfBp1() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix & "FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                            If gsfoundrowsfBp1.Length = 1 Then
                                'Datarow Formula BreakPoint1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula1DataRow = ParDs.Tables("CalibrationFormulas").NewRow()
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula1DataRow.ItemArray = gsfoundrowsfBp1(0).ItemArray.Clone()
                                Dim scalG1 As Double, scalO1 As Double, scalG2 As Double, scalO2 As Double
                                ' NByteSingleValue is read without the prefix. In the shared-axes
                                ' case it is the value that CopyMatchingColumns brought over from
                                ' the axis row.
                                GetFormulaScaling(CType(gsfoundrowsfBp1(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, scalG1, scalO1, scalG2, scalO2)

                                If Not (AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow Is Nothing) Then
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("G1") = scalG1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("O1") = scalO1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("G2") = scalG2
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("O2") = scalO2
                                End If

                            End If
                        End If
                    End If
                Case 105

                    ' Tipo 105 repeats the tipo 104 setup with its own type codes and then builds
                    ' a second breakpoint with its own scaling and formula rows.
                    ParCtrlWinClass.DtbTitle(0) = CType(dr(0).Item("VarNameL" & Trim(Str(0))), String)
                    ParCtrlWinClass.DtbDescription(0) = CType(dr(0).Item("DescL" & Trim(Str(0))), String)

                    ParCtrlWinClass.DtbTitle(1) = CType(dr(0).Item("VarNameL" & Trim(Str(1))), String)
                    ParCtrlWinClass.DtbDescription(1) = CType(dr(0).Item("DescL" & Trim(Str(1))), String)

                    ParCtrlWinClass.CustomTitle = ParCtrlWinClass.DtbTitle(AppContext.AppState.mglLinguaBase)
                    ParCtrlWinClass.CustomDescription = ParCtrlWinClass.DtbDescription(AppContext.AppState.mglLinguaBase)


                    'Datarow valori
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow = ParDt.NewRow()
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.ItemArray = dr(0).ItemArray.Clone()

                    ' Types 63, 65 and 68 use shared axes for both breakpoints.
                    Select Case CType(dr(0).Item("Type"), Integer)
                        Case 63, 65, 68
                            AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased = True
                        Case Else
                            AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased = False
                    End Select

                    ' Types 73 and 75 mark VirtualBP. For these, the scaling and formula steps of
                    ' both breakpoints are skipped.
                    Select Case CType(dr(0).Item("Type"), Integer)
                        Case 73, 75
                            AppContext.AppState.CalibrationWindows(Index).VirtualBP = True
                        Case Else
                            AppContext.AppState.CalibrationWindows(Index).VirtualBP = False
                    End Select

                    Dim foundrows1() As DataRow = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(dr(0).Item("Var_ScalingID"), String) & "')")

                    'Datarow scaling
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow = ParDs.Tables("CalibrationScalings").NewRow()
                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.ItemArray = foundrows1(0).ItemArray.Clone()

                    If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                        Dim gsfoundrowsf() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(dr(0).Item("Var_FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                        If gsfoundrowsf.Length = 1 Then

                            'Datarow Formula 
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormulaVDataRow = ParDs.Tables("CalibrationFormulas").NewRow()
                            AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormulaVDataRow.ItemArray = gsfoundrowsf(0).ItemArray.Clone()
                            Dim scalG1 As Double, scalO1 As Double, scalG2 As Double, scalO2 As Double
                            GetFormulaScaling(CType(gsfoundrowsf(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, scalG1, scalO1, scalG2, scalO2)

                            If Not (AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow Is Nothing) Then
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("G1") = scalG1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("O1") = scalO1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("G2") = scalG2
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScalingVDataRow.Item("O2") = scalO2
                            End If

                        End If
                    End If

                    If ParDt.DataSet.Tables.Contains("Increments") Then
                        If StringaNonNull(dr(0).Item("Var_IncrementID")) <> "" Then
                            Dim gsfoundrowsi() As DataRow = ParDs.Tables("Increments").Select("(ID='" & CType(dr(0).Item("Var_IncrementID"), String) & "')")
                            If gsfoundrowsi.Length = 1 Then
                                'Datarow Increment
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementIncrementVDataRow = ParDs.Tables("Increments").NewRow()
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementIncrementVDataRow.ItemArray = gsfoundrowsi(0).ItemArray.Clone()
                            End If
                        End If
                    End If


                    If AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased Then
                        'Datarow BreakPoint1
                        Dim foundrowsBreakPoint() As DataRow = {}
                        ' The first breakpoint follows the same rules as in tipo 104, written here
                        ' with the literal BreakPoint1_ column names.
                        foundrowsBreakPoint = ParDs.Tables("CalibrationSharedAxes").Select("FactoryName='" & CType(dr(0).Item("BreakPoint1_FactoryName"), String) & "'")
                        If foundrowsBreakPoint.Length = 0 Then GoTo Errore
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow = ParDt.NewRow()
                        CopyMatchingColumns(foundrowsBreakPoint(0), AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow)
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                    Else
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow = ParDt.NewRow()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.ItemArray = AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.ItemArray.Clone()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                    End If

                    If Not AppContext.AppState.CalibrationWindows(Index).VirtualBP Then
                        'Datarow Scaling BreakPoint1
                        Dim foundrows1Bp1() As DataRow = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix & "ScalingID"), String) & "')")
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow = ParDs.Tables("CalibrationScalings").NewRow()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.ItemArray = foundrows1Bp1(0).ItemArray.Clone()

                        If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                            Dim gsfoundrowsfBp1() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1Prefix & "FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                            If gsfoundrowsfBp1.Length = 1 Then
                                'Datarow Formula BreakPoint1
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula1DataRow = ParDs.Tables("CalibrationFormulas").NewRow()
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula1DataRow.ItemArray = gsfoundrowsfBp1(0).ItemArray.Clone()
                                Dim scalG1 As Double, scalO1 As Double, scalG2 As Double, scalO2 As Double
                                GetFormulaScaling(CType(gsfoundrowsfBp1(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp1DataRow("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, scalG1, scalO1, scalG2, scalO2)

                                If Not (AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow Is Nothing) Then
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("G1") = scalG1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("O1") = scalO1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("G2") = scalG2
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling1DataRow.Item("O2") = scalO2
                                End If

                            End If
                        End If
                    End If

                    ' The second breakpoint is looked up by BreakPoint2_FactoryName. In the
                    ' shared-axes branch its prefix is set to BreakPoint1_, the same as the first
                    ' breakpoint's, while the direct branch uses BreakPoint2_. The ScalingID and
                    ' FormulaID column names below are built from this prefix.
                    If AppContext.AppState.CalibrationWindows(Index).CalibrationSharedAxesBased Then
                        Dim foundrowsBreakPoint() As DataRow = {}
                        foundrowsBreakPoint = ParDs.Tables("CalibrationSharedAxes").Select("FactoryName='" & CType(dr(0).Item("BreakPoint2_FactoryName"), String) & "'")
                        If foundrowsBreakPoint.Length = 0 Then GoTo Errore
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow = ParDt.NewRow()
                        CopyMatchingColumns(foundrowsBreakPoint(0), AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow)
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2Prefix = "BreakPoint1_"
                    Else
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow = ParDt.NewRow()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow.ItemArray = AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementValuesDataRow.ItemArray.Clone()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2Prefix = "BreakPoint2_"
                    End If


                    If Not AppContext.AppState.CalibrationWindows(Index).VirtualBP Then
                        ' The scaling ID is read from the second breakpoint row through its
                        ' prefix. Example: with BreakPoint2_ the column is BreakPoint2_ScalingID.
                        Dim foundrows1Bp2() As DataRow = ParDs.Tables("CalibrationScalings").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2Prefix & "ScalingID"), String) & "')")

                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow = ParDs.Tables("CalibrationScalings").NewRow()
                        AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow.ItemArray = foundrows1Bp2(0).ItemArray.Clone()
                        If ParDt.DataSet.Tables.Contains("CalibrationFormulas") Then
                            Dim gsfoundrowsfBp2() As DataRow = ParDs.Tables("CalibrationFormulas").Select("(ID='" & CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow.Item(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2Prefix & "FormulaID"), String) & "') AND (CalibrationTypeID='" & AppContext.AppState.CalibrationWindows(Index).Base.Descriptor & "')")
                            If gsfoundrowsfBp2.Length = 1 Then
                                'Datarow  BreakPoint2
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula2DataRow = ParDs.Tables("CalibrationFormulas").NewRow()
                                AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementFormula2DataRow.ItemArray = gsfoundrowsfBp2(0).ItemArray.Clone()
                                'datarow formula calcolata
                                Dim scalG1 As Double, scalO1 As Double, scalG2 As Double, scalO2 As Double
                                ' The computed gains and offsets go only into the detached
                                ' second-breakpoint scaling row. The dataset row stays unchanged.
                                GetFormulaScaling(CType(gsfoundrowsfBp2(0).Item("Formula"), String), AppContext.AppState.CalibrationWindows(Index).ListaVariabiliFormule, CType(AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementBp2DataRow("NByteSingleValue"), Integer), IsSigned(ParCtrlWinClass.CustomConversionANDType), Nothing, Nothing, scalG1, scalO1, scalG2, scalO2)

                                If Not (AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow Is Nothing) Then
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow.Item("G1") = scalG1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow.Item("O1") = scalO1
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow.Item("G2") = scalG2
                                    AppContext.AppState.CalibrationWindows(Index).CalibrationArrayElementScaling2DataRow.Item("O2") = scalO2
                                End If

                            End If

                        End If

                    End If

            End Select


            ' Sets the main variable's address. ELF-oriented devices take the absolute address
            ' from the variable row and store its distance from the type start as
            ' CalibrationOffset. Example: parsed addresses 4200 and laddr 4096 give offset 104 and
            ' address 4200.
            If AppContext2.AppContext.Connections(0).ECTCommObj.DevIDVAR(ParCtrlWinClass.DbMisBasePuro_get).ElfOriented Then

                ParCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset = CULng(ValTollerante_EsaDecSeparatori(CType(dr(0).Item("Address"), String))) - laddr
                ParCtrlWinClass.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).SetAddress(CULng(ValTollerante_EsaDecSeparatori(CType(dr(0).Item("Address"), String))))
            Else
                ' Devices that are not ELF-oriented derive the address from the table start
                ' captured earlier plus the control's existing offset. Example: 8192 + 104 = 8296.
                ParCtrlWinClass.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).SetAddress(CULng(save_laddr + ParCtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset))
            End If


            ' The unit flag is set to 1 on every successful load, whatever the tipo.
            ParCtrlWinClass.UMisEn = 1

            Return True


' The single failure exit. Nothing written before the jump is rolled back.
Errore:
            Return False
        End Function

    End Class
End Namespace
