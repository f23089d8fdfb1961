Imports System.Runtime.InteropServices

''' <summary>
''' Helpers shared by every program of the suite: debug output, the registered WM_ECTDN_*
''' window messages, the DAO-style field type codes used to build DataTable columns, and a few
''' small value types.
''' </summary>
Public Module CommonModuleAC

    Private Declare Ansi Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer
    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esFlags As UInteger) As UInteger

    ''' <summary>
    ''' Ids of the messages the programs exchange. Register_WM_ECTDN_x fills them; each id is the
    ''' one RegisterWindowMessage gives for "EFI_ECTDN_" and the name, the same in every process.
    ''' </summary>
    Public WM_ECTDN_WINDOWSTATE As Integer
    Public WM_ECTDN_CLOSE As Integer
    Public WM_ECTDN_LANGUAGE As Integer
    Public WM_ECTDN_NOTIFY As Integer
    Public WM_ECTDN_NOTIFY_REQUEST As Integer
    Public WM_ECTDN_NOTIFY_WINDOWSTATE As Integer
    Public WM_ECTDN_CEILING As Integer
    Public WM_ECTDN_ALIGN_TOP As Integer
    Public WM_ECTDN_ALIGN_LEFT As Integer
    Public WM_ECTDN_ALIGN_HEIGHT As Integer
    Public WM_ECTDN_ALIGN_WIDTH As Integer
    Public WM_ECTDN_RELOAD_DEVICE As Integer
    Public WM_ECTDN_RESET_DEVICE_LIST As Integer
    Public WM_ECTDN_RESET_MAIN_DEVICE As Integer
    Public WM_ECTDN_COMMSTATUS As Integer
    Public WM_ECTDN_DEVICELISTSTATUSCHANGE As Integer
    Public WM_ECTDN_SUSPENDCOMMUNICATION As Integer
    Public WM_ECTDN_RESUMECOMMUNICATION As Integer
    Public WM_ECTDN_SAVE_WORKSPACE As Integer
    Public WM_ECTDN_WORKSPACE_SAVED As Integer
    Public WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY As Integer
    Public WM_ECTDN_NEW_CALIBRATION_PASSWORD As Integer
    Public WM_ECTDN_CLEAR_CALIBRATION_PASSWORD As Integer
    Public WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED As Integer
    Public WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED As Integer
    Public WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED As Integer
    Public WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED As Integer

    ''' <summary>
    ''' Registers every WM_ECTDN_* message. A program calls it once at start, before it sends or
    ''' waits for any of them.
    ''' </summary>
    Public Sub Register_WM_ECTDN_x()
        WM_ECTDN_WINDOWSTATE = RegisterEctdn("WINDOWSTATE")
        WM_ECTDN_CLOSE = RegisterEctdn("CLOSE")
        WM_ECTDN_LANGUAGE = RegisterEctdn("LANGUAGE")
        WM_ECTDN_NOTIFY = RegisterEctdn("NOTIFY")
        WM_ECTDN_NOTIFY_REQUEST = RegisterEctdn("NOTIFY_REQUEST")
        WM_ECTDN_NOTIFY_WINDOWSTATE = RegisterEctdn("NOTIFY_WINDOWSTATE")
        WM_ECTDN_CEILING = RegisterEctdn("CEILING")
        WM_ECTDN_ALIGN_TOP = RegisterEctdn("ALIGN_TOP")
        WM_ECTDN_ALIGN_LEFT = RegisterEctdn("ALIGN_LEFT")
        WM_ECTDN_ALIGN_HEIGHT = RegisterEctdn("ALIGN_HEIGHT")
        WM_ECTDN_ALIGN_WIDTH = RegisterEctdn("ALIGN_WIDTH")
        WM_ECTDN_RELOAD_DEVICE = RegisterEctdn("RELOAD_DEVICE")
        WM_ECTDN_RESET_DEVICE_LIST = RegisterEctdn("RESET_DEVICE_LIST")
        WM_ECTDN_RESET_MAIN_DEVICE = RegisterEctdn("RESET_MAIN_DEVICE")
        WM_ECTDN_COMMSTATUS = RegisterEctdn("COMMSTATUS")
        WM_ECTDN_DEVICELISTSTATUSCHANGE = RegisterEctdn("DEVICELISTSTATUSCHANGE")
        WM_ECTDN_SUSPENDCOMMUNICATION = RegisterEctdn("SUSPENDCOMMUNICATION")
        WM_ECTDN_RESUMECOMMUNICATION = RegisterEctdn("RESUMECOMMUNICATION")
        WM_ECTDN_SAVE_WORKSPACE = RegisterEctdn("SAVE_WORKSPACE")
        WM_ECTDN_WORKSPACE_SAVED = RegisterEctdn("WORKSPACE_SAVED")
        WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY = RegisterEctdn("STORE_CURRENT_WORKSPACE_IN_REGISTRY")
        WM_ECTDN_NEW_CALIBRATION_PASSWORD = RegisterEctdn("NEW_CALIBRATION_PASSWORD")
        WM_ECTDN_CLEAR_CALIBRATION_PASSWORD = RegisterEctdn("CLEAR_CALIBRATION_PASSWORD")
        WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED = RegisterEctdn("CALIBRATIONCOMMONBPVISIBILITYCHANGED")
        WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED = RegisterEctdn("CALIBRATIONCOMMONCONFIRMATIONSCHANGED")
        WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED = RegisterEctdn("CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED")
        WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED = RegisterEctdn("CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED")
    End Sub

    Private Function RegisterEctdn(ByVal name As String) As Integer
        Return RegisterWindowMessage("EFI_ECTDN_" & name)
    End Function

    ''' <summary>The name of this program's process, as the debug lines and the log name show it.</summary>
    Friend ReadOnly CurrentProcessName As String = Process.GetCurrentProcess().ProcessName

    ''' <summary>
    ''' Writes one line to the Debug and Trace listeners, stamped with the time and the process.
    ''' </summary>
    Public Sub SuperDebugPrint(ByVal message As String)
        Dim line As String = Now.ToString("HH:mm:ss.fff") & " [" & CurrentProcessName & "] " & message
        Trace.WriteLine(line)
    End Sub

    ''' <summary>
    ''' True when the program runs under a debugger, the developer's mode that shows extra
    ''' tools and skips the key polling of the tools.
    ''' </summary>
    Public Function CheckDev() As Boolean
        Return Debugger.IsAttached
    End Function

    Public Function Is64BitOperatingSystem() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    ''' <summary>
    ''' Keeps the machine from going to standby while a program talks to a device: the idle
    ''' timer is reset on each call. Where the call is not at hand, nothing is done.
    ''' </summary>
    Public Sub ValutoSeInibireStandBy()
        Const ES_SYSTEM_REQUIRED As UInteger = &H1UI
        Try
            SetThreadExecutionState(ES_SYSTEM_REQUIRED)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
        End Try
    End Sub

    ''' <summary>
    ''' A user name is the name of its folder USER\name.USR without the ending: a .USR ending
    ''' is taken off and the rest trimmed, so "DEFAULT.USR" becomes "DEFAULT". True when the name
    ''' changed.
    ''' </summary>
    Public Function CorreggiUserName(ByRef userName As String) As Boolean
        Dim given As String = userName
        userName = Trim(userName)
        If userName.ToUpper.EndsWith(".USR") Then userName = userName.Substring(0, userName.Length - 4).Trim
        Return userName <> given
    End Function

    ''' <summary>
    ''' DataTable.Select compares text without case. When caseSensitive is True, only the rows
    ''' whose column holds exactly value, case included, are kept.
    ''' </summary>
    Public Sub RiduciRigheInBaseACase2(ByRef rows As DataRow(), ByVal columnName As String, ByVal value As String, ByVal caseSensitive As Boolean)
        If rows Is Nothing OrElse Not caseSensitive Then Exit Sub
        rows = rows.Where(Function(r) String.Equals(CStr(r(columnName)), value, StringComparison.Ordinal)).ToArray()
    End Sub

    ''' <summary>A name and its value, as read from "key=value" lists.</summary>
    Public Structure KeyValue
        Dim Key As String
        Dim Value As String
    End Structure

    ''' <summary>Field type codes of the device databases (1 Boolean, 2 Byte, 3 Int16, 4 Int32, 7 Double, 10 Text).</summary>
    Public Enum TyDataColumn
        BooleanType = 1
        ByteType = 2
        ShortType = 3
        IntType = 4
        SingleType = 6
        DoubleType = 7
        DateType = 8
        StringType = 10
    End Enum

    ''' <summary>How an ELF variable is read: signed, unsigned or not known.</summary>
    Public Enum ELFVarTypeS As Byte
        UNDEFINED = 0
        UNSIGNED = 1
        SIGNED = 2
    End Enum

    ''' <summary>The .NET type name for a field type code; any unknown code is Text.</summary>
    Public Function DBMsTypeName(ByVal typeCode As Integer) As String
        Select Case typeCode
            Case 1 : Return "System.Boolean"
            Case 2 : Return "System.Byte"
            Case 3 : Return "System.Int16"
            Case 4 : Return "System.Int32"
            Case 5 : Return "System.Decimal"
            Case 6 : Return "System.Single"
            Case 7 : Return "System.Double"
            Case 8 : Return "System.DateTime"
            Case 18 : Return "System.UInt16"
            Case Else : Return "System.String"
        End Select
    End Function

    ''' <summary>The field type code for a .NET type name, the reverse of DBMsTypeName.</summary>
    Public Function DBEFIdbTypeNumber(ByVal typeName As String) As Integer
        For code As Integer = 1 To 8
            If DBMsTypeName(code) = typeName Then Return code
        Next
        Return 10
    End Function

    ''' <summary>
    ''' A column of the given field type code. Without a default, new rows get False for
    ''' Boolean, "" for Text and 0 for numbers, so they hold no DBNull.
    ''' </summary>
    Public Function AggiungiCampo(ByVal name As String, ByVal typeCode As Integer, Optional ByVal defaultValue As Object = Nothing) As DataColumn
        Dim column As New DataColumn(name, Type.GetType(DBMsTypeName(typeCode))) With {.Caption = name}
        If defaultValue IsNot Nothing Then
            column.DefaultValue = defaultValue
        ElseIf typeCode = 1 Then
            column.DefaultValue = False
        ElseIf column.DataType Is GetType(String) Then
            column.DefaultValue = ""
        ElseIf column.DataType IsNot GetType(DateTime) Then
            column.DefaultValue = 0
        End If
        Return column
    End Function

    ''' <summary>
    ''' Asks the user for a text in frmCustomInputBox, with the prompt (one label a line), an
    ''' optional note, the default text selected, and * in place of the letters in ParolaMode.
    ''' cancel tells whether the user cancelled; the default is then returned.
    ''' </summary>
    Public Function CustomInputBox(ByVal owner As IWin32Window, ByVal ApplicationMenu As DataSet, ByVal Linguasel As String, ByVal Prompt As String, ByVal Titolo As String, ByVal Note As String, ByVal DefaultValue As String, ByRef cancel As Boolean, ByVal Multiline As Boolean, ByVal ParolaMode As Boolean) As String
        Using box As New frmCustomInputBox
            With box.frmCustomInputBox_var
                .Prompt = Prompt
                .titolo = Titolo
                .note = Note
                .default_Renamed = DefaultValue
                .defaultLength = Len(DefaultValue)
                .Risultato = DefaultValue
                .multiline = Multiline
                .ParolaMode = ParolaMode
            End With
            box.caricoValori(ApplicationMenu, Linguasel)
            box.ShowDialog(owner)
            cancel = box.frmCustomInputBox_var.cancel
            Return box.frmCustomInputBox_var.Risultato
        End Using
    End Function

    ''' <summary>
    ''' A text of the menus with its arguments put in place of its %s placeholders (see
    ''' Stringclass.sprintf). Without arguments the text is returned as it is.
    ''' </summary>
    Public Function DatoCondito(ByVal text As String, ByVal args() As String) As String
        If args Is Nothing Then Return text
        Return New Stringclass().sprintf(text, args, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>What a window of the charting tool is asked for through its NotifyRequest event.</summary>
    Public Enum EcuDialogNotificationFlags
        NOTIFY_REQUEST = 1
    End Enum

    ''' <summary>What frmCustomInputBox shows and hands back.</summary>
    Public Structure FrmCustomInputBox_var_type
        Dim Prompt As String
        Dim titolo As String
        Dim note As String
        Dim default_Renamed As String
        Dim defaultLength As Integer
        Dim Risultato As String
        Dim cancel As Boolean
        Dim multiline As Boolean
        Dim ParolaMode As Boolean
    End Structure

    ''' <summary>RiduciRigheInBaseACase2 for the rows a DataView found.</summary>
    Public Sub RiduciRigheInBaseACase2(ByRef rows As DataRowView(), ByVal columnName As String, ByVal value As String, ByVal caseSensitive As Boolean)
        If rows Is Nothing OrElse Not caseSensitive Then Exit Sub
        rows = rows.Where(Function(r) String.Equals(CStr(r(columnName)), value, StringComparison.Ordinal)).ToArray()
    End Sub
End Module
