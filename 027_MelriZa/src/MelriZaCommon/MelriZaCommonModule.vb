' Holds the application's shared state as public module fields: display and layout settings,
' colours, timing ticks, editor and options-dialog settings, and the tab containers of open pages.
' It also declares the Win32 caret, shutdown-block, library-loading and system-colour functions.
' It defines the value types passed between forms, chief among them ConfigurationRecord, whose
' properties are second names for its own fields. No order of access is enforced: any code can
' read or set a field, and fields with initialisers get their values when the module is first
' used. EnableTab1000 is the only method; it reads FormStates and the calibration tools.
Imports System.Xml
Imports Nevron.Chart.WinForm.Controls
Imports System.Runtime.InteropServices
Imports MelriZa
Imports TalvaLor
Imports PropertiesPanel.FormController

Namespace MelriZaCommon
Partial Friend Module MelriZaCommonModule

    ''' <summary>
    ''' ZoomFactor starts at 1, so scaling by it changes nothing until it is set.
    ''' </summary>
    Public ZoomFactor As Single = 1
    Public SaveRequested As Boolean = False
    Public IsRunning As Boolean = False
    Public ActiveTabIndex As Integer
    Public AutoScroll As Boolean
    Public DockedTabsMode As Integer

    Public Structure ColumnDefinition
        Public Name As String
        Public Position As Integer
        Public Offset As Integer
        Public Alignment As Integer
        Public Label As String
        Public Tooltip As String

        ''' <summary>
        ''' Reset returns a reused entry to its cleared values: Position and Alignment become -1,
        ''' Offset becomes 0 and the text fields are emptied.
        ''' </summary>
        Public Sub Reset()
            Name = ""
            Position = -1
            Offset = 0
            Alignment = -1
            Label = ""
            Tooltip = ""
        End Sub
    End Structure

    ''' <summary>
    ''' State starts as ShapeType.Indefinito, the enum's zero value, because structure fields
    ''' default to 0.
    ''' </summary>
    Public Structure StateHolder
        Public State As ShapeType
    End Structure

    Public IsCalibrating As Boolean
    Public DisplayMode As Integer = 3
    Public CurrentLanguage As String
    Public DeviceChannelWindowIndex As Integer
    ''' <summary>
    ''' True while FormController's properties form is open. ShowForm sets it after its checks pass,
    ''' and HideForm clears it before saving the form's bounds.
    ''' </summary>
    Public IsFormPending As Boolean
    ''' <summary>
    ''' True only while ShowForm is calling Show on the properties form.
    ''' </summary>
    Public IsPositioning As Boolean
    ''' <summary>
    ''' ShowForm sets this to the display-window index that the properties form was opened for.
    ''' </summary>
    Public SelectedDisplayIndex As Integer
    Public SelectedDisplayName As String

    'in box testo
    Public Declare Function HideCaret Lib "user32.dll" (ByVal p0 As Integer) As Integer

    'in box testo
    Public Declare Function ShowCaret Lib "user32.dll" (ByVal p0 As Integer) As Integer
    ''' <summary>
    ''' FormController.HideForm sets this together with SavedFormLocation and SavedFormSize.
    ''' ShowForm applies those bounds only when this flag is True.
    ''' </summary>
    Public HasSavedLocation As Boolean = False

    Public SavedFormLocation As Point
    Public SavedFormSize As Size

    Public ConfigFilePath As String
    Public DataFolder As String
    Public LogFilePath As String
    Public MeasureTextColor As Integer
    Public MeasureBackColor As Integer
    Public ValueTextColor As Integer
    Public ValueBackColor As Integer
    Public CalibrationTimerArmed As Boolean
    Public CalibrationTimerStartTick As Long
    Public MarginRight As Integer
    Public MarginBottom As Integer
    Public DefaultValueTextColor As Integer
    Public DefaultValueBackColor As Integer
    ''' <summary>
    ''' ConfigurationRecord is a structure, so copying CurrentConfig to a local and changing the
    ''' copy leaves this field unchanged until the copy is assigned back.
    ''' </summary>
    Public CurrentConfig As ConfigurationRecord

    'in xml file
    Public ColumnDefinitions() As ColumnDefinition


    Public IsDefaultLayout As Boolean

    Public LayoutNames() As String

    ''' <summary>
    ''' TabContainers and RecentFiles are created when the module loads, so they start as empty
    ''' lists rather than Nothing. ExcludedNames has no initialiser and stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Public TabContainers As New List(Of UserControlTabContainer)
    Public CurrentTabContainer As UserControlTabContainer

    Public ScreenContents() As ScreenContent
    Public ItemControllers() As DisplayEditor.DisplayController

    Public CurrentIndex As Integer
    Public OffsetX As Integer
    Public OffsetY As Integer
    Public ZoneCount As Integer
    Public MaxItems As Integer
    Public MinItems As Integer
    Public PreviousIndex As Integer
    Public NextIndex As Integer
    Public CalibrationArrayMode As Integer
    Public RetryLimit As Integer

    Public RecentFiles As New List(Of String)
    Public ExcludedNames As List(Of String)

    Public InstantApplyMode As Integer
    Public PrintQuality As Integer
    Public PrintMarginLeft As Integer
    Public PrintMarginTop As Integer
    Public BorderWidth As Integer
    Public HeaderHeight As Integer
    Public FooterHeight As Integer

    Public BackgroundColor As Color
    Public ForegroundColor As Color
    Public BorderColor As Color
    Public HighlightColor As Color
    Public SelectionColor As Color
    Public GridColor As Color
    Public AlarmColor As Color
    Public TextColor As Color

    Public AllowEdit As Boolean
    Public StartTicks As Long
    Public StopTicks As Long

    ''' <summary>
    ''' FormController indexes FormStates and ItemControllers with the same display-window index.
    ''' EnableTab1000 returns 0 while FormStates is Nothing.
    ''' </summary>
    Public FormStates() As DisplayFormStateClass
    Public ScaleFactor As Double
    Public ItemFlags() As Boolean

    Public Structure FileCheckRecord

        Public FileName As String
        Public FileSize As UInt32
        Public FileChecksum As UInt32

    End Structure


    Public FileChecks() As FileCheckRecord


    Public LastTicks As Long
    Public CreatedTicks As Long
    Public ElapsedTicks As Long
    Public TimeoutTicks As Long


    Public DefaultFont As Font


    Public ShowTitleBar As Boolean
    Public TitleBarHeight As Integer

    Public MemoryLimit As Long

    Public IsPrinting As Boolean

    Public IsAutoSaving As Boolean

    Public UserName As String


    Public IsAdmin As Boolean
    Public IsReadOnly As Boolean

    Public LeftBound As Integer
    Public TopBound As Integer
    Public IsBoundSet As Boolean
    Public ValidationPassed As Boolean
    Public CalibrationData As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione
    Public IsCalibrationOpen As Boolean
    Public ShowGridLines As Boolean
    Public IsConnected As Boolean
    Public DeviceCode As Int16
    Public IsScanning As Boolean
    Public IsLoaded As Boolean
    Public IsUpdating As Boolean = False
    Public IsRefreshing As Boolean = False
    Public IsSaved As Boolean = False
    Public SelectedRow As Integer

    Public IsChanged As Boolean
    Public SelectedColumn As Integer
    Public HasFocus As Boolean
    Public FocusedIndex As Integer

    Public IsCollapsed As Boolean
    Public ZoomLevel As Integer

    Public IsHighlighted As Boolean
    Public HistoryIndex As Integer
    Public IsSelectedAll As Boolean
    Public IsLocked2 As Boolean
    Public IsHidden As Boolean

    Public IsTimerRunning As Boolean
    Public IsProcessing As Boolean
    Public StatusCode As Int16
    Public ProgressValue As Integer
    Public IsPaused As Boolean
    Public IsExporting As Boolean
    Public IsImporting As Boolean
    Public IsPrintPreview As Boolean
    Public IsGridVisible As Boolean
    Public ThresholdLevel As Int16

    Public OperatorName As String
    Public ServerAddress As String
    Public DatabaseName As String
    Public ProfileName As String
    Public TitleText As String
    Public FooterText As String

    ''' <summary>
    ''' A two-level lookup by integer keys. An inner dictionary must be added for an outer key
    ''' before any CtrlWinClass entries can be stored under that key.
    ''' </summary>
    Public ControlCache As New Dictionary(Of Integer, Dictionary(Of Integer, CtrlWinClass))

    ''' <summary>
    ''' These are Win32 shutdown-block calls. Create registers a reason string for a window handle
    ''' while Windows ends the session, Query reads it back into the StringBuilder with p2 as the
    ''' in/out buffer length, and Destroy removes it. Unicode makes the strings marshal as UTF-16.
    ''' </summary>
    Public Declare Unicode Function ShutdownBlockReasonCreate Lib "user32.dll" (ByVal p0 As IntPtr, ByVal p1 As String) As Integer

    Public Declare Function ShutdownBlockReasonDestroy Lib "user32.dll" (ByVal p0 As Long) As Long

    Public Declare Unicode Function ShutdownBlockReasonQuery Lib "user32" (ByVal p0 As IntPtr, ByVal p1 As System.Text.StringBuilder, ByRef p2 As Integer) As Integer


    ''' <summary>
    ''' The A suffix names the ANSI entry point, and a Declare without Unicode marshals the String
    ''' as ANSI to match it. Each handle returned should be released with FreeLibrary.
    ''' </summary>
    Public Declare Function LoadLibraryA Lib "kernel32" (ByVal p0 As String) As IntPtr

    Public Declare Function FreeLibrary Lib "kernel32" (ByVal p0 As IntPtr) As Boolean

    ''' <summary>
    ''' Returns a system colour as a COLORREF integer laid out as 0x00BBGGRR, so red sits in the low
    ''' byte.
    ''' </summary>
    Public Declare Function GetSysColor Lib "user32" (ByVal p0 As Integer) As Integer

    Public Class PixelMarker
        Public X As Integer
        Public Y As Integer
        Public MarkerPen As Pen
        Public Brush As Brush

        ''' <summary>
        ''' Outlines a 1-by-1 rectangle at X, Y with MarkerPen, which must be set first because
        ''' Graphics.DrawRectangle throws on a Nothing pen.
        ''' </summary>
        Public Sub DrawMarker(ByVal gr_in As Graphics, Optional ByVal Stampa As Boolean = False)
            Dim x As Integer = Me.X
            Dim y As Integer = Me.Y
            gr_in.DrawRectangle(MarkerPen, Me.X, Me.Y, 1, 1)

        End Sub

    End Class

    ''' <summary>
    ''' Draws only while IsVisible is True, and IsVisible starts False. BorderPen and FillBrush must
    ''' be set before Draw is called.
    ''' </summary>
    Public Class FramedRectangle

        Public PosX As Integer
        Public PosY As Integer
        Public Width As Integer
        Public Height As Integer
        Public IsVisible As Boolean = False
        Public BorderPen As Pen
        Public FillBrush As Brush

        Public Sub Draw(ByVal gr_in As Graphics, Optional ByVal Stampa As Boolean = False)
            Dim x As Integer
            Dim y As Integer
            Dim w As Integer
            Dim h As Integer

            If IsVisible Then

                x = PosX
                y = PosY
                w = Width
                h = Height

                ' Returns without drawing when the rectangle lies wholly left of the origin; for
                ' example, PosX -10 with Width 5 gives -5. The y block below does the same for
                ' rectangles wholly above the origin.
                If x < 0 Then
                    If x + w < 0 Then
                        Exit Sub
                    End If
                    w = w + x
                    x = 0
                End If

                If y < 0 Then
                    If y + h < 0 Then
                        Exit Sub
                    End If
                    h = h + y
                    y = 0
                End If

                ' The fill is painted after the border over the same bounds, so it covers the
                ' border's top and left edges.
                gr_in.DrawRectangle(BorderPen, PosX, PosY, Width, Height)
                gr_in.FillRectangle(FillBrush, PosX, PosY, Width, Height)

            End If

        End Sub

    End Class


    Public Structure NameValuePair

        Public Key As String
        Public Value As String
        Public Description As String

    End Structure

    ''' <summary>
    ''' Carries a form's request and its result between forms. As a value type it is copied on every
    ''' assignment and on every ByVal pass.
    ''' </summary>
    Public Structure ConfigurationRecord

        Public Title As String
        Public Number As Integer
        Public Prefix As String
        Public Suffix As String
        Public NumberFormat As String
        Public Unit As String
        Public HeaderLabel As String
        Public Rows As Integer
        Public Columns As Integer
        Public FontName As String
        Public Spacing As Integer
        Public IsBold As Boolean
        Public IsItalic As Boolean
        Public TextColor As String
        Public ShowBorder As Boolean
        Public ShowHeader As Boolean
        Public ShowFooter As Boolean

        ''' <summary>What the channel picker (frmDeviceChannel) is asked for and what it chose: the device, the channel or calibration, the new device's description.</summary>
        Public BaseDb As String
        Public CalibrationDescriptor As String
        Public CalibrationName As String
        Public ChFormChannel As String
        Public ChannelDescription As String
        Public ChannelName As String
        Public ChannelUnit As String
        Public ControlloTipoPAeD As String
        Public DevName As String
        Public DeviceBaseName As String
        Public DeviceCompleteName As String
        Public DeviceFilePath As String
        Public DeviceFilter As String
        Public DeviceGroupName As String
        Public DeviceName As String
        Public IDTableName As String
        Public IOname As String
        Public InternalDescriptorENIDAndSuchlike As String
        Public MainFileDevice As String
        Public NewDevice_BaseDescription As String
        Public NewDevice_Descriptor As String
        Public NewDevice_Descriptor_TabellaImmagine As String
        Public NewDevice_DeviceFilter As String
        Public NewDevice_ListName As String
        Public NewDevice_SelectedDevice As String
        Public NewDevice_hTabelle As String
        Public NewName As String
        Public NewObjType As String
        Public PendingPath As String
        Public ProvenienzaDbDevice As String
        Public SearchText As String
        Public SelectedAttributeName As String
        Public SelectedDescriptor As String
        Public SelectedDevice As String
        Public SelectedDeviceName As String
        Public SelectedObjectType As String
        Public SourceText As String
        Public StructuredVariable As String
        Public StructuredVariableDescription As String
        Public TableLabel As String
        Public TableName As String
        Public UnknowPath As String
        Public UserDefinedDevice As String
        Public forzaCanaleControlloCheck As String
        Public forzaCanaleNomeControllo As String
        Public GroupCode As String
        Public CalibrationCategory As Integer
        Public CalibrationCount As Integer
        Public CalibrationTableIndex As Integer
        Public ChannelIndex As Integer
        Public DeviceEfiId As Integer
        Public EfiId As Integer
        Public NewCategory As Integer
        Public NewDevice_NextIndex_0BasedForMultipleSameNameCalibration As Integer
        Public NewDevice_RestCategory As Integer
        Public NewDevice_RestFilter As Integer
        Public NewDevice_iIndex_0_Based As Integer
        Public NewNumber As Integer
        Public OSTVersion As Integer
        Public ResultCode As Integer
        Public SelectedIndex As Integer
        Public SelectedObjectId As Integer
        Public SelectedObjectIndex As Integer
        Public SourceCount As Integer
        Public forzaCanaleDatiIncolonnatiAlias As Integer
        Public forzaTipoControlloCheck As Integer
        Public GroupCount As Integer
        Public EDIID As Byte
        Public AddressType As Boolean
        Public AddressableDescriptorProperty As Boolean
        Public CalibrationMode As Boolean
        Public ChannelSelection As Boolean
        Public ControlloAliasG As Boolean
        Public ControlloPuntaStatico As Boolean
        Public DbMultiDevice As Boolean
        Public ElfOriented As Boolean
        Public IsAnalogic As Boolean
        Public IsNewChannel As Boolean
        Public IsReadOnly As Boolean
        Public IsSpecialControl As Boolean
        Public ItCanAddressDescriptorAttribute As Boolean
        Public KeepVariableColumnValues As Boolean
        Public LocalLanguageActive As Boolean
        Public NewDevice_Abort As Boolean
        Public NewDevice_MainDevice As Boolean
        Public NewDevice_NeedToBePrepared As Boolean
        Public OddTypesOnly As Boolean
        Public OutOfDisplay As Boolean
        Public SelectionEnabled As Boolean
        Public SettedViaProgram As Boolean
        Public SingleSelection As Boolean
        Public TipoControlloDatiIncolonnati2_Checked As Boolean
        Public cTipoControlloDAlias As Boolean
        Public controllaSoloCanaliImportazione As Boolean
        ''' <summary>The display editor's and RememberDevice's names for the picker's fields above.</summary>
        Public Property ChFormDevice As String
            Get
                Return DeviceName
            End Get
            Set(value As String)
                DeviceName = value
            End Set
        End Property
        ''' <summary>
        ''' DeviceBaseKey and ChFormDevice both read and write DeviceName, so setting either one
        ''' changes the other.
        ''' </summary>
        Public Property DeviceBaseKey As String
            Get
                Return DeviceName
            End Get
            Set(value As String)
                DeviceName = value
            End Set
        End Property
        ''' <summary>
        ''' DeviceShortName reads and writes DeviceCompleteName; it does not keep a separate short
        ''' form.
        ''' </summary>
        Public Property DeviceShortName As String
            Get
                Return DeviceCompleteName
            End Get
            Set(value As String)
                DeviceCompleteName = value
            End Set
        End Property
        ''' <summary>
        ''' The properties from here to the end of the structure are also second names with no
        ''' storage of their own. ShowDevices maps to ChannelSelection, ShowCalibrations to
        ''' CalibrationMode, WritableOnly to OddTypesOnly and MultiDimensional to SingleSelection.
        ''' Descriptor maps to CalibrationDescriptor, CalibrationIndex to CalibrationTableIndex and
        ''' DescriptorCategory to CalibrationCategory.
        ''' </summary>
        Public Property ShowDevices As Boolean
            Get
                Return ChannelSelection
            End Get
            Set(value As Boolean)
                ChannelSelection = value
            End Set
        End Property
        Public Property ShowCalibrations As Boolean
            Get
                Return CalibrationMode
            End Get
            Set(value As Boolean)
                CalibrationMode = value
            End Set
        End Property
        Public Property WritableOnly As Boolean
            Get
                Return OddTypesOnly
            End Get
            Set(value As Boolean)
                OddTypesOnly = value
            End Set
        End Property
        Public Property MultiDimensional As Boolean
            Get
                Return SingleSelection
            End Get
            Set(value As Boolean)
                SingleSelection = value
            End Set
        End Property
        Public Property Descriptor As String
            Get
                Return CalibrationDescriptor
            End Get
            Set(value As String)
                CalibrationDescriptor = value
            End Set
        End Property
        Public Property CalibrationIndex As Integer
            Get
                Return CalibrationTableIndex
            End Get
            Set(value As Integer)
                CalibrationTableIndex = value
            End Set
        End Property
        Public Property DescriptorCategory As Integer
            Get
                Return CalibrationCategory
            End Get
            Set(value As Integer)
                CalibrationCategory = value
            End Set
        End Property

    End Structure

    Public Structure ColumnSetting
        Public Name As String
        Public Caption As String
        Public Width As Integer
        Public IsVisible As Boolean
        ' a display window's device line: its device key, backup-read group, label shown and status-bar item
        Public label As String
        Public BackUpReadStatus As Integer
        Public DisplayLabel As String
        Public StatusItemIndex As Integer
    End Structure

    Public Structure Margins
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' The members have no explicit values, so they number from 0: Indefinito 0, Rettangolo 1 and
    ''' Linea 2.
    ''' </summary>
    Public Enum ShapeType

        Indefinito
        Rettangolo
        Linea

    End Enum

    Public CFG_AUTORESTORE As Boolean
    Public ContinuousPolling As Boolean
    Public DatabaseInUse As Boolean
    Public IsClosing As Boolean
    Public MaximizePending As Boolean
    Public ReloadAllRequested As Boolean
    Public DefaultFontValue As Font
    Public DisplayFont As Font
    Public FontControlliVirtuali As Font
    Public Fonte_Testo_Title As Font
    Public MarkerColor As Color
    Public DisplayPreviewEnable As Integer
    Public DisplayPreviewImageMaxSize As Integer
    Public LastConnectionCheckTicks As Integer
    Public StripChartStartTick As Integer
    Public ScreenActivationTick As Integer
    ''' <summary>
    ''' Starts as a zero-length array rather than Nothing, so Length and For Each work before any
    ''' names are added.
    ''' </summary>
    Public nomeapparato() As String = New String() {}
    Public FixedAreaContainer As UserControlTabContainer
    Public FixedPageContainer As UserControlTabContainer

    ''' <summary>
    ''' One byte to read from a device: FileChecksum holds the last address of its block.
    ''' </summary>
    Public Structure ReadRangeEntry
        Public FileName As String
        Public StartAddress As UInt32
        Public FileChecksum As UInt32
    End Structure

    ''' <summary>
    ''' The bound is the upper index, so ReadRanges has 1001 entries, numbered 0 to 1000.
    ''' </summary>
    Public ReadRanges(1000) As ReadRangeEntry

    ''' <summary>New controls of the editor: aligned to the device base (1), their font and title colours.</summary>
    Public CacheAligBaseTo As Integer
    ''' <summary>
    ''' Both start as the system default font, so neither is Nothing before it is set.
    ''' </summary>
    Public FontDefaultNew As Font = SystemFonts.DefaultFont
    Public BaseFont As Font = SystemFonts.DefaultFont
    Public FontForeColor As Integer
    Public FontBackColor As Integer

    ''' <summary>The settings of the options dialog (frmSetCom), kept in the device-database server's general settings; the flags are 0 or 1.</summary>
    Public ComPort As Integer
    Public BaudRate As Integer
    Public AsapComPort As Integer
    Public AsapBaudRate As Integer
    Public SerialPortsEnable As Boolean
    ''' <summary>
    ''' The bound 255 gives 256 flags, with indices 0 to 255.
    ''' </summary>
    Public SerialPortsAvailable(255) As Boolean
    Public SliderValueMaxChangeStep As Integer
    Public PotSideGridColumns As Integer
    Public EditorShowAllBP As Integer
    Public EditorDynamicEditPoint As Integer
    Public LearnEnabled As Integer
    Public DockedTabsEnabled As Integer
    Public DisablePotAfterStore As Integer
    Public ConfirmChangesOnline As Integer
    Public ConfirmChangesOffline As Integer
    Public ValueSliderEnabled As Integer
    Public ImmediateValueChanges As Integer
    Public QuickPropertyAccessEnabled As Integer
    Public DefaultDatabaseSynchronizationMode As Integer
    Public AuxiliaryFlag As Integer
    Public ShutdownRequested As Boolean

    ''' <summary>The page of the fixed area (the main window's left panel): windows opened with no page name go there.</summary>
    Public FixedScreensContainer As New UserControlTabContainer With {.PageKey = "", .Dock = DockStyle.Fill}
    ''' <summary>The options form shows the advanced serial settings.</summary>
    Public EnableAdvancedSerialSettings As Boolean = True
    ''' <summary>The developer's mode (run under a debugger): the options form shows the debug command.</summary>
    Public EnableProgrammerMode As Boolean = CalneZa.CommonModuleAC.CheckDev()

    ''' <summary>The pages open now; the docked-tabs option is changed only with none.</summary>
    Public Function EnableTab1000() As Integer
        ' Returns 0 before FormStates is allocated. Otherwise it returns the number of loaded
        ' databases reported by the calibration tools.
        If FormStates Is Nothing Then Return 0
        Return App.DeviceStatus.CalibrationTools.CountLoadedDatabases()
    End Function
End Module
''' <summary>What MelriZaCommonModule.CalibrationArrayMode holds for a calibration array: Connected (0) writes each change to the ECU at once.</summary>
Public Enum OperationMode
    Connected = 0
End Enum
End Namespace
