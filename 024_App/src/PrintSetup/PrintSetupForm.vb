' Runs a dialog that sends calibration data to one of three outputs: a paginated print preview, a
' plain text .prt export, or an XML export with an XSLT template. Its choices live in a "Printer
' Setup" section, which LoadSettings reads and fills with defaults at form load, and which the
' browse handlers, option handlers and SaveSettings write to. For preview and text export,
' ValidateMargins stores scaled margins in CalibrationGridHelper, and ComputePages combines them
' with paper height and LineHeight into PageLines and PageCount. ExportTextFile then writes
' PrintModule.PrintLines page by page, and for preview the PrintPage handler reads that temp file
' back line by line. IsLoaded stays False until loading ends, so the option handlers don't write
' the stored option while controls are being filled in.
Imports DorroLio
Imports CalneZa
Imports ReportOutput
Imports ReportOutput.PrintModule
Imports DescriptorReader.DescriptorLookup

Namespace PrintSetup
    Partial Friend Class PrintSetupForm

        ''' <summary>
        ''' Declared WithEvents so frmPrint_PrintPage receives its PrintPage events;
        ''' LoadPaperSettings decides which printer it targets and reads page size and orientation
        ''' from its DefaultPageSettings.
        ''' </summary>
        Public WithEvents PrintDocumentVar As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument()
        ''' <summary>
        ''' Gate for the three option handlers: while False (from the start of frmPrint_Load until
        ''' its end, and again after FormClosed) checking an option changes visibility but does not
        ''' persist OutputOption.
        ''' </summary>
        Private IsLoaded As Boolean
        ''' <summary>
        ''' Opened on TempFileName by Preview_Click, consumed line by line by frmPrint_PrintPage,
        ''' reopened there at the end of each rendering pass, and closed after the preview dialog
        ''' returns.
        ''' </summary>
        Private PrintReader As System.IO.StreamReader
        ''' <summary>
        ''' Directory and file name pairs for the three outputs, kept apart so LoadSettings can
        ''' check each directory on its own and fall back without touching the name; each pair is
        ''' joined with "\" to form the paths shown in the text boxes.
        ''' </summary>
        Private PrtDirectory As String
        Private XmlDirectory As String
        Private XsltDirectory As String
        Private PrtFile As String
        Private XmlFile As String
        Private XsltFile As String
        ''' <summary>
        ''' Path of the temp file written for a preview; it must stay valid while the preview is
        ''' open because frmPrint_PrintPage reopens it, and Preview_Click deletes it afterwards.
        ''' </summary>
        Private TempFileName As String
        Friend WithEvents PrintPreviewDialog1 As PrintPreviewDialog

