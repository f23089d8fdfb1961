' Exports the current device either as an A2L file, through lib_a2lgen_DN.ModuloA2l.ExportA2L, or
' as HTML, by writing a pruned copy of the device XML to a temporary file and running a
' user-chosen XSLT stylesheet over it. On Load the form sets mode-specific captions and restores
' remembered paths and ASAP3 options. RebuildCheckers then builds one CheckNameFormat grid per
' calibration table present in DeviceDataSet, and each grid calls back into
' RefreshValidationStatus when its validation state changes. The Export button is enabled only
' when settingsFileValid, outputNameValid, validationPassed and namesFormatValid are all True and
' nothing is left unsaved, as decided by UpdateExportButtons. Only the checker held in
' activeChecker has its handlers attached, and AttachChecker swaps it. Closing the form stores the
' paths in settings, clears the table row filters, detaches the active checker and raises
' ExportFinished.
Imports System.Xml.Xsl
Imports CalneZa
Imports IxdeLio
Imports IxdeLio.CheckNameFormat
Imports Startup.StartupModule

Namespace Asap2Export
Partial Friend Class ExportForm

    Public Delegate Sub ExportFinishedHandler()
    ''' <summary>
    ''' Raised at the end of the FormClosing handler, after the paths are stored and the form is
    ''' hidden, so subscribers run while the close is still in progress.
    ''' </summary>
    Public Event ExportFinished As ExportFinishedHandler

    ''' <summary>
    ''' Environment.TickCount taken at the end of Load; StartupTimer waits until more than 1000 ms
    ''' have passed since this value before running the first channel check and enabling the form.
    ''' </summary>
    Private loadTickCount As Long
    ''' <summary>
    ''' Becomes True only at the very end of Load; StartupTimer_Tick needs it so the delayed check
    ''' never runs against checkers that are still being built.
    ''' </summary>
    Private loadCompleted As Boolean
    ''' <summary>
    ''' The single checker whose handlers are currently attached; AttachChecker detaches the
    ''' previous one before replacing it, and FormClosing detaches it and sets it to Nothing.
    ''' </summary>
    Private activeChecker As CheckNameFormat
    ''' <summary>
    ''' Read from the "ASAP2" setting ReplaceDisplayIdentifierWithASAP3Name, where "1" means True;
    ''' when either this or useAsap3Name is True, every checker gets an extra ASAPName column and
    ''' CheckFormat may pick it as master column.
    ''' </summary>
    Private useAsap3DisplayId As Boolean
    ''' <summary>
    ''' Read from the "ASAP2" setting ReplaceNameWithASAP3Name ("1" means True); passed together
    ''' with useAsap3DisplayId to ExportA2L and to every ApplyAsap3Names call in ExportHtml.
    ''' </summary>
    Private useAsap3Name As Boolean
    ''' <summary>
    ''' True only when the device XML, read separately in Load, has a Channels table with an
    ''' ASAPName column; it controls only whether the display-identifier checkbox is visible.
    ''' </summary>
    Private hasAsapNameColumn As Boolean
    ''' <summary>
    ''' Fixed by the constructor; every Select Case on it branches between the A2L path (Export) and
    ''' the HTML path (Exporthtml).
    ''' </summary>
    Private activeMode As AppSettings.ExportMode
    ''' <summary>
    ''' True while Load fills the language and descriptor combos and restores the checkboxes;
    ''' RebuildCheckers returns at once while it is set, so the SelectedIndexChanged and
    ''' CheckedChanged events raised during that stretch do not build checkers early.
    ''' </summary>
    Private isLoading As Boolean
    ''' <summary>
    ''' Index of the chosen language, used to build per-language column names; for example 2 gives
    ''' Trim(Str(2)) = "2" (Str adds a leading space for positive numbers, Trim removes it), so the
    ''' columns read are "VarNameL2" and "DescL2".
    ''' </summary>
    Private languageIndex As Integer
    ''' <summary>
    ''' Holds at most one upper-cased descriptor ID; when empty, neither the grid filters nor
    ''' RefreshValidationStatus add a CalibrationTypeID condition. It is also passed to ExportA2L
    ''' and decides which descriptors ExportHtml keeps.
    ''' </summary>
    Private selectedDescriptors As New List(Of String)
    ''' <summary>
    ''' Tab icons by index: 0 exclamation mark, 1 wrong, 2 good; RefreshValidationStatus switches
    ''' each tab between 1 and 2.
    ''' </summary>
    Private tabImages As ImageList
    ''' <summary>
    ''' Set by ValidateSettingsFile; one of the four flags ANDed in UpdateExportButtons.
    ''' </summary>
    Private settingsFileValid As Boolean
    ''' <summary>
    ''' Set by ValidateOutputName; True whenever the output label is not empty.
    ''' </summary>
    Private outputNameValid As Boolean
    ''' <summary>
    ''' Computed once in Load from the device settings; True when the device is not ELF-oriented or
    ''' its ELF is fully validated.
    ''' </summary>
    Private validationPassed As Boolean
    ''' <summary>
    ''' Set by RefreshValidationStatus; True only when every present checker reports zero errors.
    ''' </summary>
    Private namesFormatValid As Boolean
    ''' <summary>
    ''' Always created by RebuildCheckers, because the Channels table is read unconditionally; the
    ''' other five checkers stay Nothing when their table is absent, which is why callers test them
    ''' before use.
    ''' </summary>
    Private channelsChecker As CheckNameFormat
    Private valuesChecker As CheckNameFormat
    Private curvesChecker As CheckNameFormat
    Private mapsChecker As CheckNameFormat
    Private cuboidsChecker As CheckNameFormat
    Private sharedAxesChecker As CheckNameFormat

    ''' <summary>
    ''' Only stores the mode; all UI setup waits for Load. NameChecksReady is cleared here and set
    ''' back to True only after Load has built the checkers.
    ''' </summary>
    Public Sub New(ByVal mode As AppSettings.ExportMode)

        MyBase.New()
        InitializeComponent()

        loadCompleted = False

        activeChecker = Nothing

        activeMode = mode

        AppSettings.NameChecksReady = False
    End Sub

    '' risposta alla modifica della selezione della lingua --------------------------------------------
    Private Sub ChangeLanguage(ByVal sender As Object, ByVal e As System.EventArgs) Handles Lingue.SelectedIndexChanged

        ' The checker columns are named "VarNameL<index>", so a language change needs a full
        ' rebuild; while Load fills the combo, isLoading makes the rebuild a no-op.
        languageIndex = Lingue.SelectedIndex

        RebuildCheckers()

    End Sub


    '' risposta alla modifica della selezione del Descrittore --------------------------------------
    Private Sub ChangeDescriptor(ByVal sender As Object, ByVal e As System.EventArgs) Handles Descrittori.SelectedIndexChanged
        ' Only the chosen item is kept, upper-cased to match the ToUpper comparisons in
        ' ExportHtml. In HTML mode item 0 is the "all descriptors" caption; its text is stored
        ' too, but the filters drop the condition whenever SelectedIndex is 0.
        selectedDescriptors.Clear()
        selectedDescriptors.Add(Descrittori.Items(Descrittori.SelectedIndex).ToString.ToUpper)
        RebuildCheckers()

    End Sub

    '' cancella il contenuto dell'Input file INI -------------------------------------------------------
    Private Sub ClearIniTextBox(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearINI.Click
        ' Setting Text also raises TextChanged, which validates once; the explicit call validates
        ' again. In Export mode an empty name passes, so clearing can re-enable export.
        LABEL_SETTINGSFILE_NAME.Text = ""
        ValidateSettingsFile()

    End Sub

    ''' <summary>
    ''' Recomputes both buttons from the current flags; every validation routine and SalvaADB call
    ''' it last, so the buttons always reflect the latest state.
    ''' </summary>
    Public Sub UpdateExportButtons()
        ' Pending edits count from either source: HasPendingModifications or unsaved rows in
        ' DeviceDataSet.
        Dim hasChanges As Boolean = HasPendingModifications() Or DeviceDataSet.HasChanges()
        ' Export needs all four flags and no pending edits; Save is enabled only when edits exist.
        ' For example, with every flag True but one renamed cell not yet saved, Export is disabled
        ' and Save is enabled until the changes are saved.
        COMMAND_Export.Enabled = settingsFileValid And outputNameValid And validationPassed And namesFormatValid And Not hasChanges
        COMMAND_save.Enabled = hasChanges
    End Sub

    '' risposta alla modifica dell'input file-------------------------------------------------------------
    Private Sub checkinifilename(ByVal sender As Object, ByVal e As System.EventArgs) Handles LABEL_SETTINGSFILE_NAME.TextChanged
        ValidateSettingsFile()
    End Sub
    ''' <summary>
    ''' Sets settingsFileValid for the current mode, colours the label white on success or red on
    ''' failure, and then refreshes the buttons.
    ''' </summary>
    Public Sub ValidateSettingsFile()
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                ' In A2L mode the settings file is optional: an empty or whitespace-only name
                ' counts as valid, and any other name must be an existing file.
                settingsFileValid = IO.File.Exists(LABEL_SETTINGSFILE_NAME.Text) Or LABEL_SETTINGSFILE_NAME.Text.Trim = ""
            Case AppSettings.ExportMode.Exporthtml
                ' In HTML mode the stylesheet is required, because ExportHtml loads this path into
                ' XslCompiledTransform.
                settingsFileValid = IO.File.Exists(LABEL_SETTINGSFILE_NAME.Text)
        End Select
        If settingsFileValid Then
            LABEL_SETTINGSFILE_NAME.BackColor = Color.White
        Else
            LABEL_SETTINGSFILE_NAME.BackColor = Color.Red
        End If
        UpdateExportButtons()

    End Sub

    '' risposta alla modifica dell'output file------------------------------------------------------
    Private Sub checkoutputfilename(ByVal sender As Object, ByVal e As System.EventArgs) Handles LABEL_OUTPPUTNAME.TextChanged
        ValidateOutputName()

    End Sub
    ''' <summary>
    ''' Checks only that the name is not empty; it does not check whether the file or folder exists,
    ''' and ExportHtml asks before overwriting an existing file.
    ''' </summary>
    Public Sub ValidateOutputName()
        outputNameValid = LABEL_OUTPPUTNAME.Text <> ""
        If outputNameValid Then
            LABEL_OUTPPUTNAME.BackColor = Color.White
        Else
            LABEL_OUTPPUTNAME.BackColor = Color.Red
        End If
        UpdateExportButtons()

    End Sub

    'pulsante di seleziona file INI -----------------------------------------------------------------------------
    Private Sub BrowseSettingsFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseSettingsFile.Click
        ' One-slot array that DialogModule.ApriFile fills with the chosen path.
        Dim SelectedFiles(0) As String
        Dim exporthtmldir As String = ""

        Select Case activeMode
            Case AppSettings.ExportMode.Exporthtml 'modalita XLST
                ' The last stylesheet is read from the "HTML" settings; when none is stored, the
                ' template device.XSLT under the base directory is used to choose the starting
                ' folder.
                Dim XSLTFileName As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "XSLTFileName", False)
                If XSLTFileName = "" Then XSLTFileName = EvneZa.Directory_Base_ECT() & "\TEMPLATES\device.XSLT"
                ' GetDirectoryName throws on a malformed path, in which case the dialog opens with
                ' no starting folder.
                Try
                    exporthtmldir = IO.Path.GetDirectoryName(XSLTFileName)
                Catch ex As Exception
                    exporthtmldir = ""
                End Try
                ' A False return from the dialog leaves without touching the label; an empty
                ' selection on a True return shows the dialog again.
                Do
                    ' Replace(".XSLT", ".", "") gives "XSLT" as the extension argument.
                    If Not DialogModule.ApriFile(frmDeviceEditor, SelectedFiles, Determina_titolo_filedialog(SharedVars, "OPEN_XSLT_TITLE", "STANDARD_OPEN"), "", Replace(".XSLT", ".", ""), exporthtmldir, "", False) Then
                        Exit Sub
                    End If
                    If UCase(SelectedFiles(0)) <> "" Then
                        LABEL_SETTINGSFILE_NAME.Text = SelectedFiles(0)
                        Exit Do
                    End If
                Loop
            Case AppSettings.ExportMode.Export 'modalita INI
                exporthtmldir = FileModule.GetPath(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))
                exporthtmldir = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "INIDirectory", False)
                ' When the label already holds a path with a folder, that file is preselected and
                ' its folder becomes the starting folder, taking precedence over the stored
                ' INIDirectory.
                If FileModule.GetPath(LABEL_SETTINGSFILE_NAME.Text) <> "" Then
                    SelectedFiles(0) = LABEL_SETTINGSFILE_NAME.Text
                    exporthtmldir = FileModule.GetPath(LABEL_SETTINGSFILE_NAME.Text)
                End If

                Do
                    ' Strings.Right(".INI", 3) gives "INI" as the extension argument.
                    If Not DialogModule.ApriFile(frmDeviceEditor, SelectedFiles, Determina_titolo_filedialog(SharedVars, "OPEN_INI_TITLE", "STANDARD_OPEN"), "", Strings.Right(".INI", 3), exporthtmldir, "", False) Then
                        Exit Sub
                    End If
                    If UCase(SelectedFiles(0)) <> "" Then
                        LABEL_SETTINGSFILE_NAME.Text = SelectedFiles(0)

                        ' The chosen file's folder is stored as INIDirectory, so the next browse
                        ' starts there.
                        Dim exportInidir As String = FileModule.GetPath(SelectedFiles(0))
                        ' salvataggio session variables
                        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "INIDirectory", exportInidir, False, False)
                        Exit Do
                    End If
                Loop
        End Select

    End Sub

    'pulsante di seleziona file output
    Private Sub BrowseOutputFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseOutput.Click
        Dim SelectedFile As String = ""
        Dim stringa As String = ""
        Dim exporthtmldir As String = ""
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                ' Starting folder is the stored OUTDirectory, falling back to the folder of the
                ' device file.
                exporthtmldir = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "OUTDirectory", False)
                If exporthtmldir = "" Then exporthtmldir = FileModule.GetPath(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))
                ' The suggested name is the current label if set; otherwise it is derived from the
                ' device.
                If LABEL_OUTPPUTNAME.Text <> "" Then
                    stringa = LABEL_OUTPPUTNAME.Text
                Else
                    ' Default A2L name replaces ".XML" in the device path, for example
                    ' "D:\Dev\Pump.XML" becomes "D:\Dev\Pump.a2l".
                    stringa = Replace(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), ".XML", ".a2l")
                    ' When an ELFData table exists, its first row's ELFNAme is used instead,
                    ' placed in the starting folder; this reads Rows(0), so the table must have at
                    ' least one row.
                    If DeviceDataSet.Tables.Contains("ELFData") Then stringa = exporthtmldir & "\" & CStr(DeviceDataSet.Tables("ELFData").Rows(0)("ELFNAme")) & ".a2l"
                End If
                ' A folder in the current label wins over the stored and device folders.
                If FileModule.GetPath(LABEL_OUTPPUTNAME.Text) <> "" Then exporthtmldir = FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                Do
                    If Not DialogModule.SalvaFile(frmDeviceEditor, SelectedFile, Determina_titolo_filedialog(SharedVars, "SAVE_A2L_TITLE", "STANDARD_SAVE"), stringa, Strings.Right(".a2l", 3), "", exporthtmldir, False) Then
                        Exit Sub
                    End If
                    If UCase(SelectedFile) <> "" Then
                        LABEL_OUTPPUTNAME.Text = SelectedFile
                        exporthtmldir = FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                        ' Only the folder of the chosen output is stored as OUTDirectory; the full
                        ' file name is stored per device when the form closes.
                        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "OUTDirectory", exporthtmldir, False, False)
                        Exit Do
                    End If
                Loop
            Case AppSettings.ExportMode.Exporthtml
                ' HTML mode starts from the stored HTMLDirectory or the device folder; unlike A2L
                ' mode, the folder is stored on close rather than here.
                exporthtmldir = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "HTMLDirectory", False)
                If exporthtmldir = "" Then exporthtmldir = FileModule.GetPath(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))
                If LABEL_OUTPPUTNAME.Text <> "" Then
                    stringa = LABEL_OUTPPUTNAME.Text
                Else
                    ' Default HTML name swaps ".XML" for ".HTML" in the device path.
                    stringa = Replace(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), ".XML", ".HTML")
                End If
                If FileModule.GetPath(LABEL_OUTPPUTNAME.Text) <> "" Then exporthtmldir = FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                Do
                    If Not DialogModule.SalvaFile(frmDeviceEditor, SelectedFile, Determina_titolo_filedialog(SharedVars, "SAVE_HTML_TITLE", "STANDARD_SAVE"), stringa, Replace(".HTML", ".", ""), "", exporthtmldir, False) Then
                        Exit Sub
                    End If
                    If UCase(SelectedFile) <> "" Then
                        LABEL_OUTPPUTNAME.Text = SelectedFile
                        exporthtmldir = FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                        Exit Do
                    End If
                Loop
        End Select

    End Sub

    ''' <summary>
    ''' Evento chiusura del form
    ''' </summary>
    Private Sub frmExport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()

    End Sub

    ''' insieme di memorizzazione dei settaggi della form per la modalità EXPORT del device a2l e html
    Private Sub QuittExport(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Persists what Load reads back: in A2L mode the last settings and output names are stored
        ' per device; in HTML mode the stylesheet path and the output folder are stored in the
        ' "HTML" user settings.
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                SharedVars.ECTDevicesXMLClassObj.SetDtbLasta2lIniFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, LABEL_SETTINGSFILE_NAME.Text)
                SharedVars.ECTDevicesXMLClassObj.SetDtbLasta2lOutputFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, extern_shared_IndiceDevice, LABEL_OUTPPUTNAME.Text)
            Case AppSettings.ExportMode.Exporthtml
                Dim XSLTFileName As String = LABEL_SETTINGSFILE_NAME.Text
                ' salvataggio session variables
                SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "XSLTFileName", XSLTFileName, False, False)
                ' Only the folder is stored; Load rebuilds the file name from the device name.
                Dim OutDir As String = FileModule.GetPath(LABEL_OUTPPUTNAME.Text)
                ' salvataggio session variables
                SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "HTMLDirectory", OutDir, False, False)
        End Select

        ' The row filter on every table's DefaultView in the shared DeviceDataSet is cleared, so
        ' other views of the device see all rows again after this form is gone.
        For Each dtb As System.Data.DataTable In DeviceDataSet.Tables
            dtb.DefaultView.RowFilter = ""
        Next

        ' Detaching here leaves no handlers from this form's checker attached after close.
        If Me.activeChecker IsNot Nothing Then
            ' EVENTO: smontaggio degli event-handlers
            activeChecker.DetachHandlers()
            activeChecker = Nothing
        End If


        ' Hidden before raising ExportFinished, so subscriber work happens while the form is
        ' already out of sight.
        Me.Visible = False ' nasconde subito la form in modo da non far capire che stiamo chiudendo, in modo che sembri che la chiusura sia istantanea

        ' EVENTO: chiusura del form
        RaiseEvent ExportFinished()

    End Sub

    Private Sub UCform_ImeModeChanged(sender As Object, e As EventArgs) Handles MyBase.ImeModeChanged

    End Sub

    'TastoESC
    Private Sub frmExport_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        ' Escape closes the form through the normal path, so FormClosing still stores the
        ' settings.
        Select Case CShort(e.KeyCode)
            Case Keys.Escape
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Traduce le form ELF, stabilisce il titolo della form, tarta le preselezioni in base alla form, dao i valori alle variabili persistenti di form
    ''' </summary>
    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim menuText As String
        Dim readFlag1 As Boolean
        Dim readFlag2 As Boolean
        ' General translation runs first; the mode-specific captions below then overwrite the
        ' window title, the export button and the settings group box.
        Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(Me, Me.Name)
        Dim menuArgs() As String = {}
        ' Each caption is a language item with one placeholder argument: the format name, the
        ' output extension, or the settings file kind ("INI" or "XSLT").
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                Me.Icon = My.Resources.asam
                menuArgs = {"ASAP2"}
                menuText = GetLangItem("frmExport", "WINNAME", menuArgs)
                Me.Text = menuText
                menuArgs = {".a2l"}
                menuText = GetLangItem("frmExport", "COMMAND_Export", menuArgs)
                COMMAND_Export.Text = menuText
                menuArgs = {"INI"}
                menuText = GetLangItem("frmExport", "LABEL_SETTINGSFILE", menuArgs)
                Me.SETTINGSFILEGB.Text = menuText
                ' Only the options panel for the active mode is shown, and it is docked to fill
                ' the space.
                Me.html_optionsLayout.Visible = False
                Me.A2_optionsLayout.Dock = DockStyle.Fill
                Me.A2_optionsLayout.Visible = True

                ' CheckMarkedOnly is always True in A2L mode. In HTML mode it mirrors HtmlOpenOnly, the
                ' same rule as in HtmlOpenOnlyChanged.
                AppSettings.CheckMarkedOnly = True

            Case AppSettings.ExportMode.Exporthtml
                Me.Icon = My.Resources.htmlico
                menuArgs = {"HTML"}
                menuText = GetLangItem("frmExport", "WINNAME", menuArgs)
                Me.Text = menuText
                menuArgs = {".html"}
                menuText = GetLangItem("frmExport", "COMMAND_Export", menuArgs)
                COMMAND_Export.Text = menuText
                menuArgs = {"XSLT"}
                menuText = GetLangItem("frmExport", "LABEL_SETTINGSFILE", menuArgs)
                Me.SETTINGSFILEGB.Text = menuText
                Me.A2_optionsLayout.Visible = False
                Me.html_optionsLayout.Dock = DockStyle.Fill
                Me.html_optionsLayout.Visible = True
                Me.CHECK_HTML_OPEN_ONLY.Checked = AppSettings.HtmlOpenOnly

                ' In HTML mode, CheckMarkedOnly mirrors the HtmlOpenOnly setting;
                ' HtmlOpenOnlyChanged applies the same rule later.
                AppSettings.CheckMarkedOnly = AppSettings.HtmlOpenOnly

        End Select
        ' From here until isLoading is cleared, every event that would call RebuildCheckers is
        ' ignored; the single real build happens near the end of Load.
        isLoading = True
        ' Both loaders set SelectedIndex, which raises ChangeLanguage and ChangeDescriptor; those
        ' handlers update languageIndex and selectedDescriptors, but their rebuild is skipped.
        LoadLanguages()
        LoadDescriptors() ' CARICA la box con i descrittori
        ' The device XML is read again into a throwaway DataSet only to test for the ASAPName
        ' column; DeviceDataSet is not consulted for this.
        Dim CssDt As Data.DataSet = New System.Data.DataSet

        hasAsapNameColumn = False
        If SharedVars.ECTDevicesXMLClassObj.MyReadXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, CssDt, SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), readFlag1, readFlag2) Then
            If CssDt.Tables.Contains("Channels") Then
                If CssDt.Tables("Channels").Columns.Contains("ASAPName") Then
                    hasAsapNameColumn = True
                End If
            End If
        End If ' VEDI SE il device ha la colonna asapname
        replaceDisplayIdentifierWithAsap3Name.Visible = hasAsapNameColumn

        Dim appo As String = ""
        ' Any stored value other than "1" after trimming, including an empty string, means False.
        appo = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name", False)
        If appo.Trim = "1" Then
            useAsap3DisplayId = True
        Else
            useAsap3DisplayId = False
        End If
        ' Setting Checked raises ReplaceDisplayIdentifierChanged, which stores the same value back
        ' and calls RebuildCheckers, which returns at once because isLoading is still True.
        replaceDisplayIdentifierWithAsap3Name.Checked = useAsap3DisplayId
        appo = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceNameWithASAP3Name", False)
        If appo.Trim = "1" Then
            useAsap3Name = True
        Else
            useAsap3Name = False
        End If

        replaceNameWithAsap3Name.Checked = useAsap3Name

        ' Cleared before the path labels are set, so the TextChanged validation handlers run
        ' normally.
        isLoading = False
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                ' In A2L mode the last settings and output names stored for this device are
                ' restored and validated; an empty stored settings name still passes.
                LABEL_SETTINGSFILE_NAME.Text = SharedVars.ECTDevicesXMLClassObj.GetDtbLasta2lIniFileName(extern_shared_IndiceDevice)
                ValidateSettingsFile()
                LABEL_OUTPPUTNAME.Text = SharedVars.ECTDevicesXMLClassObj.GetDtbLasta2lOutputFileName(extern_shared_IndiceDevice)
                ValidateOutputName()

            Case AppSettings.ExportMode.Exporthtml
                ' In HTML mode the stylesheet falls back to the base-directory template when no
                ' path is stored.
                Dim XSLTFileName As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "XSLTFileName", False)
                If XSLTFileName = "" Then XSLTFileName = EvneZa.Directory_Base_ECT() & "\TEMPLATES\device.XSLT"
                LABEL_SETTINGSFILE_NAME.Text = XSLTFileName
                ValidateSettingsFile()
                Dim OutDir As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "HTMLDirectory", False)
                ' Example: with no stored HTMLDirectory and device "D:\Dev\Pump.XML", OutDir is
                ' "D:\Dev", becomes "D:\Dev\" and the output is "D:\Dev\Pump.HTML".
                If OutDir = "" Then OutDir = IO.Path.GetDirectoryName(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))
                If Not OutDir.EndsWith("\") Then OutDir = OutDir & "\"
                LABEL_OUTPPUTNAME.Text = OutDir & IO.Path.GetFileNameWithoutExtension(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice)) & ".HTML"
                ValidateOutputName()

        End Select

        ' Icon order matters: RefreshValidationStatus uses 1 for errors and 2 for no errors.
        tabImages = New ImageList
        tabImages.Images.Clear()
        tabImages.Images.Add(My.Resources.ExclamationMark)
        tabImages.Images.Add(My.Resources.Wrong)
        tabImages.Images.Add(My.Resources.Good)
        TABS_namesformat.ImageList = tabImages
        ' Tab captions follow the checker order used by TabPageChange: channels, values, curves,
        ' maps, cuboids, shared axes.
        NF_Page1.Text = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
        NF_Page2.Text = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
        NF_Page3.Text = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
        NF_Page4.Text = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
        NF_Page5.Text = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)
        NF_Page6.Text = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)

        ' The validation group is shown only for ELF-oriented devices; the two icons report ELF
        ' and descriptor validation.
        validationGB.Visible = frmDeviceEditor.DeviceSettingsList(frmDeviceEditor.DeviceKey).ElfOriented
        If frmDeviceEditor.DeviceSettingsList(frmDeviceEditor.DeviceKey).ElfIsFullyValidated Then
            channelvalimage.Image = My.Resources.Good
        Else
            channelvalimage.Image = My.Resources.Wrong
        End If
        If frmDeviceEditor.DeviceSettingsList(frmDeviceEditor.DeviceKey).DescriptorsAreValidated Then
            calibvalimage.Image = My.Resources.Good
        Else
            calibvalimage.Image = My.Resources.Wrong
        End If
        ' Only ELF validation blocks export; DescriptorsAreValidated affects just its icon.
        validationPassed = frmDeviceEditor.DeviceSettingsList(frmDeviceEditor.DeviceKey).ElfIsFullyValidated Or (Not frmDeviceEditor.DeviceSettingsList(frmDeviceEditor.DeviceKey).ElfOriented)
        ' Row 1 is as tall as row 0 when ShowCalibrationsValidation is True and 0 otherwise. For
        ' example, with row 0 at 30 the group box is 30 + 30 + 20 = 80 tall, or 30 + 0 + 20 = 50
        ' tall.
        ValidationLayout.RowStyles(1).Height = ValidationLayout.RowStyles(0).Height * MathModule.BoolToInt01(AppSettings.ShowCalibrationsValidation)
        validationGB.Height = CInt(ValidationLayout.RowStyles(0).Height + ValidationLayout.RowStyles(1).Height + 20)

        '' verifica Format dei data-grid
        RebuildCheckers()

        AppSettings.NameChecksReady = True
        loadCompleted = True
        ' The form stays disabled until StartupTimer sees more than 1000 ms elapsed and the form
        ' visible; it then reruns the channel check and enables the form.
        Me.Enabled = False
        loadTickCount = Environment.TickCount
        StartupTimer.Enabled = True
    End Sub

    '' Carica la COMBO con i DESCRITTORI -------------------------------------------------------------
    Public Sub LoadDescriptors()

        ' The descriptor list is replaced and refilled, so stale entries from a previous device
        ' are gone.
        Descrittori.Items.Clear()
        Me.selectedDescriptors = New Collections.Generic.List(Of String)

        Select Case activeMode
            ' In HTML mode, index 0 is the "all descriptors" entry, so descriptor IDs start at
            ' index 1; in A2L mode they start at index 0. Code that tests SelectedIndex = 0 relies
            ' on this layout.
            Case AppSettings.ExportMode.Exporthtml
                Descrittori.Items.Add(GetLangItem("frmExport", "ALL_DESCRIPTORS", Nothing))
        End Select

        If DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If DeviceDataSet.Tables("CalibrationTypes").Rows.Count > 0 Then
                For i As Integer = 0 To DeviceDataSet.Tables("CalibrationTypes").Rows.Count - 1
                    ' Each CalibrationTypes ID is added as it is; upper-casing happens only when
                    ' it is copied into selectedDescriptors.
                    Descrittori.Items.Add(CStr(DeviceDataSet.Tables("CalibrationTypes").Rows(i).Item("ID")))
                Next
            End If
        End If
        If Descrittori.Items.Count > 0 Then
            ' Preselects the first entry: in A2L mode this is the first descriptor, and in HTML
            ' mode it is "all descriptors".
            Descrittori.SelectedIndex = 0
            selectedDescriptors.Clear()
            selectedDescriptors.Add(Descrittori.Items(Descrittori.SelectedIndex).ToString.ToUpper)
            Descrittori.Enabled = True
        Else
            ' With no descriptors the list is empty, and the filters then take every descriptor.
            selectedDescriptors.Clear()
            Descrittori.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Fills the combo from SharedVars.LanguageNames and selects the shared language.
    ''' </summary>
    Public Sub LoadLanguages()
        Lingue.Items.Clear()
        For i As Integer = 0 To UBound(SharedVars.LanguageNames)
            ' Empty slots in SharedVars.LanguageNames are not added to the combo.
            If Not SharedVars.LanguageNames(i) Is Nothing Then Lingue.Items.Add(SharedVars.LanguageNames(i))
        Next

        ' Assumes the combo position equals the array index, which holds when no slot before the
        ' selected language is Nothing.
        Lingue.SelectedIndex = SharedVars.extern_Selected_Language
        languageIndex = SharedVars.extern_Selected_Language

    End Sub
    ''' <summary>
    ''' Called by every checker's validation notification and once at the end of RebuildCheckers. It
    ''' recounts errors, sets tab icons and namesFormatValid, refreshes the buttons and sets the
    ''' record-status icon. Any exception ends the update with no message, leaving the remaining
    ''' icons and flags as they were.
    ''' </summary>
    Public Sub RefreshValidationStatus()
        Dim channelErrors As Integer
        Dim valueErrors As Integer
        Dim curveErrors As Integer
        Dim mapErrors As Integer
        Dim cuboidErrors As Integer
        Dim sharedAxisErrors As Integer
        ' Checkers for missing tables stay Nothing and count no error.
        Try
            ' channelsChecker is called without a Nothing test; if it is Nothing, the exception
            ' ends the update.
            channelErrors = channelsChecker.ErrorCount()
            If valuesChecker IsNot Nothing Then valueErrors = valuesChecker.ErrorCount()
            If curvesChecker IsNot Nothing Then curveErrors = curvesChecker.ErrorCount()
            If mapsChecker IsNot Nothing Then mapErrors = mapsChecker.ErrorCount()
            If cuboidsChecker IsNot Nothing Then cuboidErrors = cuboidsChecker.ErrorCount()
            If sharedAxesChecker IsNot Nothing Then
                sharedAxisErrors = sharedAxesChecker.ErrorCount()
            End If
            ' Each tab gets icon 1 when its checker reports errors and icon 2 otherwise; an absent
            ' checker counts 0 errors and so shows icon 2.
            If channelErrors > 0 Then
                TABS_namesformat.TabPages(0).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(0).ImageIndex = 2
            End If
            If valueErrors > 0 Then
                TABS_namesformat.TabPages(1).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(1).ImageIndex = 2
            End If
            If curveErrors > 0 Then
                TABS_namesformat.TabPages(2).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(2).ImageIndex = 2
            End If
            If mapErrors > 0 Then
                TABS_namesformat.TabPages(3).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(3).ImageIndex = 2
            End If
            If cuboidErrors > 0 Then
                TABS_namesformat.TabPages(4).ImageIndex = 1
            Else
                TABS_namesformat.TabPages(4).ImageIndex = 2
            End If
            ' Tab position 5 exists only when the shared-axes table exists, because
            ' RebuildCheckers removes that page otherwise; this test prevents indexing a missing
            ' page.
            If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
                If sharedAxisErrors > 0 Then
                    TABS_namesformat.TabPages(5).ImageIndex = 1
                Else
                    TABS_namesformat.TabPages(5).ImageIndex = 2
                End If

            End If

            ' Example: channel errors 0 and map errors 2 give False, so UpdateExportButtons
            ' disables export until the map names are fixed.
            namesFormatValid = (channelErrors = 0) And (valueErrors = 0) And (curveErrors = 0) And (mapErrors = 0) And (cuboidErrors = 0) And (sharedAxisErrors = 0)
            UpdateExportButtons()
            Dim filterttypeappo As String = ""
            ' Example: with descriptor "CAL1" selected, appo1 is " AND
            ' (CalibrationTypeID='CAL1')"; with no descriptor it is emptied on the next line.
            Dim filtercalibrazionetype As String = If(selectedDescriptors.Count > 0, selectedDescriptors(0), "")
            Dim channelfilter As String = ""
            Dim valuesfilter As String = ""
            Dim appo1 As String = " AND (CalibrationTypeID='" & filtercalibrazionetype & "')"
            If selectedDescriptors.Count = 0 Then appo1 = ""
            ' The flag column tested follows the mode: Exportable for A2L, Open for HTML. In HTML
            ' mode the "all descriptors" entry at index 0 drops the descriptor condition.
            Select Case activeMode
                Case AppSettings.ExportMode.Export
                    filterttypeappo = "Exportable"
                Case AppSettings.ExportMode.Exporthtml
                    filterttypeappo = "Open"
                    If Descrittori.SelectedIndex = 0 Then
                        appo1 = ""
                    End If
            End Select
            ' The channel filter never carries a descriptor condition; only the two
            ' calibration-value filters do.
            channelfilter = "(Type = 1024) AND (" & filterttypeappo & " = true)"
            valuesfilter = "(Type = 50) AND (" & filterttypeappo & " = true)" & appo1
            Dim valuestype6filter As String = "(Type = 6) AND (" & filterttypeappo & " = true)" & appo1
            ' Counts rows that match the type and flag filters in Channels and in two
            ' CalibrationValues selections; any match shows the Maybe icon, otherwise Good.
            Dim dsdetails1 As System.Data.DataRow() = DeviceDataSet.Tables("Channels").Select(channelfilter)
            Dim dsdetails2 As System.Data.DataRow() = DeviceDataSet.Tables("CalibrationValues").Select(valuesfilter)
            Dim dsdetails3 As System.Data.DataRow() = DeviceDataSet.Tables("CalibrationValues").Select(valuestype6filter)

            If dsdetails1.Length + dsdetails2.Length + dsdetails3.Length > 0 Then
                textrecords.Image = My.Resources.Maybe
            Else
                textrecords.Image = My.Resources.Good
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Resets MasterColumnIndex to -1 and then, only when an ASAP3 option is on and the grid has an
    ''' ASAPName column, sets it to that column's index. It must run before GridErrorChecker so the
    ''' check uses the current choice.
    ''' </summary>
    Private Sub CheckFormat(ByVal NF As CheckNameFormat)
        NF.MasterColumnIndex = -1
        If useAsap3DisplayId Or useAsap3Name Then
            If NF.SymbolNames.Columns.Contains("ASAPName") Then
                For Each coldata As DataGridViewColumn In NF.SymbolNames.Columns
                    If coldata.Name = "ASAPName" Then
                        NF.MasterColumnIndex = coldata.Index
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub TabIndexChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TABS_namesformat.SelectedIndexChanged
        ' NameChecksReady is held False while the newly selected tab's checker is attached and
        ' rechecked.
        AppSettings.NameChecksReady = False
        TabPageChange(CType(sender, TabControl).SelectedIndex)
        AppSettings.NameChecksReady = True
    End Sub
    ''' <summary>
    ''' Tab position maps to checker in the order channels, values, curves, maps, cuboids, shared
    ''' axes. Each branch chooses the master column, makes the checker the active one, reruns its
    ''' check and shows its result and first error.
    ''' </summary>
    Private Sub TabPageChange(ByVal X As Integer)
        Select Case X
            Case 0
                CheckFormat(channelsChecker)
                AttachChecker(channelsChecker)
                channelsChecker.GridErrorChecker()
                channelsChecker.ShowCheckResult()
                channelsChecker.ShowFirstError()
            Case 1
                If valuesChecker IsNot Nothing Then
                    CheckFormat(valuesChecker)
                    AttachChecker(valuesChecker)
                    valuesChecker.GridErrorChecker()
                    valuesChecker.ShowCheckResult()
                    valuesChecker.ShowFirstError()
                End If
            Case 2
                If curvesChecker IsNot Nothing Then
                    CheckFormat(curvesChecker)
                    AttachChecker(curvesChecker)
                    curvesChecker.GridErrorChecker()
                    curvesChecker.ShowCheckResult()
                    curvesChecker.ShowFirstError()
                End If
            Case 3
                If mapsChecker IsNot Nothing Then
                    CheckFormat(mapsChecker)
                    AttachChecker(mapsChecker)
                    mapsChecker.GridErrorChecker()
                    mapsChecker.ShowCheckResult()
                    mapsChecker.ShowFirstError()
                End If
            Case 4
                If cuboidsChecker IsNot Nothing Then
                    CheckFormat(cuboidsChecker)
                    AttachChecker(cuboidsChecker)
                    cuboidsChecker.GridErrorChecker()
                    cuboidsChecker.ShowCheckResult()
                    cuboidsChecker.ShowFirstError()
                End If
            ' A checker is Nothing when the device lacks its table; position 5 exists only when the
            ' shared-axes table does.
            Case 5
                If sharedAxesChecker IsNot Nothing Then
                    CheckFormat(sharedAxesChecker)
                    AttachChecker(sharedAxesChecker)
                    sharedAxesChecker.GridErrorChecker()
                    sharedAxesChecker.ShowCheckResult()
                    sharedAxesChecker.ShowFirstError()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' A2L export passes the device path, the language, both ASAP3 flags, the settings file
    ''' (possibly empty), the output name, the descriptor list and the log-file option straight to
    ''' ExportA2L; HTML export runs ExportHtml.
    ''' </summary>
    Private Sub ExportClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMMAND_Export.Click
        Dim exportResult As Integer
        Select Case activeMode
            Case AppSettings.ExportMode.Export
                lib_a2lgen_DN.ModuloA2l.ExportA2L(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), languageIndex, useAsap3DisplayId, useAsap3Name, LABEL_SETTINGSFILE_NAME.Text, LABEL_OUTPPUTNAME.Text, selectedDescriptors, CHECK_A2_LogFile.Checked, exportResult)

            Case AppSettings.ExportMode.Exporthtml
                ExportHtml()
        End Select
    End Sub

    ''' <summary>
    ''' Builds a reduced copy of the device: it drops descriptors that were not selected, renames
    ''' per-language columns, removes columns and tables the stylesheet does not use, splits
    ''' multi-group rows and rebuilds the group list. It writes the copy with schema to the
    ''' temporary folder, transforms it with the stylesheet into the output file, and stores the
    ''' ExportAllVariables setting.
    ''' </summary>
    Public Sub ExportHtml()
        Dim risposta As Boolean = False
        Dim Risposta1 As Boolean = False

        If IO.File.Exists(LABEL_OUTPPUTNAME.Text) Then
            ' The answer is compared with 6, the value of MsgBoxResult.Yes; any other answer
            ' abandons the export before anything is written.
            If CInt(Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 25, New String() {LABEL_OUTPPUTNAME.Text})) <> 6 Then Exit Sub
        End If


        Dim savexmlfilename As String = ""
        ' The temporary XML keeps the device file's name and extension, placed in the temporary
        ' directory.
        savexmlfilename = FileModule.GetTemporaryDirectory() & FileModule.GetFileAndExt(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice))
        Dim Cws As New Data.DataSet
        ' Works on Cws, a fresh DataSet read from the device file, so all deletions and renames
        ' below leave DeviceDataSet and the open grids untouched.
        If SharedVars.ECTDevicesXMLClassObj.MyReadXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, Cws, SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice), risposta, Risposta1) Then
            If Cws.Tables.Contains("Channels") Then
                ApplyAsap3Names(Cws, "Channels", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            Dim controllo As Boolean = False
            ' Removes one unselected descriptor per pass and restarts, because each removal
            ' changes the row indices. Example with types A, B, C and B selected: pass 1 removes
            ' A, pass 2 keeps B and removes C, and pass 3 finds nothing, so the loop ends. With
            ' SelectedIndex 0 ("all") nothing is removed.
            Do
                controllo = False
                For i As Integer = 0 To Cws.Tables("CalibrationTypes").Rows.Count - 1
                    Dim DESCRITTORE As String = CStr(Cws.Tables("CalibrationTypes").Rows(i)("ID"))
                    ' Only a specific descriptor choice (index above 0) prunes; names are compared
                    ' upper-cased, because selectedDescriptors holds upper-case IDs.
                    If Not selectedDescriptors.Contains(DESCRITTORE.ToUpper) And Descrittori.SelectedIndex > 0 Then ' non devo eliminare il descrittore richiesto
                        If Cws.Tables.Contains("CalibrationLimits") Then
                            For Each righe As System.Data.DataRow In Cws.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe.Delete()
                            Next
                        End If
                        If Cws.Tables.Contains("CalibrationValues") Then
                            For Each righe As System.Data.DataRow In Cws.Tables("CalibrationValues").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe.Delete()
                            Next
                        End If
                        If Cws.Tables.Contains("CalibrationCurves") Then
                            For Each righe As System.Data.DataRow In Cws.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe.Delete()
                            Next
                        End If
                        If Cws.Tables.Contains("CalibrationMaps") Then
                            For Each righe As System.Data.DataRow In Cws.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe.Delete()
                            Next
                            ApplyAsap3Names(Cws, "CalibrationMaps", languageIndex, useAsap3DisplayId, useAsap3Name)
                        End If
                        If Cws.Tables.Contains("CalibrationCuboids") Then
                            For Each righe2 As System.Data.DataRow In Cws.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe2.Delete()
                            Next
                        End If
                        If Cws.Tables.Contains("CalibrationSharedAxes") Then
                            For Each righe2 As System.Data.DataRow In Cws.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & DESCRITTORE & "'")
                                righe2.Delete()
                            Next
                        End If

                        ' The type row is deleted only after its dependent rows in every
                        ' calibration table.
                        Cws.Tables("CalibrationTypes").Rows(i).Delete()
                        ' AcceptChanges removes the deleted rows for good, so Rows(i) and
                        ' Rows.Count are consistent in the next pass.
                        Cws.AcceptChanges()

                        controllo = True
                        Exit For
                    End If

                Next
            Loop Until Not controllo
            ' Once pruning is done, ASAP3 names are applied to each remaining calibration table
            ' that exists.
            If Cws.Tables.Contains("CalibrationLimits") Then
                ApplyAsap3Names(Cws, "CalibrationLimits", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            If Cws.Tables.Contains("CalibrationValues") Then
                ApplyAsap3Names(Cws, "CalibrationValues", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            If Cws.Tables.Contains("CalibrationCurves") Then
                ApplyAsap3Names(Cws, "CalibrationCurves", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            If Cws.Tables.Contains("CalibrationMaps") Then
                ApplyAsap3Names(Cws, "CalibrationMaps", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            If Cws.Tables.Contains("CalibrationCuboids") Then
                ApplyAsap3Names(Cws, "CalibrationCuboids", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If
            If Cws.Tables.Contains("CalibrationSharedAxes") Then
                ApplyAsap3Names(Cws, "CalibrationSharedAxes", languageIndex, useAsap3DisplayId, useAsap3Name)
            End If

            DeviceApi.CalibrationTools.KeepUsedScalings(Cws)
            ' Walks the tables from last to first, because branches below call Tables.RemoveAt,
            ' and going backwards keeps the indices still to be visited valid.
            For tableIndex As Integer = Cws.Tables.Count - 1 To 0 Step -1
                ' ------------------------------------------------------------------------------------------------------------------------------
                ' ancora non trattati: CalibrationShiftAxes, ReferencedChannelCounts()
                ' ------------------------------------------------------------------------------------------------------------------------------
                Select Case Cws.Tables(tableIndex).TableName
                    ' Scaling tables are kept whole.
                    Case "CalibrationScalings" ' nulla piu

                    ' Groups keep only VarNameL<lang> renamed to VarName, DescL<lang> renamed to
                    ' Desc, and columns whose names contain ID, VarName or Desc. Removing a column
                    ' changes the collection being enumerated, so the scan exits and restarts
                    ' until a full pass removes nothing. Example with language 1: VarNameL0 is
                    ' removed, VarNameL1 becomes VarName, DescL2 is removed and GroupID is kept.
                    Case "Groups" ' faccio a modo mio
                        Dim Res As Boolean = False
                        Do
                            Res = False
                            For Each CLM As DataColumn In Cws.Tables(tableIndex).Columns
                                If CLM.ColumnName.StartsWith("VarNameL") Then
                                    ' Renaming does not change the collection, so the scan
                                    ' continues after a rename; only removals force a restart.
                                    If CLM.ColumnName = "VarNameL" & Trim(Str(languageIndex)) Then
                                        CLM.ColumnName = "VarName"
                                        Cws.AcceptChanges()
                                        ' colonna copiata
                                    Else
                                        ' colonna da eliminare
                                        Cws.Tables(tableIndex).Columns.Remove(CLM)
                                        Res = True
                                        Exit For
                                    End If
                                Else
                                    If CLM.ColumnName.StartsWith("DescL") Then
                                        If CLM.ColumnName = "DescL" & Trim(Str(languageIndex)) Then
                                            CLM.ColumnName = "Desc"
                                            ' colonna copiata
                                        Else
                                            ' colonna da eliminare
                                            Cws.Tables(tableIndex).Columns.Remove(CLM)
                                            Res = True
                                            Exit For
                                        End If
                                    Else
                                        'riconoscimento delle colonne da rimuovere
                                        If CLM.ColumnName.Contains("ID") Or CLM.ColumnName.Contains("VarName") Or CLM.ColumnName.Contains("Desc") Then
                                            'colonnne da lasciare VarName e ID 
                                        Else
                                            ' colonna da eliminare
                                            Cws.Tables(tableIndex).Columns.Remove(CLM)
                                            Res = True
                                            Exit For
                                        End If

                                    End If
                                End If

                            Next
                            Cws.AcceptChanges()
                        Loop Until Not Res

                    ' CalibrationTypes keep only columns whose names contain ID, Category or
                    ' Notes, with the same restart-after-removal scan.
                    Case "CalibrationTypes" ' teniamo la ID
                        Dim Res As Boolean = False
                        Do
                            Res = False
                            For Each CLM As DataColumn In Cws.Tables(tableIndex).Columns
                                If CLM.ColumnName.Contains("ID") Or CLM.ColumnName.Contains("Category") Or CLM.ColumnName.Contains("Notes") Then
                                    'colonnne da lasciare ID, Category e Notes
                                Else
                                    ' colonna da eliminare
                                    Cws.Tables(tableIndex).Columns.Remove(CLM)
                                    Res = True
                                    Exit For
                                End If

                            Next
                            Cws.AcceptChanges()
                        Loop Until Not Res

                    ' Variable tables are handled in three steps: optional Open filtering,
                    ' splitting of multi-group rows, and per-language column pruning. A table with
                    ' no rows is removed.
                    Case "Channels", "CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationLimits", "CalibrationSharedAxes"
                        ' nella fase di caricamento: eliminato type (limits vars consts maps ecc.)  filtrato il save ( expet o htmlopen)
                        ' mantenute tutre le colonne si tratta delle variabili !
                        If Cws.Tables(tableIndex).Rows.Count > 0 Then
                            ' With HtmlOpenOnly, rows whose Open value is False are deleted. Rows
                            ' already deleted are skipped, because reading a field of a deleted
                            ' DataRow throws.
                            If AppSettings.HtmlOpenOnly Then
                                If Cws.Tables(tableIndex).Columns.Contains("Open") Then
                                    For Each SROW As System.Data.DataRow In Cws.Tables(tableIndex).Rows
                                        If SROW.RowState = DataRowState.Deleted Then
                                            Continue For
                                        End If
                                        If CBool(SROW.Item("Open")) = False Then
                                            SROW.Delete()
                                        End If

                                    Next
                                End If
                            End If
                            If Cws.Tables(tableIndex).Columns.Contains("GroupID") Then
                                Dim Res As Boolean = False
                                Do
                                    Res = False
                                    For Each SROW As System.Data.DataRow In Cws.Tables(tableIndex).Rows
                                        If SROW.RowState = DataRowState.Deleted Then Continue For

                                        ' A GroupID such as "g1;g2" becomes "G1" on this row plus
                                        ' a cloned row with "G2", so each row belongs to exactly
                                        ' one group. Only split values are upper-cased. Adding
                                        ' rows changes the collection being enumerated, hence the
                                        ' restart after each split.
                                        If CStr(SROW.Item("GroupID")).Contains(";") Then
                                            ' la variabile fa parte di pui gruppi, l'attuale riga va sdoppiata !!
                                            Dim NewValues() As String
                                            NewValues = Split(StringModule.StringaNonNull(SROW, "GroupID").ToUpper, ";")
                                            SROW.Item("GroupID") = NewValues(0)
                                            For i As Integer = 1 To NewValues.Length - 1
                                                Dim r As DataRow
                                                r = Cws.Tables(tableIndex).NewRow
                                                ' ItemArray is cloned so the new row starts with the
                                                ' same field values before its GroupID is
                                                ' overwritten.
                                                r.ItemArray = CType(SROW.ItemArray.Clone, Object())
                                                r.Item("GroupID") = NewValues(i)
                                                Cws.Tables(tableIndex).Rows.Add(r)
                                            Next
                                            ' Besides committing the split rows, AcceptChanges
                                            ' also removes the rows deleted by the Open filter.
                                            Cws.AcceptChanges()
                                            Res = True
                                            Exit For
                                        End If

                                    Next
                                Loop Until Not Res
                            End If

                            ' Same column pass as for Groups, but with a wider keep list; kept
                            ' names are matched by Contains, so any column whose name includes,
                            ' for example, "Count" or "Unit" survives.
                            Dim Res1 As Boolean = False
                            Do
                                Res1 = False
                                For Each CLM As DataColumn In Cws.Tables(tableIndex).Columns
                                    If CLM.ColumnName.StartsWith("VarNameL") Then
                                        If CLM.ColumnName = "VarNameL" & Trim(Str(languageIndex)) Then
                                            CLM.ColumnName = "VarName"
                                            Cws.AcceptChanges()
                                            ' colonna copiata
                                        Else
                                            ' colonna da eliminare
                                            Cws.Tables(tableIndex).Columns.Remove(CLM)
                                            Res1 = True
                                            Exit For
                                        End If
                                    Else
                                        If CLM.ColumnName.StartsWith("DescL") Then
                                            If CLM.ColumnName = "DescL" & Trim(Str(languageIndex)) Then
                                                CLM.ColumnName = "Desc"
                                                ' colonna copiata
                                            Else
                                                ' colonna da eliminare
                                                Cws.Tables(tableIndex).Columns.Remove(CLM)
                                                Res1 = True
                                                Exit For
                                            End If
                                        Else
                                            ' MinGraph and MaxGraph are renamed to MinEdit and
                                            ' MaxEdit first, so they pass the keep test as MinEdit
                                            ' and MaxEdit.
                                            If CLM.ColumnName.Contains("MinGraph") Then CLM.ColumnName = "MinEdit"
                                            If CLM.ColumnName.Contains("MaxGraph") Then CLM.ColumnName = "MaxEdit"
                                            'riconoscimento delle colonne da rimuovere
                                            If CLM.ColumnName.Contains("CalibrationTypeID") Or
                                               CLM.ColumnName.Contains("GroupID") Or
                                               CLM.ColumnName.Contains("VarName") Or
                                               CLM.ColumnName.Contains("Desc") Or
                                               CLM.ColumnName.Contains("FactoryName") Or
                                               CLM.ColumnName.Contains("MinEdit") Or
                                               CLM.ColumnName.Contains("MaxEdit") Or
                                               CLM.ColumnName.Contains("Unit") Or
                                               CLM.ColumnName.Contains("Count") Or
                                               CLM.ColumnName.Contains("Label") Or
                                               CLM.ColumnName.Contains("ReferenceChannel") Or
                                               CLM.ColumnName.Contains("Notes") Or
                                               CLM.ColumnName.EndsWith("_ScalingID") Then
                                                'colonnne da lasciare 
                                            Else
                                                ' colonna da eliminare
                                                Cws.Tables(tableIndex).Columns.Remove(CLM)
                                                Res1 = True
                                                Exit For
                                            End If
                                        End If
                                    End If

                                Next
                                Cws.AcceptChanges()

                            Loop Until Not Res1


                        Else
                            ' Empty variable tables are dropped from the output.
                            Cws.Tables.RemoveAt(tableIndex)
                            Cws.AcceptChanges()

                        End If

                    Case Else
                        ' Any table not named above is dropped, so the temporary XML contains only
                        ' scalings, groups, types and the variable tables that have rows.
                        Cws.Tables.RemoveAt(tableIndex)

                End Select

            Next

            'devo eseguire un ordinamento sulla tabella gruppi per cui creo la coopia di backup....
            Dim DataTableappodupl As DataTable
            ' Groups must exist at this point. It is rebuilt from a copy, keeping only rows for
            ' which GroupIsUsed returns True, in the order returned by Select on the copy.
            DataTableappodupl = Cws.Tables("Groups").Copy
            ' The copy is the source for the rebuild: Groups is emptied and only groups for which
            ' GroupIsUsed returns True are added back, copying each column of the current Groups
            ' schema by name.
            DataSetUtilitiesModule.CopyTables(Cws.Tables("Groups"), DataTableappodupl, "")
            Cws.Tables("Groups").Rows.Clear()
            For Each riga As DataRow In DataTableappodupl.Select
                Dim appoID As String = CStr(riga("ID"))
                If DeviceApi.CalibrationTools.GroupIsUsed(Cws, appoID) Then
                    Dim appoNewrow As DataRow = Cws.Tables("Groups").Rows.Add()
                    For Each column As DataColumn In Cws.Tables("Groups").Columns
                        appoNewrow.Item(column.ColumnName) = riga(column.ColumnName)
                    Next
                End If
            Next
            Dim newIDROW As DataRow
            ' After the used groups, one extra row with empty ID, VarName and Desc is appended.
            newIDROW = Cws.Tables("Groups").Rows.Add
            newIDROW.Item("ID") = ""
            newIDROW.Item("VarName") = ""
            newIDROW.Item("Desc") = ""
            Cws.AcceptChanges()
            ' eseguire conversione secondo xlst
            SharedVars.ECTDevicesXMLClassObj.MyWriteXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, Cws, savexmlfilename, Data.XmlWriteMode.WriteSchema, risposta, 0)
        End If
        ' Cws is disposed whether or not the read succeeded; the transform reads from the
        ' temporary file, not from Cws.
        Cws.Dispose()


        ' --------------------------------------------------------------------------------------------
        ' esecuzione trasformazione dal file XML a HTML
        ' --------------------------------------------------------------------------------------------

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try

            Dim OutputAbsoluteFileName As String
            Dim XSlTAbsoluteFileName As String
            OutputAbsoluteFileName = LABEL_OUTPPUTNAME.Text
            XSlTAbsoluteFileName = LABEL_SETTINGSFILE_NAME.Text

            ' load XSLT style sheet
            Dim xslt As XslCompiledTransform = New XslCompiledTransform()
            ' Both loading and transforming can throw, for example on a malformed stylesheet or a
            ' locked output file. Either error reaches the Catch, which resets the cursor and
            ' shows message 76 with the exception text.
            xslt.Load(XSlTAbsoluteFileName)

            ' Perform transformation
            xslt.Transform(savexmlfilename, OutputAbsoluteFileName)
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ' Write "success" notification in message box
            Dim SS() As String = New String() {LABEL_OUTPPUTNAME.Text}
            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 73, SS)
        Catch ex As Exception
            ' If there were errors, then write error notification in message box
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Dim SS() As String = New String() {ex.Message}
            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 76, SS)
        End Try
        ' ExportAllVariables is stored as "0" when only open variables were exported and "1"
        ' otherwise, after every attempt, whether it succeeded or not.
        If AppSettings.HtmlOpenOnly Then
            SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "ExportAllVariables", 0.ToString, False, False)
        Else
            SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "HTML", "ExportAllVariables", 1.ToString, False, False)
        End If

    End Sub

    ' salva
    Private Sub SalvaADB(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMMAND_save.Click
        '' Salva i DataTable nel Data-Base
        channelsChecker.SymbolNames.EndEdit()
        ' EndEdit commits any cell still being edited in each grid, so the value reaches the table
        ' before saving.
        If valuesChecker IsNot Nothing Then valuesChecker.SymbolNames.EndEdit()
        If curvesChecker IsNot Nothing Then curvesChecker.SymbolNames.EndEdit()
        If mapsChecker IsNot Nothing Then mapsChecker.SymbolNames.EndEdit()
        If cuboidsChecker IsNot Nothing Then cuboidsChecker.SymbolNames.EndEdit()
        If sharedAxesChecker IsNot Nothing Then sharedAxesChecker.SymbolNames.EndEdit()

        ' Form validation runs before saving, so the focused control commits its value.
        Validate()
        frmDeviceEditor.SaveProject(False, 0)
        ' Buttons are recomputed right after saving; once the changes are stored, Save can turn
        ' off and Export can turn on.
        UpdateExportButtons()
        '' Ricarica il DataSet salvato
        channelsChecker.SymbolNames.Refresh()
        If valuesChecker IsNot Nothing Then valuesChecker.SymbolNames.Refresh()
        If curvesChecker IsNot Nothing Then curvesChecker.SymbolNames.Refresh()
        If mapsChecker IsNot Nothing Then mapsChecker.SymbolNames.Refresh()
        If cuboidsChecker IsNot Nothing Then cuboidsChecker.SymbolNames.Refresh()
        If sharedAxesChecker IsNot Nothing Then sharedAxesChecker.SymbolNames.Refresh()

    End Sub

    ''' <summary>
    ''' Crea il filtro nell' evento Definisce le variabili di form Definisce gli stati delle variabili di form per i pulsanti 
    ''' </summary>
    Public Sub RebuildCheckers()

        ' Returns during Load's combo and checkbox setup; the real build happens once Load clears
        ' isLoading.
        If isLoading Then Exit Sub
        Try
            ' While the grids are rebuilt, NameChecksReady is False; it is set True only after a
            ' successful build. An exception goes to the empty Catch, leaving it False and the tab
            ' control hidden.
            AppSettings.NameChecksReady = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Channels selector --------------------------------------------------------------------------------------------------------------------------------------

            TABS_namesformat.Visible = False
            ' New checkers are created on every rebuild; the old controls are removed by each
            ' page's Controls.Clear before the new ones are added.
            channelsChecker = New CheckNameFormat
            channelsChecker.Name = "channels"
            AddHandler channelsChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
            channelsChecker.Dock = DockStyle.Fill
            channelsChecker.Tabella = DeviceDataSet.Tables("Channels")
            ' LegalNamesList gets four entries (FactoryName, VarNameL<lang>, ASAPName, mode flag)
            ' when an ASAP3 option is on, and three without ASAPName otherwise; ReDim sizes give
            ' the upper bound, 3 or 2.
            If useAsap3DisplayId Or useAsap3Name Then
                ReDim channelsChecker.LegalNamesList(3)
            Else
                ReDim channelsChecker.LegalNamesList(2)
            End If

            Dim Ary1 As Integer = 0
            channelsChecker.LegalNamesList(Ary1).Name = "FactoryName"
            channelsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
            channelsChecker.LegalNamesList(Ary1).Unique = True
            channelsChecker.LegalNamesList(Ary1).Editable = False
            ' FactoryName is unique, read-only and must not be empty; the language name is
            ' editable and must not be empty; ASAPName may be empty; the mode flag column has no
            ' format check.
            channelsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
            channelsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
            Ary1 += 1
            channelsChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
            channelsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
            channelsChecker.LegalNamesList(Ary1).Unique = True
            channelsChecker.LegalNamesList(Ary1).Editable = True
            channelsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
            channelsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
            If useAsap3DisplayId Or useAsap3Name Then
                Ary1 += 1
                channelsChecker.LegalNamesList(Ary1).Name = "ASAPName"
                channelsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                channelsChecker.LegalNamesList(Ary1).Unique = True
                channelsChecker.LegalNamesList(Ary1).Editable = True
                channelsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                channelsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
            End If
            ' The last slot holds the mode's flag column, Exportable for A2L or Open for HTML;
            ' this matches the flag tested in RefreshValidationStatus and ExportHtml.
            Ary1 += 1
            Select Case activeMode
                Case AppSettings.ExportMode.Export
                    channelsChecker.LegalNamesList(Ary1).Name = "Exportable"
                    channelsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                    channelsChecker.LegalNamesList(Ary1).Unique = True
                    channelsChecker.LegalNamesList(Ary1).Editable = True
                    channelsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                    channelsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Case AppSettings.ExportMode.Exporthtml
                    channelsChecker.LegalNamesList(Ary1).Name = "Open"
                    channelsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                    channelsChecker.LegalNamesList(Ary1).Unique = True
                    channelsChecker.LegalNamesList(Ary1).Editable = True
                    channelsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                    channelsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
            End Select

            ' Channels load with no row filter; the calibration grids below are filtered.
            channelsChecker.CaricaDati("")
            'nelle funzioni di filtro della tabella
            DeviceApi.CalibrationTools.PrepareNamesGrid("Channels", channelsChecker.SymbolNames)
            NF_Page1.Controls.Clear()
            NF_Page1.Controls.Add(channelsChecker)
            ' CheckFormat runs before GridErrorChecker so the first check uses the current master
            ' column; InFaseDiCaricamento is cleared only after the first check and display.
            CheckFormat(channelsChecker)
            channelsChecker.GridErrorChecker() ' Check the errors
            channelsChecker.ShowCheckResult()
            channelsChecker.ShowFirstError()
            channelsChecker.InFaseDiCaricamento = False

            ' Values selector --------------------------------------------------------------------------------------------------------------------------------------
            ' With no descriptor there is no descriptor condition, as the export keeps every calibration.
            Dim valuesfilter As String = If(selectedDescriptors.Count > 0, "(CalibrationTypeID = '" & selectedDescriptors(0) & "') And ", "")
            Select Case activeMode
                Case AppSettings.ExportMode.Export

                Case AppSettings.ExportMode.Exporthtml
                    ' In HTML mode the "all descriptors" entry at index 0 removes the descriptor
                    ' condition, leaving only "(ELFVarType <> 3)".
                    If Descrittori.SelectedIndex = 0 Then
                        valuesfilter = ""
                    End If

            End Select
            If DeviceDataSet.Tables.Contains("CalibrationValues") Then
                valuesChecker = New CheckNameFormat
                valuesChecker.Name = "values"
                AddHandler valuesChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
                valuesChecker.Dock = DockStyle.Fill
                valuesChecker.Tabella = DeviceDataSet.Tables("CalibrationValues")
                If useAsap3DisplayId Or useAsap3Name Then
                    ReDim valuesChecker.LegalNamesList(3)
                Else
                    ReDim valuesChecker.LegalNamesList(2)
                End If

                Ary1 = 0
                valuesChecker.LegalNamesList(Ary1).Name = "FactoryName"
                valuesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                valuesChecker.LegalNamesList(Ary1).Unique = True
                valuesChecker.LegalNamesList(Ary1).Editable = False
                valuesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                valuesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Ary1 = Ary1 + 1
                valuesChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
                valuesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                valuesChecker.LegalNamesList(Ary1).Unique = True
                valuesChecker.LegalNamesList(Ary1).Editable = True
                valuesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                valuesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                If useAsap3DisplayId Or useAsap3Name Then
                    Ary1 = Ary1 + 1
                    valuesChecker.LegalNamesList(Ary1).Name = "ASAPName"
                    valuesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    valuesChecker.LegalNamesList(Ary1).Unique = True
                    valuesChecker.LegalNamesList(Ary1).Editable = True
                    valuesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                    valuesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End If
                Select Case activeMode
                    Case AppSettings.ExportMode.Export
                        Ary1 = Ary1 + 1
                        valuesChecker.LegalNamesList(Ary1).Name = "Exportable"
                        valuesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        valuesChecker.LegalNamesList(Ary1).Unique = True
                        valuesChecker.LegalNamesList(Ary1).Editable = True
                        valuesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        valuesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                    Case AppSettings.ExportMode.Exporthtml
                        Ary1 = Ary1 + 1
                        valuesChecker.LegalNamesList(Ary1).Name = "Open"
                        valuesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        valuesChecker.LegalNamesList(Ary1).Unique = True
                        valuesChecker.LegalNamesList(Ary1).Editable = True
                        valuesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        valuesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End Select

                valuesChecker.CaricaDati(valuesfilter & "(ELFVarType <> 3)")
                'nelle funzioni di filtro della tabella
                DeviceApi.CalibrationTools.PrepareNamesGrid("Values", valuesChecker.SymbolNames)
                NF_Page2.Controls.Clear()
                NF_Page2.Controls.Add(valuesChecker)
                CheckFormat(valuesChecker)
                valuesChecker.GridErrorChecker() ' Check the errors
                valuesChecker.ShowCheckResult()
                valuesChecker.ShowFirstError()
                valuesChecker.InFaseDiCaricamento = False
            End If
            ' sharedaxes selector -----------------------------------------------------------------------------------------------------------------------------------
            If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
                sharedAxesChecker = New CheckNameFormat
                sharedAxesChecker.Name = "sharedaxes"
                AddHandler sharedAxesChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
                sharedAxesChecker.Dock = DockStyle.Fill
                sharedAxesChecker.Tabella = DeviceDataSet.Tables("CalibrationSharedAxes")
                If useAsap3DisplayId Or useAsap3Name Then
                    ReDim sharedAxesChecker.LegalNamesList(3)
                Else
                    ReDim sharedAxesChecker.LegalNamesList(2)
                End If

                Ary1 = 0
                sharedAxesChecker.LegalNamesList(Ary1).Name = "FactoryName"
                sharedAxesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                sharedAxesChecker.LegalNamesList(Ary1).Unique = True
                sharedAxesChecker.LegalNamesList(Ary1).Editable = False
                sharedAxesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                sharedAxesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Ary1 = Ary1 + 1
                sharedAxesChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
                sharedAxesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                sharedAxesChecker.LegalNamesList(Ary1).Unique = True
                sharedAxesChecker.LegalNamesList(Ary1).Editable = True
                sharedAxesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                sharedAxesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                If useAsap3DisplayId Or useAsap3Name Then
                    Ary1 = Ary1 + 1
                    sharedAxesChecker.LegalNamesList(Ary1).Name = "ASAPName"
                    sharedAxesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    sharedAxesChecker.LegalNamesList(Ary1).Unique = True
                    sharedAxesChecker.LegalNamesList(Ary1).Editable = True
                    sharedAxesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                    sharedAxesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End If
                Select Case activeMode
                    Case AppSettings.ExportMode.Export
                        Ary1 = Ary1 + 1
                        sharedAxesChecker.LegalNamesList(Ary1).Name = "Exportable"
                        sharedAxesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        sharedAxesChecker.LegalNamesList(Ary1).Unique = True
                        sharedAxesChecker.LegalNamesList(Ary1).Editable = True
                        sharedAxesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        sharedAxesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                    Case AppSettings.ExportMode.Exporthtml
                        Ary1 = Ary1 + 1
                        sharedAxesChecker.LegalNamesList(Ary1).Name = "Open"
                        sharedAxesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        sharedAxesChecker.LegalNamesList(Ary1).Unique = True
                        sharedAxesChecker.LegalNamesList(Ary1).Editable = True
                        sharedAxesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        sharedAxesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End Select

                sharedAxesChecker.CaricaDati(valuesfilter & "(ELFVarType <> 3)")
                'nelle funzioni di filtro della tabella
                DeviceApi.CalibrationTools.PrepareNamesGrid("SharedAxes", sharedAxesChecker.SymbolNames)
                NF_Page6.Controls.Clear()
                NF_Page6.Controls.Add(sharedAxesChecker)
                CheckFormat(sharedAxesChecker)
                sharedAxesChecker.GridErrorChecker() ' Check the errors
                sharedAxesChecker.ShowCheckResult()
                sharedAxesChecker.ShowFirstError()
                sharedAxesChecker.InFaseDiCaricamento = False
            Else
                ' Once the page is removed, TabPages holds five pages, so position 5 no longer
                ' exists.
                TABS_namesformat.TabPages.Remove(NF_Page6)
            End If

            ' Curves selector -----------------------------------------------------------------------------------------------------------------------------------
            If DeviceDataSet.Tables.Contains("CalibrationCurves") Then
                curvesChecker = New CheckNameFormat
                curvesChecker.Name = "curves"
                AddHandler curvesChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
                curvesChecker.Dock = DockStyle.Fill
                curvesChecker.Tabella = DeviceDataSet.Tables("CalibrationCurves")
                If useAsap3DisplayId Or useAsap3Name Then
                    ReDim curvesChecker.LegalNamesList(3)
                Else
                    ReDim curvesChecker.LegalNamesList(2)
                End If

                Ary1 = 0
                curvesChecker.LegalNamesList(Ary1).Name = "FactoryName"
                curvesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                curvesChecker.LegalNamesList(Ary1).Unique = True
                curvesChecker.LegalNamesList(Ary1).Editable = False
                curvesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                curvesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Ary1 = Ary1 + 1
                curvesChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
                curvesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                curvesChecker.LegalNamesList(Ary1).Unique = True
                curvesChecker.LegalNamesList(Ary1).Editable = True
                curvesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                curvesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                If useAsap3DisplayId Or useAsap3Name Then
                    Ary1 = Ary1 + 1
                    curvesChecker.LegalNamesList(Ary1).Name = "ASAPName"
                    curvesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    curvesChecker.LegalNamesList(Ary1).Unique = True
                    curvesChecker.LegalNamesList(Ary1).Editable = True
                    curvesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                    curvesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End If
                Select Case activeMode
                    Case AppSettings.ExportMode.Export
                        Ary1 = Ary1 + 1
                        curvesChecker.LegalNamesList(Ary1).Name = "Exportable"
                        curvesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        curvesChecker.LegalNamesList(Ary1).Unique = True
                        curvesChecker.LegalNamesList(Ary1).Editable = True
                        curvesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        curvesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                    Case AppSettings.ExportMode.Exporthtml
                        Ary1 = Ary1 + 1
                        curvesChecker.LegalNamesList(Ary1).Name = "Open"
                        curvesChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        curvesChecker.LegalNamesList(Ary1).Unique = True
                        curvesChecker.LegalNamesList(Ary1).Editable = True
                        curvesChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        curvesChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End Select

                curvesChecker.CaricaDati(valuesfilter & "(ELFVarType <> 3)")
                'nelle funzioni di filtro della tabella
                DeviceApi.CalibrationTools.PrepareNamesGrid("Curves", curvesChecker.SymbolNames)
                NF_Page3.Controls.Clear()
                NF_Page3.Controls.Add(curvesChecker)
                CheckFormat(curvesChecker)
                curvesChecker.GridErrorChecker() ' Check the errors
                curvesChecker.ShowCheckResult()
                curvesChecker.ShowFirstError()
                curvesChecker.InFaseDiCaricamento = False
            End If

            ' Maps selector --------------------------------------------------------------------------------------------------------------------------------------
            If DeviceDataSet.Tables.Contains("CalibrationMaps") Then
                mapsChecker = New CheckNameFormat
                mapsChecker.Name = "maps"
                AddHandler mapsChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
                mapsChecker.Dock = DockStyle.Fill
                mapsChecker.Tabella = DeviceDataSet.Tables("CalibrationMaps")
                If useAsap3DisplayId Or useAsap3Name Then
                    ReDim mapsChecker.LegalNamesList(3)
                Else
                    ReDim mapsChecker.LegalNamesList(2)
                End If

                Ary1 = 0
                mapsChecker.LegalNamesList(Ary1).Name = "FactoryName"
                mapsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                mapsChecker.LegalNamesList(Ary1).Unique = True
                mapsChecker.LegalNamesList(Ary1).Editable = False
                mapsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                mapsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Ary1 = Ary1 + 1
                mapsChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
                mapsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                mapsChecker.LegalNamesList(Ary1).Unique = True
                mapsChecker.LegalNamesList(Ary1).Editable = True
                mapsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                mapsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                If useAsap3DisplayId Or useAsap3Name Then
                    Ary1 = Ary1 + 1
                    mapsChecker.LegalNamesList(Ary1).Name = "ASAPName"
                    mapsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    mapsChecker.LegalNamesList(Ary1).Unique = True
                    mapsChecker.LegalNamesList(Ary1).Editable = True
                    mapsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                    mapsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End If
                Select Case activeMode
                    Case AppSettings.ExportMode.Export
                        Ary1 = Ary1 + 1
                        mapsChecker.LegalNamesList(Ary1).Name = "Exportable"
                        mapsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        mapsChecker.LegalNamesList(Ary1).Unique = True
                        mapsChecker.LegalNamesList(Ary1).Editable = True
                        mapsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        mapsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                    Case AppSettings.ExportMode.Exporthtml
                        Ary1 = Ary1 + 1
                        mapsChecker.LegalNamesList(Ary1).Name = "Open"
                        mapsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        mapsChecker.LegalNamesList(Ary1).Unique = True
                        mapsChecker.LegalNamesList(Ary1).Editable = True
                        mapsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        mapsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End Select

                mapsChecker.CaricaDati(valuesfilter & "(ELFVarType <> 3)")
                'nelle funzioni di filtro della tabella
                DeviceApi.CalibrationTools.PrepareNamesGrid("Maps", mapsChecker.SymbolNames)
                NF_Page4.Controls.Clear()
                NF_Page4.Controls.Add(mapsChecker)
                CheckFormat(mapsChecker)
                mapsChecker.GridErrorChecker() ' Check the errors
                mapsChecker.ShowCheckResult()
                mapsChecker.ShowFirstError()
                mapsChecker.InFaseDiCaricamento = False
            End If

            ' Cuboids selector --------------------------------------------------------------------------------------------------------------------------------------
            If DeviceDataSet.Tables.Contains("CalibrationCuboids") Then
                cuboidsChecker = New CheckNameFormat
                cuboidsChecker.Name = "cuboids"
                AddHandler cuboidsChecker.NotificainUILaSituazioneDelleValidazioni, AddressOf RefreshValidationStatus
                cuboidsChecker.Dock = DockStyle.Fill
                cuboidsChecker.Tabella = DeviceDataSet.Tables("CalibrationCuboids")
                If useAsap3DisplayId Or useAsap3Name Then
                    ReDim cuboidsChecker.LegalNamesList(3)
                Else
                    ReDim cuboidsChecker.LegalNamesList(2)
                End If

                Ary1 = 0
                cuboidsChecker.LegalNamesList(Ary1).Name = "FactoryName"
                cuboidsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                cuboidsChecker.LegalNamesList(Ary1).Unique = True
                cuboidsChecker.LegalNamesList(Ary1).Editable = False
                cuboidsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                cuboidsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                Ary1 = Ary1 + 1
                cuboidsChecker.LegalNamesList(Ary1).Name = "VarNameL" & Trim(Str(languageIndex))
                cuboidsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                cuboidsChecker.LegalNamesList(Ary1).Unique = True
                cuboidsChecker.LegalNamesList(Ary1).Editable = True
                cuboidsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyNotAllowed
                cuboidsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                If useAsap3DisplayId Or useAsap3Name Then
                    Ary1 = Ary1 + 1
                    cuboidsChecker.LegalNamesList(Ary1).Name = "ASAPName"
                    cuboidsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    cuboidsChecker.LegalNamesList(Ary1).Unique = True
                    cuboidsChecker.LegalNamesList(Ary1).Editable = True
                    cuboidsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.checkFormEmptyAllowed
                    cuboidsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End If
                Select Case activeMode
                    Case AppSettings.ExportMode.Export
                        Ary1 = Ary1 + 1
                        cuboidsChecker.LegalNamesList(Ary1).Name = "Exportable"
                        cuboidsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        cuboidsChecker.LegalNamesList(Ary1).Unique = True
                        cuboidsChecker.LegalNamesList(Ary1).Editable = True
                        cuboidsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        cuboidsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                    Case AppSettings.ExportMode.Exporthtml
                        Ary1 = Ary1 + 1
                        cuboidsChecker.LegalNamesList(Ary1).Name = "Open"
                        cuboidsChecker.LegalNamesList(Ary1).InterfaceName = GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        cuboidsChecker.LegalNamesList(Ary1).Unique = True
                        cuboidsChecker.LegalNamesList(Ary1).Editable = True
                        cuboidsChecker.LegalNamesList(Ary1).CheckType = Checktypeenum.none
                        cuboidsChecker.LegalNamesList(Ary1).DisplayIndex = Ary1
                End Select

                cuboidsChecker.CaricaDati(valuesfilter & "(ELFVarType <> 3)")
                'nelle funzioni di filtro della tabella
                DeviceApi.CalibrationTools.PrepareNamesGrid("Cuboids", cuboidsChecker.SymbolNames)
                NF_Page5.Controls.Clear()
                NF_Page5.Controls.Add(cuboidsChecker)
                CheckFormat(cuboidsChecker)
                cuboidsChecker.GridErrorChecker() ' Check the errors
                cuboidsChecker.ShowCheckResult()
                cuboidsChecker.ShowFirstError()
                cuboidsChecker.InFaseDiCaricamento = False
            End If

            ' After a rebuild the channels checker becomes the active one, whatever tab is
            ' currently selected.
            AttachChecker(channelsChecker)
            ' Icons, namesFormatValid and the buttons are recomputed once all checkers exist.
            RefreshValidationStatus()
            TABS_namesformat.Visible = True
            System.Windows.Forms.Cursor.Current = Cursors.Default
            AppSettings.NameChecksReady = True
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Keeps exactly one checker's handlers attached: the previous one is detached before the new
    ''' one is stored and attached. The argument must not be Nothing.
    ''' </summary>
    Public Sub AttachChecker(ByVal checker As CheckNameFormat)
        If activeChecker IsNot Nothing Then activeChecker.DetachHandlers()
        activeChecker = checker
        checker.AttachHandlers()
    End Sub

    Private Sub StartupTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartupTimer.Tick
        ' Example: Load ends at tick 50000. A tick at 50400 does nothing; a tick at 51100 gives
        ' 1100 > 1000, so if Load completed and the form is visible, the timer stops, the channel
        ' check runs and the form is enabled.
        If Environment.TickCount - loadTickCount > 1000L AndAlso loadCompleted AndAlso Me.Visible Then
            StartupTimer.Enabled = False
            CheckFormat(channelsChecker)
            AttachChecker(channelsChecker)
            channelsChecker.GridErrorChecker()
            channelsChecker.ShowCheckResult()
            channelsChecker.ShowFirstError()
            Me.Enabled = True
        End If
    End Sub

    Private Sub ReplaceDisplayIdentifierChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles replaceDisplayIdentifierWithAsap3Name.CheckedChanged
        ' The new state is stored at once as "1" or "0", the same format Load parses, and the
        ' checkers are rebuilt so the ASAPName column appears or disappears.
        useAsap3DisplayId = replaceDisplayIdentifierWithAsap3Name.Checked
        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name", MathModule.BoolToInt01(useAsap3DisplayId).ToString(), False, False)
        RebuildCheckers()
    End Sub

    Private Sub ReplaceNameChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles replaceNameWithAsap3Name.CheckedChanged
        ' Same as the display-identifier option: the state is stored immediately and a rebuild
        ' follows, since either option adds the ASAPName column.
        useAsap3Name = replaceNameWithAsap3Name.Checked
        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceNameWithASAP3Name", MathModule.BoolToInt01(useAsap3Name).ToString(), False, False)
        RebuildCheckers()
    End Sub

    Private Sub HtmlOpenOnlyChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHECK_HTML_OPEN_ONLY.CheckedChanged
        ' HtmlOpenOnly is shared and is read by ExportHtml to drop rows that are not open.
        ' CheckMarkedOnly mirrors it in HTML mode and is forced True in A2L mode, as in Load, and
        ' then the grids are rebuilt.
        AppSettings.HtmlOpenOnly = CHECK_HTML_OPEN_ONLY.Checked
        Select Case activeMode
            Case AppSettings.ExportMode.Exporthtml
                AppSettings.CheckMarkedOnly = AppSettings.HtmlOpenOnly
            Case AppSettings.ExportMode.Export
                AppSettings.CheckMarkedOnly = True
        End Select
        RebuildCheckers()
    End Sub

    Private Sub CloseTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseTimer.Tick
        ' On each tick while ChiusuraAutomatica is True, the form closes through the normal path,
        ' which runs FormClosing; an exception from Close is caught and the form stays open.
        If ChiusuraAutomatica Then
            Try
                Close()
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
End Namespace
