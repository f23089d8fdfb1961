' Builds and runs the controller behind one display screen. Each constructor wires the host's
' click, key, mouse, paint and activation events to the controller's handlers, enlarges fonts and
' loads the background image. It then starts the 350 ms poll timer and leaves the 15 ms refresh
' timer stopped. Per-screen state is read from FormStates and ControlCache, both indexed by
' FormIndex, so FormIndex is set before LoadBackgroundImage runs. Refresh-interval edits flow from
' ShowRefreshIntervalDialog through the dialog's NewTime event into ApplyRefreshInterval, and
' slider edits flow from OnSliderReleased into ApplySliderValue.
Imports CalneZa.ECTConst
Imports CalneZa.ECTConst.CtrlCodeUtili
Imports DorroLio
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports CalneZa
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Layout
Imports System.IO
Imports CalneZa.ECTConst.DeviceCoordsUtilities
Imports TalvaLor
Imports MelriZa
Imports MelriZaCommon
Imports App.DeviceStatus
Imports AppContext


Namespace DisplayEditor
Partial Friend Class DisplayController
    Dim _backgroundFolder As String = ""
    Dim _dirtyMarker As String = ""
    Dim DefaultBackGroundUseImage As Boolean = False

    ''' <summary>
    ''' Holds the image read by LoadBackgroundImage. Image.FromFile keeps its source file open for
    ''' as long as this image is alive, so the file stays locked until the next reload disposes it.
    ''' </summary>
    Dim _backgroundImage As Image = Nothing

    Public ValueGrid As SuperGridControl
    Public ChannelGrid As SuperGridControl
    Public DetailGrid As SuperGridControl
    Public SettingsGrid As SuperGridControl

    Public MainSplitter As SplitContainer
    Public LeftSplitter As SplitContainer
    Public RightSplitter As SplitContainer

    Public StatusLabel As Label

    Dim _defaultDelay As Long = 20
    Dim _maxVisibleRows As Integer = 17
    ''' <summary>
    ''' Configured by every constructor with a 15 ms interval and OnWriterChanged as its Tick
    ''' handler, but left disabled there.
    ''' </summary>
    Dim RefreshTimer As Timer = New Timer()
    Dim _pollTimer As Timer = New Timer()
    Dim _isRefreshing As Boolean
    Dim PendingWrites As New List(Of BookWritingClass)

    Private _scrollOffset As Integer
    Private _rowHeight As Integer
    Private _sequenceCounter As Integer = 0

    Private _selectedIndexes As New List(Of Integer)

    Public Event StateChanged As BarCallback

    '--- Controlli Schermata Struttura


    


    Dim _minZoom As Short = 3

    Dim _maxZoom As Short = 3



    Public Log As LogClass
    



    Private TempOffset As Integer

    Dim _displayMode As Short = 2



    Private _rangeMin As FramedRectangle
    Private _leftRect As FramedRectangle
    Private _bottomRect As FramedRectangle
    Private _rangeDefault As FramedRectangle

    Private _loadingPicture As PictureBox

    Dim BackPictureBox As MyPictureBox

    ''' <summary>
    ''' Looked up both by Controllo_SliderDouble.ControlKey and by CtrlWinClass.MyKeyInCollection,
    ''' so a slider reaches its text editor only when the two keys match. A missing key makes the
    ''' slider and text updates do nothing.
    ''' </summary>
    Public EditorsByKey As New Dictionary(Of String, ValueWriterClass)

    Private LineConfigs As ColumnSetting()

    Public Title As String
    Public Subtitle As String

    ''' <summary>
    ''' Hosts the controller in a ChildForm_METRO. The form-level handlers are attached through
    ''' casts to Form and Control, and ContentPanel gets both the KeyDownPre/KeyUpPre and the
    ''' KeyDown/KeyUp pairs wired to the same two key handlers.
    ''' </summary>
    Public Sub New(ByVal b As ChildForm_METRO, ByVal e As ScreenContent, ByVal i As Short)
        MyBase.New()
        ChildForm = b
        ContentPanel = e
        FormIndex = i
        AddHandler CType(ChildForm, ChildForm_METRO).Click, AddressOf OnFormActivated
        AddHandler CType(ChildForm, Form).FormClosing, AddressOf OnFormClosing
        AddHandler CType(ChildForm, Form).Activated, AddressOf OnLoadRequested
        AddHandler CType(ChildForm, Form).Deactivate, AddressOf OnRefreshClick
        AddHandler CType(ChildForm, Control).KeyUp, AddressOf HandleKeyUp
        AddHandler CType(ChildForm, Control).KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.DoubleClick, AddressOf OnDisplayModeCheck

        AddHandler ContentPanel.Paint, AddressOf OnStripChartPaint
        AddHandler ContentPanel.MouseDown, AddressOf OnAreaMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnAreaMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf OnAreaMouseMove
        AddHandler ContentPanel.MouseWheel, AddressOf OnAreaMouseWheel

        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
        AddHandler ContentPanel.MouseHover, AddressOf HandleCalibrationMode
        ScaleFonts(e)
        'Legge il BackGroundImage
        LoadBackgroundImage()
       
        _isRefreshing = False
        PendingWrites.Clear()
        'Velocizzazione Framework
        RefreshTimer.Enabled = False
        ' The timer stays stopped after construction, so OnWriterChanged does not tick until
        ' RefreshTimer.Enabled is set True.
        RefreshTimer.Interval = 15
        AddHandler RefreshTimer.Tick, AddressOf OnWriterChanged
        'intervallo di tempo in cui puo arrivare una sola variabile 
        _pollTimer.Interval = 350
        AddHandler _pollTimer.Tick, AddressOf OnHostMoved
        _pollTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Same wiring as the METRO overload, but for a ChildForm_NATIVE host, with each form event
    ''' taken directly from that type.
    ''' </summary>
    Public Sub New(ByVal b As ChildForm_NATIVE, ByVal e As ScreenContent, ByVal i As Short)
        MyBase.New()
        ChildForm = b
        ContentPanel = e
        FormIndex = i
        AddHandler CType(ChildForm, ChildForm_NATIVE).Click, AddressOf OnFormActivated
        AddHandler CType(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing
        AddHandler CType(ChildForm, ChildForm_NATIVE).Activated, AddressOf OnLoadRequested
        AddHandler CType(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf OnRefreshClick
        AddHandler CType(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf HandleKeyUp
        AddHandler CType(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.DoubleClick, AddressOf OnDisplayModeCheck

        AddHandler ContentPanel.Paint, AddressOf OnStripChartPaint
        AddHandler ContentPanel.MouseDown, AddressOf OnAreaMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnAreaMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf OnAreaMouseMove
        AddHandler ContentPanel.MouseWheel, AddressOf OnAreaMouseWheel

        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
        AddHandler ContentPanel.MouseHover, AddressOf HandleCalibrationMode
        ScaleFonts(e)
        'Legge il BackGroundImage
        LoadBackgroundImage()

        _isRefreshing = False
        PendingWrites.Clear()
        'Velocizzazione Framework
        RefreshTimer.Enabled = False
        RefreshTimer.Interval = 15
        AddHandler RefreshTimer.Tick, AddressOf OnWriterChanged
        'intervallo di tempo in cui puo arrivare una sola variabile 
        _pollTimer.Interval = 350
        AddHandler _pollTimer.Tick, AddressOf OnHostMoved
        _pollTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Used when the host is another ScreenContent rather than a form. Only its Click is hooked,
    ''' with no FormClosing, Activated, Deactivate or form key handlers. ContentPanel must hold a
    ''' VScrollBar named VScrollBarO, otherwise the lookup yields Nothing and the AddHandler on it
    ''' throws.
    ''' </summary>
    Public Sub New(ByVal b As ScreenContent, ByVal e As ScreenContent, ByVal i As Short)
        MyBase.New()

        _fallbackScreen = b
        ContentPanel = e
        FormIndex = i
        AddHandler _fallbackScreen.Click, AddressOf OnFormActivated

        AddHandler ContentPanel.DoubleClick, AddressOf OnDisplayModeCheck
        AddHandler ContentPanel.Paint, AddressOf OnStripChartPaint
        AddHandler ContentPanel.MouseDown, AddressOf OnAreaMouseDown
        AddHandler ContentPanel.MouseUp, AddressOf OnAreaMouseUp
        AddHandler ContentPanel.MouseMove, AddressOf OnAreaMouseMove
        AddHandler ContentPanel.MouseWheel, AddressOf OnAreaMouseWheel
        AddHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp

        AddHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
        AddHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
        AddHandler ContentPanel.MouseHover, AddressOf HandleCalibrationMode

        AddHandler CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
        ScaleFonts(e)
        'Legge il BackGroundImage
        LoadBackgroundImage()

        _isRefreshing = False
        PendingWrites.Clear()
        'Velocizzazione Framework
        RefreshTimer.Enabled = False
        RefreshTimer.Interval = 15
        AddHandler RefreshTimer.Tick, AddressOf OnWriterChanged
        'intervallo di tempo in cui puo arrivare una sola variabile 
        _pollTimer.Interval = 350
        AddHandler _pollTimer.Tick, AddressOf OnHostMoved
        _pollTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Looks for JPEG files in a "background" subfolder of the screen's Databasepath. The pattern
    ''' *.jp*g matches both photo.jpg and photo.jpeg. The result is only stored in _backgroundImage;
    ''' this method never assigns it to ContentPanel.
    ''' </summary>
    Public Sub LoadBackgroundImage()
        Dim dbPath As String
        Dim dbName As String
        Dim dbExtension As String

        ' Cleared first so that a missing folder or a bad file leaves no image from a previous
        ' load. The panel lets go of the old image before it is disposed.
        If _backgroundImage IsNot Nothing Then
            ContentPanel.BackgroundImage = Nothing
            _backgroundImage.Dispose()
        End If
        _backgroundImage = Nothing

        ' Each path part is trimmed, so stray spaces in the stored settings do not break
        ' Path.Combine.
        dbPath = Trim(FormStates(FormIndex).Databasepath)
        dbName = Trim(FormStates(FormIndex).DatabaseName)
        dbExtension = Trim(FormStates(FormIndex).DatabaseExtension)

        'Cerco nella cartella del progetto un file JPG / JPEG
        Dim cartella_background As String = Path.Combine(dbPath, "background")
        Dim Impostazioni As FileInfo() = New FileInfo() {}

        Try
            ' A missing folder or an unreadable image throws here or in FromFile. The empty Catch
            ' swallows it and leaves _backgroundImage as Nothing.
            Impostazioni = New DirectoryInfo(cartella_background).GetFiles("*.jp*g")

            'Per il momento ne prendo solo uno.
            If Impostazioni.Length > 0 Then
                ' When several files match, the first entry GetFiles returns is used and the rest
                ' are ignored.
                _backgroundImage = System.Drawing.Image.FromFile(Impostazioni(0).FullName)
            End If

        Catch
            'NONFA NULLA 
        End Try
    End Sub

    ''' <summary>
    ''' Computes one target size from ZoomFactor and applies it to the controls gathered by
    ''' MelriZa.ControlsCollection from b that expose a Font property. For example, with a target of
    ''' 12, a 9 pt bold label becomes 12 pt bold in the same family, and a 14 pt label stays at 14
    ''' pt.
    ''' </summary>
    Private Sub ScaleFonts(ByVal b As Control)

        Dim fontSize As Single = CalneZa.FontModule.GetCustomFontSize(ZoomFactor)
        Dim cc As New MelriZa.ControlsCollection(b)
        For Each c As Control In cc.Controls
            Dim ty = c.GetType()
            If ty.GetProperty("Font") IsNot Nothing Then
                ' Fonts are only enlarged, never shrunk. The control's font style is kept when
                ' it is enlarged.
                If fontSize > c.Font.Size Then
                    c.Font = New System.Drawing.Font(c.Font.FontFamily, fontSize, c.Font.Style)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the per-screen log flag and marks the screen Modified. DisableLogging is the exact
    ''' mirror.
    ''' </summary>
    Public Sub EnableLogging()
        FormStates(FormIndex).LogEnable = True
        Modified = True
    End Sub

    Public Sub DisableLogging()
        FormStates(FormIndex).LogEnable = False
        Modified = True
    End Sub

   
    ''' <summary>
    ''' Copies values by column name, only for names present in both rows. With source columns A, B,
    ''' C and target columns B, C, D, only B and C are overwritten, and D keeps its value.
    ''' </summary>
    Public Sub CopyMatchingColumns(ByVal trx1 As DataRow, ByRef Rs As DataRow)

        For Each cx As DataColumn In trx1.Table.Columns
            If Rs.Table.Columns.Contains(cx.ColumnName) Then
                Rs.Item(cx.ColumnName) = trx1.Item(cx.ColumnName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only when the load-complete flag is set and HasEnabledWriters returns False. And does
    ''' not short-circuit, so HasEnabledWriters is evaluated in both cases.
    ''' </summary>
    Public Function IsEditorReady() As Boolean
        Return FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE And Not HasEnabledWriters()
    End Function

    ''' <summary>
    ''' The list is shown modally with frmMDI as owner, so this call returns only after it is
    ''' closed.
    ''' </summary>
    Public Sub ShowSamplingValueList()
        Dim frmsamplinglist As New frmSamplingValueList(FormIndex)
        frmsamplinglist.ShowDialog(frmMDI)
    End Sub


    ''' <summary>
    ''' Finds a sampling type and interval shared by the eligible controls so the dialog can start
    ''' from them. If they differ, the dialog gets the default values of both instead.
    ''' </summary>
    Public Sub ShowRefreshIntervalDialog()
        Dim st As SamplingTypes = Nothing
        Dim si As Double = Nothing
        Dim iCntCtrlSelezionati As Integer = 0


        For Each c As CtrlWinClass In ControlCache(FormIndex).Values
            ' A control counts when CtrlAggiornabile is set and it is either selected or of tipo
            ' 104 or 105, even if unselected.
            If c.CtrlAggiornabile And (c.Selected Or c.tipo = 104 Or c.tipo = 105) Then 'SUPERVISOR or supergroup
                iCntCtrlSelezionati += 1
                If iCntCtrlSelezionati = 1 Then
                    st = c.SamplingType
                    si = c.MinimumSamplingIntervalInSeconds
                Else

                    ' The first differing control ends the scan. For example, selected controls at
                    ' 0.5 s and 1.0 s reset st and si to their defaults, and later controls are
                    ' not checked.
                    If st <> c.SamplingType Or si <> c.MinimumSamplingIntervalInSeconds Then
                        st = Nothing
                        si = Nothing
                        Exit For
                    End If
                End If
            End If
        Next

        ' With no eligible control, neither the dialog nor BuildRequestedSamplingRates runs.
        If iCntCtrlSelezionati > 0 Then
            Dim fsrt As New frmSetRefreshInterval(st, si)
            ' The handler is attached before ShowDialog, so NewTime applies the choice while the
            ' modal dialog is still open.
            AddHandler fsrt.NewTime, AddressOf ApplyRefreshInterval
            fsrt.ShowDialog(frmMDI)
            fsrt.Dispose()

            'CALIBRAZIONE PASSA ANCHE QUI:
            CalibrationTools.BuildRequestedSamplingRates()
        End If
    End Sub

   
    ''' <summary>
    ''' Writes the chosen type and interval to the same controls the dialog was built from, minus
    ''' tipo 1. Only fields that actually differ are written, so an unchanged choice leaves Modified
    ''' untouched. A control whose interval and type both change passes through HandleEmptyControl
    ''' twice.
    ''' </summary>
    Private Sub ApplyRefreshInterval(ByVal st As SamplingTypes, ByVal si As Double)

        Dim iCntCtrlSelezionati As Integer = 0

        For Each c As CtrlWinClass In ControlCache(FormIndex).Values

            If c.CtrlAggiornabile And (c.Selected Or c.tipo = 104 Or c.tipo = 105) And c.tipo <> 1 Then 'SUPERVISOR or supergroup
                If c.MinimumSamplingIntervalInSeconds <> si Then
                    c.MinimumSamplingIntervalInSeconds = si
                    Modified = True
                    HandleEmptyControl(c)
                End If
                If c.SamplingType <> st Then
                    c.SamplingType = st
                    ' SettaLetturaContinua runs only when the sampling type changes, not when just
                    ' the interval changes.
                    c.SettaLetturaContinua()
                    Modified = True
                    HandleEmptyControl(c)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Does nothing outside the calibration communication sub-mode.
    ''' </summary>
    Public Sub RefreshCalibrationGraphs()
        If FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            For Each c As CtrlWinClass In ControlCache(FormIndex).Values
                Select Case c.tipo
                    Case 104, 105
                        ' Each tipo 104 or 105 control refreshes its own calibration array.
                        DirectCast((ControlsByKey.Item(c.MyKeyInCollection)), Controllo_tipo_CalibrationArray).refreshGraphs()
                    Case Else

                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' The sender is a child of the slider, so its Parent is cast to reach the
    ''' Controllo_SliderDouble. The binary slider value goes through CInt, which throws
    ''' OverflowException if the value is outside Integer range.
    ''' </summary>
    Private Sub OnSliderReleased(ByVal sender As Object, ByVal e As EventArgs)
        Dim c As Controllo_SliderDouble = CType(CType(sender, Control).Parent, Controllo_SliderDouble)
        ApplySliderValue(c, CInt(c.GetSlidingFreedomValueBin))
    End Sub
    ''' <summary>
    ''' Turns a slider position into device values and editor text. The other editors are disabled
    ''' and the editor controls placed before the key check, so that part happens even when the
    ''' lookup fails.
    ''' </summary>
    Public Sub ApplySliderValue(ByVal c As Controllo_SliderDouble, ByVal newValueULONG As Integer)


        Dim valueDouble As Double
        Dim Chiavecontrollo As Boolean = False
        Dim co As CtrlWinClass = CalibrationTools.FindControlByKey(c.ControlKey, Chiavecontrollo)
        DisableOtherEditors(Nothing, co, False)
        PlaceEditorControls(co)

        ' Everything below runs only when Chiavecontrollo is True after FindControlByKey.
        If Chiavecontrollo Then
            valueDouble = c.GetSlidingFreedomValueDouble(co)

            If EditorsByKey.ContainsKey(c.ControlKey) Then
                Dim txtedit As TextBox = EditorsByKey.Item(c.ControlKey).EditFreedomTextBox
                co.Valore_FLOAT_DaDevice = valueDouble
                ' The binary value is passed through ForcePositive on the first device's
                ' communication object before it is stored.
                co.Valore_ULONG_DaDevice = AppContext.AppContext.Devices(0).ECTCommObj.ForcePositive(newValueULONG, co)

                ' The stored value is kept as hexadecimal text as well, for example 255 becomes
                ' "FF".
                co.DatoHex_Interpretato = Hex(co.Valore_ULONG_DaDevice)

                ' Only tipo 2, 103 and 11 rewrite the text box. For other tipos the box keeps its
                ' old text, and that old text is what PushHistory receives below.
                Select Case co.tipo
                    Case 2, 103
                        Dim ttt_FT As String = FormatValue(co)
                        txtedit.Text = ttt_FT
                        txtedit.SelectionStart = txtedit.TextLength
                    Case 11
                        Dim ttt_FTthr As String = FormatValueWithFallback(co)
                        txtedit.Text = ttt_FTthr
                        txtedit.SelectionStart = txtedit.TextLength
                End Select
                ' When InstantApplyMode is 1 the change is pushed at once, but a control with
                ' CustomSliderManagement decides by its own flag instead.
                Dim bInviaSmart As Boolean = (InstantApplyMode = 1)
                If co.CustomSliderManagement Then
                    bInviaSmart = co.SliderChangeInstantlyApplied
                End If
                If bInviaSmart Then

                    ' The value pushed is the text just written to the box, not valueDouble.
                    Dim ttt As String = txtedit.Text

                    PushHistory(co, ttt)


                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no editor is registered under the control's key. Otherwise the caret is
    ''' moved to the end so further typing appends.
    ''' </summary>
    Public Sub SetFreedomText(ByVal co As CtrlWinClass, ByVal ttt As String)
        If EditorsByKey.ContainsKey(co.MyKeyInCollection) Then
            Dim txtedit As TextBox = EditorsByKey.Item(co.MyKeyInCollection).EditFreedomTextBox

            txtedit.Text = ttt
            txtedit.SelectionStart = txtedit.Text.Length

        End If
    End Sub
    ''' <summary>
    ''' A hidden slider is left unchanged, so it can differ from the value until it is updated again
    ''' while visible.
    ''' </summary>
    Public Sub SetFreedomSliderValue(ByVal co As CtrlWinClass, ByVal valueDouble As Double)
        If EditorsByKey.ContainsKey(co.MyKeyInCollection) Then
            Dim selectCtrlData As Controllo_SliderDouble = EditorsByKey.Item(co.MyKeyInCollection).EditFreedomSlider
            If selectCtrlData.Visible Then
                selectCtrlData.SetSlidingFreedomValueDouble(co, valueDouble)

            End If

        End If
    End Sub
End Class


End Namespace
