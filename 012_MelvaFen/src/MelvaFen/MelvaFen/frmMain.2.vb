' Hosts the entry point and the main ribbon window's behaviour for an MDI rich-text editor built
' on DotNetBar. Startup parses command-line switches into SessionState, initializes the session,
' localizes the ribbon, then creates a document through AppCommandNew and may load the file named
' on the command line into it. Translations come from DataSetHolder: Traduci for labels and the
' colour-picker texts, RichiediStringa for tooltips. MDI activation keeps the save commands in
' step with whether a child exists. Closing the form hands shutdown to SessionState.
Imports System.IO
Imports DevComponents.DotNetBar
Imports Ect.Startup

Namespace MelvaFen.MelvaFen
Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.RibbonForm

  <STAThread()> _
    Public Shared Sub Main()
        ' Turns off the glass effect for DotNetBar message boxes before any window is created.
        MessageBoxEx.EnableGlass = False
        ' Registered before the form is built so that every colour-picker string the library
        ' requests from now on goes through OnLocalizeString.
        AddHandler LocalizationKeys.LocalizeString, AddressOf OnLocalizeString
        Application.Run(New frmMain())
    End Sub

  ''' <summary>
  ''' Maps each DotNetBar colour-picker localization key to an entry in the "Interface" section. A
  ''' key is marked handled only when the lookup returns a non-empty string, so an empty lookup or
  ''' an unlisted key leaves the library's default text in place.
  ''' </summary>
  Private Shared Sub OnLocalizeString(ByVal sender As Object, ByVal e As LocalizeEventArgs)
        If e.Key = LocalizationKeys.ColorPickerThemeColorsLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_THEMECOLORS")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerStandardColorsLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_STANDARDCOLORS")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerMoreColorsMenuItem Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_MORECOLORS")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerCaption Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_CAPTION")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogBlueLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGBLUE")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogCancelButton Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGCANCEL")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogColorModelLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGCOLORMODEL")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogCurrentColorLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGCURRENTCOLOR")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogCustomColorsLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGCUSTOMCOLOR")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogGreenLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGGREEN")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogNewColorLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGNEWCOLOR")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogOKButton Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGOK")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogRedLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGRED")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogRgbLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGRGB")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerDialogStandardColorsLabel Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_DIALOGSTANDARDCOLORS")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerTabCustom Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_TABCUSTOM")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        ElseIf e.Key = LocalizationKeys.ColorPickerTabStandard Then
            Dim testo As String = DataSetHolder.Traduci("Interface", "COLORPICKER_TABSTANDARD")
            If testo <> "" Then
                e.LocalizedValue = testo
                e.Handled = True
            End If
        End If
  End Sub

    ''' <summary>
    ''' Pops the edit context menu (cut, copy, paste, select all) up at the cursor.
    ''' Control.MousePosition is in screen coordinates, which is what PopupMenu receives here.
    ''' </summary>
    Public Sub EditContextMenu()
        ' Clears the menu's Displayed state before popping it up again.
        MenuContestualeEdit.Displayed = False
        MenuContestualeEdit.PopupMenu(Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Called from OnFormLoad and on every MDI child activation. Save and Save As are enabled
    ''' exactly when an MDI child exists, and a frmDocument child is also told it became active.
    ''' </summary>
    Private Sub UpdateSaveCommands()
        If (Me.ActiveMdiChild Is Nothing) Then
            Me.AppCommandSave.Enabled = False
            Me.AppCommandSaveAs.Enabled = False
        Else
            Me.AppCommandSave.Enabled = True
            Me.AppCommandSaveAs.Enabled = True

            If TypeOf Me.ActiveMdiChild Is frmDocument Then
                CType(Me.ActiveMdiChild, frmDocument).FormActivated()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pairs with SessionState.InitializeApplication in OnFormLoad.
    ''' </summary>
    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        SessionState.ShutdownApplication()
    End Sub

    Private Sub OnMdiChildActivated(ByVal sender As Object, ByVal e As EventArgs)
        ' Enable or Disable command depending on if MDI child window is present
        UpdateSaveCommands()
        ' Runs after the save commands are updated, on every child activation.
        aggiornaGestionePittura()
    End Sub

    ''' <summary>
    ''' With no file name yet, the user is asked for one. A cancelled dialog or an empty chosen path
    ''' returns without saving. The chosen path is stored on the document, so later saves of the
    ''' same document skip the dialog.
    ''' </summary>
    Friend Sub SaveDocument(ByVal sender As frmDocument)
        If System.String.IsNullOrEmpty(sender.FileName) Then
            If (SaveFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK) OrElse String.IsNullOrEmpty(SaveFileDialog1.FileName) Then
                Return
            End If

            sender.FileName = SaveFileDialog1.FileName
        End If

        If Not String.IsNullOrEmpty(sender.FileName) Then
            sender.SaveFile()
        End If
    End Sub

    ''' <summary>
    ''' Acts only for the button named "bTabColor" and expects a ColorPicker as the first control in
    ''' its popup container.
    ''' </summary>
    Private Sub OnTabColorSelected(ByVal sender As Object, ByVal e As EventArgs)
        Dim popupItem As ButtonItem = TryCast(sender, ButtonItem)
        If popupItem.Name = "bTabColor" Then
            ' Handle only tab color here
            Dim picker As ColorPicker = TryCast(popupItem.PopupContainerControl.Controls(0), ColorPicker)
            ' Color.Empty leaves the tab colours unchanged, but the popup is still collapsed
            ' below.
            If picker.SelectedColor <> Color.Empty Then
                ' The tab background becomes a two-colour pair: a much lighter tint of the picked
                ' colour and then the picked colour itself.
                ribbonTabGroups.ColorScheme.TabBackground = ControlPaint.LightLight(picker.SelectedColor)
                ribbonTabGroups.ColorScheme.TabBackground2 = picker.SelectedColor
                ribbonTabGroups.Refresh()
            End If
            ' Collapses the parent item so the popup closes after a choice.
            popupItem.Parent.Expanded = False
        End If
    End Sub


    ''' <summary>
    ''' The order matters: switches are parsed first, so SessionState flags and the file path are
    ''' set before this method reads them further down.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs)

        EsaminaCommandLine()

        SessionState.InitializeApplication()

        ' Runs after session initialization and before the QAT items are added and the first
        ' document is created.
        TraduzioneInterfaccia()

        Me.ribbonControl1.QatFrequentCommands.Add(Me.qatItem1)
        Me.ribbonControl1.QatFrequentCommands.Add(Me.qatItem2)
        Me.ribbonControl1.QatFrequentCommands.Add(Me.qatItem3)
        Me.ribbonControl1.QatFrequentCommands.Add(Me.qatItem4)

        ' No document exists yet, so this leaves Save and Save As disabled until a child is
        ' active.
        UpdateSaveCommands()

        ' Launch default file if specified in command line
        AppCommandNew.Execute()
        ' Relies on AppCommandNew having made a frmDocument the active MDI child; if not, the
        ' whole block is skipped.
        Dim doc As frmDocument = TryCast(Me.ActiveMdiChild, frmDocument)
        If doc IsNot Nothing Then
            ' The file is loaded only when /SLAVEMODE was given and the path points at an existing
            ' file. With "And", File.Exists is evaluated even when the flag is off.
            If SessionState.IsSaveEnabled And File.Exists(SessionState.ProductName) Then
                ' /HIDDENNAME blanks the caption. Otherwise the caption is the file name without
                ' its extension, e.g. "C:\docs\report.rtf" gives "report".
                If SessionState.IsPrintEnabled Then
                    doc.Text = ""
                Else
                    doc.Text = Path.GetFileNameWithoutExtension(SessionState.ProductName)
                End If
                doc.MdiParent = Me


                doc.Show()

                doc.OpenFile(SessionState.ProductName)
            Else
                doc.Text = ""
            End If

            ' Cleared after any load, so a freshly opened or blank document starts out unmodified.
            doc.DocumentChanged = False
            ' Brings the selection-dependent commands in line with the new document.
            doc.UpdateSelectionCommandsState()
        End If

        pulseButton.Pulse(11)

        ' Removes the main window's minimize button.
        Me.MinimizeBox = False

    End Sub

    ''' <summary>
    ''' Assigns localized tooltips first and then button, bar, tab and context-menu captions. It can
    ''' be called again to re-apply the current translations.
    ''' </summary>
    Public Sub TraduzioneInterfaccia()

        Dim tmpString As String()

        'Caricamento parametri gestione toolTip
        tmpString = DataSetHolder.RichiediStringa("buttonFind")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonFind, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonAlignLeft")
        ' The control is buttonAlignLeft1, but its lookup key is "buttonAlignLeft".
        FloatingTaskHelpProvider.SetSuperTooltip(buttonAlignLeft1, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonAlignCenter")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonAlignCenter, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonAlignRight")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonAlignRight, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonNumberedList")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonNumberedList, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonBulletedList")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonBulletedList, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("comboFont")
        FloatingTaskHelpProvider.SetSuperTooltip(comboFont, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("comboFontSize")
        FloatingTaskHelpProvider.SetSuperTooltip(comboFontSize, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonFontBold")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonFontBold, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonFontItalic")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonFontItalic, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonFontUnderline")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonFontUnderline, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonFontStrike")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonFontStrike, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonTextForeColor")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonTextForeColor, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonTextBackColor")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonTextBackColor, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonPaste")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonPaste, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonCut")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonCut, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))
        tmpString = DataSetHolder.RichiediStringa("buttonCopy")
        FloatingTaskHelpProvider.SetSuperTooltip(buttonCopy, New SuperTooltipInfo(tmpString(0), tmpString(1), tmpString(2), Nothing, Nothing, CType(17, eTooltipColor)))

        ' Unlike OnLocalizeString, these captions take the lookup result as is, even when it is
        ' empty.
        buttonAlignLeft1.Text = DataSetHolder.Traduci("Interface", "buttonAlignLeft")
        buttonAlignCenter.Text = DataSetHolder.Traduci("Interface", "buttonAlignCenter")
        buttonAlignRight.Text = DataSetHolder.Traduci("Interface", "buttonAlignRight")
        ribbonBar2.Text = DataSetHolder.Traduci("Interface", "ribbonBar2")
        ribbonBar3.Text = DataSetHolder.Traduci("Interface", "ribbonBar3")
        ribbonBar4.Text = DataSetHolder.Traduci("Interface", "ribbonBar4")
        buttonFontBold.Text = DataSetHolder.Traduci("Interface", "buttonFontBold")
        buttonFontItalic.Text = DataSetHolder.Traduci("Interface", "buttonFontItalic")
        buttonFontUnderline.Text = DataSetHolder.Traduci("Interface", "buttonFontUnderline")
        buttonFontStrike.Text = DataSetHolder.Traduci("Interface", "buttonFontStrike")
        buttonTextForeColor.Text = DataSetHolder.Traduci("Interface", "buttonTextForeColor")
        buttonTextBackColor.Text = DataSetHolder.Traduci("Interface", "buttonTextBackColor")
        ribbonBar1.Text = DataSetHolder.Traduci("Interface", "ribbonBar1")
        buttonPaste.Text = DataSetHolder.Traduci("Interface", "buttonPaste")
        buttonCut.Text = DataSetHolder.Traduci("Interface", "buttonCut")
        buttonCopy.Text = DataSetHolder.Traduci("Interface", "buttonCopy")
        ' The context-menu items use the "b"-prefixed keys rather than the ribbon button keys.
        MenuContestualeCut.Text = DataSetHolder.Traduci("Interface", "bCut")
        MenuContestualeCopy.Text = DataSetHolder.Traduci("Interface", "bCopy")
        MenuContestualePaste.Text = DataSetHolder.Traduci("Interface", "bPaste")
        MenuContestualeSelectAll.Text = DataSetHolder.Traduci("Interface", "bSelectAll")
        ribbonTabItem1.Text = DataSetHolder.Traduci("Interface", "ribbonTabItem1")
        buttonNew.Text = DataSetHolder.Traduci("Interface", "buttonNew")
        buttonOpen.Text = DataSetHolder.Traduci("Interface", "buttonOpen")
        buttonSaveAs.Text = DataSetHolder.Traduci("Interface", "buttonSaveAs")
        buttonSave.Text = DataSetHolder.Traduci("Interface", "buttonSave")
        buttonUndo.Text = DataSetHolder.Traduci("Interface", "buttonUndo")
        buttonRedo.Text = DataSetHolder.Traduci("Interface", "buttonRedo")
        aboutBox.Text = DataSetHolder.Traduci("Interface", "aboutBox")
        buttonFind.Text = DataSetHolder.Traduci("Interface", "buttonFind")
    End Sub

    Private Sub OnAboutBoxClosed(ByVal sender As Object, ByVal e As EventArgs)
        CloseAboutBox()
    End Sub

    ''' <summary>
    ''' Index 0 of GetCommandLineArgs is the program path, so scanning starts at 1; with no
    ''' arguments, the loop body never runs. Switches match after trimming and upper-casing, so
    ''' "/slavemode " is accepted.
    ''' </summary>
    Public Sub EsaminaCommandLine()
        Dim argomenti() As String
        Dim cont As Integer
        Dim ChiaveCommand As String
        argomenti = System.Environment.GetCommandLineArgs()
        For cont = 1 To argomenti.Length - 1
            ChiaveCommand = argomenti(cont)
            Select Case ChiaveCommand.Trim.ToUpper
                ' Each switch sets exactly one SessionState flag as written here, e.g. /HIDESAVE
                ' sets IsAboutShown and /HIDDENNAME sets IsPrintEnabled.
                Case "/HIDESAVE"
                    SessionState.IsAboutShown = True
                Case "/ALLOWSSAVEAS"
                    SessionState.IsStartupComplete = True
                Case "/SLAVEMODE"
                    SessionState.IsSaveEnabled = True
                Case "/HIDDENNAME"
                    SessionState.IsPrintEnabled = True
                ' Any argument that is not a switch becomes the path, and later ones overwrite
                ' earlier ones. Doubled backslashes are collapsed, e.g. "C:\\docs\\a.rtf" becomes
                ' "C:\docs\a.rtf".
                Case Else
                    SessionState.ProductName = ChiaveCommand.Replace("\\", "\")
            End Select
        Next

    End Sub


    ''' <summary>
    ''' Closes, disposes and clears _balloonSearch. Because the field is set to Nothing, repeated
    ''' calls, such as from OnAboutBoxClosed, do nothing.
    ''' </summary>
    Private Sub CloseAboutBox()
        If _balloonSearch IsNot Nothing Then
            _balloonSearch.Close()
            _balloonSearch.Dispose()
            _balloonSearch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when the active child is not a frmDocument.
    ''' </summary>
    Public Sub SearchActiveDocument(ByVal text As String)
        Dim doc As frmDocument = TryCast(Me.ActiveMdiChild, frmDocument)
        If doc IsNot Nothing Then
            ' The search text travels on buttonFind's CommandParameter, and buttonFind is then
            ' passed to the document's find command as its argument.
            Me.buttonFind.CommandParameter = (text)
            doc.CommandFind.Execute(Me.buttonFind)
        End If
    End Sub

    ''' <summary>
    ''' Empty handler; any event wired to it has no effect.
    ''' </summary>
    Private Sub OnNoAction(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
End Class
End Namespace
