Imports TalvaLor
Imports App.DeviceStatus
Imports App.KnobControl
Imports MelriZaCommon

Namespace DisplayEditor
''' <summary>
''' The display editor's members that its page, menus and the properties form call and that no
''' other piece of the controller holds.
''' </summary>
Partial Friend Class DisplayController

    ''' <summary>Presses on the page's controls are handled only once the page is fully loaded.</summary>
    Private Function CanHandleMouse() As Boolean
        Return MelriZaCommonModule.FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE
    End Function

    ''' <summary>The main window's learn and engine on/off checks, after the page's controls changed.</summary>
    Private Sub AggiornaCategorie()
        CalibrationTools.SelectLearnDatabase()
        CalibrationTools.UpdateLearnCheckbox()
        CalibrationTools.SelectEngineDatabase()
        CalibrationTools.UpdateEngineCheckbox()
    End Sub

    ''' <summary>A hex value with its bytes in the other order ("1234" gives "3412"); an odd digit count is padded with a leading 0.</summary>
    Private Function SwapHexBytes(ByVal hexDigits As String) As String
        If hexDigits.Length Mod 2 = 1 Then hexDigits = "0" & hexDigits
        Dim swapped As String = ""
        For i As Integer = hexDigits.Length - 2 To 0 Step -2
            swapped &= hexDigits.Substring(i, 2)
        Next
        Return swapped
    End Function

    ''' <summary>Selects the page's controls whose data file is the one picked in the recent-files menu.</summary>
    Private Sub SelectByFileName(ByVal fileName As String)
        For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            ctrl.Selected = ctrl.tipo <> 1 AndAlso ctrl.DbMisCompleto_get() <> "" AndAlso UCase(System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get())) = fileName
        Next
        RefreshSelection(3, False)
    End Sub

    ''' <summary>The number of the page's controls that send a command.</summary>
    Public ReadOnly Property numero_comandi As Integer
        Get
            Dim count As Integer = 0
            For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                If ctrl.CommandEnabled Then count += 1
            Next
            Return count
        End Get
    End Property

    ''' <summary>Adds controls of kind tipo at x, y of the page, as the page's popup adds them at the pressed point.</summary>
    Public Sub AddRightClickAction(ByVal tipo As Short, ByVal x As Integer, ByVal y As Integer)
        _dragStartX = x
        _dragStartY = y
        RebuildControls(tipo, x, y)
    End Sub

    ''' <summary>The area the arranged selection is laid out in: the selection's own bounds.</summary>
    Private Sub GetWorkArea(ByRef startX As Integer, ByRef startY As Integer, ByRef endX As Integer, ByRef endY As Integer)
        Dim width, height As Integer
        MinLimitsSel(startX, startY, width, height)
        endX = startX + width
        endY = startY + height
    End Sub

    ''' <summary>Every control of the window is refreshed on the next polling round.</summary>
    Private Sub MarkAllControlsUpdated(ByVal windowIndex As Integer)
        For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(windowIndex).Values
            ctrl.DaRefreshareInQuestoGiro = True
        Next
    End Sub

    ''' <summary>A knob rebuilt by undo or redo takes its pointer back inside its new range.</summary>
    Private Sub ApplyKnobSettings(ByVal ctrl As CtrlWinClass)
        SetPotValue(ctrl, GetClampedPointerValue(ctrl))
    End Sub

    ''' <summary>
    ''' A control of a reset device reads its database state again and is laid out anew;
    ''' selectionChanged turns True when it was selected.
    ''' </summary>
    Private Sub ResetDevice(ByVal ctrl As CtrlWinClass, ByVal onlyLayout As Boolean, ByRef selectionChanged As Boolean)
        LoadChannelFromDatabase(ctrl)
        LayoutDisplayControl(onlyLayout, ctrl, -1, False, True, True)
        If ctrl.Selected Then selectionChanged = True
    End Sub

    ''' <summary>The calibration sessions of the page's knobs, in the order the page holds them.</summary>
    Private Function GetActiveSessions() As List(Of CalneZa.PassaggioDatiEditazioneCalibrazione)
        Dim sessions As New List(Of CalneZa.PassaggioDatiEditazioneCalibrazione)
        For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            If ctrl.tipo = 6 AndAlso ctrl.StoreToCalibration1Enable Then sessions.Add(ctrl.CalibrazionePassaggio)
        Next
        Return sessions
    End Function

    ''' <summary>Hex (16) is the base a command's ON and OFF values are written in unless the control's conversion is decimal (1280).</summary>
    Private Const BASE_ESADECIMALE As Integer = 16

    Private Shared Function CommandBase(ByVal c As CtrlWinClass) As Integer
        Return If(c.CustomConversionANDType = 1280, 10, BASE_ESADECIMALE)
    End Function

End Class
End Namespace