#Disable Warning BC42105 ' Le funzioni non possono restituire Void' Funziona anche senza
#Disable Warning BC42105 ' Le funzioni non possono restituire Void' Funziona anche senza
        ''' <summary>
        ''' Builds the preview dialog at runtime with its size, position, icon and minimum size;
        ''' frmPrint_Load calls it before setting IsLoaded, and Preview_Click assumes it already
        ''' exists. Anti-aliasing gives smoother text in the on-screen preview.
        ''' </summary>
        Private Sub InitializePreviewDialog()
            Me.PrintPreviewDialog1 = New PrintPreviewDialog()
            '
            'PrintPreviewDialog1
            '
            Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
            Me.PrintPreviewDialog1.Location = New System.Drawing.Point(29, 29)
            Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
            Me.PrintPreviewDialog1.Icon = My.Resources.printpreview
            Me.PrintPreviewDialog1.MinimumSize = New System.Drawing.Size(375, 250)
            Me.PrintPreviewDialog1.UseAntiAlias = True
        End Sub

        ''' <summary>
        ''' The margin Leave handlers apply the paper-size limit only while option 0 (preview) is
        ''' checked; the Boolean result is discarded because the visible effects are the rewritten
        ''' text, the MarkInvalid call and the scaled values stored for ComputePages.
        ''' </summary>
        Private Sub _BOTTOM_MARG_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BOTTOM_MARG.Leave
            Dim result As Boolean = ValidateMargins(_Option1_0.Checked)
        End Sub

        ''' <summary>
        ''' Renders one preview or print page from PrintReader, using as many lines as fit between
        ''' the top and bottom margin bounds, each at a fixed step of the font height below the top
        ''' margin.
        ''' </summary>
        Private Sub frmPrint_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocumentVar.PrintPage
            Dim LinesPerPage As Single = 0
            Dim Count As Integer = 0
            Dim Left As Single = e.MarginBounds.Left 'NON-NLS
            Dim Top As Single = e.MarginBounds.Top 'NON-NLS
            Dim Line As String = "" 'NON-NLS

            ' Lines per page is margin height over font line height; for example, a margin height
            ' of 1000 with a font height of 12.5 gives 80, so Count runs 0 through 79.
            LinesPerPage = e.MarginBounds.Height / PrintModule.PrintFont.GetHeight(e.Graphics)
            While Count < LinesPerPage
                Line = PrintReader.ReadLine()
                ' Nothing means the temp file is exhausted, which ends both this page and, via the
                ' check below, the document.
                If Line Is Nothing Then
                    Exit While
                End If
                ' Each line sits Count line-heights below the top margin, so with height 12.5 the
                ' fourth line (Count 3) is drawn at Top + 37.5.
                Dim YPosition As Single = Top + (Count * PrintModule.PrintFont.GetHeight(e.Graphics))
                e.Graphics.DrawString(Line, PrintModule.PrintFont, System.Drawing.Brushes.Black, Left, YPosition, New StringFormat())
                Count = Count + 1
            End While

            ' Line is still set only when the loop stopped because the page was full; another
            ' page is needed only if the reader still has text after that.
            If Not Line Is Nothing AndAlso PrintReader.Peek() >= 0 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
                ' Closing and reopening rewinds the reader to line one, so a second rendering pass
                ' of the same document, such as printing from inside the preview, starts again
                ' from the beginning instead of finding an empty reader.
                PrintReader.Close()
                PrintReader = New System.IO.StreamReader(TempFileName)
            End If
        End Sub

        ''' <summary>
        ''' Lets the user pick a printer through the PrintDialog held by the currently selected
        ''' calibration menu, then shows its name and refreshes the paper metrics for it.
        ''' </summary>
        Private Sub Command2_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
            Dim selectedSettings As System.Drawing.Printing.PrinterSettings 'NON-NLS

            ' IsFileDialogOpen is set around every modal dialog in this form, and the previous
            ' value is restored afterwards, so an already set flag stays set after nested dialogs.
            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            AppState.CalibrationGlobals.CalibrationMenus(AppState.CalibrationGlobals.SelectedIndex).PrintDialog1.ShowDialog(My.Forms.MainWindow)
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal

            ' The settings are read back whatever button closed the dialog; LoadPaperSettings then
            ' assigns them to PrintDocumentVar and recalculates paper height, width and
            ' orientation.
            selectedSettings = AppState.CalibrationGlobals.CalibrationMenus(AppState.CalibrationGlobals.SelectedIndex).PrintDialog1.PrinterSettings
            If selectedSettings IsNot Nothing Then
                Stampante_Scelta.Text = selectedSettings.PrinterName
                LoadPaperSettings(selectedSettings)
            End If
        End Sub

        ''' <summary>
        ''' Chooses the .prt target for the text export. The chosen path goes into the text box,
        ''' which CommandPRN_Click exports to, and into PrtDirectory and PrtFile, which are saved at
        ''' once.
        ''' </summary>
        Private Sub BrowseTextFile_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BrowseTextFile.Click
            Dim dialogTitle As String = "" 'NON-NLS

            dialogTitle = Localization.LanguageStrings.GetText("SAVE_PRN_TITLE", "STANDARD_SAVE")
            My.Forms.MainWindow.SaveDialog.FileName = ""
            My.Forms.MainWindow.SaveDialog.Title = dialogTitle
            My.Forms.MainWindow.SaveDialog.DefaultExt = "prt"
            'NON-NLS
            My.Forms.MainWindow.SaveDialog.InitialDirectory = PrtDirectory
            My.Forms.MainWindow.SaveDialog.Filter = "PRT (*.prt)|*.prt"
            'NON-NLS
            My.Forms.MainWindow.SaveDialog.RestoreDirectory = True
            ' The overwrite prompt is turned off here because ExportTextFile asks its own Yes/No
            ' question before replacing an existing non-temp file.
            My.Forms.MainWindow.SaveDialog.OverwritePrompt = False 'cancello e riscrivo da capo il file che raccoglie i dati di stampa tabellare
            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            If My.Forms.MainWindow.SaveDialog.ShowDialog(My.Forms.MainWindow) = System.Windows.Forms.DialogResult.OK Then
                nome_file_testo.Text = My.Forms.MainWindow.SaveDialog.FileName
                PrtDirectory = System.IO.Path.GetDirectoryName(My.Forms.MainWindow.SaveDialog.FileName)
                PrtFile = System.IO.Path.GetFileName(My.Forms.MainWindow.SaveDialog.FileName)
                ' Directory and file name are written as separate keys, matching how LoadSettings
                ' reads and validates them.
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTDirectory", PrtDirectory, False)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTFile", PrtFile, False)
            End If
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal
        End Sub

        ''' <summary>
        ''' Seeds the font dialog with the current print font, then adopts whatever font it holds
        ''' after closing. The label shows name and size, for example "Courier New | 8".
        ''' LoadPaperSettings is then called so PrintFontSize and LineHeight follow the new font.
        ''' </summary>
        Private Sub Command4_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Command4.Click
            dlgCommonDialog.Font = PrintModule.PrintFont

            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            dlgCommonDialog.ShowDialog(My.Forms.MainWindow)
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal

            PrintModule.PrintFont = dlgCommonDialog.Font

            Font_scelto.Text = PrintModule.PrintFont.Name & " | " & Trim$(PrintModule.PrintFont.Size)
            LoadPaperSettings()
        End Sub

        ''' <summary>
        ''' Re-enables the main window menu bar that frmPrint_Load disabled, and resets IsLoaded so
        ''' a later load starts with persistence gated off.
        ''' </summary>
        Private Sub frmPrint_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
            My.Forms.MainWindow.MenuBar.Enabled = True
            IsLoaded = False
        End Sub

        ''' <summary>
        ''' With KeyPreview set in frmPrint_Load, Escape reaches this handler from any control and
        ''' closes through the same path as the cancel button, saving settings first.
        ''' </summary>
        Private Sub frmPrint_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
            Select Case KeyCode
                Case System.Windows.Forms.Keys.Escape
                    SaveAndClose()
            End Select
        End Sub

        ''' <summary>
        ''' Loading order matters: IsLoaded is cleared first so LoadSettings can check option
        ''' buttons without their handlers writing OutputOption, and it is set only after all
        ''' controls and the preview dialog are ready.
        ''' </summary>
        Private Sub frmPrint_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
            IsLoaded = False
            My.Forms.MainWindow.MenuBar.Enabled = False
            Carico_lingua_form(CalibrationEditor.ApplicationModule.SettingsDataSet, AppState.CalibrationGlobals.LanguageCode, Me, Me.Name, True)
            Me.KeyPreview = True 'TO PERMIT PRESS OF ESCAPE TO EXIT FORM

            ' With no printers installed, the preview option is disabled and the printer and font
            ' pickers are hidden, since LoadPaperSettings and the preview both depend on a
            ' printer.
            If Not HasInstalledPrinters() Then
                _Option1_0.Enabled = False
                Command2.Visible = False
                Command4.Visible = False
                Stampante_Scelta.Visible = False
                Font_scelto.Visible = False
            Else
                ' Starts each session with an 8-point Courier New font; LoadPaperSettings with no
                ' argument keeps PrintDocumentVar on its current printer and reads paper size and
                ' line height from it.
                PrintModule.PrintFont = New Font("Courier New", 8.0!, FontStyle.Regular)
                LoadPaperSettings()
                Stampante_Scelta.Text = PrinterInfo.PrinterName
                Font_scelto.Text = PrintModule.PrintFont.Name & " | " & Trim$(PrintModule.PrintFont.Size)
            End If

            ' LoadSettings runs before the text boxes are built because it supplies the
            ' directories and file names, including fallbacks for missing ones.
            LoadSettings()
            LoadGroups(AppState.CalibrationGlobals.SelectedIndex)

            ' Assigning nome_file_XSLT.Text also raises its TextChanged handler, which colors the
            ' box red if the template path does not exist.
            nome_file_testo.Text = PrtDirectory & "\" & PrtFile
            nome_file_XML.Text = XmlDirectory & "\" & XmlFile
            nome_file_XSLT.Text = XsltDirectory & "\" & XsltFile

            ' Non-blank FilterLetters replace the letter filters: the first box takes them, the
            ' other two are cleared, and the limits and values exports are unchecked.
            If Trim$(FilterLetters) <> "" Then
                _lettere_incluse_0.Text = FilterLetters
                _lettere_incluse_1.Text = ""
                _lettere_incluse_2.Text = ""
                Export_Limits.CheckState = System.Windows.Forms.CheckState.Unchecked
                Export_Values.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            InitializePreviewDialog()
            IsLoaded = True

            ' The XML export controls are shown unconditionally once loading is finished.
            Panel2.Visible = True
            _Option1_2.Visible = True
            nome_file_XML.Visible = True
            BrowseXMLFile.Visible = True
            nome_file_XSLT.Visible = True
            BrowseXSLTFile.Visible = True

        End Sub

        ''' <summary>
        ''' Both text and selection changes of the group combo refresh which sort options are
        ''' enabled.
        ''' </summary>
        Private Sub _gruppi_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles gruppi.TextChanged

            UpdateSortOptions()

        End Sub

        Private Sub gruppi_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles gruppi.SelectedIndexChanged

            UpdateSortOptions()

        End Sub

        Private Sub LEFT_MARG_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles LEFT_MARG.Leave
            Dim result As Boolean = ValidateMargins(_Option1_0.Checked)
        End Sub

        Private Sub RIGHT_MARG_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles RIGHT_MARG.Leave
            Dim result As Boolean = ValidateMargins(_Option1_0.Checked)
        End Sub

        Private Sub TOP_MARG_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles TOP_MARG.Leave
            Dim result As Boolean = ValidateMargins(_Option1_0.Checked)
        End Sub

        ''' <summary>
        ''' Fills the controls and path fields from the "Printer Setup" keys returned by
        ''' Carica_Settaggi, replaces missing or invalid entries with defaults, writes the resolved
        ''' paths back, and finally clamps the columns value.
        ''' </summary>
        Public Sub LoadSettings() 'NON-NLS

            Dim Err_Ret As Integer = 0

            Try 'NON-NLS
                ' The stored output option picks one of three buttons; any other number, or a
                ' value CInt cannot convert (the exception is caught), falls back to option 0.
                Err_Ret = CInt(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "OutputOption", False))
                Select Case Err_Ret
                    Case 0 : _Option1_0.Checked = True
                    Case 1 : _Option1_1.Checked = True
                    Case 2 : _Option1_2.Checked = True
                    Case Else : _Option1_0.Checked = True
                End Select
            Catch e As Exception
                Call SuperDebugPrint(e.Message)
                _Option1_0.Checked = True
            End Try

            Try 'NON-NLS
                ' Each ID flag counts as checked only when Val of the stored text is exactly 1, so
                ' "1" checks it while "", "0" or "yes" leave it unchecked. A failing read leaves
                ' that box as it was.
                id_description.Checked = (Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_Description", False)) = 1)
            Catch e As Exception
                Call SuperDebugPrint(e.Message)
            End Try

            Try 'NON-NLS
                id_displayid.Checked = (Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_DisplayIdentifier", False)) = 1)
            Catch e As Exception
                Call SuperDebugPrint(e.Message)
            End Try

            Try ' NON-NLS
                id_factoryname.Checked = (Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_FactoryName", False)) = 1)
            Catch e As Exception
                Call SuperDebugPrint(e.Message)
            End Try

            ' At least one identifier column must be chosen; if none is, description is checked
            ' and stored as "1", the same rule EnsureIdSelected enforces later.
            If id_description.Checked = False And id_displayid.Checked = False And id_factoryname.Checked = False Then
                id_description.Checked = True
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_Description", "1", False)
            End If

            ' Margins and columns are copied as raw text; ValidateMargins and ValidateColumns
            ' normalize them later.
            TOP_MARG.Text = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Top margin", False)
            BOTTOM_MARG.Text = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Bottom margin", False)
            LEFT_MARG.Text = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Left margin", False)
            RIGHT_MARG.Text = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Right margin", False)
            Colonne.Text = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Columns", False)

            PrtDirectory = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTDirectory", False)
            XmlDirectory = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLDirectory", False)
            XsltDirectory = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTDirectory", False)

            PrtFile = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTFile", False)
            XmlFile = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLFile", False)
            XsltFile = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTFile", False)

            ' A stored directory that no longer exists is replaced by the folder
            ' GET_Directory_Data_ECT("") returns, and an empty file name becomes DEFAULT.PRT, so
            ' the text export always has a full path to show.
            If Not My.Computer.FileSystem.DirectoryExists(PrtDirectory) Then PrtDirectory = GET_Directory_Data_ECT("")

            If PrtFile = "" Then
                PrtFile = "DEFAULT.PRT"
            End If

            If Not My.Computer.FileSystem.DirectoryExists(XmlDirectory) Then XmlDirectory = GET_Directory_Data_ECT("")

            If XmlFile = "" Then
                XmlFile = "DEFAULT.XML"
            End If

            ' When the XSLT directory is missing, it moves to the templates folder under
            ' GET_Directory_Installation_ECT(""). CalibrationTemplate.XSLT is chosen if that
            ' folder holds it; otherwise DEFAULT.XSLT is used.
            If Not My.Computer.FileSystem.DirectoryExists(XsltDirectory) Then
                XsltDirectory = GET_Directory_Installation_ECT("") & "\templates"
                If System.IO.File.Exists(GET_Directory_Installation_ECT("") & "\templates\CalibrationTemplate.XSLT") Then
                    XsltFile = "CalibrationTemplate.XSLT"
                Else
                    XsltFile = "DEFAULT.XSLT"
                End If
            End If
            ' This second check also covers a valid directory holding no such file, or an empty
            ' name. Only XsltFile is replaced here; the directory chosen above is kept.
            If XsltFile = "" Or Not System.IO.File.Exists(XsltDirectory & "\" & XsltFile) Then
                If System.IO.File.Exists(GET_Directory_Installation_ECT("") & "\templates\CalibrationTemplate.XSLT") Then
                    XsltFile = "CalibrationTemplate.XSLT"
                Else
                    XsltFile = "DEFAULT.XSLT"
                End If
            End If

            ' Writing the resolved values back means the XML branch of CommandPRN_Click, which
            ' reads paths from these keys rather than from the text boxes, sees the same fallbacks
            ' as the form.
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTDirectory", PrtDirectory, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLDirectory", XmlDirectory, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTDirectory", XsltDirectory, False)

            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTFile", PrtFile, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLFile", XmlFile, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTFile", XsltFile, False)

            ' Clamps the columns value to 80..400 after it has been loaded.
            ValidateColumns()
        End Sub

        ''' <summary>
        ''' Writes the ID flags through BoolToInt01, then the margins and columns as Val numbers and
        ''' the three directories. File names are not written here; they are saved when browsed or
        ''' resolved in LoadSettings, and OutputOption is saved by the option handlers.
        ''' </summary>
        Public Sub SaveSettings() 'NON-NLS
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_Description", BoolToInt01(id_description.Checked), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_DisplayIdentifier", BoolToInt01(id_displayid.Checked), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_FactoryName", BoolToInt01(id_factoryname.Checked), False)

            ' Val keeps only the leading number, so a margin typed as "12mm" is stored as 12 and
            ' an empty box as 0.
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Top margin", Val(TOP_MARG.Text), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Bottom margin", Val(BOTTOM_MARG.Text), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Left margin", Val(LEFT_MARG.Text), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Right margin", Val(RIGHT_MARG.Text), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "Columns", Val(Colonne.Text), False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "PRTDirectory", PrtDirectory, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLDirectory", XmlDirectory, False)
            CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTDirectory", XsltDirectory, False)
        End Sub

        ''' <summary>
        ''' Normalizes each margin box, optionally checks it against a third of the paper dimension,
        ''' and always stores the scaled value in CalibrationGridHelper: top in LastVisibleRow, left
        ''' in FirstVisibleRow, bottom in ScrollOffset and right in MaxDepth. ComputePages later
        ''' subtracts top plus bottom from the paper height. Passing False skips only the limit
        ''' check, so the result is then always True.
        ''' </summary>
        Public Function ValidateMargins(ByVal A As Boolean) As Boolean 'NON-NLS
            ValidateMargins = True
            'GESTIONE USCITA DATI TABELLARI

            TOP_MARG.Text = Trim(Str(Val(TOP_MARG.Text)))
            ' Worked check: with PaperHeight 1100 the limit is 366.67; a top margin of 10 scales
            ' to 393.7 and is rejected and marked through MarkInvalid, while 9 scales to 354.3 and
            ' passes.
            If A Then
                If Val(TOP_MARG.Text) * 39.37007874015748R > PrinterInfo.PaperHeight / 3R Then
                    ValidateMargins = False
                    Call CalibrationUi.CalibrationStateReset.MarkInvalid(TOP_MARG)
                End If
            End If
            ' CInt rounds the scaled value, so a margin of 10 is stored as 394.
            App.Calibration.CalibrationGridHelper.LastVisibleRow = CInt(Val(TOP_MARG.Text) * 39.37007874015748R)

            ' Trim(Str(Val(...))) rewrites the box with its leading number only, for example
            ' "12abc" becomes "12" and "" becomes "0"; Val stops at a comma, so "2,5" becomes "2".
            LEFT_MARG.Text = Trim(Str(Val(LEFT_MARG.Text)))
            If A Then
                If Val(LEFT_MARG.Text) * 39.37007874015748R > PrinterInfo.PaperWidth / 3R Then
                    ValidateMargins = False
                    Call CalibrationUi.CalibrationStateReset.MarkInvalid(LEFT_MARG)
                End If
            End If
            App.Calibration.CalibrationGridHelper.FirstVisibleRow = CInt(Val(LEFT_MARG.Text) * 39.37007874015748R)

            BOTTOM_MARG.Text = Trim(Str(Val(BOTTOM_MARG.Text)))
            If A Then
                If Val(BOTTOM_MARG.Text) * 39.37007874015748R > PrinterInfo.PaperHeight / 3R Then
                    ValidateMargins = False
                    Call CalibrationUi.CalibrationStateReset.MarkInvalid(BOTTOM_MARG)
                End If
            End If
            App.Calibration.CalibrationGridHelper.ScrollOffset = CInt(Val(BOTTOM_MARG.Text) * 39.37007874015748R)

            RIGHT_MARG.Text = Trim(Str(Val(RIGHT_MARG.Text)))
            If A Then
                If Val(RIGHT_MARG.Text) * 39.37007874015748R > PrinterInfo.PaperWidth / 3R Then
                    ValidateMargins = False
                    Call CalibrationUi.CalibrationStateReset.MarkInvalid(RIGHT_MARG)
                End If
            End If
            App.Calibration.CalibrationGridHelper.MaxDepth = CInt(Val(RIGHT_MARG.Text) * 39.37007874015748R)

            'FINE DEL TRATTAMENTO DELL'USCITA NUMERICA CONTROLLATA

        End Function

        ''' <summary>
        ''' Refills the group combo for calibration i: index 0 is the caption of tuttiigruppi,
        ''' meaning no group filter, followed by one entry per node that CollectTypedNodes gathers
        ''' from the first root node of the tree.
        ''' </summary>
        Public Sub LoadGroups(ByVal i As Integer) 'NON-NLS
            gruppi.Items.Clear()
            gruppi.Items.Add(tuttiigruppi.Text)

            'carica l'indice group-channel correntemente selezionato nel treeview
            Dim j As Integer
            Dim nodes As List(Of DevComponents.AdvTree.Node) = New List(Of DevComponents.AdvTree.Node)

            ' An empty tree adds no group entries, leaving only the all-groups item.
            If AppState.CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                Call App.Calibration.CalibrationGridHelper.CollectTypedNodes(AppState.CalibrationGlobals.CalibrationMenus(i).ElencoGruppiEOggettiTreeDEV.Nodes(0), nodes)
            End If
            For j = 0 To nodes.Count - 1
                Dim dt As Object = nodes(j).DataKey
                Dim vvt As Integer
                Dim al As String
                Dim mylabel As ComboItem
                Dim oo As GridRowKey

                ' A node without a DataKey gets a new GridRowKey, so its GroupIndex is whatever a
                ' fresh key holds.
                If dt Is Nothing Then
                    oo = New GridRowKey
                Else
                    oo = DirectCast(dt, GridRowKey)
                End If
                vvt = oo.GroupIndex 'NON-NLS
                ' Group names are taken from GRUPPI_ARRAY at the group index, with the name array
                ' indexed by LanguageId + 1.
                al = AppState.CalibrationGlobals.Calibrations(i).GRUPPI_ARRAY(vvt).nome(AppState.CalibrationGlobals.LanguageId + 1)
                Dim newItem = New ComboItem
                newItem.SetCaption(al)
                ' ItemData keeps the group index; CommandPRN_Click passes it to ExportXml as the
                ' group channel when a specific group is selected.
                newItem.ItemData = vvt
                mylabel = newItem
                gruppi.Items.Add(mylabel)
            Next

            ' When the tree has a selected group, the combo entry whose ToString matches that
            ' group's name is selected. If several match, the last one wins; if none match, the
            ' selection is left as it was after the refill. Otherwise the all-groups entry is
            ' selected.
            If CalibrationEditor2.CalibrationFormHelper.GetSelectedNodeIndex(AppState.CalibrationGlobals.CalibrationMenus(i)) > 0 Then
                Dim groupid As Integer
                Dim groupname As String

                groupid = CalibrationEditor2.CalibrationFormHelper.GetSelectedNodeIndex(AppState.CalibrationGlobals.CalibrationMenus(i))
                groupname = AppState.CalibrationGlobals.Calibrations(i).GRUPPI_ARRAY(groupid).nome(AppState.CalibrationGlobals.LanguageId + 1)
                For j = 0 To gruppi.Items.Count - 1
                    If gruppi.Items(j).ToString() = groupname Then
                        gruppi.SelectedIndex = j
                    End If
                Next
            Else
                gruppi.SelectedIndex = 0
            End If
        End Sub

        ''' <summary>
        ''' Always saves before deciding whether to close; the form is closed only when
        ''' IsFormOpen(Me) returns False.
        ''' </summary>
        Public Sub SaveAndClose()
            SaveSettings()
            If Not Calibration.Utilities.CalibrationUtilities.IsFormOpen(Me) Then
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' A specific group (index above 0) turns off sorting by group and turns on sorting by
        ''' variable. Going back to all groups re-enables sorting by group but leaves the
        ''' by-variable option as it was.
        ''' </summary>
        Public Sub UpdateSortOptions()
            If gruppi.SelectedIndex > 0 Then
                DataAreSortedByGroup.Enabled = False
                DataAreSortedByVariable.Enabled = True
            Else
                DataAreSortedByGroup.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' True when at least one printer is installed on the machine; frmPrint_Load uses it to
        ''' hide the printer-dependent controls.
        ''' </summary>
        Public Function HasInstalledPrinters() As Boolean 'NON-NLS
            HasInstalledPrinters = (System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0)
        End Function

        ''' <summary>
        ''' Sets PageLines and PageCount for ExportTextFile. In proportional mode, pages hold as
        ''' many lines as fit between the scaled top and bottom margins; otherwise everything goes
        ''' on one page of UBound(PrintLines) lines.
        ''' </summary>
        Public Sub ComputePages(ByVal bProp As Boolean)
            'calcolo numero righe su cui dividere
            If bProp Then
                Dim currentFont As Font = PrintModule.PrintFont
                Dim availableHeight As Double
                'CON VALORE MINORE DOVREI INGRANDIRE SCALANDO L'ALTEZZA... OCCCORRE PERALTRO VEDERE SE LA LARGHEZZA SI ADEGUA PER FAR POSTO A TUTTE LE COLONNE
                availableHeight = PrinterInfo.PaperHeight - (App.Calibration.CalibrationGridHelper.LastVisibleRow + App.Calibration.CalibrationGridHelper.ScrollOffset)
                PageLines = CShort(availableHeight / LineHeight)
                ' CInt rounds rather than truncates, so the page count is corrected upward only
                ' when rounding went down. With 100 lines and 24 per page, CInt(4.17) is 4 and 96
                ' < 100 makes it 5; with 110 lines, CInt(4.58) is already 5 and 120 covers them.
                PageCount = CInt(UBound(PrintModule.PrintLines) / PageLines)
                If PageCount * PageLines < UBound(PrintModule.PrintLines) Then PageCount = PageCount + 1
            Else
                PageCount = 1
                PageLines = UBound(PrintModule.PrintLines)
            End If
        End Sub

        ''' <summary>
        ''' Points PrintDocumentVar at the given printer, or keeps its current one when pss is
        ''' Nothing, then records printer name, paper size and orientation in PrinterInfo and the
        ''' font size and height in PrintFontSize and LineHeight.
        ''' </summary>
        Public Sub LoadPaperSettings(Optional ByVal pss As System.Drawing.Printing.PrinterSettings = Nothing)
            If pss Is Nothing Then
                PrinterInfo.PrinterName = PrintDocumentVar.PrinterSettings.PrinterName
            Else
                PrinterInfo.PrinterName = pss.PrinterName
                PrintDocumentVar.PrinterSettings = pss 'Così imposta la stampante di default
            End If

            Dim pValues = PrintDocumentVar.DefaultPageSettings
            Dim pprs = pValues.PrinterSettings

            Try
                ' PaperSize reports the sheet in hundredths of an inch in portrait terms, so for
                ' landscape the two values are passed to swap; for example, 850 by 1100 becomes a
                ' height of 850 and a width of 1100.
                PrinterInfo.PaperHeight = pValues.PaperSize.Height
                PrinterInfo.PaperWidth = pValues.PaperSize.Width
                PrinterInfo.Landscape = pValues.Landscape
                If PrinterInfo.Landscape Then
                    swap(PrinterInfo.PaperHeight, PrinterInfo.PaperWidth)
                End If
                Dim textSize As SizeF = New SizeF
                Dim lineSize As SizeF = New SizeF
                PrintFontSize = PrintModule.PrintFont.Size
                ' Font.Height is the font's line spacing; ComputePages divides the printable
                ' height by it to get lines per page.
                LineHeight = PrintModule.PrintFont.Height

            Catch e As Exception
                Call SuperDebugPrint(e.Message)
                PrinterInfo.PaperHeight = 1000
                PrinterInfo.PaperWidth = 1000
                PrintFontSize = 10.0 'dimensioni satndard del font da impostare nel PRN_INI
                LineHeight = 10.0
                PrinterInfo.Landscape = False 'modalità portrait
            End Try
        End Sub

        'Scrive il file temporaneo che sarà utilizzato nella preview o nella stampa
        Public Sub ExportTextFile(ByVal fileName As String) 'NON-NLS
            Dim systemFont As Font = SystemFonts.DefaultFont
            Dim pageIndex As Integer
            Dim filePath As String = "" 'NON-NLS
            Dim baseName As String = "" 'NON-NLS
            Dim extension As String = "" 'NON-NLS
            Dim firstLine As Integer = 0
            Dim lastLine As Integer = 0
            Dim selected_file As Integer 'NON-NLS
            Dim abortExport As Boolean 'NON-NLS
            Dim j As Integer
            Dim Ans As MsgBoxResult

            ' dividi_nome_file supplies the extension that is compared with "TMP" below; the temp
            ' files created by GetTempFileName carry that extension.
            Call dividi_nome_file(fileName, filePath, baseName, extension)

            ' An empty file name shows message 74 and writes nothing.
            If (Len(fileName) = 0) Or abortExport Then
                Ans = MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 74)
                Exit Sub
            End If


            ' An existing non-temp file is replaced only after a Yes to message 25; No or Cancel
            ' leaves it untouched.
            If System.IO.File.Exists(fileName) And UCase(extension) <> "TMP" Then ' OK ESISTE ANCORA
                Ans = MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo, 25,
                                                 "" & ControlChars.CrLf & fileName)
                If Ans = MsgBoxResult.No Or Ans = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If

            selected_file = FreeFile() 'NON-NLS
            ' OpenMode.Output creates the file or truncates an existing one, so each export starts
            ' empty.
            FileOpen(selected_file, fileName, OpenMode.Output)

            For pageIndex = 1 To PageCount
                firstLine = PageLines * (pageIndex - 1) + 1
                If firstLine > UBound(PrintLines) Then firstLine = UBound(PrintLines)
                lastLine = PageLines * pageIndex
                If lastLine > UBound(PrintLines) Then lastLine = UBound(PrintLines)
                For j = firstLine To lastLine
                    ' Empty entries are replaced in PrintLines itself by a single space before
                    ' writing.
                    If PrintLines(j) = "" Then
                        PrintLines(j) = " "
                    End If
                    PrintLine(selected_file, PrintLines(j))
                Next j
            Next pageIndex

            FileClose(selected_file)

            ' After writing a user file, message 75 (defaulting to No) offers to open it; Yes
            ' starts it through the shell so its associated program opens it, and a failure is
            ' reported with message 76 and the exception text.
            If UCase(extension) <> "TMP" Then 'NON-NLS
                Ans = MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 75)
                'VUOI APRIRLO CON IL GAPP
                If Ans = MsgBoxResult.Yes Then
                    Try
                        Dim p As New Process()
                        Dim si As New ProcessStartInfo(fileName)
                        si.UseShellExecute = True
                        si.WindowStyle = ProcessWindowStyle.Normal
                        p.StartInfo = si
                        p.Start()

                    Catch ex As Exception
                        MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 76, ex.Message)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs the selected non-preview output: option 1 builds and writes the text file named in
        ''' the box, and option 2 exports XML through the XSLT template. Option 0 has no branch here
        ''' because it is handled by Preview_Click.
        ''' </summary>
        Private Sub CommandPRN_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles PrintData.Click
            If _Option1_1.Checked Then
                ' With False, ValidateMargins only normalizes the margin boxes and refreshes the
                ' stored scaled margins, so this branch always proceeds.
                If ValidateMargins(False) Then 'NON-NLS
                    Dim go As String = ""

                    go = Trim(nome_file_testo.Text)

                    PrintModule.PrintCounter = 0
                    PrintModule.PrintBuffer = ""

                    ' PrintCounter and PrintBuffer are reset and the mode and column count are set
                    ' before BuildPrintLines, which reads these PrintModule values.
                    PrintModule.Proportional = _Option1_0.Checked
                    PrintModule.ColumnCount = CInt(Val(Colonne.Text))

                    ' Lines are built twice. The first pass lets MeasureColumns set ColumnCount
                    ' from the content, the count is raised back to the user's value if it came
                    ' out lower, and the second pass builds the final lines with that width.
                    Call PrintModule.BuildPrintLines(AppState.CalibrationGlobals.SelectedIndex, False)

                    Call PrintModule.MeasureColumns()
                    If PrintModule.ColumnCount < CInt(Val(Colonne.Text)) Then
                        PrintModule.ColumnCount = CInt(Val(Colonne.Text))
                    End If

                    Call PrintModule.BuildPrintLines(AppState.CalibrationGlobals.SelectedIndex, False)

                    ' Pagination follows PrintModule.Proportional, which was set from the preview
                    ' option just above.
                    Call ComputePages(PrintModule.Proportional)

                    ExportTextFile(go)

                End If
            ElseIf _Option1_2.Checked Then

                Dim vLocalTransform As Boolean = False

                Try
                    ' Existence is checked on the path shown in the text box; a failure inside the
                    ' check counts as not existing and leads to message 73.
                    If System.IO.File.Exists(nome_file_XSLT.Text) Then
                        vLocalTransform = True
                    End If
                Catch ex As Exception
                    Call SuperDebugPrint(ex.Message)
                End Try
                If vLocalTransform Then
                    Dim vXMLDirectory As String
                    Dim vXSLTDirectory As String
                    Dim vXMLFile As String
                    Dim vXSLTFile As String
                    Dim vGroupChannel As Integer

                    ' The export paths are read from the stored settings rather than the text
                    ' boxes; the browse handlers and LoadSettings keep both in step.
                    vXMLDirectory = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLDirectory", False)
                    vXMLFile = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLFile", False)

                    vXSLTDirectory = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTDirectory", False)
                    vXSLTFile = CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTFile", False)

                    ' -1 means no group filter (the all-groups entry at index 0); otherwise the
                    ' selected entry's ItemData group index is used.
                    vGroupChannel = -1
                    If gruppi.SelectedIndex > 0 Then
                        Dim thislabel As ComboItem = New ComboItem
                        vGroupChannel = CType(gruppi.Items.Item(gruppi.SelectedIndex), ComboItem).ItemData
                    End If
                    ' The three letter boxes are passed together as the letter filter, alongside
                    ' the ID column flags and the checked export and sort options.
                    Call PrintModule.ExportXml(AppState.CalibrationGlobals.SelectedIndex, vXMLDirectory & "\" & vXMLFile, vXSLTDirectory & "\" & vXSLTFile, id_description.Checked, id_displayid.Checked, id_factoryname.Checked, Export_Limits.CheckState = System.Windows.Forms.CheckState.Checked, Export_Values.CheckState = System.Windows.Forms.CheckState.Checked, Export_Curves.CheckState = System.Windows.Forms.CheckState.Checked, Export_Maps.CheckState = System.Windows.Forms.CheckState.Checked, DataAreSortedByVariable.CheckState = System.Windows.Forms.CheckState.Checked, New String() {_lettere_incluse_0.Text, _lettere_incluse_1.Text, _lettere_incluse_2.Text}, vGroupChannel, Nothing, False, False)
                Else

                    Call MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 73, nome_file_XSLT.Text)
                End If
            End If
        End Sub

        Private Sub CancelCommand_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles CancelCommand.Click
            SaveAndClose()
        End Sub

        ''' <summary>
        ''' Builds the data into a temp file and shows it in the preview dialog, where
        ''' frmPrint_PrintPage renders it; the reader is closed before the file is deleted because
        ''' the file cannot be deleted while the reader holds it open.
        ''' </summary>
        Private Sub Preview_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Preview.Click
            ' Paper settings are refreshed first so the margin check and page math use the current
            ' printer and font.
            LoadPaperSettings()
            TempFileName = My.Computer.FileSystem.GetTempFileName()
            PrintModule.PrintCounter = 0R
            PrintModule.PrintBuffer = ""

            PrintModule.Proportional = False
            ' Here ValidateMargins applies the paper-size limit, so out-of-range boxes get marked
            ' through MarkInvalid, and the scaled margins are refreshed for ComputePages.
            Call ValidateMargins(True)
            Call PrintModule.SortByGroup() 'ORDINA LE VARIABILI PER GRUPPO CANALE NEL NUOVO ARRAY CHE NON SO PERCHE' NON E' IMPLEMENTATO E LO DIMENSIONA CORRETTAMENTE

            Dim iRetVal As Boolean

            iRetVal = False
            Call PrintModule.BuildPrintLines(AppState.CalibrationGlobals.SelectedIndex, iRetVal)

            ' Pagination uses the preview option's state.
            ComputePages(_Option1_0.Checked)
            ' The temp name ends in TMP, so ExportTextFile writes it without any prompt or offer
            ' to open it.
            ExportTextFile(TempFileName)
            PrintReader = New System.IO.StreamReader(TempFileName)
            ' PrintReader must be open on the temp file before the preview starts, since the first
            ' PrintPage event reads from it.
            PrintDocumentVar.DocumentName = "-"

            PrintPreviewDialog1.TransparencyKey = System.Drawing.Color.Empty
            PrintPreviewDialog1.Document = PrintDocumentVar
            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            PrintPreviewDialog1.ShowDialog(My.Forms.MainWindow)
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal
            PrintReader.Close()
            System.IO.File.Delete(TempFileName)
        End Sub

        ''' <summary>
        ''' Each option handler first sets the controls for its mode (here preview: table format and
        ''' order shown, Preview button visible, print button hidden). CheckedChanged also fires for
        ''' the button being unchecked, so the stored option is written only by the button that
        ''' became checked, and only after loading.
        ''' </summary>
        Private Sub OPT1_0_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _Option1_0.CheckedChanged
            tableformat.Visible = True
            order.Visible = True
            Preview.Visible = True
            PrintData.Visible = False
            ColumnsLabel.Visible = False
            If Not IsLoaded Then Exit Sub
            If _Option1_0.Checked Then
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "OutputOption", "0", False)
            End If
        End Sub

        ''' <summary>
        ''' Text export: table and order settings stay visible, and the print button replaces the
        ''' preview button.
        ''' </summary>
        Private Sub OPT1_1_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _Option1_1.CheckedChanged
            tableformat.Visible = True
            order.Visible = True
            PrintData.Visible = True
            Preview.Visible = False
            ColumnsLabel.Visible = True
            If Not IsLoaded Then Exit Sub
            If _Option1_1.Checked Then
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "OutputOption", "1", False)
            End If

        End Sub

        ''' <summary>
        ''' XML export: table format and order are hidden because ExportXml does not use them, and
        ''' the print button runs the XSLT branch of CommandPRN_Click.
        ''' </summary>
        Private Sub OPT1_2_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles _Option1_2.CheckedChanged
            tableformat.Visible = False
            order.Visible = False
            PrintData.Visible = True
            Preview.Visible = False
            ColumnsLabel.Visible = True
            If Not IsLoaded Then Exit Sub
            If _Option1_2.Checked Then
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "OutputOption", "2", False)
            End If
        End Sub

        ''' <summary>
        ''' Clamps the columns box to 80..400 and rewrites it only when it was out of range: "50"
        ''' becomes 80, "1000" becomes 400, and text Val reads as 0 becomes 80. Values in range are
        ''' left as typed.
        ''' </summary>
        Public Sub ValidateColumns()
            Dim columnsnum As Integer = 0
            Try
                columnsnum = CInt(Val(Colonne.Text))
            Catch ex As Exception
                Call SuperDebugPrint(ex.Message)
            End Try
            If columnsnum < 80 Then
                columnsnum = 80
                Colonne.Text = Trim(Str(columnsnum))
            ElseIf columnsnum > 400 Then
                columnsnum = 400
                Colonne.Text = Trim(Str(columnsnum))
            End If
        End Sub

        Private Sub Colonne_LostFocus(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Colonne.LostFocus
            ValidateColumns()
        End Sub

        Private Sub Colonne_ValueChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Colonne.ValueChanged

        End Sub

        ''' <summary>
        ''' Each identifier checkbox change re-applies the rule that at least one identifier stays
        ''' checked.
        ''' </summary>
        Private Sub id_description_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles id_description.CheckedChanged
            EnsureIdSelected()
        End Sub

        Private Sub id_displayid_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles id_displayid.CheckedChanged
            EnsureIdSelected()
        End Sub

        Private Sub id_factoryname_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles id_factoryname.CheckedChanged
            EnsureIdSelected()
        End Sub

        ''' <summary>
        ''' If all three are unchecked, description is re-checked and stored as "1". Checking it
        ''' raises its CheckedChanged again, but that second call finds a box checked and stops.
        ''' </summary>
        Public Sub EnsureIdSelected()
            If id_description.Checked = False And id_displayid.Checked = False And id_factoryname.Checked = False Then
                id_description.Checked = True
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "ID_Description", "1")
            End If
        End Sub

        ''' <summary>
        ''' Chooses the XML export target (ECSX extension), shows it, and saves directory and name
        ''' at once, which CommandPRN_Click reads back for the export.
        ''' </summary>
        Private Sub BrowseXMLFile_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BrowseXMLFile.Click
            Dim dialogTitle As String = "" 'NON-NLS
            dialogTitle = Localization.LanguageStrings.GetText("SAVE_ECSX_TITLE", "STANDARD_SAVE")
            My.Forms.MainWindow.SaveDialog.FileName = ""
            My.Forms.MainWindow.SaveDialog.Title = dialogTitle
            My.Forms.MainWindow.SaveDialog.DefaultExt = "ECSX"
            'NON-NLS
            My.Forms.MainWindow.SaveDialog.InitialDirectory = XmlDirectory
            My.Forms.MainWindow.SaveDialog.Filter = "ECSX (*.ECSX)|*.ECSX"
            'NON-NLS
            My.Forms.MainWindow.SaveDialog.RestoreDirectory = True
            My.Forms.MainWindow.SaveDialog.OverwritePrompt = False 'cancello e riscrivo da capo il file che raccoglie i dati di stampa tabellare
            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            If My.Forms.MainWindow.SaveDialog.ShowDialog(My.Forms.MainWindow) = System.Windows.Forms.DialogResult.OK Then
                nome_file_XML.Text = My.Forms.MainWindow.SaveDialog.FileName
                XmlDirectory = System.IO.Path.GetDirectoryName(My.Forms.MainWindow.SaveDialog.FileName)
                XmlFile = System.IO.Path.GetFileName(My.Forms.MainWindow.SaveDialog.FileName)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLDirectory", XmlDirectory, False)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XMLFile", XmlFile, False)
            End If
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal
        End Sub

        ''' <summary>
        ''' Picks an existing XSLT template with the open dialog. Setting the text box raises its
        ''' TextChanged check, and the directory and name are saved for the XML export.
        ''' </summary>
        Private Sub BrowseXSLTFile_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles BrowseXSLTFile.Click
            Dim dialogTitle As String = "" 'NON-NLS
            dialogTitle = Localization.LanguageStrings.GetText("OPEN_XSLT_TITLE", "STANDARD_OPEN")
            My.Forms.MainWindow.OpenDialog.FileName = ""
            My.Forms.MainWindow.OpenDialog.Title = dialogTitle
            My.Forms.MainWindow.OpenDialog.DefaultExt = "XSLT"
            'NON-NLS
            My.Forms.MainWindow.OpenDialog.InitialDirectory = XsltDirectory
            My.Forms.MainWindow.OpenDialog.Filter = "XSLT (*.XSLT)|*.XSLT"
            'NON-NLS
            My.Forms.MainWindow.OpenDialog.RestoreDirectory = True

            Dim OldVal As Boolean = Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = True
            If My.Forms.MainWindow.OpenDialog.ShowDialog(My.Forms.MainWindow) = System.Windows.Forms.DialogResult.OK Then
                nome_file_XSLT.Text = My.Forms.MainWindow.OpenDialog.FileName
                XsltDirectory = System.IO.Path.GetDirectoryName(My.Forms.MainWindow.OpenDialog.FileName)
                XsltFile = System.IO.Path.GetFileName(My.Forms.MainWindow.OpenDialog.FileName)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTDirectory", XsltDirectory, False)
                CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.ConfigFile, "Printer Setup", "XSLTFile", XsltFile, False)
            End If
            Calibration.Utilities.CalibrationUtilities.IsFileDialogOpen = OldVal
        End Sub

        Private Sub nome_file_XML_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles nome_file_XML.TextChanged

        End Sub


        ''' <summary>
        ''' Colors the template path red when the file does not exist, and the normal window color
        ''' when it does; any exception during the check is also shown as red.
        ''' </summary>
        Private Sub nome_file_XSLT_TextChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles nome_file_XSLT.TextChanged
            Try
                If (System.IO.File.Exists(nome_file_XSLT.Text)) Then
                    nome_file_XSLT.BackColor = System.Drawing.SystemColors.Window
                Else
                    nome_file_XSLT.BackColor = Drawing.Color.Red
                End If
            Catch ex As Exception
                Call SuperDebugPrint(ex.Message)
                nome_file_XSLT.BackColor = Drawing.Color.Red
            End Try
        End Sub
#Enable Warning BC42105 ' Le funzioni non possono restituire Void' Funziona anche senza
#Enable Warning BC42105 ' Le funzioni non possono restituire Void' Funziona anche senza
    End Class
End Namespace
