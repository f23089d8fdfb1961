' Holds a set of user settings as bindable properties meant for a property grid, where the
' attributes on each property supply its label, group, help text and any custom editor. Every
' setter stores the new value in its backing field and then raises PropertyChanged with the
' property's name, so a grid or binding learns of each assignment. The string settings get their
' drop-down choices from the nested StringConverter subclasses named in their TypeConverter
' attributes. Each converter builds its list again whenever it is asked, from phrases loaded
' through AppContext, from collections in MelriZaCommonModule, from the machine's serial ports, or
' from fixed text. No call order is needed: the empty constructor leaves every field at its
' initializer.
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports DevComponents.Editors

Namespace MelriZa

    ''' <summary>
    ''' Setters never compare the new value with the old one, so assigning the value a property
    ''' already holds still raises PropertyChanged, and listeners must tolerate repeated
    ''' notifications.
    ''' </summary>
    Public Class CustomClass
        Implements INotifyPropertyChanged

#Region "Events"

        ''' <summary>
        ''' Event Property Change
        ''' </summary>
        ''' <remarks></remarks>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Every setter raises the event through this one method. Because it is Protected
        ''' Overridable, a subclass can override it to observe or filter all changes, but it must
        ''' call the base method or the event stops firing.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

#End Region

#Region "Variables"

        ''' <summary>
        ''' Backing fields are read and written only through the properties below. Writing a field
        ''' directly skips the PropertyChanged notification. The Boolean flags all start False.
        ''' </summary>
        Private m_DynamicChangeSliderEnable As Boolean = False
        Private m_ImmediatelyApplySliderChange As Boolean = False
        ''' <summary>
        ''' Starts at 0. The setter stores any Integer without clamping, so the 1 to 100 bounds on
        ''' the property's slider attribute limit only what the grid offers.
        ''' </summary>
        Private m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue As Integer = 0
        Private m_EnableAsynchronousCommunication As Boolean = False
        Private m_CustomLogFileNameEnable As Boolean = False
        Private m_RemoveDuplicateChannelsFromLog As Boolean = False
        Private m_QuickPropertyAccess As Boolean = False
        Private m_AutomaticAlignmentToDatabaseSettings As Boolean = False
        Private m_DockedTabsEnable As Boolean = False
        Private m_ShowDisplayPreview As Boolean = False
        ''' <summary>
        ''' Starts at 0. As with the other slider settings, the 1 to 500 bounds exist only in the
        ''' attribute, and the setter accepts any Integer.
        ''' </summary>
        Private m_PreviewSize As Integer = 0
        Private m_LearnFunctionsEnable As Boolean = False
        ''' <summary>
        ''' Starts at 0 and is not clamped to the 3 to 100 bounds named on its property.
        ''' </summary>
        Private m_PotSideGridColumnCount As Integer = 0
        Private m_ShowAllCalibrationArrayBreakPoints As Boolean = False
        Private m_EditPointAutomaticallyFollowsTheWorkingPoint As Boolean = False
        Private m_UseF8ToConfirmChanges As Boolean = False
        ''' <summary>
        ''' This string setting starts as an empty string, while the string settings below start as
        ''' Nothing. Readers must handle both an empty value and a null value until the settings are
        ''' assigned.
        ''' </summary>
        Private m_ExternalKnobCommunicationType As String = ""
        Private m_RestoreSoftwarePotDefaultValueAfterStore As String = Nothing
        Private m_DefaultOpeningMethod As String = Nothing
        Private m_COMPortName As String = Nothing
        Private m_COMPortBaudrate As String = Nothing
        ''' <summary>
        ''' Assigning Nothing to an Integer yields 0 in Visual Basic, so the port is 0 until it is
        ''' set.
        ''' </summary>
        Private m_TCPPort As Integer = Nothing

#End Region

#Region "Properties"

        ''' <summary>
        ''' DisplayName, Category and Description only shape how the grid labels, groups and
        ''' explains the property. They have no effect on how the value is stored.
        ''' </summary>
        <DisplayName("Dynamic change slider Enable")>
        <Category("Dynamic change slider")>
        <Description("Enable/disable dynamic change slider")>
        Public Property DynamicChangeSliderEnable() As Boolean
            Get
                Return m_DynamicChangeSliderEnable
            End Get
            Set(value As Boolean)
                m_DynamicChangeSliderEnable = value
                ' The string must match the property name exactly. If the property is renamed
                ' without updating this string, bindings keep listening for a name that is never
                ' raised.
                OnPropertyChanged(New PropertyChangedEventArgs("DynamicChangeSliderEnable"))
            End Set
        End Property

        <DisplayName("Immediately apply slider change")>
        <Category("Dynamic change slider")>
        <Description("Enable/disable dynamic change slider")>
        Public Property ImmediatelyApplySliderChange() As Boolean
            Get
                Return m_ImmediatelyApplySliderChange
            End Get
            Set(value As Boolean)
                m_ImmediatelyApplySliderChange = value
                OnPropertyChanged(New PropertyChangedEventArgs("ImmediatelyApplySliderChange"))
            End Set
        End Property

        ''' <summary>
        ''' The slider attribute's two arguments match the Min and Max given in the description
        ''' text.
        ''' </summary>
        <DisplayName("Maximum percentage increase")>
        <Category("Dynamic change slider")>
        <PropertySliderEditor(1, 100),
        Description("Maximum percentage difference between the current and the new value. Min=1, Max=100")>
        Public Property MaximumPercentageDifferenceBetweenCurrentAndTheNewValue() As Integer
            Get
                Return m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue
            End Get
            Set(value As Integer)
                m_MaximumPercentageDifferenceBetweenCurrentAndTheNewValue = value
                OnPropertyChanged(New PropertyChangedEventArgs("MaximumPercentageDifferenceBetweenCurrentAndTheNewValue"))
            End Set
        End Property

        <DisplayName("Asynchronous communication")>
        <Category("Communication")>
        <Description("Enable/disable asynchronous communication")>
        Public Property AsynchronousCommunication() As Boolean
            Get
                ' The field name differs from the property name. The event carries
                ' "AsynchronousCommunication", and that is the name bindings must use.
                Return m_EnableAsynchronousCommunication
            End Get
            Set(value As Boolean)
                m_EnableAsynchronousCommunication = value
                OnPropertyChanged(New PropertyChangedEventArgs("AsynchronousCommunication"))
            End Set
        End Property

        <DisplayName("Custom log file name")>
        <Category("Logger")>
        <Description("Enable/disable custom log file name assignment")>
        Public Property CustomLogFileName() As Boolean
            Get
                Return m_CustomLogFileNameEnable
            End Get
            Set(value As Boolean)
                m_CustomLogFileNameEnable = value
                OnPropertyChanged(New PropertyChangedEventArgs("CustomLogFileName"))
            End Set
        End Property

        <DisplayName("Remove duplicate channels from log")>
        <Category("Logger")>
        <Description("Remove duplicate channels (same device, same address, same scaling) from log file")>
        Public Property RemoveDuplicateChannelsFromLog() As Boolean
            Get
                Return m_RemoveDuplicateChannelsFromLog
            End Get
            Set(value As Boolean)
                m_RemoveDuplicateChannelsFromLog = value
                OnPropertyChanged(New PropertyChangedEventArgs("RemoveDuplicateChannelsFromLog"))
            End Set
        End Property

        <DisplayName("Quick property access")>
        <Category("Editing")>
        <Description("Enable/Disable quick access to the control property page")>
        Public Property QuickPropertyAccess() As Boolean
            Get
                Return m_QuickPropertyAccess
            End Get
            Set(value As Boolean)
                m_QuickPropertyAccess = value
                OnPropertyChanged(New PropertyChangedEventArgs("QuickPropertyAccess"))
            End Set
        End Property

        <DisplayName("Automatic alignment of new control properties to database settings")>
        <Category("Editing")>
        <Description("Enable/Disable automatic alignment of the properties of a new control to the database settings")>
        Public Property AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings() As Boolean
            Get
                ' The backing field has a shorter name than the property, but the event carries
                ' the full property name.
                Return m_AutomaticAlignmentToDatabaseSettings
            End Get
            Set(value As Boolean)
                m_AutomaticAlignmentToDatabaseSettings = value
                OnPropertyChanged(New PropertyChangedEventArgs("AutomaticAlignmentOfNewControlPropertiesToDatabaseSettings"))
            End Set
        End Property

        <DisplayName("Docked tabs enable")>
        <Category("Display arrangement")>
        <Description("Enable/Disable docked tabs")>
        Public Property DockedTabsEnable() As Boolean
            Get
                Return m_DockedTabsEnable
            End Get
            Set(value As Boolean)
                m_DockedTabsEnable = value
                OnPropertyChanged(New PropertyChangedEventArgs("DockedTabsEnable"))
            End Set
        End Property

        <DisplayName("Show display preview")>
        <Category("Display preview")>
        <Description("Enable/Disable display preview")>
        Public Property ShowDisplayPreview() As Boolean
            Get
                Return m_ShowDisplayPreview
            End Get
            Set(value As Boolean)
                m_ShowDisplayPreview = value
                OnPropertyChanged(New PropertyChangedEventArgs("ShowDisplayPreview"))
            End Set
        End Property

        <DisplayName("Preview size")>
        <Category("Display preview")>
        <PropertySliderEditor(1, 500),
        Description("Size of the largest side of the preview. Min=1, Max=500")>
        Public Property PreviewSize() As Integer
            Get
                Return m_PreviewSize
            End Get
            Set(value As Integer)
                m_PreviewSize = value
                OnPropertyChanged(New PropertyChangedEventArgs("PreviewSize"))
            End Set
        End Property

        <DisplayName("Learn functions enable")>
        <Category("Learn")>
        <Description("Learn functions enable")>
        Public Property LearnFunctionsEnable() As Boolean
            Get
                Return m_LearnFunctionsEnable
            End Get
            Set(value As Boolean)
                m_LearnFunctionsEnable = value
                OnPropertyChanged(New PropertyChangedEventArgs("LearnFunctionsEnable"))
            End Set
        End Property

        <Category("Potentiometer")>
        <DisplayName("Side grid column count")>
        <PropertySliderEditor(3, 100),
        Description("Side grid column count. Min=3, Max=100")>
        Public Property PotSideGridColumnCount() As Integer
            Get
                Return m_PotSideGridColumnCount
            End Get
            Set(value As Integer)
                m_PotSideGridColumnCount = value
                OnPropertyChanged(New PropertyChangedEventArgs("PotSideGridColumnCount"))
            End Set
        End Property

        <DisplayName("Show all calibration arrays breakpoints")>
        <Category("Calibration arrays")>
        <Description("Show all calibration arrays breakpoints")>
        Public Property ShowAllCalibrationArrayBreakPoints() As Boolean
            Get
                Return m_ShowAllCalibrationArrayBreakPoints
            End Get
            Set(value As Boolean)
                m_ShowAllCalibrationArrayBreakPoints = value
                OnPropertyChanged(New PropertyChangedEventArgs("ShowAllCalibrationArrayBreakPoints"))
            End Set
        End Property

        <DisplayName("Edit point automatically follows animation point")>
        <Category("Calibration arrays")>
        <Description("Edit point automatically follows animation point")>
        Public Property EditPointAutomaticallyFollowsTheWorkingPoint() As Boolean
            Get
                Return m_EditPointAutomaticallyFollowsTheWorkingPoint
            End Get
            Set(value As Boolean)
                m_EditPointAutomaticallyFollowsTheWorkingPoint = value
                OnPropertyChanged(New PropertyChangedEventArgs("EditPointAutomaticallyFollowsTheWorkingPoint"))
            End Set
        End Property

        <DisplayName("Use F8 to confirm calibration arrays changes")>
        <Category("Calibration arrays")>
        <Description("Use F8 to confirm calibration arrays changes")>
        Public Property UseF8ToConfirmChanges() As Boolean
            Get
                Return m_UseF8ToConfirmChanges
            End Get
            Set(value As Boolean)
                m_UseF8ToConfirmChanges = value
                OnPropertyChanged(New PropertyChangedEventArgs("UseF8ToConfirmChanges"))
            End Set
        End Property

        ''' <summary>
        ''' The choices come from ExternalKnobCommunicationTypeConverter, and the grid accepts only
        ''' one of those entries.
        ''' </summary>
        <DisplayName("External knob communication type")>
        <TypeConverter(GetType(ExternalKnobCommunicationTypeConverter)),
        Category("ExternalKnobs_CATEGORY"),
        Description("")>
        Public Property ExternalKnobCommunicationType() As String
            Get
                Return m_ExternalKnobCommunicationType
            End Get
            Set(value As String)
                m_ExternalKnobCommunicationType = value
                OnPropertyChanged(New PropertyChangedEventArgs("ExternalKnobCommunicationType"))
            End Set
        End Property

        ''' <summary>
        ''' The drop-down for this setting is built from RestoreAfterPotConverter, which lists the
        ''' entries of RecentFiles.
        ''' </summary>
        <TypeConverter(GetType(RestoreAfterPotConverter))>
        <DisplayName("")>
        <Category("SoftwareKnobs_CATEGORY")>
        <Description("")>
        Public Property RestoreSoftwarePotDefaultValueAfterStore() As String
            Get
                Return m_RestoreSoftwarePotDefaultValueAfterStore
            End Get
            Set(value As String)
                m_RestoreSoftwarePotDefaultValueAfterStore = value
                OnPropertyChanged(New PropertyChangedEventArgs("RestoreSoftwarePotDefaultValueAfterStore"))
            End Set
        End Property

        ''' <summary>
        ''' The drop-down for this setting is built from OpeningMethodConverter, which lists the
        ''' entries of ExcludedNames.
        ''' </summary>
        <TypeConverter(GetType(OpeningMethodConverter))>
        <DisplayName("")>
        <Category("Display_CATEGORY")>
        <Description("")>
        Public Property DefaultOpeningMethod() As String
            Get
                Return m_DefaultOpeningMethod
            End Get
            Set(value As String)
                m_DefaultOpeningMethod = value
                OnPropertyChanged(New PropertyChangedEventArgs("DefaultOpeningMethod"))
            End Set
        End Property

        ''' <summary>
        ''' COMPortConverter offers an empty entry followed by the serial ports present when the
        ''' list is opened.
        ''' </summary>
        <DisplayName("COM port")>
        <TypeConverter(GetType(COMPortConverter))>
        <Category("ExternalKnobs_CATEGORY")>
        <Description("")>
        Public Property COMPortName() As String
            Get
                Return m_COMPortName
            End Get
            Set(value As String)
                m_COMPortName = value
                OnPropertyChanged(New PropertyChangedEventArgs("COMPortName"))
            End Set
        End Property

        <TypeConverter(GetType(COMPortBaudrateConverter))>
        <DisplayName("COM port baudrate")>
        <Category("ExternalKnobs_CATEGORY")>
        <Description("")>
        Public Property COMPortBaudrate() As String
            Get
                Return m_COMPortBaudrate
            End Get
            Set(value As String)
                m_COMPortBaudrate = value
                OnPropertyChanged(New PropertyChangedEventArgs("COMPortBaudrate"))
            End Set
        End Property

        ''' <summary>
        ''' The integer editor attribute bounds the grid entry to 1024 through 49151. The setter
        ''' itself stores any Integer, including the initial 0.
        ''' </summary>
        <DisplayName("TCPIP")>
        <Description("TCPIP")>
        <PropertyIntegerEditor(1024, 49151)>
        <Category("ExternalKnobs_CATEGORY")>
        Public Property TCPIPPort() As Integer
            Get
                Return m_TCPPort
            End Get
            Set(value As Integer)
                m_TCPPort = value
                OnPropertyChanged(New PropertyChangedEventArgs("TCPIPPort"))
            End Set
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' All state comes from the field initializers. Callers fill in the properties afterwards,
        ''' and each assignment raises PropertyChanged.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

