Imports TalvaLor, DorroLio
Imports CalneZa

Namespace DeviceSession
''' <summary>
''' What the ASAP3 server shares between its window and its device side: the device list, the
''' communication server, the menu texts, the grids and the settings read at the start.
''' </summary>
Module AppContext
    ''' <summary>The device list (DEVICE\*.XML) and the settings database.</summary>
    Public SharedData As New EvmeLor()
    ''' <summary>The device-database server; Nothing: the device files are read directly.</summary>
    Public RemoteInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    ''' <summary>The communication server; element 0 is the one the server talks through.</summary>
    Public CommChannels() As ECTServerNode
    ''' <summary>The line number the main menu passes as /LINE&lt;n&gt;.</summary>
    Public LineNumber As Integer
    ''' <summary>The device is reached on line (the main menu passes /ONLINE).</summary>
    Public blockLayout As Boolean
    Public CanEnabled As Boolean = True

    ''' <summary>Menu texts and messages (lang\ECTASAP3.SDBX) and the language column, L0 or L1.</summary>
    Public LanguageDataSet As New DataSet
    Public MessagesDataSet As DataSet = LanguageDataSet
    Public LanguageCode As String = "L1"
    Public LanguageIndex As Integer = 1

    Public GridHostPanel As Panel
    Public MainSplitContainer As SplitContainer
    Public VariableSplitContainer As SplitContainer
    Public LunSplitContainer As SplitContainer
    Public GridReadChannels As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Public GridWriteChannels As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Public GridReadCalibrations As DevComponents.DotNetBar.SuperGrid.SuperGridControl
    Public GridWriteCalibrations As DevComponents.DotNetBar.SuperGrid.SuperGridControl

    Public AutoStartEnabled As Boolean = True
    Public ReconnectRequested As Boolean
    ''' <summary>2 once the communication server is lost.</summary>
    Public ConnectionState As Integer
    Public IsWindowRefreshPending As Boolean
    Public PasswordChecker As New CalibrationModifier(Nothing, "ECTASAP3", 0)
    ''' <summary>The answer CAN identifier registered for each device this server loaded.</summary>
    Private AnswerIds As New Dictionary(Of String, ULong)
    Public PossibleLines As New List(Of String)

    Public Function AnswerIdIndex(ByVal deviceName As String) As Integer
        Return If(AnswerIds.ContainsKey(deviceName), 0, -1)
    End Function

    Public Sub RegisterAnswerId(ByVal deviceName As String, ByVal answerId As ULong)
        AnswerIds(deviceName) = answerId
    End Sub

    ''' <summary>The menu text ID of table form, in the language chosen; the ID itself when missing.</summary>
    Public Function Lng(ByVal form As String, ByVal ID As String, ByVal arg() As String) As String
        Return CalneZa.EvneZa.GetMenuItem(LanguageDataSet, form, LanguageCode, ID, ID, arg)
    End Function

    ''' <summary>The live grids are redrawn from the lists the telegrams fill.</summary>
    Public Sub RefreshWindow()
        IsWindowRefreshPending = False
        If GridReadChannels IsNot Nothing Then GridReadChannels.BeginInvoke(New MethodInvoker(AddressOf Asap3ChannelSync.AsapDataSync.RefreshAsapGrids))
    End Sub
End Module
End Namespace
