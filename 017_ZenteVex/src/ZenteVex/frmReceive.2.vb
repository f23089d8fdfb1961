' Keeps the receive panel's address box, directory tree and shared file watcher in step, and saves
' the user's choices when the panel closes. The key, focus-loss and validation handlers on the
' address box all end in Validazione_indirizzo. That method turns the box red when its text
' differs from the tree path; otherwise it points frmMDI.MyFileSystemWatcher at that path. Load2
' sets up language, title, focus and timer, and must run first because it sets _addressText.
' ChiusuraControllo stops the watcher, saves its settings under that key and then raises CloseMe.
Imports System.IO
Imports System.Data.SqlClient
Imports DevComponents.DotNetBar
Imports System.Threading
Imports CalneZa.CommonModuleAC
Imports RemoteDeviceManagementInterface
Imports PriteVia
Imports DeviceGridUtilities
Imports ControlHelper
Imports ApplicationContext
Imports MessageTexts
Imports ConnectionServices

Namespace ZenteVex
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised only as the last step of ChiusuraControllo, after every setting has been saved.
    ''' </summary>
    Public Event CloseMe As CloseMeEventHandler

    Private Sub HandleAddressKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles indirizzo.KeyDown
        If indirizzo.Enabled = True AndAlso e.KeyCode = System.Windows.Forms.Keys.Enter Then

                ' Only an existing directory is passed to There_is_crea_cartella, and the tree is
                ' navigated only when that call returns True. Validation runs in every case, so a
                ' path that does not exist leaves the box red unless the tree already shows it.
                If IO.Directory.Exists(indirizzo.Text) = True Then
                    If CalneZa.MessageModule.MessageBoxHelper.There_is_crea_cartella(TreeDirectoryControl, indirizzo.Text) = True Then
                        NavigateToPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
                    End If
                End If
                Validazione_indirizzo()


        End If
    End Sub

    Private Sub HandleAddressLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.LostFocus

        ' The comparison ignores case through ToUpper. On a mismatch the typed text is replaced by
        ' the tree path, so the validation that follows succeeds.
        If indirizzo.Enabled = True AndAlso indirizzo.Text.ToUpper <> CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
            indirizzo.Text = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)
            Validazione_indirizzo()
        End If
    End Sub

    Private Sub HandleAddressValidated(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.Validated

        If indirizzo.Enabled = True Then
            Validazione_indirizzo()
        End If
    End Sub


    Public Function Validazione_indirizzo() As Boolean
        Dim myReturnValue As Boolean = False
        If indirizzo.Text.ToUpper = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = Color.White
            ' Events are switched off while Path changes and switched back on afterwards.
            frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
            ' The tree path goes through LocalProgramPath before the watcher uses it.
            frmMDI.MyFileSystemWatcher.Path = CalneZa.ProcessAndWindowModule.LocalProgramPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
            frmMDI.MyFileSystemWatcher.EnableRaisingEvents = True
            myReturnValue = True
        Else
            indirizzo.BackColor = Color.Red
        End If
        Return myReturnValue
    End Function


#Region "inizializzazione"
    Sub Load2(ByVal id_menu As String)
        ' Every setting that ChiusuraControllo saves or loads is keyed by this value.
        _addressText = DorroLio.EFIDbModule.Trasforma_CallerName(id_menu)
        CalneZa.EvneZa.Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)
        frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", id_menu, Nothing)
        Gestione_frmReceive_inizializzazione()
        Me.InfoLabel.Text = DeviceGridHelper.GetLocalizedMenuText("ToolTip", "F5", Nothing)
        Me.BringToFront()
        ' A failure to focus the device list is only logged, and loading goes on.
        Try
            Me.ListaDevice.Select()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        MyTimer.Enabled = True

    End Sub

    Sub ChiusuraControllo()
        frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False
        indirizzo.Enabled = False
        TreeDirectoryControl.Enabled = False
        Dim cartellacorrente As String
        cartellacorrente = indirizzo.Text
        ' The current folder is saved first. The stored history is then loaded and merged with
        ' that folder by AddPathToHistory, saved back as one joined string, and used to refill the
        ' address box.
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, _addressText, "Directory", cartellacorrente, False, False)

        Dim listDirectoryH As New List(Of String)
        Dim strdirectoryh As String
        listDirectoryH = ConnectionManager.AddPathToHistory(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, _addressText, "DirectoryH", False), cartellacorrente)
        strdirectoryh = ConnectionManager.JoinPathHistory(listDirectoryH)
        StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, _addressText, "DirectoryH", strdirectoryh, False, False)
        ConnectionManager.FillPathHistory(indirizzo, listDirectoryH)

        ' The device is stored only when a row is selected. Its DeviceIndexColumn value supplies
        ' the unique id.
        If Me.ListaDevice.SelectedRows.Count > 0 Then
            Dim myRowIndex = Me.ListaDevice.SelectedRows(0).Index
            Dim iddevice As Integer = CInt(Me.ListaDevice.Rows(myRowIndex).Cells("DeviceIndexColumn").Value)
            Dim strpath = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(Me.ListaDevice, myRowIndex)
            ConfigLocations.ResetCallbackMenuBack(_addressText, "Device", strpath, StartupModule.SharedData.GetIdUnicoDaRiga(iddevice))
        End If

        ' Only the first checked index is stored. When nothing is checked, the earlier saved value
        ' stays as it was.
        If Me.ListaSourcetab.CheckedItems.Count > 0 Then

            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, _addressText, "listaSourceTab", Me.ListaSourcetab.CheckedIndices(0), False, False)
        End If



        ' Same rule as the source tab: first checked descriptor only, and nothing is written when
        ' none is checked.
        If Me.DescriptorsList.CheckedIndices.Count > 0 Then

            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, _addressText, "Descriptor", Me.DescriptorsList.CheckedIndices(0), False, False)
        End If


        ' The list and timer are turned off and the main bar is re-enabled before the owner is
        ' told to close.
        ListaDevice.Enabled = False
        MyTimer.Enabled = False
        If frmMDI.MainBarLayout.Enabled = False Then
            frmMDI.MainBarLayout.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub
#End Region

End Class
End Namespace