#Region "ExternalKnobCommunicationTypeConverter"

        ''' <summary>
        ''' Supplies the fixed two-entry list for ExternalKnobCommunicationType.
        ''' </summary>
        Public Class ExternalKnobCommunicationTypeConverter
            Inherits StringConverter

#Region "Function"

            ''' <summary>
            ''' Returning True tells the grid that this property has a list of standard values, so
            ''' it shows a drop-down filled by GetStandardValues.
            ''' </summary>
            Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Returning True makes the list exclusive, so the grid allows no free-text entry and
            ''' only listed items can be chosen.
            ''' </summary>
            Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
                ' Each entry is whatever text LoadPhrase returns for its key in the "frmSetCom"
                ' section. The property stores that returned text, so code comparing against it
                ' must use the same LoadPhrase results.
                Dim lst As List(Of String) = New List(Of String) From {
                    Global.AppContext.AppContext.LoadPhrase("frmSetCom", "ExternalKnobCommunicationType_RS232_OPTION", Nothing),
                    Global.AppContext.AppContext.LoadPhrase("frmSetCom", "ExternalKnobCommunicationType_TCPIP_OPTION", Nothing)
                }
                Return New StandardValuesCollection(lst)
            End Function

#End Region

        End Class

#End Region

#Region "RestoreAfterPotConverter"

        Public Class RestoreAfterPotConverter
            Inherits StringConverter

#Region "Function"

            Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
                ' Has the same supported and exclusive settings as the other converters, so the
                ' grid offers only the listed entries.
                Dim lst As List(Of String) = New List(Of String)

                ' Copies the current contents of RecentFiles every time the grid asks, so the
                ' drop-down reflects the collection at that moment. An empty collection gives an
                ' empty drop-down.
                For Each el As String In MelriZaCommon.MelriZaCommonModule.RecentFiles
                    lst.Add(el)
                Next
                Return New StandardValuesCollection(lst)
            End Function

#End Region

        End Class

#End Region

#Region "OpeningMethodConverter"

        Public Class OpeningMethodConverter
            Inherits StringConverter

#Region "Function"

            Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
                Dim lst As List(Of String) = New List(Of String)

                ' Rebuilds the list from ExcludedNames on each request, so later changes to that
                ' collection appear the next time the drop-down opens.
                For Each el As String In MelriZaCommon.MelriZaCommonModule.ExcludedNames
                    lst.Add(el)
                Next
                Return New StandardValuesCollection(lst)
            End Function

#End Region

        End Class

#End Region

#Region "COMPortConverter"

        Public Class COMPortConverter
            Inherits StringConverter

#Region "Function"

            Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
                ' The leading empty string gives the user a way to choose no port. It also keeps
                ' the list from being empty on a machine without serial ports.
                Dim lst As New List(Of String) From {
                    ""
                }

                ' Port names are queried from the system each time the list is requested, so ports
                ' added or removed after start-up show up on the next opening.
                For Each el As String In My.Computer.Ports.SerialPortNames
                    lst.Add(el)
                Next
                Return New StandardValuesCollection(lst)
            End Function

#End Region

        End Class

#End Region

#Region "COMPortBaudrateConverter"

        Public Class COMPortBaudrateConverter
            Inherits StringConverter

#Region "Function"

            Public Overloads Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
                Dim lst As List(Of String) = New List(Of String)
                ' Only these two rates are offered, and they are stored as text. Code that opens
                ' the port must convert them to a number.
                lst.Add("9600")
                lst.Add("19200")
                Return New StandardValuesCollection(lst)
            End Function

#End Region

        End Class

#End Region

    End Class

End Namespace
