' Holds the shared state of a designer-generated partial user control as fields only, with no
' methods. The state covers base constants 16, 18 and 20 with matching settable integers, current
' record and field indices, in-progress flags, colour values stored both as integers and as Color,
' a DataSet with its text encoding and file name, a diff buffer, and four public events.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl
    Private _recentFiles As CalneZa.MRU
    Public Const sedicino_base As Integer = 16
    Public Const diciottino_base As Integer = 18
    Public Const ventolino_base As Integer = 20
    ''' <summary>
    ''' One statement declares three Integer fields; each stays 0 until assigned and keeps no link
    ''' to the constants above.
    ''' </summary>
    Public sedicino, diciottino, ventolino As Integer
    ''' <summary>
    ''' WithEvents lets methods handle this instance's events with Handles clauses; the separate
    ''' _recentFiles field has no such wiring.
    ''' </summary>
    Private WithEvents MruList As CalneZa.MRU
    Public IndiceRecordCorrenteBase0, IndiceFieldCorrenteBase0 As Integer
    Dim _currentFileName As String
    Public AperturaDatabase_in_corso As Boolean
    Public TableScroll_InCorso As Boolean
    Public ModificaSelezioneInCorso As Boolean
    Dim _pendingStatusText As String
    Dim _savedCurrentRow As Integer
    Dim _savedCurrentColumn As Integer
    Dim _columnWidthCache As Integer
    Dim _rowHeightCache As Integer

    Dim _deviceStartStop As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Dim _remoteDeviceInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface

    Public MyIndex As Short
    Public SonoSolo As Boolean

    Dim _baseDatabase As DorroLio.EFITBaseNET

    Private _isLoadingTable As Boolean
    Public Attivo As Boolean
    Public UserModifyingRowFlag As Boolean
    Dim _defaultBackColorValue As Integer
    Dim _lessColorIndex As Integer
    Dim _bigDifferenceColorIndex As Integer
    Dim _goldColorValue As Integer
    Dim _grayColorValue As Integer
    Dim _defaultBackColor As System.Drawing.Color
    Dim _incompleteColor As System.Drawing.Color
    Dim _addedColor As System.Drawing.Color
    Dim _goldColor As System.Drawing.Color
    Dim _grayColor As System.Drawing.Color

    Public FirstCompare As Boolean
    Public IndiceRigaSelezionataNellaGridDelleTabelle As Integer
    Public NomeTabellaSelezionata As String

    ''' <summary>
    ''' RaiseEvent on an event with no subscribed handler does nothing, so the control works with or
    ''' without subscribers.
    ''' </summary>
    Public Event SettaIndexAttivo_Event As SettaIndexAttivo_EventEventHandler
    Public Event SettaColoriIndexAttivo_Event As SettaColoriIndexAttivo_EventEventHandler
    Public Event Generale_Clickka As Generale_ClickkaEventHandler
    Public Event ListaTabelle_Clickka As ListaTabelle_ClickkaEventHandler

    ''' <summary>
    ''' Two-dimensional array that stays Nothing until allocated, so indexing it before that throws
    ''' NullReferenceException.
    ''' </summary>
    Public ColoriLoc As Integer(,)
    Public MyDataSet As System.Data.DataSet
    Public MyDataSet_Encoding As System.Text.Encoding
    Public DatabaseFileName As String

    Public OtherChanges As Boolean
    ''' <summary>
    ''' Short-valued two-dimensional array, also Nothing until assigned.
    ''' </summary>
    Public DiffBuffer As Short(,)
    Public previousErrorRowIndex, nextErrorRowIndex As Integer

    Private _components As System.ComponentModel.IContainer


End Class
