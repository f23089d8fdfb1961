' Keeps the main window's menu and each open calibration editor's menu in step with the loaded
' calibrations and the current language. UpdateMainMenuState and UpdateCalibrationMenus both read
' the shared CalibrationGlobals.Calibrations array and the count of loaded editor windows to set
' visibility and enabled state. UpdateCalibrationMenus handles each non-reference entry whose form
' is loaded and calls UpdateReferenceMenus and UpdateReferenceLabel for it. ChangeLanguage sets
' the shared language fields, relabels the main menu and every loaded editor menu, and then runs
' both update routines so that visibility and label text match the new language.
Imports AppState

Namespace MainMenuUi
Module MainMenuManager
    '-------------------------------------------------------------------
    Public Sub UpdateMainMenuState()

        Dim numero_processi As Integer
        Dim settings_enabled As Boolean

        ' The window count decides whether the new-map items appear. They are shown only while
        ' fewer than two editor windows are loaded.
        numero_processi = ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows()


        Call FeatureAccess.CursorManager.ResetEnableOptions(False)

        With My.Forms.MainWindow
            ' Settings start enabled and are switched off at the first non-reference entry whose
            ' form is loaded and whose calibration is loaded. For example, if entry 1 has
            ' FormLoaded and CalibrazioneCaricata both True, the loop exits there and settings are
            ' disabled.
            settings_enabled = True

            ' The loop runs from 0 through UBound inclusive, so every slot of the array is
            ' examined. Reference-type entries never affect the result.
            For i = 0 To CShort(UBound(CalibrationGlobals.Calibrations))
                If (CalibrationGlobals.Calibrations(i).ReferenceCalibrationType = False) Then
                    If (CalibrationGlobals.Calibrations(i).FormLoaded = True) Then
                        If (CalibrationGlobals.Calibrations(i).CalibrazioneCaricata = True) Then
                            settings_enabled = False
                            Exit For
                        End If
                    End If
                End If
            Next

            .settingsmenu.Enabled = settings_enabled
            .mapmanagermenu2.Visible = True

            ' With one loaded window, 1 < 2 and the item is shown. With two windows it is hidden,
            ' and the separator below follows the same rule.
            .Newmapenginemenu2.Visible = (numero_processi < 2)

            ' Setup and learn entries also need a nonzero count. VB's And evaluates both sides
            ' here, which is harmless because both are plain Boolean tests.
            .newmapsetupmenu2.Visible = ((CalibrationGlobals.NewMapSetupCount <> 0) And (numero_processi < 2))
            .newmaplearnmenu2.Visible = ((CalibrationGlobals.NewMapLearnCount <> 0) And (numero_processi < 2))
            .DeletemapSeparator2.Visible = (numero_processi < 2)
            .aboutmenu2.Visible = True
        End With
        '------------
    End Sub
    '-------------------------------------------------------------------
    Public Sub SetMenuTooltip(ByVal formname As String, ByVal button As DevComponents.DotNetBar.ButtonItem, ByVal suffix_tooltip As String)
        ' Text is looked up by form name, current LanguageCode and the button's Tag. "&" is
        ' removed so mnemonic markers do not appear in the tooltip, and then the caller's suffix
        ' is appended.
        button.Tooltip = Replace(CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, formname, LanguageCode, button.Tag, ""), "&", "") & suffix_tooltip
    End Sub
    '-------------------------------------------------------------------
    Public Sub SetMenuText(ByVal formname As String, ByVal button As DevComponents.DotNetBar.ButtonItem)
        button.Text = Replace(CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, formname, LanguageCode, button.Tag, ""), "&", "")
    End Sub
    '-------------------------------------------------------------------
    Public Sub LocalizeDropDownButton(ByVal formname As String, ByVal button As System.Windows.Forms.ToolStripDropDownButton)
        ' Unlike the ButtonItem helpers, the ToolStrip helpers keep any "&", which WinForms
        ' ToolStrip items treat as a mnemonic marker.
        button.Text = CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, formname, LanguageCode, button.Tag, "")
    End Sub
    '-------------------------------------------------------------------
    Public Sub LocalizeMenuItem(ByVal formname As String, ByVal button As System.Windows.Forms.ToolStripMenuItem)
        button.Text = CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, formname, LanguageCode, button.Tag, "")
    End Sub
    '-------------------------------------------------------------------
    Public Sub LocalizeToolButton(ByVal formname As String, ByVal button As System.Windows.Forms.ToolStripButton)
        button.Text = CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, formname, LanguageCode, button.Tag, "")
    End Sub
    '-------------------------------------------------------------------
    Public Sub ChangeLanguage(ByVal numerolingua As Integer)
        Dim lingua_precedente As String = LanguageCode

        ' LanguageId 0 sets LanguageMode to 1, and any other id sets it to 0.
        LanguageId = numerolingua
        If (LanguageId = 0) Then
            LanguageMode = 1
        Else
            LanguageMode = 0
        End If

        ' Str puts a leading space before non-negative numbers and Trim removes it, so id 2 gives
        ' "L2". Every lookup below depends on this code.
        LanguageCode = "L" & Trim(Str(LanguageId))

        ' Main-menu items are relabeled through the Tag-based lookups, then their visibility is
        ' recomputed. After that, the rest of the main window's text is reloaded for the new code.
        Call LocalizeMainMenu()

        Call UpdateMainMenuState()
        Call CalneZa.EvneZa.Carico_lingua_form(CalibrationEditor.ApplicationModule.SettingsDataSet, LanguageCode, My.Forms.MainWindow, My.Forms.MainWindow.Name, False)
        Call CalibrationEditor.ApplicationModule.UpdateStatusBarUser()

        ' Only loaded, non-reference editors are relabeled, which matches the set that
        ' UpdateCalibrationMenus later refreshes.
        For I = 0 To UBound(CalibrationGlobals.Calibrations)
            If (CalibrationGlobals.Calibrations(I).ReferenceCalibrationType = False) Then
                If (CalibrationGlobals.Calibrations(I).FormLoaded = True) Then
                    Call LocalizeCalibrationMenu(I)
                    Call CalneZa.EvneZa.Carico_lingua_form(CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationGlobals.LanguageCode, CalibrationGlobals.CalibrationMenus(I), CalibrationGlobals.CalibrationMenus(I).Name, False)
                End If
            End If
        Next
        ' This runs after relabeling so that the reference label, which UpdateReferenceLabel
        ' builds from localized strings, is rewritten in the new language together with the menu
        ' states.
        Call UpdateCalibrationMenus()

    End Sub
    '-------------------------------------------------------------------
    Public Sub UpdateReferenceLabel(ByVal indice_ui As Integer)

        ' When a reference is loaded, the label names its file. Otherwise it shows a fixed
        ' localized message that takes no parameters.
        If (CalibrationGlobals.Calibrations(indice_ui).ReferenceCalibrationLoaded = True) Then
            ' ReferenceCalibrationIndex points into the same Calibrations array. GetFileName drops
            ' the directory, so only the name is passed as the single format parameter.
            Dim parametri() As String = {System.IO.Path.GetFileName(CalibrationGlobals.Calibrations(CalibrationGlobals.Calibrations(indice_ui).ReferenceCalibrationIndex).file_tabella)}
            CalibrationMenus(indice_ui).InfoStatusStrip_ReferenceCalibrationLabel.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "REFERENCE_FILE", parametri)
        Else
            CalibrationMenus(indice_ui).InfoStatusStrip_ReferenceCalibrationLabel.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "REFERENCE_LASTCONFIRMEDSTEP", Nothing)
        End If
    End Sub
    '-------------------------------------------------------------------
    Public Sub UpdateCalibrationMenus()
        Dim numero_processi As Integer

        numero_processi = ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows()

        Call FeatureAccess.CursorManager.ResetEnableOptions(False)

        ' The same entry filter as ChangeLanguage applies: reference-type entries and entries
        ' without a loaded form are left untouched.
        For I = 0 To UBound(CalibrationGlobals.Calibrations)
            If (CalibrationGlobals.Calibrations(I).ReferenceCalibrationType = False) Then
                If (CalibrationGlobals.Calibrations(I).FormLoaded = True) Then
                    ' Reference-menu visibility is set first. The enabled state of the same items
                    ' is set further down in this block.
                    Call UpdateReferenceMenus(I)

                    With CalibrationGlobals.CalibrationMenus(I)
                        .savemenu_Separator.Visible = CalibrationGlobals.Calibrations(I).CalibrazioneCaricata
                        ' Save is hidden when TabelType is 1, even with a calibration loaded,
                        ' while Save As stays visible whenever a calibration is loaded.
                        .Savetofilemenu2.Visible = ((CalibrationGlobals.Calibrations(I).CalibrazioneCaricata) And (CalibrationGlobals.Calibrations(I).BasicCalibrationInfo.TabelType <> 1))
                        .Savetofileasmenu2.Visible = CalibrationGlobals.Calibrations(I).CalibrazioneCaricata

                        ' Export is shown only when it holds at least one sub-item, so an empty
                        ' drop-down is never offered.
                        .exportmenu.Visible = (.exportmenu.DropDownItems.Count > 0)

                        ' Load and unload are always in opposite enabled states, driven by the
                        ' single ReferenceCalibrationLoaded flag.
                        .loadreferencecalibrationmenu.Enabled = Not (CalibrationGlobals.Calibrations(I).ReferenceCalibrationLoaded)
                        .unloadreferencecalibrationmenu.Enabled = CalibrationGlobals.Calibrations(I).ReferenceCalibrationLoaded

                        .printmenu_Separator.Visible = CalibrationGlobals.Calibrations(I).CalibrazioneCaricata
                        .Printmenu2.Visible = CalibrationGlobals.Calibrations(I).CalibrazioneCaricata

                        ' Close and its separator are shown for every loaded editor, whether or
                        ' not a calibration is loaded.
                        .closemenu_Separator.Visible = True
                        .Closemenu2.Visible = True

                        Call UpdateReferenceLabel(I)
                    End With
                End If
            End If
        Next

    End Sub
    '-------------------------------------------------------------------
    Public Sub LocalizeMainMenu()
        ' Every lookup in this module, including those for the per-editor menus, uses
        ' "frmMainMenu" as its form name, so all menu text lives under that one form key.
        Call LocalizeToolButton("frmMainMenu", My.Forms.MainWindow.aboutmenu2)
        Call LocalizeToolButton("frmMainMenu", My.Forms.MainWindow.settingsmenu)

        Call LocalizeDropDownButton("frmMainMenu", My.Forms.MainWindow.mapmanagermenu2)

        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.Newmapenginemenu2)
        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.newmapsetupmenu2)
        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.newmaplearnmenu2)
        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.deletemapmenu2)

        Call LocalizeDropDownButton("frmMainMenu", My.Forms.MainWindow.viewmenu2)
        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.viewoptionsmenu2)
        Call LocalizeMenuItem("frmMainMenu", My.Forms.MainWindow.alternatetreearrayviewmenu2)


    End Sub
    '-------------------------------------------------------------------
    Public Sub LocalizeCalibrationMenu(ByVal indice_ui As Integer)
        ' The caller must pass the index of an editor whose CalibrationMenus entry exists.
        ' ChangeLanguage ensures this by only calling for entries with a loaded form.
        Call LocalizeDropDownButton("frmMainMenu", CalibrationMenus(indice_ui).filemenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).newmenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).loadfromfilemenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Reloadmenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Savetofilemenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Savetofileasmenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).exportmenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).importmenu)

        ' The search-key option items are localized like the other file-menu entries.
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).ECSX_UseFactoryNameAsSearchKeyMenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).ECSX_UseDisplayIdentifierAsSearchKeyMenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).CDFX_UseFactoryNameAsSearchKeyMenu)


        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).loadreferencecalibrationmenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).unloadreferencecalibrationmenu)

        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Printersetupmenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Printmenu2)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Closemenu2)

        Call LocalizeDropDownButton("frmMainMenu", CalibrationMenus(indice_ui).modificamenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).copiasolovalorimenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).incollasolovalorimenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).copiatuttomenu)
        Call LocalizeMenuItem("frmMainMenu", CalibrationMenus(indice_ui).Clonemenu2)

        Call LocalizeToolButton("frmMainMenu", CalibrationMenus(indice_ui).FixArrays)


    End Sub
    '-------------------------------------------------------------------
    Public Sub UpdateReferenceMenus(ByVal indice_ui As Integer)
        ' The reference items need a loaded calibration and exactly one loaded editor window. With
        ' two windows open they are hidden in every editor. The count is taken again on each call,
        ' once per entry in UpdateCalibrationMenus.
        Dim enable_menu = (CalibrationGlobals.Calibrations(indice_ui).CalibrazioneCaricata) And (ApplicationState.CalibrationWindowModule.CountLoadedEditorWindows() = 1)
        Dim object_index As Integer


        If (enable_menu = True) Then
            object_index = CalibrationGlobals.Calibrations(indice_ui).indice_oggetto
            ' The vector-dimension check runs only when the object index is above zero. An index
            ' of 0 or below leaves the result decided by the first test alone.
            If (object_index > 0) Then
                If (App.Calibration.CalibrationGridHelper.AreVectorDimensionsValid(indice_ui, object_index) = False) Then
                    enable_menu = False
                End If
            End If
        End If

        ' The separator and both reference items always share one visibility value.
        ' UpdateCalibrationMenus sets the enabled state separately, so a hidden item may still be
        ' marked enabled.
        With CalibrationMenus(indice_ui)
            .loadreferencecalibrationmenu_separator.Visible = enable_menu
            .loadreferencecalibrationmenu.Visible = enable_menu
            .unloadreferencecalibrationmenu.Visible = enable_menu
        End With


    End Sub

End Module
End Namespace
