Imports MelriZa

Namespace DisplayEditor
''' <summary>The display window's members that the program's start, workspace, pages and knobs call.</summary>
Partial Friend Class DisplayController

    ''' <summary>The window has neither its form nor its tab page.</summary>
    Public ReadOnly Property IsOffline As Boolean
        Get
            Return ChildForm Is Nothing AndAlso _fallbackScreen Is Nothing
        End Get
    End Property

    ''' <summary>Normal once the window's page is loaded; NotLoaded before.</summary>
    Public ReadOnly Property FormState As App.DeviceStatus.CalibrationTools.LoadStatus
        Get
            If MelriZaCommonModule.FormStates(FormIndex).Loaded Then Return App.DeviceStatus.CalibrationTools.LoadStatus.Normal
            Return App.DeviceStatus.CalibrationTools.LoadStatus.NotLoaded
        End Get
    End Property

    ''' <summary>The window becomes the active one: shown, in front and focused.</summary>
    Public Sub Activate()
        Shown = True
        If ChildForm IsNot Nothing Then CType(ChildForm, Form).Activate()
        OnActivated(Me, EventArgs.Empty)
    End Sub

    Public Sub Deactivate()
        OnDeactivated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>A page just created: its editor state (selection, undo and redo, chart) and its controls are built, and it is shown.</summary>
    Public Sub ShowWindow()
        SetArrayMovimento()
        Shown = True
    End Sub

    ''' <summary>The page's folder and name (no extension): the workspace keeps the name, its last part.</summary>
    Public Function GetFormPath() As String
        With MelriZaCommonModule.FormStates(FormIndex)
            Return Trim(.Databasepath) & "\" & Trim(.DatabaseName)
        End With
    End Function

    ''' <summary>The docked bar holding the window's tab page is shown or hidden.</summary>
    Public Sub SetBarVisible(ByVal visible As Boolean)
        Dim host As Control = _fallbackScreen
        While host IsNot Nothing AndAlso Not TypeOf host Is DevComponents.DotNetBar.Bar
            host = host.Parent
        End While
        If host IsNot Nothing Then host.Visible = visible
    End Sub

    ''' <summary>A key code (107 plus, 109 minus) sent to the window as a key press.</summary>
    Public Sub SendKeyCommand(ByVal keyCode As Integer)
        HandleKeyDown(ContentPanel, New KeyEventArgs(CType(keyCode, Keys)))
    End Sub

    Public Sub SetStatusText(ByVal text As String, ByVal append As Boolean)
        AppContext.AppContext.SetStatusText(text)
    End Sub

    ''' <summary>The window placed at its stored bounds and shown, maximized when it was saved so.</summary>
    Public Sub ApplyWindowBounds(ByVal maximized As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal applyBounds As Boolean)
        PlaceAndShow(False, x, y, w, h, applyBounds)
        If maximized Then SetWindowState(FormWindowState.Maximized)
    End Sub

    Public Sub FileInitialization(ByVal internalForm As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal applyBounds As Boolean)
        PlaceAndShow(False, x, y, w, h, applyBounds)
    End Sub

    ''' <summary>The status item itemName shows the device entry index (its display label, else its device).</summary>
    Public Sub ShowMessageByIndex(ByVal index As Integer, ByVal itemName As String)
        Dim info As StatusStrip = TryCast(ContentPanel.Controls("info"), StatusStrip)
        If info Is Nothing OrElse info.Items(itemName) Is Nothing Then Exit Sub
        Dim label As String = GetEntryLabel(index)
        info.Items(itemName).Text = If(String.IsNullOrEmpty(label), LineConfigs(index).label, label)
    End Sub

    ''' <summary>The strip chart shows its whole time window again.</summary>
    Public Sub ResetChartZoomStatus(ByVal keepZoom As Boolean)
        If ChartPane IsNot Nothing AndAlso Not keepZoom Then ChartPane.ResetTimeWindow()
    End Sub

    ''' <summary>The page's values are read once; False when nothing could be read.</summary>
    Public Function SchedaPrincipaleSbloccaCaricaLetturaValori(ByVal allControls As Boolean, ByVal lowPriority As Boolean) As Boolean
        Return ReadAllControls() > 0
    End Function

    ''' <summary>
    ''' The updatable controls of the page are read and logged in their order
    ''' (OrdineScritturaPerLogStoreEChart): two with the same order are listed in differences and
    ''' the list fails.
    ''' </summary>
    Public Function CtrlListHasCommPriorityDuplicates(ByVal differences As List(Of String)) As Boolean
        Dim seen As New Dictionary(Of Integer, TalvaLor.CtrlWinClass)
        For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            If ctrl.CtrlAggiornabile AndAlso ctrl.OrdineScritturaPerLogStoreEChart > 0 Then
                If seen.ContainsKey(ctrl.OrdineScritturaPerLogStoreEChart) Then
                    differences.Add(ctrl.OrdineScritturaPerLogStoreEChart & ": " & seen(ctrl.OrdineScritturaPerLogStoreEChart).DbMisBasePuro_get() & ", " & ctrl.DbMisBasePuro_get())
                Else
                    seen.Add(ctrl.OrdineScritturaPerLogStoreEChart, ctrl)
                End If
            End If
        Next
        Return differences.Count = 0
    End Function

    ''' <summary>After its table was read, the potentiometer shows the value and limits of the control.</summary>
    Public Sub UpdatePotentiometerDisplay(ByVal redraw As Boolean, ByVal ctrl As TalvaLor.CtrlWinClass, ByVal row As Integer, ByVal fromKnob As Boolean, ByVal showValue As Boolean, ByVal showLimits As Boolean)
        Dim found As Boolean
        Dim pot As Controllo_tipo_potenziometro = FindPotentiometer(ctrl.MyKeyInCollection, found)
        If Not found Then Exit Sub
        If showLimits Then SetPotRange(ctrl, GetMinLimit(ctrl), GetMaxLimit(ctrl))
        If showValue Then SetPotValue(ctrl, GetClampedPointerValue(ctrl))
        If redraw Then UpdateSideGridLayout(ctrl, pot)
    End Sub
End Class
End Namespace
