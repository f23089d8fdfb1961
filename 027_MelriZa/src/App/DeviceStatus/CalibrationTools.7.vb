' Writes the state of one display window into a window-configuration database file, creating the
' file from the empty template when it is missing and optionally setting a password on it first.
' ExportWindowConfig fills the first WinCfgInfo record with geometry, settings for the current
' mode and the logging flag. It then empties the per-control table (WinCfg in the two display
' modes, CalibrationItems in calibration mode) and refills it with one record per updatable
' control in ControlCache. All window state is read from the shared MelriZaCommonModule
' collections indexed by windowIndex and from AppContext. After saving and disposing the database,
' the optional window image is passed to SaveJpegImage together with the database path.
Imports CalneZa.EvneZa
Imports CalneZa.BriraLix
Imports CalneZa.StringModule
Imports DorroLio
Imports MelriZaCommon

Namespace App.DeviceStatus
Partial Module CalibrationTools

    ''' <summary>
    ''' loggingUnchanged is only ever set to False here, never to True, so the caller must set it to
    ''' True beforehand and can then call this for several windows to learn whether any Loggable
    ''' value changed. Returning early, or a failed open, leaves it as it was.
    ''' </summary>
    Private Sub ExportWindowConfig(ByVal windowIndex As Integer, ByVal databasePath As String, ByVal protectDatabase As Boolean, ByVal windowImage As System.Drawing.Bitmap, ByRef loggingUnchanged As Boolean)
        Dim openFlag As Boolean = False
        Dim db_kbd As String
        ' A missing target is first created from the empty window template; if that creation fails
        ' the method returns silently without writing anything or saving the image.
        If Not System.IO.File.Exists(databasePath) Then
            If Not ActiveWindowProvider.CreateDatabaseFromTemplate(AppContext.AppContext.EmptyWindowDatabaseFile, databasePath, True) Then Return
        End If

        Dim attuale As Integer
        Dim numut As Integer
        Dim passo As Integer

        ' The password is set on the file before it is opened below, so the open call works on a
        ' file that already carries the new password.
        If protectDatabase Then

            Dim b64 As Byte() = cooler()
            ' GetString reads exactly the first 100 bytes, so the array returned by cooler must
            ' hold at least 100 bytes or an ArgumentException is thrown. The result then passes
            ' through PULISCI_STRINGA before it is used as the password.
            db_kbd = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(b64, 0, 100), False)

            SetDatabaseNewPassword(databasePath, db_kbd)
        Else
            db_kbd = ""
        End If



        'apertura del database di destinazione
        Dim d_lm As New DorroLio.EFITBaseNET
        Dim ritorno As Boolean
        ' Every write below depends on this open succeeding; when ritorno is False the whole body
        ' is skipped, including the image save at the end.
        ritorno = EFIDbModule.EFIDbOpen(d_lm, databasePath, openFlag, "", False, False)

        If ritorno Then
            ' There is no Catch, so any exception raised while writing still reaches the caller,
            ' and the Finally block disposes the database handle first.
            Try

            Dim numrec As Integer = 0
            Dim ATTIVA As Boolean = True
            ' Window-level settings live in the first record of WinCfgInfo; MoveFirst positions
            ' the pointer on that record before any field is read or written.
            d_lm.EFIDtbSetActiveTable("WinCfgInfo", numrec, ATTIVA)
            d_lm.EFIDtbTableRecordsMoveFirst()

            ' Geometry is written only for a normal window, so a minimized or maximized window
            ' keeps whatever position and size the file already held. Each value is multiplied by
            ' the app scale factor, for example a top of 100 with ScaleY 1.25 is stored as "125".
            If MelriZaCommonModule.ItemControllers(windowIndex).GetWindowState() = FormWindowState.Normal Then
                d_lm.EFIDtbTableRecordSet("Top") = CStr(MelriZaCommonModule.ItemControllers(windowIndex).GetChildTop() * AppContext.AppContext.ScaleY)
                d_lm.EFIDtbTableRecordSet("Left") = CStr(MelriZaCommonModule.ItemControllers(windowIndex).GetChildLeft() * AppContext.AppContext.ScaleX)
                d_lm.EFIDtbTableRecordSet("Width") = CStr(MelriZaCommonModule.ItemControllers(windowIndex).GetChildWidth() * AppContext.AppContext.ScaleX)
                d_lm.EFIDtbTableRecordSet("Height") = CStr(MelriZaCommonModule.ItemControllers(windowIndex).GetChildHeight() * AppContext.AppContext.ScaleY)
            End If

            ' WinState is always written as 0, whatever the window state was, and the version
            ' field is always set to 2.
            d_lm.EFIDtbTableRecordSet("WinState") = CStr(0)
            d_lm.EFIDtbTableRecordSet("EctDtbVersion") = CStr(2)


            ' Each optional field below is written only if its column already exists, and only
            ' when the stored value differs from the current one, compared numerically through
            ' Val.
            Select Case MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    'gestione dati associati allo strip chart
                    If d_lm.EFIDtbTableFieldExists("StripChartVisible") Then
                        ' StripChartVisible stores the display mode value itself, so the two
                        ' display modes store different numbers here.
                        If Val(d_lm.EFIDtbTableRecordSet("StripChartVisible")) <> MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione Then d_lm.EFIDtbTableRecordSet("StripChartVisible") = CStr(MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione)
                    End If
                    ' Track count, interval and legend docking apply only to the strip-chart mode;
                    ' the smoothing level further down is written in both display modes.
                    If MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                        If d_lm.EFIDtbTableFieldExists("StripChartTracks") Then
                            If Val(d_lm.EFIDtbTableRecordSet("StripChartTracks")) <> MelriZaCommonModule.FormStates(windowIndex).Multiple_Track_Count Then d_lm.EFIDtbTableRecordSet("StripChartTracks") = CStr(MelriZaCommonModule.FormStates(windowIndex).Multiple_Track_Count)
                        End If
                        If d_lm.EFIDtbTableFieldExists("StripChartInterval") Then
                            If Val(d_lm.EFIDtbTableRecordSet("StripChartInterval")) <> MelriZaCommonModule.FormStates(windowIndex).ChartSecondInterval Then d_lm.EFIDtbTableRecordSet("StripChartInterval") = CStr(MelriZaCommonModule.FormStates(windowIndex).ChartSecondInterval)
                        End If
                        If d_lm.EFIDtbTableFieldExists("StripChartLegendDockMode") Then
                            If Val(d_lm.EFIDtbTableRecordSet("StripChartLegendDockMode")) <> MelriZaCommonModule.FormStates(windowIndex).ChartLegendDockMode Then d_lm.EFIDtbTableRecordSet("StripChartLegendDockMode") = CStr(MelriZaCommonModule.FormStates(windowIndex).ChartLegendDockMode)
                        End If
                    End If

                    If d_lm.EFIDtbTableFieldExists("StripChartSmoothingLevel") Then
                        If Val(d_lm.EFIDtbTableRecordSet("StripChartSmoothingLevel")) <> MelriZaCommonModule.FormStates(windowIndex).SmoothingLevel Then d_lm.EFIDtbTableRecordSet("StripChartSmoothingLevel") = CStr(MelriZaCommonModule.FormStates(windowIndex).SmoothingLevel)
                    End If

                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    If d_lm.EFIDtbTableFieldExists("Device") Then
                        ' Device and Descriptor are compared as strings, whereas the remaining
                        ' calibration fields are compared as numbers through Val.
                        If d_lm.EFIDtbTableRecordSet("Device") <> MelriZaCommonModule.FormStates(windowIndex).Base.DeviceShortName_base Then d_lm.EFIDtbTableRecordSet("Device") = MelriZaCommonModule.FormStates(windowIndex).Base.DeviceShortName_base
                    End If
                    If d_lm.EFIDtbTableFieldExists("Descriptor") Then
                        If d_lm.EFIDtbTableRecordSet("Descriptor") <> MelriZaCommonModule.FormStates(windowIndex).Base.Descriptor Then d_lm.EFIDtbTableRecordSet("Descriptor") = MelriZaCommonModule.FormStates(windowIndex).Base.Descriptor
                    End If
                    If d_lm.EFIDtbTableFieldExists("List") Then
                        If Val(d_lm.EFIDtbTableRecordSet("List")) <> MelriZaCommonModule.FormStates(windowIndex).CalibrationListType Then d_lm.EFIDtbTableRecordSet("List") = CStr(MelriZaCommonModule.FormStates(windowIndex).CalibrationListType)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CalibrationNumber") Then
                        ' The form state keeps a 1-based calibration index while the file stores
                        ' it 0-based, so an index of 3 is written as "2".
                        If Val(d_lm.EFIDtbTableRecordSet("CalibrationNumber")) <> MelriZaCommonModule.FormStates(windowIndex).Base.Calibration1BasedIndex - 1 Then d_lm.EFIDtbTableRecordSet("CalibrationNumber") = CStr(MelriZaCommonModule.FormStates(windowIndex).Base.Calibration1BasedIndex - 1)
                    End If
                    If d_lm.EFIDtbTableFieldExists("Category") Then
                        If Val(d_lm.EFIDtbTableRecordSet("Category")) <> MelriZaCommonModule.FormStates(windowIndex).Base.DescriptorCategory Then d_lm.EFIDtbTableRecordSet("Category") = CStr(MelriZaCommonModule.FormStates(windowIndex).Base.DescriptorCategory)
                    End If
                    ' Unlike the fields above, SmoothingLevel is created when it is missing, so
                    ' files without that column gain it here and receive the current value
                    ' straight away.
                    If Not d_lm.EFIDtbTableFieldExists("SmoothingLevel") Then
                        d_lm.EFIDtbTableAddField("SmoothingLevel", 3, 0)
                        d_lm.EFIDtbTableRecordSet("SmoothingLevel") = CStr(MelriZaCommonModule.FormStates(windowIndex).SmoothingLevel)
                    Else
                        If Val(d_lm.EFIDtbTableRecordSet("SmoothingLevel")) <> MelriZaCommonModule.FormStates(windowIndex).SmoothingLevel Then d_lm.EFIDtbTableRecordSet("SmoothingLevel") = CStr(MelriZaCommonModule.FormStates(windowIndex).SmoothingLevel)
                    End If
            End Select


            ' The column is created when missing; LogEnable is stored through CInt, so True
            ' becomes "-1" and False "0", with Trim removing the leading space that Str adds. Only
            ' an actual change clears loggingUnchanged.
            If Not d_lm.EFIDtbTableFieldExists("Loggable") Then d_lm.EFIDtbTableAddField("Loggable", 1, 0)
            If d_lm.EFIDtbTableRecordSet("Loggable") <> Trim(Str(CInt(MelriZaCommonModule.FormStates(windowIndex).LogEnable))) Then
                d_lm.EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(MelriZaCommonModule.FormStates(windowIndex).LogEnable)))
                loggingUnchanged = False
            End If

            ' The active table changes from WinCfgInfo to the per-control table here; every record
            ' operation from now on applies to that table. For any other mode no switch happens
            ' and WinCfgInfo stays active.
            Select Case MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    Dim gp_b As Boolean = False
                    d_lm.EFIDtbSetActiveTable("WinCfg", 0, gp_b)
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    Dim gp_b As Boolean = False
                    d_lm.EFIDtbSetActiveTable("CalibrationItems", 0, gp_b)
            End Select

            ' All existing control records are deleted, so the table is rebuilt from scratch
            ' rather than merged with the old contents.
            If d_lm.EFIDtbTableRecordsCount > 0 Then
                d_lm.EFIDtbTableRemoveRecord(1, d_lm.EFIDtbTableRecordsCount)
            End If
            ' numut counts only controls whose CtrlAggiornabile is set. The fill loops below use
            ' the same filter and the same enumeration order, so record pointers 1 to numut match
            ' these controls one for one. Without a ControlCache entry the table is left empty.
            numut = 0
            If MelriZaCommonModule.ControlCache.ContainsKey(windowIndex) Then
                For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                    If ctrl.CtrlAggiornabile Then numut += 1
                Next
            End If

            ' When no control qualifies, no record is added and both fill loops below write
            ' nothing.
            If numut > 0 Then d_lm.EFIDtbTableAddRecord(numut)
            Select Case MelriZaCommonModule.FormStates(windowIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                    ' Columns that are missing in an older file are added before any record is
                    ' filled, so every field written unconditionally in the loop below exists; the
                    ' type codes passed are kept as they stand.
                    If d_lm.EFIDtbTableFieldExists("SourceVarType") = False Then
                        d_lm.EFIDtbTableAddField("SourceVarType", 2, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CommandEnable") = False Then
                        d_lm.EFIDtbTableAddField("CommandEnable", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CommandValue_ON") = False Then
                        d_lm.EFIDtbTableAddField("CommandValue_ON", 10, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CommandValue_OFF") = False Then
                        d_lm.EFIDtbTableAddField("CommandValue_OFF", 10, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CommandImage_Type") = False Then
                        d_lm.EFIDtbTableAddField("CommandImage_Type", 2, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CommandShortCut") = False Then
                        d_lm.EFIDtbTableAddField("CommandShortCut", 4, 0)
                    End If

                    If d_lm.EFIDtbTableFieldExists("CommandSize") = False Then
                        d_lm.EFIDtbTableAddField("CommandSize", 4, 0)
                    End If

                    If d_lm.EFIDtbTableFieldExists("CommandHue") = False Then
                        d_lm.EFIDtbTableAddField("CommandHue", 4, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("MinimumSamplingInterval") = False Then
                        d_lm.EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SamplingType") = False Then
                        d_lm.EFIDtbTableAddField("SamplingType", 4, 0)
                    End If

                    If d_lm.EFIDtbTableFieldExists("LedSize") = False Then
                        d_lm.EFIDtbTableAddField("LedSize", 4, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("Gauge") = False Then
                        d_lm.EFIDtbTableAddField("Gauge", 10, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("AlignToDB") = False Then
                        d_lm.EFIDtbTableAddField("AlignToDB", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("GraphRightAxisIsVisible") = False Then
                        d_lm.EFIDtbTableAddField("GraphRightAxisIsVisible", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("GraphLeftAxisIsVisible") = False Then
                        d_lm.EFIDtbTableAddField("GraphLeftAxisIsVisible", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("GraphAutomaticMinimum") = False Then
                        d_lm.EFIDtbTableAddField("GraphAutomaticMinimum", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("GraphAutomaticMaximum") = False Then
                        d_lm.EFIDtbTableAddField("GraphAutomaticMaximum", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("G3") = False Then
                        d_lm.EFIDtbTableAddField("G3", 7, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("O3") = False Then
                        d_lm.EFIDtbTableAddField("O3", 7, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("CustomSliderManagement") = False Then
                        d_lm.EFIDtbTableAddField("CustomSliderManagement", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SliderEnabled") = False Then
                        d_lm.EFIDtbTableAddField("SliderEnabled", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SliderManualDisabling") = False Then
                        d_lm.EFIDtbTableAddField("SliderManualDisabling", 1, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SliderMaximumPercentageChange") = False Then
                        d_lm.EFIDtbTableAddField("SliderMaximumPercentageChange", 4, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SliderChangeImmediatelyApplied") = False Then
                        d_lm.EFIDtbTableAddField("SliderChangeImmediatelyApplied", 1, 0)
                    End If


                    ' attuale is both the 1-based record pointer and the value shown on
                    ' MainForm.pazienza, so it moves forward once per exported control.
                    attuale = 0

                    If MelriZaCommonModule.ControlCache.ContainsKey(windowIndex) Then
                        For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                            If ctrl.CtrlAggiornabile Then
                                attuale += 1

                                AppContext.AppContext.MainForm.pazienza.Value = attuale
                                ' valtipo is the control type and selects which groups of fields
                                ' below are written; types not listed in the later Select Case get
                                ' only the ID, DBName, CanAdr, ranges, TabAdr and AlignToDB
                                ' fields.
                                Dim valtipo As Int16 = ctrl.tipo

                                d_lm.EFIDtbTableRecordsPointerOut = attuale

                                d_lm.EFIDtbTableRecordSet("ID") = CStr(attuale)
                                Dim nomedb As String
                                If valtipo = 1 Then

                                    ' Type 1 controls have no measurement database: their DbMis
                                    ' values are cleared on the control itself, which lasts after
                                    ' the export, and an empty DBName is stored.
                                    ctrl.DbMis_set("", "", "")
                                    nomedb = ""
                                Else
                                    Dim tmp As String
                                    tmp = ctrl.DbMisBase_get()
                                    ' The path is trimmed and upper-cased before Ddbforce. The
                                    ' binary search that follows finds only an upper-case
                                    ' "\DEVICE\" and keeps the path from that point, so
                                    ' "C:\APP\DEVICE\X.DB" becomes ".\DEVICE\X.DB".
                                    nomedb = EFIDbModule.Ddbforce(UCase$(Trim$(tmp)))
                                    Dim aus As Integer
                                    aus = InStr(nomedb, "\DEVICE\", CompareMethod.Binary)
                                    If aus > 0 Then nomedb = "." + Right(nomedb, Len(nomedb) - aus + 1)

                                End If

                                d_lm.EFIDtbTableRecordSet("DBName") = nomedb

                                If valtipo = 1 Then
                                    d_lm.EFIDtbTableRecordSet("CanAdr") = CStr(0)
                                Else
                                    ' The CAN id is always looked up on the first device in
                                    ' AppContext.Devices, using the control's plain variable name
                                    ' as the key.
                                    d_lm.EFIDtbTableRecordSet("CanAdr") = CStr(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI)
                                End If

                                Select Case valtipo
                                    ' Types 1 and 13 carry no alarm ranges. For the other types,
                                    ' each range column is created the first time a non-empty
                                    ' string needs it, and an empty range string leaves the field
                                    ' untouched.
                                    Case 1, 13
                                        'niente relativo alle soglie
                                    Case Else
                                        Dim stringaVar4 As String = ""
                                        Dim stringaVar5 As String = ""
                                        Dim stringaVar6 As String = ""
                                        ctrl.GetRangeValuesStrings(stringaVar4, stringaVar5, stringaVar6)

                                        If stringaVar4 <> "" Then
                                            If d_lm.EFIDtbTableFieldExists("RedAlertRanges") = False Then
                                                d_lm.EFIDtbTableAddField("RedAlertRanges", 10, 0)
                                            End If
                                            d_lm.EFIDtbTableRecordSet("RedAlertRanges") = stringaVar4
                                        End If
                                        If stringaVar5 <> "" Then
                                            If d_lm.EFIDtbTableFieldExists("YellowAlertRanges") = False Then
                                                d_lm.EFIDtbTableAddField("YellowAlertRanges", 10, 0)
                                            End If
                                            d_lm.EFIDtbTableRecordSet("YellowAlertRanges") = stringaVar5
                                        End If
                                        If stringaVar6 <> "" Then
                                            If d_lm.EFIDtbTableFieldExists("OkRanges") = False Then
                                                d_lm.EFIDtbTableAddField("OkRanges", 10, 0)
                                            End If
                                            d_lm.EFIDtbTableRecordSet("OkRanges") = stringaVar6
                                        End If
                                End Select
                                'setup indice alberatura variabile (non la faremo corrispondere esattamente con db_lm
                                'perchè poi il db LM prevede famiglie LM e il concetto di alberatura non è propagabile nello stesso modo, quindi
                                'preferisco usare un indice "statico" come se l'elenco delle variabili fosse una tabella in SRAM
                                'quindi memorizzo per ciascuna variabile un "indice di tabella virtuale" basato sul nome del dispositivo remoto di cui faccio dumping
                                'Il numero e il nome di questa tabella "virtuale" viene calcolato con la procedura per DUMPING quindi dovrebbero 
                                'corrispondere ai dispositivi di dumping avanzato con menu alberato.
                                Select Case valtipo
                                    Case 1
                                        d_lm.EFIDtbTableRecordSet("TabAdr") = "-1"
                                    Case 13, 2, 4, 5, 6, 11
                                        d_lm.EFIDtbTableRecordSet("TabAdr") = CStr(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)
                                    Case Else
                                        d_lm.EFIDtbTableRecordSet("TabAdr") = "-1"
                                End Select

                                Select Case valtipo
                                    Case 2, 4, 5, 6
                                        ' Only types 2, 4, 5 and 6 store their own AlignToDB flag;
                                        ' types 11 and 13 and all others store "0".
                                        d_lm.EFIDtbTableRecordSet("AlignToDB") = Trim$(Str$(CInt(ctrl.AlignToDB)))
                                    Case Else
                                        d_lm.EFIDtbTableRecordSet("AlignToDB") = Trim$(Str$(0))
                                End Select
                                ' Types outside this list skip all the naming, scaling, layout and
                                ' graph fields below, so their records keep only what was written
                                ' above.
                                Select Case valtipo
                                    Case 1, 2, 4, 5, 6, 11, 13
                                        Select Case valtipo
                                            Case 1
                                                ' For type 1 this inner branch writes nothing but an
                                                ' empty DBName again; it still falls through to the
                                                ' layout fields after the inner Select.
                                                d_lm.EFIDtbTableRecordSet("DBName") = ""
                                            Case 2, 4, 5, 6, 11, 13
                                                d_lm.EFIDtbTableRecordSet("Name") = ctrl.VarAddressAndSize.VarSource.FactoryName
                                                d_lm.EFIDtbTableRecordSet("Desc") = ctrl.CustomDescription
                                                d_lm.EFIDtbTableRecordSet("Unit") = ctrl.DtbAuxiliaryText
                                                d_lm.EFIDtbTableRecordSet("UnitEn") = CStr(ctrl.UMisEn)

                                                d_lm.EFIDtbTableRecordSet("BitSequence") = ctrl.BitSequence
                                                d_lm.EFIDtbTableRecordSet("BitIndex") = Trim$(Str$(ctrl.BitIndex))

                                                ' All three gain/offset pairs of the custom scaling
                                                ' use the "R" format of NUM_to_STRINGA_formato.
                                                d_lm.EFIDtbTableRecordSet("G1") = NUM_to_STRINGA_formato(ctrl.CustomScaling.G1, "R")
                                                d_lm.EFIDtbTableRecordSet("O1") = NUM_to_STRINGA_formato(ctrl.CustomScaling.O1, "R")
                                                d_lm.EFIDtbTableRecordSet("G2") = NUM_to_STRINGA_formato(ctrl.CustomScaling.G2, "R")
                                                d_lm.EFIDtbTableRecordSet("O2") = NUM_to_STRINGA_formato(ctrl.CustomScaling.O2, "R")
                                                d_lm.EFIDtbTableRecordSet("G3") = NUM_to_STRINGA_formato(ctrl.CustomScaling.G3, "R")
                                                d_lm.EFIDtbTableRecordSet("O3") = NUM_to_STRINGA_formato(ctrl.CustomScaling.O3, "R")

                                                ' An empty custom format is stored as "#" instead of
                                                ' an empty string.
                                                If ctrl.CustomFormat <> "" Then
                                                    d_lm.EFIDtbTableRecordSet("Format") = ctrl.CustomFormat
                                                Else
                                                    d_lm.EFIDtbTableRecordSet("Format") = "#"
                                                End If

                                                ' Boolean flags here go through CInt, so True is
                                                ' stored as "-1" and False as "0".
                                                d_lm.EFIDtbTableRecordSet("CustomSliderManagement") = Trim$(Str$(CInt(ctrl.CustomSliderManagement)))
                                                d_lm.EFIDtbTableRecordSet("SliderEnabled") = Trim$(Str$(CInt(ctrl.SliderEnabled)))
                                                d_lm.EFIDtbTableRecordSet("SliderManualDisabling") = Trim$(Str$(CInt(ctrl.SliderNonAutomaticDisabling)))
                                                d_lm.EFIDtbTableRecordSet("SliderMaximumPercentageChange") = Trim$(Str$(ctrl.SliderMaximumPercentageChange))
                                                d_lm.EFIDtbTableRecordSet("SliderChangeImmediatelyApplied") = Trim$(Str$(CInt(ctrl.SliderChangeInstantlyApplied)))
                                                ' The limit and LED columns depend on the type: 5
                                                ' uses the text-control limits plus the gauge data,
                                                ' 6 the unscaled pot limits with the slider id in
                                                ' Led, 4 the LED limits and colour, and every other
                                                ' type (2, 11, 13) the text-control limits with Led
                                                ' and LedSize set to 0.
                                                Select Case ctrl.tipo
                                                    Case 5
                                                        d_lm.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("Led") = CStr(0)
                                                        d_lm.EFIDtbTableRecordSet("LedSize") = Trim$(Str$(ctrl.LedOrGaugeOrCustomControlSize))
                                                        d_lm.EFIDtbTableRecordSet("Gauge") = SerializeGaugeProperties(ctrl)

                                                        ' The three gauge extras are written only when their
                                                        ' columns already exist, because this method never
                                                        ' adds them.
                                                        If d_lm.EFIDtbTableFieldExists("GaugeDivider") Then d_lm.EFIDtbTableRecordSet("GaugeDivider") = Trim$(Str$(ctrl.GaugeRequestedDivider))
                                                        If d_lm.EFIDtbTableFieldExists("GaugeDelay") Then d_lm.EFIDtbTableRecordSet("GaugeDelay") = NUM_to_STRINGA_formato(ctrl.GaugeDelay, "R")
                                                        If d_lm.EFIDtbTableFieldExists("GaugeMajor") Then d_lm.EFIDtbTableRecordSet("GaugeMajor") = NUM_to_STRINGA_formato(ctrl.GaugeMajor, "R")
                                                    Case 6
                                                        d_lm.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(ctrl.PotLimMaxCustom_NOT_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(ctrl.PotLimMinCustom_NOT_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("Led") = CStr(ctrl.PotSliderID)
                                                        d_lm.EFIDtbTableRecordSet("LedSize") = Trim$(Str$(0))
                                                    Case 4
                                                        d_lm.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(ctrl.LedLimMaxIng, "R")
                                                        d_lm.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(ctrl.LedLimMinIng, "R")
                                                        d_lm.EFIDtbTableRecordSet("Led") = CStr(ctrl.LedColorID)
                                                        d_lm.EFIDtbTableRecordSet("LedSize") = Trim$(Str$(ctrl.LedOrGaugeOrCustomControlSize))
                                                    Case Else
                                                        d_lm.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, "R")
                                                        d_lm.EFIDtbTableRecordSet("Led") = CStr(0)
                                                        d_lm.EFIDtbTableRecordSet("LedSize") = Trim$(Str$(0))
                                                End Select


                                                d_lm.EFIDtbTableRecordSet("LowerBound") = Trim$(Str$(CInt(ctrl.LowerBound)))
                                                d_lm.EFIDtbTableRecordSet("UpperBound") = Trim$(Str$(CInt(ctrl.UpperBound)))
                                                d_lm.EFIDtbTableRecordSet("Default") = NUM_to_STRINGA_formato(ctrl.CustomDatoDefaultInBinario_positivo, "R")
                                                d_lm.EFIDtbTableRecordSet("DataType") = CStr(ctrl.CustomConversionANDType)
                                                d_lm.EFIDtbTableRecordSet("SendDefaultIfDis") = CStr(ctrl.CustomPotSpedDefaultSeDisab)
                                                d_lm.EFIDtbTableRecordSet("SourceVarType") = CStr(ctrl.DtbELFVarType)
                                                d_lm.EFIDtbTableRecordSet("CommandEnable") = Trim$(Str$(CInt(ctrl.CommandEnabled)))
                                                d_lm.EFIDtbTableRecordSet("CommandValue_ON") = ctrl.CommandValue_ON
                                                d_lm.EFIDtbTableRecordSet("CommandValue_OFF") = ctrl.CommandValue_OFF
                                                d_lm.EFIDtbTableRecordSet("CommandImage_Type") = CStr(ctrl.CommandImage_Type)
                                                d_lm.EFIDtbTableRecordSet("CommandShortCut") = CStr(ctrl.CommandShortCutIndex)

                                                d_lm.EFIDtbTableRecordSet("CommandSize") = Trim$(Str$(ctrl.CommandSize))

                                                d_lm.EFIDtbTableRecordSet("CommandHue") = Trim$(Str$(CInt(ctrl.CommandHue)))

                                                d_lm.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_formato(ctrl.MinimumSamplingIntervalInSeconds, "R")
                                                ' SamplingType goes through
                                                ' NUM_to_STRINGA_decimali_significativi with 10
                                                ' significant digits, while MinimumSamplingInterval
                                                ' above uses the "R" format.
                                                d_lm.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(ctrl.SamplingType, 10S)


                                        End Select


                                        ' From here on the layout, font and graph fields are
                                        ' written for every type in the list, including type 1.
                                        d_lm.EFIDtbTableRecordSet("ControlType") = CStr(ctrl.tipo)
                                        d_lm.EFIDtbTableRecordSet("ControlTag") = CStr(ctrl.OrdineScritturaPerLogStoreEChart)
                                        d_lm.EFIDtbTableRecordSet("ControlPosX") = CStr(ctrl.posx)
                                        d_lm.EFIDtbTableRecordSet("ControlPosY") = CStr(ctrl.posy)


                                        d_lm.EFIDtbTableRecordSet("ControlText1") = ctrl.CustomTitle

                                        d_lm.EFIDtbTableRecordSet("ControlText2") = ctrl.CustomAuxiliaryText
                                        d_lm.EFIDtbTableRecordSet("ControlBackColor") = CStr(ctrl.CustomValueBackcolor)
                                        d_lm.EFIDtbTableRecordSet("ControlForeColor") = CStr(ctrl.CustomValueForecolor)

                                        d_lm.EFIDtbTableRecordSet("ControlFontName") = ctrl.Fonte.Name
                                        ' The font size keeps 3 significant digits, while bold,
                                        ' italic, strikeout and underline go through CInt and are
                                        ' stored as "-1" or "0".
                                        d_lm.EFIDtbTableRecordSet("ControlFontSize") = NUM_to_STRINGA_decimali_significativi(ctrl.Fonte.Size, 3S)
                                        d_lm.EFIDtbTableRecordSet("ControlFontBold") = Trim$(Str$(CInt(ctrl.Fonte.Bold)))
                                        d_lm.EFIDtbTableRecordSet("ControlFontItalic") = Trim$(Str$(CInt(ctrl.Fonte.Italic)))
                                        d_lm.EFIDtbTableRecordSet("ControlFontStrike") = Trim$(Str$(CInt(ctrl.Fonte.Strikeout)))
                                        d_lm.EFIDtbTableRecordSet("ControlFontUnderline") = Trim$(Str$(CInt(ctrl.Fonte.Underline)))

                                        ' ControlMax holds the variable's read-only address, and
                                        ' ControlMin and ControlAlarm below both hold its custom
                                        ' size; all three depend on the current IsGridVisible
                                        ' setting.
                                        d_lm.EFIDtbTableRecordSet("ControlMax") = CStr(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue())
                                        ' ControlStep is 0 except for types 11 and 13. For those
                                        ' it is 2 when the conversion is signed, otherwise it
                                        ' follows the conversion type (0 for any type not listed).
                                        passo = 0
                                        Select Case valtipo
                                            Case 11, 13
                                                If IsSigned(ctrl.CustomConversionANDType) Then
                                                    passo = 2
                                                Else
                                                    Select Case ctrl.CustomConversionANDType
                                                        Case ECTINTERFACEPUBLIC.CONVERSIONE.BYTE_
                                                            passo = 0
                                                        Case ECTINTERFACEPUBLIC.CONVERSIONE.INTEGER_
                                                            passo = 4
                                                        Case ECTINTERFACEPUBLIC.CONVERSIONE.REAL_
                                                            passo = 32
                                                        Case ECTINTERFACEPUBLIC.CONVERSIONE.SIGNED_INTEGER_
                                                            passo = 8
                                                        Case ECTINTERFACEPUBLIC.CONVERSIONE.WORD_
                                                            passo = 16
                                                    End Select
                                                End If
                                        End Select
                                        d_lm.EFIDtbTableRecordSet("ControlStep") = CStr(passo)


                                        ' ControlWarning stores the control's
                                        ' EsponenteBase2NByteMemDumpRiga value with up to 10
                                        ' significant digits.
                                        d_lm.EFIDtbTableRecordSet("ControlWarning") = NUM_to_STRINGA_decimali_significativi(ctrl.EsponenteBase2NByteMemDumpRiga, 10S)

                                        d_lm.EFIDtbTableRecordSet("ControlMin") = CStr(ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                                        d_lm.EFIDtbTableRecordSet("ControlAlarm") = CStr(ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                                        d_lm.EFIDtbTableRecordSet("ControlGaugeType") = CStr(ctrl.PotSliderOrientation)

                                        d_lm.EFIDtbTableRecordSet("ControlPosTxt1") = CStr(ctrl.CustomTitlePosition)
                                        d_lm.EFIDtbTableRecordSet("ControlPosTxt2") = CStr(ctrl.CustomAuxiliaryTextPosition)


                                        d_lm.EFIDtbTableRecordSet("ControlWidthTxt1") = CStr(ctrl.LarghezzaTesto1)
                                        d_lm.EFIDtbTableRecordSet("ControlWidthTxt2") = CStr(ctrl.LarghezzaTesto2)
                                        d_lm.EFIDtbTableRecordSet("ControlWidthTxtV") = CStr(ctrl.LarghezzaTestoV)


                                        d_lm.EFIDtbTableRecordSet("ControlNameForeColor") = CStr(ctrl.CustomTitleForeColor)
                                        d_lm.EFIDtbTableRecordSet("ControlNameBackColor") = CStr(ctrl.CustomTitleBackColor)


                                        ' When the database is protected, the store-to-calibration
                                        ' settings are cleared on the live control object, not
                                        ' only in the exported record, so they stay cleared in the
                                        ' running session as well.
                                        If protectDatabase Then
                                            'qui gestiamo la star on board calibration
                                            ctrl.StoreToCalibration1Enable = False
                                            ctrl.StoreDescriptorName = ""
                                            ctrl.StoreMapVisibility = False
                                        End If


                                        ' The store flag is written as the text "1" or "0", unlike
                                        ' the other Boolean fields, which use "-1" for True.
                                        If ctrl.StoreToCalibration1Enable Then '(* DBSTORE *)
                                            d_lm.EFIDtbTableRecordSet("ControlStoreMapNumber") = "1"
                                        Else
                                            d_lm.EFIDtbTableRecordSet("ControlStoreMapNumber") = "0"
                                        End If

                                        ' The descriptor name passes through PULISCI_STRINGA
                                        ' before it is stored.
                                        d_lm.EFIDtbTableRecordSet("ControlStoreDescriptorName") = PULISCI_STRINGA(ctrl.StoreDescriptorName, False)


                                        d_lm.EFIDtbTableRecordSet("ControlStoreMapVisibility") = Trim$(Str$(CInt(ctrl.StoreMapVisibility)))

                                        d_lm.EFIDtbTableRecordSet("ControlGraphColor") = CStr(ctrl.GraphColor)

                                        d_lm.EFIDtbTableRecordSet("GraphRightAxisIsVisible") = Trim$(Str$(CInt(ctrl.RightAxisIsVisible)))
                                        d_lm.EFIDtbTableRecordSet("GraphLeftAxisIsVisible") = Trim$(Str$(CInt(ctrl.LeftAxisIsVisible)))
                                        d_lm.EFIDtbTableRecordSet("GraphAutomaticMinimum") = Trim$(Str$(CInt(ctrl.GraphAutomaticMinimum)))
                                        d_lm.EFIDtbTableRecordSet("GraphAutomaticMaximum") = Trim$(Str$(CInt(ctrl.GraphAutomaticMaximum)))
                                End Select

                            End If
                        Next
                    End If

                ' The calibration table only gains Offset, Size and the two sampling columns when
                ' they are missing; the grid and chart fields written in the loop must already
                ' exist in the file.
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    If d_lm.EFIDtbTableFieldExists("Offset") = False Then
                        d_lm.EFIDtbTableAddField("Offset", 4, 0)

                    End If
                    If d_lm.EFIDtbTableFieldExists("Size") = False Then
                        d_lm.EFIDtbTableAddField("Size", 4, 0)

                    End If
                    If d_lm.EFIDtbTableFieldExists("MinimumSamplingInterval") = False Then
                        d_lm.EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                    End If
                    If d_lm.EFIDtbTableFieldExists("SamplingType") = False Then
                        d_lm.EFIDtbTableAddField("SamplingType", 4, 0)
                    End If


                    ' This loop follows the same CtrlAggiornabile filter and order as the count,
                    ' so each control lands on its own pre-added record.
                    attuale = 0
                    If MelriZaCommonModule.ControlCache.ContainsKey(windowIndex) Then
                        For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
                            If ctrl.CtrlAggiornabile Then
                                attuale += 1

                                AppContext.AppContext.MainForm.pazienza.Value = attuale

                                d_lm.EFIDtbTableRecordsPointerOut = attuale
                                d_lm.EFIDtbTableRecordSet("Name") = ctrl.VarAddressAndSize.VarSource.FactoryName
                                d_lm.EFIDtbTableRecordSet("Offset") = NUM_to_STRINGA_decimali_significativi(ctrl.VarAddressAndSize.VarSource.CalibrationOffset, 10S)
                                ' Size is the variable's designed size for the current
                                ' IsGridVisible setting, stored with up to 10 significant digits.
                                d_lm.EFIDtbTableRecordSet("Size") = NUM_to_STRINGA_decimali_significativi(ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible), 10S)
                                d_lm.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(ctrl.MinimumSamplingIntervalInSeconds, 10S)
                                d_lm.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(ctrl.SamplingType, 10S)


                                ' Grid and chart visibility flags go through CInt, so they are
                                ' stored as "-1" or "0", and both chart angles use the "R" format.
                                d_lm.EFIDtbTableRecordSet("GridIsVisible") = Trim$(Str$(CInt(ctrl.GridIsVisible)))
                                d_lm.EFIDtbTableRecordSet("ThreeDChartIsVisible") = Trim$(Str$(CInt(ctrl.ThreeDChartIsVisible)))
                                d_lm.EFIDtbTableRecordSet("ThreeDChartElevation") = NUM_to_STRINGA_formato(ctrl.ThreeDChartElevation, "R")
                                d_lm.EFIDtbTableRecordSet("ThreeDChartRotation") = NUM_to_STRINGA_formato(ctrl.ThreeDChartRotation, "R")
                                d_lm.EFIDtbTableRecordSet("TwoDChartType") = Trim$(Str$(ctrl.TwoDChartType))
                                d_lm.EFIDtbTableRecordSet("TwoDChartSingleCurve") = Trim$(Str$(CInt(ctrl.TwoDChartSingleCurve)))



                            End If

                        Next
                    End If
            End Select
            ' Saving happens only when every step above completed; an exception skips the save but
            ' still reaches the Finally block.
            d_lm.EFIDtbSave()

            Finally
            ' The database is disposed whether or not the save succeeded, so no handle stays open
            ' on the file.
            d_lm.Dispose()
            End Try
            ' The image is saved only after the database has been written and closed, and only
            ' when a bitmap was supplied and the open succeeded; an exception above skips it.
            If windowImage IsNot Nothing Then
                SaveJpegImage(windowImage, databasePath)
            End If

        End If

    End Sub

End Module
End Namespace
