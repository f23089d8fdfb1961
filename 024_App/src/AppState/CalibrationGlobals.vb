' Holds the program-wide state shared by the calibration screens: the calibration array, their
' menu windows, selected indices, paths, language settings, display scale and assorted counters.
' Access to a calibration's modified flag goes through IsTableModified, and SetTableModified is a
' wrapper over it. Both index into Calibrations, so that array must be assigned and large enough
' first. ShowCommunicationError reads the failure reason from a SyneBex object and shows the
' matching message on MainWindow. CalibEditors and Displays both return the CalibrationMenus
' array.
Namespace AppState
Module CalibrationGlobals

    Public Structure SampleValue
        Public Value As Double
        Public Index As Integer
    End Structure

    Public IsReady As Boolean = False

    ''' <summary>
    ''' This reads and writes the modified flag of the calibration at indice_ui. The index must lie
    ''' within the bounds of Calibrations.
    ''' </summary>
    Public Property IsTableModified(ByVal indice_ui As Integer) As Boolean
        Get
            ' The flag is read straight from the array element. An index outside the array raises
            ' IndexOutOfRangeException, and an unassigned array raises NullReferenceException.
            Return CalibrationGlobals.Calibrations(indice_ui).tabella_modificata_var
        End Get
        Set(ByVal Value As Boolean)
            CalibrationGlobals.Calibrations(indice_ui).tabella_modificata_var = Value
        End Set
    End Property

    ''' <summary>
    ''' The ! suffix makes the literal a Single, so the scale starts at exactly 1.
    ''' </summary>
    Public DisplayScale As Single = 1.0!
    Public IsDirty As Boolean
    Public ResourceName As String
    Public PendingCount As Integer
    Public IsLoading As Boolean

#Region "Definizione strutture per le diverse eccellenze"
    ''' <summary>
    ''' The array has no declared size, so it is Nothing until something assigns it.
    ''' </summary>
    Public Calibrations() As TalvaLor.Calibration               'array contenete tutte le eccellenze
    Public CalibrationMenus() As DalmeTra.CalibC
    Public SelectedIndex As Integer
    Public ActiveIndex As Integer
    Public ProgramPath As String
    Public DataFolder As String
    Public LanguageCode As String
    Public LanguageId As Integer
    Public LanguageMode As Integer
    Public ColorGrid(,,) As Color
    Public PrimaryKeyField As TalvaLor.Calibration.KeyFieldEnum
    Public SecondaryKeyField As TalvaLor.Calibration.KeyFieldEnum
    Public ZoomLevel As Integer = 1
    Public RowCount As Integer
    Public ColumnCount As Integer

    ''' <summary>
    ''' Only the failure reason is read from index_comm. The two datasets, the URL and parsed are
    ''' passed to ShowMessage unchanged, with OkOnly style and a message number chosen by the
    ''' reason. When parsed is omitted, Nothing is passed on.
    ''' </summary>
    Public Sub ShowCommunicationError(ByVal index_comm As TalvaLor.SyneBex, ByVal appDatasetIn As DataSet, ByVal appDatasetOut As DataSet, ByVal messaggioURL As String, Optional ByVal parsed() As String = Nothing)
        With index_comm

            ' Each listed reason shows its own message number, and the OK result shows one too. An
            ' undecided result or a user cancel shows nothing. Reasons not listed here also return
            ' without a message.
            Select Case .RisultatoLetturaAutorizzazioni_RagioneFallimento
                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.COMUNICAZIONE_OK
                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, appDatasetIn, appDatasetOut, messaggioURL, MsgBoxStyle.OkOnly, 1400, parsed)
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.INDECISO
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.CANCELLATO_DAUTENTE
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.NESSUNA_USB_KEY
                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, appDatasetIn, appDatasetOut, messaggioURL, MsgBoxStyle.OkOnly, 1401, parsed)
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.USB_KEY_NON_LEGGIBILE
                    ' For example, USB_KEY_NON_LEGGIBILE selects message 1402, and
                    ' AUTORIZZAZIONE_INVALIDA selects 1403.
                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, appDatasetIn, appDatasetOut, messaggioURL, MsgBoxStyle.OkOnly, 1402, parsed)
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.AUTORIZZAZIONE_INVALIDA
                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, appDatasetIn, appDatasetOut, messaggioURL, MsgBoxStyle.OkOnly, 1403, parsed)
                    Return

                Case TalvaLor.SyneBex.RAGIONE_FALLIMENTO.ERRORE_AUTORIZZAZIONE
                    MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, appDatasetIn, appDatasetOut, messaggioURL, MsgBoxStyle.OkOnly, 1404, parsed)
                    Return
            End Select
        End With
    End Sub

#End Region

    ''' <summary>The calibration windows, as the editor's modules also call them.</summary>
    Public ReadOnly Property CalibEditors As DalmeTra.CalibC()
        Get
            ' This returns the same array reference as Displays and CalibrationMenus. A change to
            ' an element through any one of them is seen through the others.
            Return CalibrationMenus
        End Get
    End Property

    Public ReadOnly Property Displays As DalmeTra.CalibC()
        Get
            Return CalibrationMenus
        End Get
    End Property

    Public Sub SetTableModified(ByVal indice_ui As Integer, ByVal value As Boolean)
        ' This goes through the property setter, so the same bounds rule applies to indice_ui.
        IsTableModified(indice_ui) = value
    End Sub

    Public NewMapSetupCount As Integer
    Public NewMapLearnCount As Integer
#Region "menu"
    'menu
    Public ExportCount As Integer
    Public SavedCount As Integer
    Public OffsetValue As Integer
    Public TimeoutSeconds As Integer
    Public MaxRetries As Integer
#End Region


End Module
End Namespace
