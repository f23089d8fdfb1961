' Binds a calibration child window (a metro form, a native form or a bare panel) and its screen
' content to shared click, key, mouse, paint and scroll handlers, then scales fonts up and loads a
' background image from the window's database folder. Every method reads or writes the shared
' DisplayStates(WindowIndex) entry and picks its controls from the shared WindowControls list by
' comparing windowindex, so WindowIndex must be set before anything else runs. The refresh flow
' goes ShowRefreshIntervalDialog, the dialog's NewTime event, then ApplyRefreshInterval. The
' slider flow goes OnSliderChanged, SetSliderValue, then ConvertHexToText or FormatHexValue, which
' fill _valueTextBox, whose text is sent to the device in communication mode 1.
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports MelriZa
Imports TalvaLor, DorroLio
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports CalneZa.EvneZa
Imports AppContext.AppState

Namespace DeviceWindows


Partial Friend Class CalibrationLayout

    'Variabili usate per l'ancoramento
    Private _backgroundImage As Image = Nothing

    Public ParameterGrid As SuperGridControl
    Public ValueGrid As SuperGridControl
    Public HistoryGrid As SuperGridControl
    Public DetailGrid As SuperGridControl
    Public MainSplitter As SplitContainer
    Public DetailSplitter As SplitContainer
    Public GridSplitter As SplitContainer
    Public StatusLabel As Label

    Public Event SamplingTimeChaged As BarActivatedHandler

    Private MinKeyInterval As Long = 20
    Private MaxVisibleRows As Integer = 17
    ''' <summary>
    ''' Each constructor leaves this timer disabled with a 15 ms interval and OnEditFlagCheck as its
    ''' Tick handler, so polling only starts once other code sets Enabled.
    ''' </summary>
    Private _pollTimer As Timer = New Timer() ' timer con tempo di intervento più piccolo possibile

    '------------------------------------------------------------------------------------------------
    Dim _isLoaded As Boolean = False
    ''' <summary>
    ''' Emptied again in each constructor, so a new layout never starts with queued entries.
    ''' </summary>
    Dim _bookQueue As New List(Of BookWritingClass)
    Dim LastKeyTick As Long
    Dim _lastWidth As Integer
    Dim _lastHeight As Integer
    Dim StoredLeft As Integer
    Dim StoredTop As Integer
    Dim StoredWidth As Integer

    Dim StoredHeight As Integer
    Dim _lastIndex As Integer
    Dim _scrollPosition As Integer

    Private _controllableCount As Integer = 0
    Private _orderIndexes As New List(Of Integer)
    '-----------------------------------------------------------------------------------------------
    Private _gridDepth As Short = 3
    Private _columnLayout As Short = 3

    Public StripChart As DisplayHost.Panels.StripChart
    Public _logger As LogClass

    Private _isReadOnly As Boolean

    Private _levelCount As Short = 2
    Private _undoHistory As Collection
    Private _redoHistory As Collection

    Private _hintTip As ToolTip

    ''' <summary>
    ''' RefreshCalibrationGraphs walks these items as plain Object values and acts only on the
    ''' Controllo_tipo_CalibrationArray ones.
    ''' </summary>
    Public ControlsByKey As Collection   'array degli oggetti grafici

    Private _primaryVariable As DrawStyle
    Private _leftBounds As DrawStyle
    Private _bottomBounds As DrawStyle
    Private _quaternaryVariable As DrawStyle
    Private HighlightBox As PictureBox

    Private _selectionBox As MyPictureBox
    Private _previewBox As MyPictureBox

    Private _activeSlot As Integer
    Private _valueTextBox As TextBox

    Private _valueSlider As Controllo_SliderDouble

    ''' <summary>
    ''' The control that SetSliderValue and ConvertHexToText write into; it must be set, together
    ''' with _valueSlider and _valueTextBox, before any slider event fires.
    ''' </summary>
    Public EditedControl As CtrlWinClass
    Private StatusRows() As CommEntry
    Public _titleText As String
    Public IsModified As Boolean

    ''' <summary>
    ''' Stores the form, content and index first, because LoadBackground indexes DisplayStates by
    ''' WindowIndex and the AddHandler calls use ChildForm and Screen. OnChildKeyDown and
    ''' IgnoreKeyDown are attached to the form's key events, to Screen's KeyDownPre/KeyUpPre and to
    ''' Screen's KeyDown/KeyUp, so a change to either handler affects all three routes.
    ''' </summary>
    Public Sub New(ByVal form As ChildForm_METRO, ByVal content As ScreenContent, ByVal index As Short)

        '----------------------------------------------------------
        ChildForm = form
        Screen = content
        WindowIndex = index
        '-----------------------------------------------------------
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Control).Click, AddressOf OnChildClick
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Form).FormClosing, AddressOf OnFormClosing
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Form).Activated, AddressOf SelectWindowOnClick
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Form).Deactivate, AddressOf OnChildDeactivate
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Control).KeyUp, AddressOf IgnoreKeyDown
        AddHandler CType(CType(ChildForm, ChildForm_METRO), Control).KeyDown, AddressOf OnChildKeyDown
        AddHandler Screen.DoubleClick, AddressOf OnRepaintRequested
        AddHandler Screen.Paint, AddressOf OnPaintStripChart
        AddHandler Screen.MouseDown, AddressOf OnMouseDown
        AddHandler Screen.MouseUp, AddressOf OnMouseUp
        AddHandler Screen.MouseMove, AddressOf OnMouseMove
        AddHandler Screen.MouseWheel, AddressOf OnMouseWheel
        AddHandler Screen.KeyDownPre, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUpPre, AddressOf IgnoreKeyDown

        AddHandler Screen.KeyDown, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUp, AddressOf IgnoreKeyDown

        AddHandler Screen.MouseHover, AddressOf OnDisplayModeCheck
        ' Runs before LoadBackground and before the flags are reset, so font scaling does not
        ' depend on load state.
        ApplyCustomFontSize(content) 'reimposto i tipi di font in tutta la finestra.
        LoadBackground()

        'Reset variabili
        _isLoaded = False
        _bookQueue.Clear()

        'inizializzo il timer per la gestione del grafico real time
        _pollTimer.Enabled = False
        _pollTimer.Interval = 15
        AddHandler _pollTimer.Tick, AddressOf OnEditFlagCheck


    End Sub
    ''' <summary>
    ''' Same wiring as the metro constructor, except that each event is hooked directly on ChildForm
    ''' cast to ChildForm_NATIVE.
    ''' </summary>
    Public Sub New(ByVal form As ChildForm_NATIVE, ByVal content As ScreenContent, ByVal index As Short)

        '----------------------------------------------------------
        ChildForm = form
        Screen = content
        WindowIndex = index
        '-----------------------------------------------------------
        AddHandler CType(ChildForm, ChildForm_NATIVE).Click, AddressOf OnChildClick
        AddHandler CType(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing
        AddHandler CType(ChildForm, ChildForm_NATIVE).Activated, AddressOf SelectWindowOnClick
        AddHandler CType(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf OnChildDeactivate
        AddHandler CType(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf IgnoreKeyDown
        AddHandler CType(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf OnChildKeyDown
        AddHandler Screen.DoubleClick, AddressOf OnRepaintRequested
        AddHandler Screen.Paint, AddressOf OnPaintStripChart
        AddHandler Screen.MouseDown, AddressOf OnMouseDown
        AddHandler Screen.MouseUp, AddressOf OnMouseUp
        AddHandler Screen.MouseMove, AddressOf OnMouseMove
        AddHandler Screen.MouseWheel, AddressOf OnMouseWheel
        AddHandler Screen.KeyDownPre, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUpPre, AddressOf IgnoreKeyDown

        AddHandler Screen.KeyDown, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUp, AddressOf IgnoreKeyDown

        AddHandler Screen.MouseHover, AddressOf OnDisplayModeCheck
        ApplyCustomFontSize(content) 'reimposto i tipi di font in tutta la finestra.
        LoadBackground()

        'Reset variabili
        _isLoaded = False
        _bookQueue.Clear()

        'inizializzo il timer per la gestione del grafico real time
        _pollTimer.Enabled = False
        _pollTimer.Interval = 15
        AddHandler _pollTimer.Tick, AddressOf OnEditFlagCheck


    End Sub
    ''' <summary>
    ''' Panel variant: besides the screen handlers, only the panel's Click is hooked, with no
    ''' closing or activation events. Screen must contain a VScrollBar named "VScrollBarO", because
    ''' its ValueChanged is hooked without a check.
    ''' </summary>
    Public Sub New(ByVal panel As ScreenContent, ByVal content As ScreenContent, ByVal index As Short)

        '----------------------------------------------------------
        FallbackPanel = panel
        Screen = content
        WindowIndex = index
        AddHandler FallbackPanel.Click, AddressOf OnChildClick
        AddHandler Screen.DoubleClick, AddressOf OnRepaintRequested
        AddHandler Screen.Paint, AddressOf OnPaintStripChart
        AddHandler Screen.MouseDown, AddressOf OnMouseDown
        AddHandler Screen.MouseUp, AddressOf OnMouseUp
        AddHandler Screen.MouseMove, AddressOf OnMouseMove
        AddHandler Screen.MouseWheel, AddressOf OnMouseWheel

        AddHandler Screen.KeyDownPre, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUpPre, AddressOf IgnoreKeyDown

        AddHandler Screen.KeyDown, AddressOf OnChildKeyDown
        AddHandler Screen.KeyUp, AddressOf IgnoreKeyDown

        AddHandler Screen.MouseHover, AddressOf OnDisplayModeCheck
        AddHandler CType(Screen.Controls.Item("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged

        ApplyCustomFontSize(content) 'reimposto i tipi di font in tutta la finestra.
        LoadBackground()

        'Reset variabili
        _isLoaded = False
        _bookQueue.Clear()

        'inizializzo il timer per la gestione del grafico real time
        _pollTimer.Enabled = False
        _pollTimer.Interval = 15
        AddHandler _pollTimer.Tick, AddressOf OnEditFlagCheck


    End Sub
    ''' <summary>
    ''' Clears the previous image first, so a reload that finds no file leaves _backgroundImage as
    ''' Nothing rather than keeping a stale picture.
    ''' </summary>
    Public Sub LoadBackground()
        Dim dbPath As String
        Dim dbName As String
        Dim dbExtension As String
        _backgroundImage = Nothing

        ' Folder, name and extension are trimmed, but only the folder is used to build the lookup
        ' path below.
        dbPath = Trim(DisplayStates(WindowIndex).Databasepath)
        dbName = Trim(DisplayStates(WindowIndex).DatabaseName)
        dbExtension = Trim(DisplayStates(WindowIndex).DatabaseExtension)

        '------------------------------------------------------------------------------------
        'file utilizzato per gli ancoramenti
        '------------------------------------------------------------------------------------
        Dim imageFiles() As FileInfo      'elenco file image
        Dim sourceDir As DirectoryInfo   'directory source immagini
        Dim backgroundPath As String

        ' The images are looked for in a "background" subfolder of the window's database folder.
        backgroundPath = Path.Combine(dbPath, "background")

        'Se esite creo il riferimento alla directory con immagini di sfondo
        ReDim imageFiles(-1)
        Try
            sourceDir = New DirectoryInfo(backgroundPath)
            ' The pattern "*.jp*g" matches both .jpg and .jpeg. When several files match, the
            ' first one GetFiles returns is used, and that order is not guaranteed by the
            ' framework.
            imageFiles = sourceDir.GetFiles("*.jp*g") 'solo jpg file
            If imageFiles.Length > 0 Then
                'carica l'immagine che viene usata per gli ancoramenti
                _backgroundImage = Image.FromFile(imageFiles(0).FullName)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only enlarges fonts and never shrinks them. For example, with a custom size of 10 a control
    ''' at 8.25 gets a new 10 pt font in the same family, while a control at 12 is left alone. The
    ''' Font(FontFamily, Single) constructor gives a Regular style, so bold or italic is dropped on
    ''' the controls it resizes.
    ''' </summary>
    Private Sub ApplyCustomFontSize(ByVal container As Control)
        Dim fontSize As Single = FontModule.GetCustomFontSize()
        Dim allControls As New ControlsCollection(container)
        Dim ctrl As Control
        For Each ctrl In allControls.Controls
            Dim ctrlType As Type = ctrl.GetType()
            If ctrlType.GetProperty("Font") IsNot Nothing Then
                If fontSize > ctrl.Font.Size Then ctrl.Font = New Font(ctrl.Font.FontFamily, fontSize)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Besides the logging flag, it raises StatoDatiModificati so the window's state counts as
    ''' changed.
    ''' </summary>
    Public Sub EnableLogging()
        DisplayStates(WindowIndex).LogEnable = True
        DisplayStates(WindowIndex).StatoDatiModificati = True
    End Sub

    ''' <summary>
    ''' Mirrors EnableLogging: it clears the flag and also marks the data as modified.
    ''' </summary>
    Public Sub DisableLogging()
        DisplayStates(WindowIndex).LogEnable = False
        DisplayStates(WindowIndex).StatoDatiModificati = True

    End Sub
    ''' <summary>
    ''' Copies values only for column names that exist in both tables and ignores the rest. For
    ''' example, with source columns A and B and target columns B and C, only B is copied. Values
    ''' are assigned as they are, so type conversion follows DataRow rules.
    ''' </summary>
    Public Sub CopyMatchingColumns(ByVal source As DataRow, ByRef target As DataRow)
        Dim column As DataColumn
        For Each column In source.Table.Columns
            If target.Table.Columns.Contains(column.ColumnName) Then
                target.Item(column.ColumnName) = source.Item(column.ColumnName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only when the editor-loaded flag is set and EditFreedomFlag is False. VB's And
    ''' evaluates both operands.
    ''' </summary>
    Public Function IsEditorReady() As Boolean
        Dim isReady As Boolean
        isReady = DisplayStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE And (DisplayStates(WindowIndex).EditFreedomFlag = False)
        Return isReady

    End Function

    Public Sub ShowSamplingValueList()

        'Apertura Form Set Refresh
        Dim w As New frmSamplingValueList(WindowIndex)
        ' Modal, owned by the main form, so the call blocks until the dialog closes.
        w.ShowDialog(UiServices.MainForms.FormHost.MainForm)

    End Sub

    ''' <summary>
    ''' Seeds the dialog with one shared sampling type and time. Eligible controls are those in this
    ''' window that are updatable and either selected or of tipo 104 or 105. The first one gives the
    ''' starting values, and any later mismatch resets both to 0 and stops the scan. For example,
    ''' three controls at type 1 and 0.5 s followed by one at type 2 open the dialog with 0 and 0.
    ''' With no eligible control the dialog is not shown.
    ''' </summary>
    Public Sub ShowRefreshIntervalDialog()

        'Apertura Form Set Refresh
        Dim SamplingType As Integer
        Dim SamplingTime As Double
        Dim i As Integer
        Dim CurrCtrlWinClass As CtrlWinClass
        Dim w As frmSetRefreshInterval

        '-------------------------------------------------------------------------------------------------------------------------------------
        'Come valore di partenza utilizzo quello del primo e poi faccio il controllo se all'interno della maschere sono presenti grafici o
        'altri device con varie tipologie di sampling 
        i = 0
        SamplingType = 0
        For Each CurrCtrlWinClass In WindowControls
            'aggiorno solo quelli che sono aggiornabili e che non hanno l'ad_right 
            If CurrCtrlWinClass.windowindex = WindowIndex And CurrCtrlWinClass.CtrlAggiornabile = True _
               And (CurrCtrlWinClass.Selected = True _
               Or CurrCtrlWinClass.tipo = 104 _
               Or CurrCtrlWinClass.tipo = 105) Then

                i = i + 1
                If i = 1 Then
                    SamplingType = CurrCtrlWinClass.SamplingType
                    SamplingTime = CurrCtrlWinClass.MinimumSamplingIntervalInSeconds
                Else
                    If SamplingType <> CurrCtrlWinClass.SamplingType Or SamplingTime <> CurrCtrlWinClass.MinimumSamplingIntervalInSeconds Then
                        SamplingType = 0
                        SamplingTime = 0
                        Exit For

                    End If

                End If

            End If

        Next
        'se non ci sono elementi che soddisfano tale condizioni esco
        If i = 0 Then Exit Sub
        '-------------------------------------------------------------------------------------------------------------------------------------
        'Apro la maschera di imposazione del set refresh inerval
        w = New frmSetRefreshInterval(SamplingType, SamplingTime)

        'ritorno l asampling time e la windo visualizzata
        AddHandler w.NewTime, AddressOf ApplyRefreshInterval
        w.ShowDialog(UiServices.MainForms.FormHost.MainForm)


    End Sub
    ''' <summary>
    ''' Uses the same filter as ShowRefreshIntervalDialog and also skips tipo 1. Each field is
    ''' written only when it differs, and StatoDatiModificati is raised only when something actually
    ''' changed.
    ''' </summary>
    Private Sub ApplyRefreshInterval(ByVal samplingType As Integer, ByVal samplingTime As Double)
        'in input ho il nuovo tempo di aggiornamento del grafico
        Dim CurrCtrlWinClass As CtrlWinClass

        For Each CurrCtrlWinClass In WindowControls
            'aggiorno solo quelli che sono aggiornabili e che non hanno l'ad_right 
            If CurrCtrlWinClass.windowindex = WindowIndex And CurrCtrlWinClass.CtrlAggiornabile = True _
            And (CurrCtrlWinClass.Selected = True _
            Or CurrCtrlWinClass.tipo = 104 _
            Or CurrCtrlWinClass.tipo = 105) And CurrCtrlWinClass.tipo <> 1 Then

                If CurrCtrlWinClass.MinimumSamplingIntervalInSeconds <> samplingTime Then
                    CurrCtrlWinClass.MinimumSamplingIntervalInSeconds = samplingTime
                    DisplayStates(WindowIndex).StatoDatiModificati = True
                End If
                '---------------------------------------------------------------------------------------------------------
                If CurrCtrlWinClass.SamplingType <> samplingType Then
                    CurrCtrlWinClass.SamplingType = samplingType
                    ' Only a change of sampling type re-applies continuous reading; a change of
                    ' time alone does not.
                    CurrCtrlWinClass.SettaLetturaContinua()
                    DisplayStates(WindowIndex).StatoDatiModificati = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing outside the calibration communication submode, or when this window has no tipo
    ''' 104 or 105 control.
    ''' </summary>
    Public Sub RefreshCalibrationGraphs()
        Dim ctrl As CtrlWinClass
        If DisplayStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

            For Each ctrl In WindowControls

                If ctrl.windowindex = WindowIndex Then
                    Select Case ctrl.tipo
                        Case 104, 105
                            ' The first tipo 104 or 105 control in this window refreshes the
                            ' graphs of every calibration array in ControlsByKey once.
                            Dim graphObj As Object
                            For Each graphObj In ControlsByKey
                                If TypeOf graphObj Is Controllo_tipo_CalibrationArray Then
                                    CType(graphObj, Controllo_tipo_CalibrationArray).refreshGraphs()
                                End If
                            Next
                            Exit For

                    End Select

                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Passes the slider's binary position; SetSliderValue reads the matching double from the
    ''' slider itself.
    ''' </summary>
    Private Sub OnSliderChanged()
        SetSliderValue(_valueSlider.GetSlidingFreedomValueBin)

    End Sub

    ''' <summary>
    ''' Stores the slider's double as the device float value, the forced-positive binary through
    ''' communication channel 0, and its hex form. Then it fills the text box through
    ''' ConvertHexToText for tipo 2 and 103, or FormatHexValue for tipo 11. For any other tipo the
    ''' text box keeps its earlier text, and that text is what mode 1 sends.
    ''' </summary>
    Public Sub SetSliderValue(ByVal binaryValue As Integer)
        '----------------------------------------
        'Creazione code valore in console relativamente al valore inserito da slide, in modo manuale.
        '------------------------------------------------------------------------------------------------
        Dim sliderValue As Double

        sliderValue = _valueSlider.GetSlidingFreedomValueDouble(EditedControl)
        EditedControl.ValoreFloatDaDevice = sliderValue
        EditedControl.ValoreBinarioDaDevice_positivo = AppContext2.AppContext.CommChannels(0).ECTCommObj.ForcePositive(binaryValue, EditedControl)
        '-------------------------------------------------------------------
        EditedControl.DatoHex_Interpretato = Hex(EditedControl.ValoreBinarioDaDevice_positivo)

        Select Case EditedControl.tipo

            Case 2, 103
                Dim valueText As String
                valueText = ConvertHexToText(EditedControl)
                _valueTextBox.Text = valueText
                ' Puts the caret after the last character so typing continues at the end.
                _valueTextBox.SelectionStart = _valueTextBox.TextLength

            Case 11
                '''''''''''''   Conversione dato pressione   '''''''''''''''''''''''''''
                Dim s As String
                s = FormatHexValue(EditedControl)
                _valueTextBox.Text = s
                _valueTextBox.SelectionStart = _valueTextBox.TextLength
        End Select

        If CommunicationMode = 1 Then
            SendEditedValue(EditedControl, _valueTextBox.Text)
        End If

    End Sub

    Public Sub SetValueText(ByVal str As String)
        'utilizzata per l'assegnazione del valore iniziale alla texbox a seguito 
        'del cambiamento di unità di misura
        _valueTextBox.Text = str
        ' Puts the caret at the end, as SetSliderValue does.
        _valueTextBox.SelectionStart = _valueTextBox.Text.Length

    End Sub
    ''' <summary>
    ''' Builds the display text from DatoHex_Interpretato or the raw values, and also stores the
    ''' engineering value in ctrl.Dato_ING_Scaled as a side effect. Case 1024 returns a string and
    ''' leaves Dato_ING_Scaled untouched.
    ''' </summary>
    Public Function ConvertHexToText(ByRef ctrl As CtrlWinClass) As String
        Dim result As String
        result = ""

        Select Case ctrl.CustomConversionANDType
            Case 512, 1280
                ' Hex display. The scaled value is the hex parsed back to a number, or 0 if
                ' parsing throws.
                result = "0x" & ctrl.DatoHex_Interpretato
                Try
                    ctrl.Dato_ING_Scaled = ValEsa("0x" & ctrl.DatoHex_Interpretato)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    ctrl.Dato_ING_Scaled = 0
                End Try

            Case 768
                ' Binary-digit display; the scaled value is taken from the hex, as in the cases
                ' above.
                result = BIN_FROM_HEX(ctrl.DatoHex_Interpretato)
                Try
                    ctrl.Dato_ING_Scaled = ValEsa("0x" & ctrl.DatoHex_Interpretato)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    ctrl.Dato_ING_Scaled = 0
                End Try

            Case 1024
                ' Decodes CustomSize bytes of MainVariable as text.
                result = STRING_FROM_HEX(ctrl.DatoHex_Interpretato, ctrl.VarAddressAndSize.VarSource.CustomSize(MainVariable))

            Case Else
                ' Float variables are scaled from the device float and formatted with
                ' CustomFormat, skipping the binary path.
                If ctrl.DtbELFVarType = 3 Then 'tipico R5 (valore float)
                    Dim floatValue As Single

                    floatValue = CSng(ctrl.ValoreFloatDaDevice)
                    floatValue = IngOrigToScaledIng_X_Single(floatValue, ctrl.CustomG1, ctrl.CustomO1, ctrl.CustomG2, ctrl.CustomO2)

                    ctrl.Dato_ING_Scaled = floatValue
                    result = NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)

                Else
                    Dim valoreBinarioLetto_double As Double
                    Dim denominator As Double
                    Dim signRange As Double

                    valoreBinarioLetto_double = ctrl.ValoreBinarioDaDevice_positivo
                    signRange = 0
                    If IsSigned(ctrl.CustomConversionANDType) = True Then
                        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        'dato con segno
                        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        signRange = ControlValidation.BitMaskHelper.IntegerPower(256, ctrl.VarAddressAndSize.VarSource.CustomSize(MainVariable))

                        If valoreBinarioLetto_double >= signRange / 2 Then
                            valoreBinarioLetto_double = valoreBinarioLetto_double - signRange    'es. 234-256= -22
                        End If
                    End If

                    '-------------------------------------------------------------------------------------------------------------------------------------         
                    'aggiornamento con le informazioni fornite da ECT.
                    '-------------------------------------------------------------------------------------------------------------------------------------          
                    denominator = valoreBinarioLetto_double * ctrl.CustomG2 + ctrl.CustomO2
                    If denominator <> 0.0 Then

                        valoreBinarioLetto_double = (valoreBinarioLetto_double * ctrl.CustomG1 + ctrl.CustomO1) / denominator
                    Else
                        ' A zero denominator yields 0 rather than raising a division error or
                        ' giving an infinity.
                        valoreBinarioLetto_double = 0
                    End If
                    ctrl.Dato_ING_Scaled = valoreBinarioLetto_double
                    result = NUM_to_STRINGA_formato(ctrl.Dato_ING_Scaled, ctrl.CustomFormat)

                End If
        End Select

        Return result
    End Function

End Class
End Namespace
