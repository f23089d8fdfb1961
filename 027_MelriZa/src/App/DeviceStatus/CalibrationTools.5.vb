' Picks, from the controls cached for each loaded form, one database that supports engine on/off
' and one that has a learn table, and keeps them in this module's shared public fields.
' UpdateEngineCheckbox and UpdateLearnCheckbox read those fields, so the matching Select routine
' must run first. An empty field hides the button. RefreshUpdatableState sets the polling
' learning-mode flag from whether any updatable display control is loaded, then rebuilds the
' sampling-rate text for the main window. NotifyLoadedDevices and ApplyLogoAndRefresh pass refresh
' requests on to per-form controllers and the background.
Imports System.Collections.Generic
Imports TalvaLor
Imports CalneZa
Imports DorroLio
Imports System.IO
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports ECTColorPicker.ColorPicker
Imports MelriZaCommon
Imports Calibration
Imports DeviceVersionLoader

Namespace App.DeviceStatus
    Partial Module CalibrationTools
        ''' <summary>
        ''' Learn database path, as returned by DbMisCompleto_get of the control chosen in
        ''' SelectLearnDatabase, or "" when no control qualified; UpdateLearnCheckbox hides the
        ''' learn button on "".
        ''' </summary>
        Public CalibrationDeviceName As String
        ''' <summary>
        ''' Cleared together with CalibrationSourceDevice whenever SelectLearnDatabase switches to a
        ''' different non-empty learn database.
        ''' </summary>
        Public CalibrationObjectGuid As String
        ''' <summary>
        ''' Cleared by SelectLearnDatabase under the same rule as CalibrationObjectGuid.
        ''' </summary>
        Public CalibrationSourceDevice As String
        ''' <summary>
        ''' Engine database path chosen by SelectEngineDatabase, or "" when none qualified;
        ''' UpdateEngineCheckbox hides the engine button on "".
        ''' </summary>
        Public CalibrationSourceGuid As String
        ''' <summary>
        ''' Cleared by SelectEngineDatabase when CalibrationSourceGuid changes to another non-empty
        ''' path.
        ''' </summary>
        Public CachedKey As String

        ''' <summary>
        ''' Walks loaded forms in index order and takes the first control that is enabled for
        ''' communication, updatable, and whose database file exists and passes DtbHaEngineOnOff;
        ''' the first match across all forms wins.
        ''' </summary>
        Public Sub SelectEngineDatabase()
            Dim NomeDb$ = ""
            ' The old value is kept only to detect a change at the end; the field is reset first
            ' so that a pass finding nothing leaves "".
            Dim OldNomeDb$ = CalibrationSourceGuid
            CalibrationSourceGuid = ""
            For i% = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(i).Loaded Then
                    NomeDb = ""
                    ' Exit For leaves only the inner loop, so this guard is what stops later forms
                    ' from being scanned once a match is found.
                    If CalibrationSourceGuid = "" Then
                        If MelriZaCommonModule.FormStates(i).Loaded Then
                            If MelriZaCommonModule.ControlCache.ContainsKey(i) Then
                                For Each Ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(i).Values
                                    If Ctrl.AbilitatoAllaComunicazione Then
                                        If Ctrl.CtrlAggiornabile Then
                                            If Ctrl.DbMisCompleto_get() <> "" Then
                                                ' NomeDb holds only the last rejected path in this
                                                ' form, so consecutive controls sharing a path skip
                                                ' repeated file and catalog checks; a sequence A, B,
                                                ' A still checks A twice.
                                                If Trim(UCase(Ctrl.DbMisCompleto_get())) <> NomeDb Then
                                                    ' The suffix is removed only for the existence test;
                                                    ' the stored value and the catalog call use the
                                                    ' unmodified string.
                                                    If File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(Ctrl.DbMisCompleto_get())) Then
                                                        If DeviceCatalog.DtbHaEngineOnOff(Ctrl.DbMisCompleto_get()) Then
                                                            CalibrationSourceGuid = Ctrl.DbMisCompleto_get()
                                                            Exit For
                                                        End If
                                                    End If

                                                    ' Reached only when the path was rejected, because a
                                                    ' match leaves the loop before this line.
                                                    NomeDb = Trim(UCase(Ctrl.DbMisCompleto_get()))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next

            ' CachedKey is cleared only on a change to a non-empty path; dropping to "" keeps the
            ' old key.
            If CalibrationSourceGuid <> OldNomeDb Then
                If Trim(CalibrationSourceGuid) <> "" Then
                    CachedKey = ""
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same scan as SelectEngineDatabase but with the learn-table check and without the guard
        ''' on an already found name, so every loaded form's first qualifying control overwrites the
        ''' field and the value left at the end comes from the last such form.
        ''' </summary>
        Public Sub SelectLearnDatabase()
            Dim NomeDb$ = ""
            Dim OldNomeDb$ = CalibrationDeviceName
            CalibrationDeviceName = ""
            For i% = 0 To CShort(UBound(MelriZaCommonModule.FormStates))
                If MelriZaCommonModule.FormStates(i).Loaded Then
                    NomeDb = ""
                    If MelriZaCommonModule.ControlCache.ContainsKey(i) Then
                        For Each Ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(i).Values
                            If Ctrl.AbilitatoAllaComunicazione Then
                                If Ctrl.CtrlAggiornabile Then
                                    If Trim(UCase(Ctrl.DbMisCompleto_get())) <> NomeDb Then
                                        If File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(Ctrl.DbMisCompleto_get())) Then
                                            If Ctrl.DbMisCompleto_get() <> "" Then
                                                If DeviceCatalog.DtbHaTabellaLearn(Ctrl.DbMisCompleto_get()) Then
                                                    CalibrationDeviceName = Ctrl.DbMisCompleto_get()
                                                    Exit For
                                                End If
                                            End If
                                        End If

                                        NomeDb = Trim(UCase(Ctrl.DbMisCompleto_get()))
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Switching to a new non-empty learn database clears the two dependent fields; falling
            ' back to "" leaves them untouched.
            If CalibrationDeviceName <> OldNomeDb Then
                If Trim(CalibrationDeviceName) <> "" Then
                    CalibrationObjectGuid = ""
                    CalibrationSourceDevice = ""
                End If
            End If
        End Sub

        ''' <summary>
        ''' The learning-mode flag is set first, and the loader's stored text and count are reset
        ''' whenever no updatable control remains; the sampling-rate text is rebuilt in either case.
        ''' </summary>
        Public Sub RefreshUpdatableState()
            ApplicationRuntime.PollingModule.IsLearningMode = HasUpdatableControls()
            If ApplicationRuntime.PollingModule.IsLearningMode = False Then
                CalibrationLoader.StoredText = ""
                CalibrationLoader.StoredCount = 0
            End If

            BuildRequestedSamplingRates()
        End Sub

        ''' <summary>
        ''' Returns True at the first updatable control of a loaded form whose tipo is one of the
        ''' ten listed display types; communication enablement is not checked here. The type list
        ''' matches the one in BuildRequestedSamplingRates, so both should change together.
        ''' </summary>
        Public Function HasUpdatableControls() As Boolean
            For i% = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(i).Loaded Then
                    If MelriZaCommonModule.ControlCache.ContainsKey(i) Then
                        For Each Ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(i).Values
                            If Ctrl.CtrlAggiornabile Then
                                Select Case Ctrl.tipo
                                    Case MelriZa.enumDisplayObjectType.TIPO_MISURE, MelriZa.enumDisplayObjectType.TIPO_TESTO, MelriZa.enumDisplayObjectType.TIPO_LED_DI_STATO, MelriZa.enumDisplayObjectType.TIPO_GAUGE, MelriZa.enumDisplayObjectType.TIPO_CONTROLLO, MelriZa.enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, MelriZa.enumDisplayObjectType.TIPO_MEMORY_DUMP, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_VALUE, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_CURVE, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_MAP
                                        Return True
                                End Select
                            End If
                        Next
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>The requested sampling rates as the main window shows them, " (text rate rate ...)" or "".</summary>
        Public RequestedSamplingRatesText As String = ""

        ''' <summary>
        ''' Collects one rate per distinct value from the same updatable controls
        ''' HasUpdatableControls counts, then formats them into RequestedSamplingRatesText.
        ''' </summary>
        Public Sub BuildRequestedSamplingRates()
            Dim tmpSampling As New List(Of Double)
            Dim AddExceptionalSampling As Boolean = False

            For i% = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(i).Loaded Then
                    If MelriZaCommonModule.ControlCache.ContainsKey(i) Then
                        For Each Ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(i).Values
                            If Ctrl.CtrlAggiornabile Then
                                Select Case Ctrl.tipo
                                    Case MelriZa.enumDisplayObjectType.TIPO_MISURE, MelriZa.enumDisplayObjectType.TIPO_TESTO, MelriZa.enumDisplayObjectType.TIPO_LED_DI_STATO, MelriZa.enumDisplayObjectType.TIPO_GAUGE, MelriZa.enumDisplayObjectType.TIPO_CONTROLLO, MelriZa.enumDisplayObjectType.TIPO_INDIRIZZO_MEMORIA, MelriZa.enumDisplayObjectType.TIPO_MEMORY_DUMP, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_VALUE, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_CURVE, MelriZa.enumDisplayObjectType.TIPO_CALIBRATION_MAP
                                        ' AllEvents contributes no number; it only adds the " oo;"
                                        ' marker at the end.
                                        If Ctrl.SamplingType = CalneZa.ECTConst.SamplingTypes.AllEvents Then
                                            AddExceptionalSampling = True

                                        ElseIf Ctrl.SamplingType = CalneZa.ECTConst.SamplingTypes.AllChanges Then
                                            ' AllChanges is counted as rate 0, which sorts ahead
                                            ' of every positive rate.
                                            Dim Sampl As Double = 0

                                            If tmpSampling.Contains(Sampl) = False Then
                                                tmpSampling.Add(Sampl)
                                            End If

                                        Else
                                            ' Rate in samples per second from the minimum
                                            ' interval, e.g. an interval of 0.25 s gives 4 and 0.1
                                            ' s gives 10.
                                            Dim Sampl As Double = 1.0 / Ctrl.MinimumSamplingIntervalInSeconds

                                            ' Contains compares doubles exactly, so only identical
                                            ' rates are merged.
                                            If tmpSampling.Contains(Sampl) = False Then
                                                tmpSampling.Add(Sampl)
                                            End If
                                        End If
                                End Select
                            End If
                        Next
                    End If
                End If
            Next

            ' With no numeric rate the text is "" even when AddExceptionalSampling is set, so
            ' forms whose controls all use AllEvents show no rate text.
            If tmpSampling.Count = 0 Then
                RequestedSamplingRatesText = ""
            Else
                ' Ascending order, so the text always lists 0 (AllChanges) first.
                tmpSampling.Sort()
                RequestedSamplingRatesText = " (" & AppContext.AppContext.LoadPhrase("frmMDI", "REQUESTEDSAMPLINGRATES", Nothing)
                For Each Sampl As Double In tmpSampling
                    ' Each formatted rate is followed by ";" so that the list can be trimmed
                    ' uniformly afterwards.
                    RequestedSamplingRatesText = RequestedSamplingRatesText & " " & NUM_to_STRINGA_decimali_significativi(Sampl, 2, ".") & ";"
                Next

                If AddExceptionalSampling Then RequestedSamplingRatesText = RequestedSamplingRatesText & " oo;"
                ' Mid drops the final character, the ";" left by the last rate or by " oo;". For
                ' rates 0, 2 and 10 plus an AllEvents control the text goes from " (<phrase> 0; 2;
                ' 10; oo;" to " (<phrase> 0; 2; 10; oo" and then, after the next line, " (<phrase>
                ' 0; 2; 10; oo )", with each number as formatted with 2 and ".".
                RequestedSamplingRatesText = Mid(RequestedSamplingRatesText, 1, RequestedSamplingRatesText.Length - 1)
                RequestedSamplingRatesText = RequestedSamplingRatesText & " )"
            End If
        End Sub

        ''' <summary>
        ''' Sets the logo resource as background and then asks BackgroundControl to repaint so the
        ''' change shows at once.
        ''' </summary>
        Public Sub ApplyLogoAndRefresh(ByVal Verifica_TimeOut As Boolean)
            ApplyBackground(My.Resources.logo_200_2015)
            BackgroundControl.Refresh()
        End Sub

        ''' <summary>
        ''' Forwards a status-strip update to the controller of every loaded form; forms without a
        ''' controller are skipped rather than failing.
        ''' </summary>
        Public Sub NotifyLoadedDevices()
            For Cont As Short = 0 To UBound(MelriZaCommonModule.FormStates)
                If MelriZaCommonModule.FormStates(Cont).Loaded Then
                    If MelriZaCommonModule.ItemControllers(Cont) IsNot Nothing Then
                        MelriZaCommonModule.ItemControllers(Cont).UpdateDeviceStatusStrip()
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' The learn button is shown only when the grid is visible, a learn database was chosen by
        ''' SelectLearnDatabase, the catalog allows learn for the F5 display, and learn is enabled in the options. In
        ''' every other case it is hidden.
        ''' </summary>
        Public Sub UpdateLearnCheckbox()
            If Not MelriZaCommonModule.IsGridVisible Then
                If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                Exit Sub
            End If

            If CalibrationDeviceName = "" Then
                If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                Exit Sub
            End If

            If DeviceCatalog.DtbHaTabellaLearnEEnableLearnPerF5Display(CalibrationDeviceName) Then
                If MelriZaCommonModule.LearnEnabled = 1 Then
                    Dim tmpStato As ULong
                    Dim LogColor As Boolean = False
                    Dim NumStates As ULong = 0
                    Dim LearnAvailable As Boolean = False
                    Dim LearnTransparent As Boolean = False

                    ' The returned code selects the button state below; in case 0 the code also
                    ' reads NumStates and LearnTransparent after this call.
                    tmpStato = DeviceVersionService.ReadStaticTableAddress(NumStates, LearnAvailable, LearnTransparent)

                    ' Code 1 shows "On", 2 shows "Off", 0 shows a default state and any other code
                    ' hides the button.
                    Select Case tmpStato
                        Case 1
                            Dim tmpText As String = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_LEARN", Nothing) & " On"

                            ' Text and image are written only when the text differs, so the image
                            ' always changes together with the text and repeated calls with an
                            ' unchanged state cause no redraw.
                            If AppContext.AppContext.MainForm.CheckLearn.Text <> tmpText Then
                                AppContext.AppContext.MainForm.CheckLearn.Text = tmpText
                                AppContext.AppContext.MainForm.CheckLearn.Image = My.Resources.Learn_on

                                LogColor = True
                            End If

                            If AppContext.AppContext.MainForm.CheckLearn.Visible = False Then
                                AppContext.AppContext.MainForm.CheckLearn.Visible = True
                                LogColor = True
                            End If

                        Case 2
                            Dim tmpText As String = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_LEARN", Nothing) & " Off"

                            If AppContext.AppContext.MainForm.CheckLearn.Text <> tmpText Then
                                AppContext.AppContext.MainForm.CheckLearn.Text = tmpText
                                AppContext.AppContext.MainForm.CheckLearn.Image = My.Resources.Learn_off

                                LogColor = True
                            End If

                            If AppContext.AppContext.MainForm.CheckLearn.Visible = False Then
                                AppContext.AppContext.MainForm.CheckLearn.Visible = True
                                LogColor = True
                            End If

                        ' Default state: when LearnTransparent is False, NumStates equal to 1
                        ' gives "def.(On)" and any other count gives "def.(Off)"; a transparent
                        ' table gives "def.(???)". All three use the Learn_default image.
                        Case 0
                            If LearnTransparent = False Then
                                If NumStates = 1 Then
                                    Dim tmpText As String

                                    tmpText = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(On)"

                                    If AppContext.AppContext.MainForm.CheckLearn.Text <> tmpText Then
                                        AppContext.AppContext.MainForm.CheckLearn.Text = tmpText
                                        AppContext.AppContext.MainForm.CheckLearn.Image = My.Resources.Learn_default

                                        LogColor = True
                                    End If

                                    If AppContext.AppContext.MainForm.CheckLearn.Visible = False Then
                                        AppContext.AppContext.MainForm.CheckLearn.Visible = True
                                        LogColor = True
                                    End If
                                Else
                                    Dim tmpText As String

                                    tmpText = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(Off)"

                                    If AppContext.AppContext.MainForm.CheckLearn.Text <> tmpText Then
                                        AppContext.AppContext.MainForm.CheckLearn.Text = tmpText
                                        AppContext.AppContext.MainForm.CheckLearn.Image = My.Resources.Learn_default

                                        LogColor = True
                                    End If

                                    If AppContext.AppContext.MainForm.CheckLearn.Visible = False Then
                                        AppContext.AppContext.MainForm.CheckLearn.Visible = True
                                        LogColor = True
                                    End If
                                End If
                            Else
                                Dim tmpText As String = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(???)"

                                If AppContext.AppContext.MainForm.CheckLearn.Text <> tmpText Then
                                    AppContext.AppContext.MainForm.CheckLearn.Text = tmpText
                                    AppContext.AppContext.MainForm.CheckLearn.Image = My.Resources.Learn_default

                                    LogColor = True
                                End If

                                If AppContext.AppContext.MainForm.CheckLearn.Visible = False Then
                                    AppContext.AppContext.MainForm.CheckLearn.Visible = True
                                    LogColor = True
                                End If
                            End If

                        ' An unrecognised code hides the button even though the database and
                        ' options allow learn.
                        Case Else
                            If AppContext.AppContext.MainForm.CheckLearn.Visible Then
                                AppContext.AppContext.MainForm.CheckLearn.Visible = False
                                LogColor = True
                            End If

                    End Select

                Else
                    If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                    Exit Sub
                End If

            Else
                If AppContext.AppContext.MainForm.CheckLearn.Visible Then AppContext.AppContext.MainForm.CheckLearn.Visible = False
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Shows the engine button only when the grid is visible, an engine database was chosen,
        ''' the catalog reports engine on/off for it, and the engine status is readable as 0 or 1
        ''' without the User flag.
        ''' </summary>
        Public Sub UpdateEngineCheckbox()
            If Not MelriZaCommonModule.IsGridVisible Then
                If AppContext.AppContext.MainForm.Engine.Visible Then AppContext.AppContext.MainForm.Engine.Visible = False
                Exit Sub
            End If

            If CalibrationSourceGuid = "" Then
                If AppContext.AppContext.MainForm.Engine.Visible Then AppContext.AppContext.MainForm.Engine.Visible = False
                Exit Sub
            End If

            If DeviceCatalog.DtbHaEngineOnOff(CalibrationSourceGuid) Then
                Dim LogColor As Boolean = False
                Dim User As Boolean
                ' ReadEngineStatus returns the status code and sets User, and both decide
                ' visibility below.
                Dim StCode As ULong = EngineKeyboard.EngineOnOffVersioning.ReadEngineStatus(User)

                ' The mapping is the reverse of the learn button: code 0 shows "On" with Engine_On
                ' and code 1 shows "Off" with Engine_Off; a set User flag hides the button
                ' whatever the code is.
                If User = False And (StCode = 0 Or StCode = 1) Then
                    Select Case StCode
                        Case 0
                            Dim tmpText As String = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_ENGINE", Nothing) & " On"

                            If AppContext.AppContext.MainForm.Engine.Text <> tmpText Then
                                AppContext.AppContext.MainForm.Engine.Text = tmpText
                                AppContext.AppContext.MainForm.Engine.Image = My.Resources.Engine_On

                                LogColor = True
                            End If

                            If AppContext.AppContext.MainForm.Engine.Visible = False Then
                                AppContext.AppContext.MainForm.Engine.Visible = True
                                LogColor = True
                            End If

                        Case 1
                            Dim tmpText As String = AppContext.AppContext.LoadPhrase(FrmMDI.Name, "BUTTON_ENGINE", Nothing) & " Off"

                            If AppContext.AppContext.MainForm.Engine.Text <> tmpText Then
                                AppContext.AppContext.MainForm.Engine.Text = tmpText
                                AppContext.AppContext.MainForm.Engine.Image = My.Resources.Engine_Off

                                LogColor = True
                            End If

                            If AppContext.AppContext.MainForm.Engine.Visible = False Then
                                AppContext.AppContext.MainForm.Engine.Visible = True
                                LogColor = True
                            End If
                    End Select
                Else
                    ' Any status other than 0 or 1, or a set User flag, hides the button; the
                    ' visibility is written only when it actually changes.
                    If AppContext.AppContext.MainForm.Engine.Visible Then
                        AppContext.AppContext.MainForm.Engine.Visible = False
                        LogColor = True
                    End If
                End If

            Else
                ' When the catalog reports no engine on/off for the chosen database, the button is
                ' hidden before any status is read.
                If AppContext.AppContext.MainForm.Engine.Visible Then AppContext.AppContext.MainForm.Engine.Visible = False
                Exit Sub
            End If

        End Sub
    End Module
End Namespace
