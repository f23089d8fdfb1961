' Manages one display window, picked out by FormIndex, whose shared state lives in
' FormStates(FormIndex), ControlCache and the global CalibrationTools flags. It sets the panel
' background, works out a command control's selected, unselected or invalid state from a received
' value, builds placeholder text, and reads or writes the caption and window state of whichever
' child form style is active. The closing handler stops polling, saves or cancels, and then resets
' the window's state. Area selection takes three mouse events in order: MouseDown records the
' first corner and sets IsLocked, MouseMove stretches the FrontPictureBox overlay, and MouseUp
' records the second corner and calls SelectInArea.
Imports GallaNor.CtrlWinModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.MathModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.TimeModule
Imports TalvaLor
Imports MelriZaCommon
Imports ApplicationState
Imports ApplicationRuntime
Imports App.DeviceStatus
Imports App.KnobControl
Imports CalibrationData
Imports MainWindow
Imports MenuHelpers
Imports PropertiesPanel

Namespace DisplayEditor
Partial Friend Class DisplayController


    ''' <summary>
    ''' The panel whose BackColor and BackgroundImage this class manages; it is refreshed after
    ''' every colour change.
    ''' </summary>
    Public ContentPanel As MelriZa.ScreenContent
    ''' <summary>
    ''' Held as Object and cast to ChildForm_NATIVE or ChildForm_METRO each time it is used, chosen
    ''' by ActiveWindowProvider.IsMetroStyle.
    ''' </summary>
    Public ChildForm As Object
    ''' <summary>
    ''' Used only by OnStripChartPaint, and only while the window is in the strip chart submode.
    ''' </summary>
    Public ChartPane As StripChart.StripChartModule.StripChartController
    ''' <summary>
    ''' Where the right click opened the context menu.
    ''' </summary>
    ''' <summary>
    ''' True only while a left-button area drag started in this window. MouseDown sets it and
    ''' MouseUp clears it. It is separate from CalibrationTools.IsLocked.
    ''' </summary>
    Dim IsLocked As Boolean
    ''' <summary>
    ''' Overlay rectangle that shows the area being dragged, or the hook rectangle while
    ''' CalibrationTools is locked.
    ''' </summary>
    Dim FrontPictureBox As MelriZa.MyPictureBox
    Public IsFlagged As Boolean

    ''' <summary>
    ''' The colour depends on the window's contents only when debug mode and this window's LogEnable
    ''' are both on; otherwise it is always WhiteSmoke.
    ''' </summary>
    Public Sub UpdateBackColor()
        Dim oldScaleWasEnabled As Boolean
        Dim CtrlWindClass As TalvaLor.CtrlWinClass
        If LogService.DebugMode And FormStates(FormIndex).LogEnable Then
            oldScaleWasEnabled = False
            Select Case FormStates(FormIndex).Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    ' controllo se ci sono oggetti area ed oggetti potsel nella finestra
                    If FormStates(FormIndex).QuantitaOggettiFinestra > 0 Then
                        ' Stops at the first cached control of tipo 104 or 105, so any one of them
                        ' is enough to force WhiteSmoke instead of the calibration colour.
                        For Each CtrlWindClass In ControlCache(FormIndex).Values
                            Select Case CtrlWindClass.tipo
                                Case 104, 105
                                    oldScaleWasEnabled = True
                                    Exit For
                            End Select
                        Next
                    End If


            End Select
            If oldScaleWasEnabled Then
                ContentPanel.BackColor = Color.WhiteSmoke
            Else
                ' Reached in debug logging whenever the window is not in the calibration submode,
                ' or is in it but holds no control of tipo 104 or 105.
                ContentPanel.BackColor = GetNETColorFromInt(LogService.CalibrationBackColor)
            End If
        Else
            ContentPanel.BackColor = Color.WhiteSmoke
        End If
        ContentPanel.Refresh()
    End Sub


    ''' <summary>
    ''' Every return path first calls UpdateCommandImage with the same value it returns, so the
    ''' control's image always matches the result. With first set, the result is INVALID before any
    ''' value is parsed.
    ''' </summary>
    Public Function EvaluateCommandState(c As CtrlWinClass, CommandValue As String, first As Boolean) As BitOperation
        ' Restituisce lo stato del controllo settato in base al valore del comando ricevuto
        ' c : Controllo della lista controlli 

        Dim localCommandVal_Double, Double_OFF_State, Double_ON_State As Double
        Dim localCommandAsBinString As String
        Dim MaskedCommandValue As UInteger
        Dim ok As Boolean

        If c.CommandEnabled Then
            Double_ON_State = 0
            Double_OFF_State = 0

            If first Then
                UpdateCommandImage(c, BitOperation.INVALID_VALUE_CONTROL)
                Return BitOperation.INVALID_VALUE_CONTROL
            End If

            If c.BitSequence = "" Then
                Select Case c.CustomConversionANDType
                    ' The received value is parsed tolerantly as hex or decimal. The ON/OFF values
                    ' use the decimal comma parser unless CommandBase reports hexadecimal, so they
                    ' are compared in the control's own base.
                    Case 0, 256, 512, 1280
                        ' converto il comando in esadecimale e lo trasformo in valore fisico
                        localCommandVal_Double = ValTollerante_EsaDecSeparatori(CommandValue, False)
                        If Not CommandBase(c) = BASE_ESADECIMALE Then
                            Double_ON_State = CalneZa.StringModule.ValVirgole(c.CommandValue_ON, False)
                            Double_OFF_State = CalneZa.StringModule.ValVirgole(c.CommandValue_OFF, False)
                        Else
                            Double_ON_State = ValTollerante_EsaDecSeparatori(c.CommandValue_ON, False)
                            Double_OFF_State = ValTollerante_EsaDecSeparatori(c.CommandValue_OFF, False)
                        End If


                    ' The received value and the ON/OFF values all pass through BIN_TO_ESA before
                    ' parsing, so all three are compared in the same representation.
                    Case 768

                        localCommandAsBinString = CalneZa.StringModule.BIN_TO_ESA(CommandValue)
                        localCommandVal_Double = ValTollerante_EsaDecSeparatori(localCommandAsBinString, False)

                        Double_ON_State = ValTollerante_EsaDecSeparatori(BIN_TO_ESA(c.CommandValue_ON), False)
                        Double_OFF_State = ValTollerante_EsaDecSeparatori(BIN_TO_ESA(c.CommandValue_OFF), False)


                    ' Any other conversion type cannot be compared by value and is reported as
                    ' invalid.
                    Case Else
                        UpdateCommandImage(c, BitOperation.INVALID_VALUE_CONTROL)
                        Return BitOperation.INVALID_VALUE_CONTROL

                End Select


                ' ON is tested first, so when ON and OFF parse to the same number the control
                ' reads as selected. When OFF is blank, every value that does not match ON counts
                ' as unselected rather than invalid.
                If localCommandVal_Double = Double_ON_State Then

                    UpdateCommandImage(c, BitOperation.SELECTED_VALUE_CONTROL)
                    Return BitOperation.SELECTED_VALUE_CONTROL
                ElseIf localCommandVal_Double = Double_OFF_State Or c.CommandValue_OFF.Trim = "" Then

                    UpdateCommandImage(c, BitOperation.UNSELECTED_VALUE_CONTROL)
                    Return BitOperation.UNSELECTED_VALUE_CONTROL

                Else

                    UpdateCommandImage(c, BitOperation.INVALID_VALUE_CONTROL)
                    Return BitOperation.INVALID_VALUE_CONTROL
                End If
            Else
                ' A bit sequence combined with conversion type 1024 is always reported as invalid.
                If c.CustomConversionANDType = 1024 Then
                    UpdateCommandImage(c, BitOperation.INVALID_VALUE_CONTROL)
                    Return BitOperation.INVALID_VALUE_CONTROL
                Else
                    ' il controllo è selezionato solo se tutti i bit della sequenza sono attivi
                    MaskedCommandValue = CUInt(ValEsa("0x" & c.DatoHex_Originale))
                    ok = True
                    Try
                        ' BitSequence is a comma-separated list of indices. An entry CByte cannot
                        ' convert, such as "x" or "300", throws, is caught below, and makes the
                        ' control read as unselected.
                        For Each bitIndex As String In Split(c.BitSequence, ",")
                            If Not bit_on(MaskedCommandValue, CByte(bitIndex)) Then
                                ok = False
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        ok = False
                    End Try
                    If ok Then
                        UpdateCommandImage(c, BitOperation.SELECTED_VALUE_CONTROL)
                        Return BitOperation.SELECTED_VALUE_CONTROL
                    Else
                        UpdateCommandImage(c, BitOperation.UNSELECTED_VALUE_CONTROL)
                        Return BitOperation.UNSELECTED_VALUE_CONTROL
                    End If
                End If
            End If


        Else
            ' A control with its command disabled is always invalid, whatever value arrives.
            UpdateCommandImage(c, BitOperation.INVALID_VALUE_CONTROL)
            Return BitOperation.INVALID_VALUE_CONTROL
        End If

    End Function

    ''' <summary>
    ''' Empties PendingItems, then hides the highlight.
    ''' </summary>
    Public Sub ClearControls()

        PendingItems.Clear()
        ' riabilito la possibilità di evidenziare le aree che capitassero sul punto del mouse
        HideHighlight()
    End Sub

    ''' <summary>
    ''' For the masked conversion types the returned string has the same length as CustomFormat: 512
    ''' and 1280 fill it with D, 1024 with M. For 768 every 10 format characters become eight zeros,
    ''' and two dots are added at the end for each group. For example, a length of 20 gives 2
    ''' groups, which is 16 zeros followed by 4 dots.
    ''' </summary>
    Public Function BuildDisplayText(ctrlID As CtrlWinClass) As String
        ' restituisco una stringa formattata in base alle condizioni del controllo e in accordo con i permessi correnti.
        Dim outStr_ As String
        Dim ctrl_tipo As Integer


        outStr_ = ""

        ctrl_tipo = ctrlID.tipo
        Select Case ctrlID.CustomConversionANDType
            Case 512, 1280
                outStr_ = New String("D", ctrlID.CustomFormat.Length)

            Case 1024
                outStr_ = New String("M", ctrlID.CustomFormat.Length)

            Case 768
                Dim lunghezza As Integer
                ' The Double quotient is rounded when stored in an Integer, using banker's
                ' rounding: a length of 25 gives 2 and 35 gives 4.
                lunghezza = ctrlID.CustomFormat.Length / 10
                outStr_ &= New String("0", lunghezza * 8) & New String(".", lunghezza * 2)
            Case Else
                outStr_ = ctrlID.CustomFormat

        End Select

        Return outStr_


    End Function

    ''' <summary>
    ''' The sender must be a ButtonItem whose Tag holds a file path. The path is wrapped in double
    ''' quotes so spaces survive, and a path that does not exist is ignored.
    ''' </summary>
    Public Sub OnOpenFileClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As DevComponents.DotNetBar.ButtonItem = sender
        Dim file As String = item.Tag

        If System.IO.File.Exists(file) Then
            Dim paramString As String = """" & file & """"
            LogService.OpenDocument(paramString)
        End If
    End Sub

    Private Sub OnLoadRequested(ByVal sender As Object, ByVal e As System.EventArgs)
        ' solo per forzare l'evento Enter e aggiornare tutti i campi
        CalibrationTools.ActivateWindowByIndex(FormIndex)

    End Sub

    ''' <summary>
    ''' While CalibrationTools is locked outside the calibration submode, edit mode is switched on
    ''' (toggled only when it is off), and the overlay is shown over the hook rectangle. Otherwise
    ''' the selection is redrawn only when something is selected.
    ''' </summary>
    Public Sub LayoutSelectionBox()
        If CalibrationTools.IsLocked And FormStates(FormIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            If Not FormStates(FormIndex).Modifica_Abilitata Then
                ToggleEditMode()
            End If

            FrontPictureBox.Left = CalibrationTools.HookConfig.minx
            FrontPictureBox.Top = CalibrationTools.HookConfig.miny
            ' Overlay size comes from the hook rectangle. For example, minx 10 and maxx
            ' 110 give a width of 100.
            FrontPictureBox.Width = CalibrationTools.HookConfig.maxx - CalibrationTools.HookConfig.minx
            FrontPictureBox.Height = CalibrationTools.HookConfig.maxy - CalibrationTools.HookConfig.miny
            SetFrontPictureVisible(True)

        ElseIf CountSelected() > 0 Then
            RefreshSelection(3, False)
        End If


    End Sub


    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' forza il refresh degli oggetti immessi qui

        RefreshWindow()

    End Sub
    ''' <summary>
    ''' While CalibrationTools is locked, only the loaded windows are reset. Otherwise other editors
    ''' are disabled, and the selection is cleared and redrawn unless a positioning is in progress.
    ''' </summary>
    Public Sub RefreshWindow()
        ' forza il refresh degli oggetti immessi qui

        If CalibrationTools.IsLocked Then
            CalibrationTools.ResetLoadedWindows()
        Else
            DisableOtherEditors(Nothing, Nothing, True)
            If IsPositioning = False Then
                DeselectAll()
                RefreshSelection(3, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' With no child form this does nothing. A failed cast or assignment is logged and the state is
    ''' left as it was.
    ''' </summary>
    Public Sub SetWindowState(ByVal value As System.Windows.Forms.FormWindowState)
        If ChildForm IsNot Nothing Then
            Try
                If Not ActiveWindowProvider.IsMetroStyle Then
                    Dim frm As MelriZa.ChildForm_NATIVE = ChildForm
                    frm.WindowState = value
                Else
                    Dim frm As MelriZa.ChildForm_METRO = ChildForm
                    frm.WindowState = value
                End If
            Catch t As Exception
                SuperDebugPrint(t.Message)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Normal is returned both when there is no child form and when reading the state throws.
    ''' </summary>
    Public Function GetWindowState() As System.Windows.Forms.FormWindowState
        If ChildForm IsNot Nothing Then
            Try
                If Not ActiveWindowProvider.IsMetroStyle Then
                    Dim frm As MelriZa.ChildForm_NATIVE = ChildForm
                    Return frm.WindowState
                Else
                    Dim frm As MelriZa.ChildForm_METRO = ChildForm
                    Return frm.WindowState
                End If
            Catch t As Exception
                SuperDebugPrint(t.Message)
            End Try

        End If

        Return System.Windows.Forms.FormWindowState.Normal
    End Function

    ''' <summary>
    ''' Stores the normalized path as the caption base, then rebuilds the caption with no extra
    ''' text.
    ''' </summary>
    Public Sub SetTitleSuffix(ByVal value As String)
        _backgroundFolder = CalibrationTools.NormalizeDevicePath(value)
        UpdateCaption("")
    End Sub

    ''' <summary>
    ''' The caption is the dirty marker, then the folder, then the extra text. The child form takes
    ''' it when present, otherwise the fallback screen, and with neither nothing is set.
    ''' </summary>
    Public Sub UpdateCaption(ByVal extra_value As String)
        ' setta il caption  
        If CalneZa.CommonModuleAC.CheckDev() Then
            ' Str pads a non-negative number with a leading space, so index 3 appends " I: 3".
            extra_value &= " I:" & Str(FormIndex)
        End If
        If ChildForm IsNot Nothing Then
            If Not ActiveWindowProvider.IsMetroStyle Then
                Dim frm As MelriZa.ChildForm_NATIVE = ChildForm
                frm.Text = _dirtyMarker & _backgroundFolder & extra_value
            Else
                Dim frm As MelriZa.ChildForm_METRO = ChildForm
                frm.Text = _dirtyMarker & _backgroundFolder & extra_value
            End If

        ElseIf _fallbackScreen IsNot Nothing Then
            _fallbackScreen.Text = _dirtyMarker & _backgroundFolder & extra_value
        End If
    End Sub

    ''' <summary>
    ''' Returns only the folder part, without the dirty marker or extra text, and an empty string
    ''' when neither a child form nor a fallback screen exists.
    ''' </summary>
    Public Function GetCaption() As String
        ' restituisce il caption formattato customizzato
        If ChildForm IsNot Nothing Then
            If Not ActiveWindowProvider.IsMetroStyle Then
                Return _backgroundFolder
            Else
                Return _backgroundFolder
            End If

        ElseIf _fallbackScreen IsNot Nothing Then
            Return _backgroundFolder
        Else
            Return ""
        End If
    End Function

    Public Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs)
        CalibrationTools.ActivateWindowByIndex(FormIndex)

    End Sub

    ''' <summary>
    ''' The poll timer is stopped and the pending worker awaited before any state is touched, so no
    ''' poll runs during teardown. IsUpdating and the style manager's Enabled flag are saved here
    ''' and restored at the end whether or not the close is cancelled.
    ''' </summary>
    Public Sub OnFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim Exit_Old_State_OnOff As Boolean
        Dim flaggedOldState As Boolean
        Dim themeEnabledOldstate As Boolean
        Dim ribbonOldstateEnabled As Boolean

        _pollTimer.Enabled = False
        ' storage the global vars states
        ribbonOldstateEnabled = MainWindowModule.IsUpdating
        MainWindowModule.IsUpdating = False
        ' Disable the theme during the save because it cause garbage in the caption of the windows frame
        themeEnabledOldstate = AppContext.AppContext.MainForm.GetStyleManager().Enabled
        AppContext.AppContext.MainForm.GetStyleManager().Enabled = False


        msPause(10)
        PollingModule.WaitForPendingWorker()
        ' ripristino la precedente impostazione
        CalibrationTools.LogFlagPrimary = LogService.GetLogSetting(0) > 0
        CalibrationTools.LogFlagSecondary = LogService.GetLogSetting(1) > 0

        ' Both flags are captured before DisableOtherEditors and the state reset below, because
        ' they are needed later to decide whether to restore logging.
        Exit_Old_State_OnOff = FormStates(FormIndex).LogEnable
        flaggedOldState = ItemControllers(FormIndex).IsFlagged
        DisableOtherEditors(Nothing, Nothing, True)

        DeselectAll()

        ' forza la chiusura degli oggetti modali della main windows oltre che di tutte le child windows.
        FormController.HideForm(True)

        PollingModule.IsLearningMode = False

        ' ConfirmSave receives e.Cancel. If it ends true, the window stays open and its timer is
        ' restarted; otherwise the teardown runs.
        ConfirmSave(True, e.Cancel)

        If e.Cancel Then
            ' per risolvere il problema delO overlay coi porta strumenti non produce possibili  effetti collaterali ma cmq non è del tutto chiaro il motivo di questa modifica
            CalibrationTools.RefreshUpdatableState()
            e.Cancel = True
            _pollTimer.Enabled = True  ' ripristina il timer per il form deviceraw
        Else

            ClearWindow(False)  ' vedi sopra: permette al timer qscan della main windows di processare l'evento.
            ' The closed page's panel handles no more paints or clicks (its strip chart is gone).
            DetachHandlers()
            ' gestione grafici
            FormStates(FormIndex).Current_X_Position = 0
            FormStates(FormIndex).Current_Y_Position = 0
            CalibrationTools.ResetUpdateState()

            ' The image is detached from the panel before it is disposed, so the panel never holds
            ' a disposed image.
            If _backgroundImage IsNot Nothing Then
                ContentPanel.BackgroundImage = Nothing
                _backgroundImage.Dispose()
            End If

            Modified = False


            FormStates(FormIndex).ultimo_dtb_aperto = ""
            Dim bool = False

            ' azzera runs before Loaded and the submode are set, so those two values are the ones
            ' that remain after the reset.
            FormStates(FormIndex).azzera()
            FormStates(FormIndex).Loaded = False


            FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_INDEFINITA

            FormStates(FormIndex).Loaded = False
            'resetto l'immagine di backmgrond salvata in formmassimizzata
            CalibrationTools.ApplyLogoAndRefresh(bool)
            CalibrationTools.RefreshUpdatableState()

            ' Logging is restored only if this window had it enabled when closing began, using the
            ' flag state saved earlier.
            If Exit_Old_State_OnOff Then
                LogService.RestoreLogging(flaggedOldState)
            End If

            KnobController.HandleKnobLinkState()
        End If
        ' Ripristina lo stato originale
        MainWindowModule.IsUpdating = ribbonOldstateEnabled
        AppContext.AppContext.MainForm.GetStyleManager().Enabled = themeEnabledOldstate

    End Sub

    ''' <summary>
    ''' Ignored for the default layout or while any writer is enabled. Only the display and
    ''' calibration submodes toggle edit mode.
    ''' </summary>
    Public Sub OnDisplayModeCheck(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsDefaultLayout Then
            Exit Sub
        End If

        If HasEnabledWriters() Then Exit Sub

        With FormStates(FormIndex)

            Select Case .Sottomodalita_comunicazione
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                     MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    ToggleEditMode()

            End Select
        End With
    End Sub
    ''' <summary>
    ''' Only the strip chart submode reacts to paint, by calling the chart pane's EmptyHook.
    ''' </summary>
    Public Sub OnStripChartPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Select Case FormStates(FormIndex).Sottomodalita_comunicazione
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                ChartPane.EmptyHook()
        End Select
    End Sub
    ''' <summary>
    ''' A left click while CalibrationTools is locked outside calibration opens the popup and starts
    ''' no drag, and none starts while CalibrationTools is running. A right click is ignored during
    ''' a drag, a lock or a run, or when activation fails.
    ''' </summary>
    Public Sub OnAreaMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        CalibrationTools.ActivateWindowByIndex(FormIndex)

        If HasEnabledWriters() Then
            ' stoppa l'aggirnamento del focus mentre si sta effettuando un cambio Dbt
            DisableOtherEditors(Nothing, Nothing, False)
        End If
        If e.Button = MouseButtons.Left Then

            If CalibrationTools.IsLocked And Not (FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                ' pipe per invio dati strumento per reg posizioni in window editor
                ShowPopupAt(AppContext.AppContext.MainForm, e.X, e.Y)
                Exit Sub
            End If
            ' gestione aree selezione
            If Not CalibrationTools.IsRunning Then
                IsLocked = True

                ' Both corners start at the click point, so a click without movement gives a
                ' zero-size area.
                FormStates(FormIndex).X_Punto1_areasel = e.X
                FormStates(FormIndex).Y_Punto1_areasel = e.Y

                FormStates(FormIndex).X_Punto2_areasel = e.X
                FormStates(FormIndex).Y_Punto2_areasel = e.Y
            Else
                Exit Sub
            End If
            ' comunico alla form che sto iniziando un'azione di zooming area
            FrontPictureBox.Top = e.Y
            FrontPictureBox.Left = e.X
            FrontPictureBox.Width = 0
            FrontPictureBox.Height = 0
            FrontPictureBox.SendToBack()
            FrontPictureBox.Show()
        ElseIf e.Button = MouseButtons.Right Then
            If Not (IsLocked Or CalibrationTools.IsLocked Or CalibrationTools.IsRunning) Then
                If Not CalibrationTools.ActivateWindowByIndex(FormIndex) Then Exit Sub
                Select Case FormStates(FormIndex).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY, _
                         MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' The right-click point is kept before the context menu opens at the same
                        ' coordinates.
                        _dragStartX = e.X
                        _dragStartY = e.Y
                        ResetPopupState()
                        ShowContextMenu(e.X, e.Y)
                End Select
            End If
        End If


    End Sub
    ''' <summary>
    ''' Completes the drag only if this window started it. The flag is cleared first, then the
    ''' second corner is stored, and only after that does SelectInArea run on the two stored
    ''' corners.
    ''' </summary>
    Public Sub OnAreaMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        CalibrationTools.ActivateWindowByIndex(FormIndex)
        ' a partire da questo punto 2 calcola tutte le areee che vengono intercettate e le gestisce
        If IsLocked Then
            IsLocked = False
            With FormStates(FormIndex)
                .X_Punto2_areasel = e.X
                .Y_Punto2_areasel = e.Y


                CalibrationTools.ResetLoadedWindows()
                SelectInArea()


            End With

        End If

    End Sub
    Public Sub OnAreaMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The raw wheel delta, usually a multiple of 120 per notch, is stored as the tab index.
        ActiveTabIndex = e.Delta
    End Sub

    ''' <summary>
    ''' During a drag the overlay is normalized so any drag direction works: a start of (50,40) and
    ''' a current point of (20,70) give Left 20, Top 40, Width 30 and Height 30.
    ''' </summary>
    Public Sub OnAreaMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If IsLocked Then
            ' sto definendo l'area ad occhio senon facio niente
            With FormStates(FormIndex)
                .X_Punto2_areasel = e.X
                .Y_Punto2_areasel = e.Y
                FrontPictureBox.SendToBack()
                FrontPictureBox.Top = MinOfInt(.Y_Punto1_areasel, .Y_Punto2_areasel)
                FrontPictureBox.Left = MinOfInt(.X_Punto1_areasel, .X_Punto2_areasel)
                FrontPictureBox.Width = System.Math.Abs(.X_Punto2_areasel - .X_Punto1_areasel)
                FrontPictureBox.Height = System.Math.Abs(.Y_Punto2_areasel - .Y_Punto1_areasel)

            End With
        Else
            ' With no drag in progress and CalibrationTools locked outside calibration, the marker
            ' follows the mouse and the status bar shows the snapped destination point.
            If CalibrationTools.IsLocked And Not (FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE) Then
                MoveMarker(e.X, e.Y)
                AppContext.AppContext.SetStatusText(MenuItemResolver.ResolveMenuItem("StatusBar_frmWinEditor", "DESTPOINT") & " " & CalibrationTools.SnapToNearestEightMultiple(e.X + 0).ToString & ", " & CalibrationTools.SnapToNearestEightValue(e.Y + 0).ToString())
            End If
        End If

    End Sub

End Class
End Namespace
