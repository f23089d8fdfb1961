' Sets up the log settings window when it loads, saves those settings on OK and closes it on
' Escape. The load handler reads the current log mode and uses it to decide three things: which
' option groups and layout rows are shown, the window height and icon, and the settings table that
' is later read for the stored output directory. It then builds a list of autocomplete suggestions
' from the device names of cached updatable controls. Finally it resolves the log directory into
' _logDirectory and shows it in the form.
Imports System.IO
Imports TalvaLor
Imports CalneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.EvneZa
Imports CalneZa.BriraLix
Imports DevComponents.DotNetBar
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class frmLog
    Inherits System.Windows.Forms.Form

    Private Sub LoadLogForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Carica lingua
        Carico_lingua_form(AppContext.AppContext.LanguageData, OperatorName, Me, "frmLog", True)
        Call ATTIVA_CFG_LOG()

        Dim cn_table As String = ""
        ' cn_table is used at the end of this handler as the table from which the stored
        ' "Directory" setting is read.
        Select Case _currentLog.MYLOGMODE

            ' GENERAL and ONE share one layout: every group is visible and rows 1 to 4 size to
            ' their content, so the height is the layout height plus 50.
            Case LogModeEnum.GENERAL, LogModeEnum.ONE
                LogService.ABILITA_CFG_LOG = True
                MarkerGroup.Visible = True
                ActivationGroup.Visible = True
                WriteSpeedGroup.Visible = True
                AutoSaveIntervalLyoutPanel.Visible = True
                StopAndRestartLayout.Visible = True
                MainLayout.RowStyles(1).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(2).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(3).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(4).SizeType = SizeType.AutoSize
                cn_table = "Log"
                Me.Icon = My.Resources.crono
                TargetHeight = MainLayout.Height + 50
                Me.Height = TargetHeight
            ' Differs from GENERAL only in that the marker group is hidden and the settings come
            ' from "BackGroundLog".
            Case LogModeEnum.FIXEDAREA
                LogService.ABILITA_CFG_LOG = True
                MarkerGroup.Visible = False
                ActivationGroup.Visible = True
                WriteSpeedGroup.Visible = True
                AutoSaveIntervalLyoutPanel.Visible = True
                StopAndRestartLayout.Visible = True
                MainLayout.RowStyles(1).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(2).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(3).SizeType = SizeType.AutoSize
                MainLayout.RowStyles(4).SizeType = SizeType.AutoSize
                cn_table = "BackGroundLog"
                Me.Icon = My.Resources.crono
                TargetHeight = MainLayout.Height + 50
                Me.Height = TargetHeight
            ' Any other mode hides the groups and collapses rows 1 to 4 to zero height. It also
            ' takes the group heights off the window height; for example, a layout of 400 with
            ' groups of 60, 80 and 50 gives 450 - 190 = 260.
            Case Else

                LogService.ABILITA_CFG_LOG = False
                MarkerGroup.Visible = False
                ActivationGroup.Visible = False
                WriteSpeedGroup.Visible = False
                AutoSaveIntervalLyoutPanel.Visible = False
                StopAndRestartLayout.Visible = False
                MainLayout.RowStyles(1).SizeType = SizeType.Absolute
                MainLayout.RowStyles(1).Height = 0.0F
                MainLayout.RowStyles(2).SizeType = SizeType.Absolute
                MainLayout.RowStyles(2).Height = 0.0F
                MainLayout.RowStyles(3).SizeType = SizeType.Absolute
                MainLayout.RowStyles(3).Height = 0.0F
                MainLayout.RowStyles(4).SizeType = SizeType.Absolute
                MainLayout.RowStyles(4).Height = 0.0F
                cn_table = "ManualLog"
                Me.Icon = My.Resources.fotogrammi
                TargetHeight = MainLayout.Height + 50
                TargetHeight -= MarkerGroup.Height
                TargetHeight -= ActivationGroup.Height
                TargetHeight -= WriteSpeedGroup.Height
                Me.Height = TargetHeight

        End Select

        ' prepares form for autocomplete insertion
        Dim NomiDeviceDellaSchermataCorrente As New List(Of String)
        ' Gathers one upper-cased, de-duplicated name from every updatable control that has a
        ' non-blank path, so "C:\data\pump1.db" becomes "PUMP1".
        For Each SccreenIndex In ControlCache.Values
            For Each CTRL_Index In SccreenIndex.Values
                If CTRL_Index.CtrlAggiornabile Then
                    If Trim(CTRL_Index.DbMisCompleto_get) <> "" Then
                        ' A path that ends in a separator, such as "C:\data\", has an empty file
                        ' name, so it adds no entry.
                        If Path.GetFileNameWithoutExtension(CTRL_Index.DbMisCompleto_get) <> "" Then

                            Dim NomeDi_device As String = Path.GetFileNameWithoutExtension(CTRL_Index.DbMisCompleto_get).ToUpper
                            If Not NomiDeviceDellaSchermataCorrente.Contains(NomeDi_device) Then
                                NomiDeviceDellaSchermataCorrente.Add(NomeDi_device)
                            End If
                        End If
                    End If
                End If
            Next
        Next

        ' Clearing first keeps suggestions from piling up if the form is loaded again.
        ConditionTextBox.AutoCompleteCustomSource.Clear()
        ConditionResultTextBoxAlternativeInterval.AutoCompleteCustomSource.Clear()

        ' Each suggestion reads "{ NAME , [phrase] }", and both condition boxes get the same list.
        For Each NomeDelDevice In NomiDeviceDellaSchermataCorrente
            ConditionTextBox.AutoCompleteCustomSource.Add("{ " & NomeDelDevice & " , [" & AppContext.AppContext.LoadPhrase("frmLog", "SUGGESTEDCHANNEL", Nothing) & "] }")
            ConditionResultTextBoxAlternativeInterval.AutoCompleteCustomSource.Add("{ " & NomeDelDevice & " , [" & AppContext.AppContext.LoadPhrase("frmLog", "SUGGESTEDCHANNEL", Nothing) & "] }")
        Next
        ConditionTextBox.AutoCompleteMode = Windows.Forms.AutoCompleteMode.Suggest
        ConditionResultTextBoxAlternativeInterval.AutoCompleteMode = Windows.Forms.AutoCompleteMode.Suggest

        ' SETTA ORIGINE AUTOCOMPLETE COME UNA LISTA 
        ConditionTextBox.AutoCompleteSource = AutoCompleteSource.CustomSource
        ConditionResultTextBoxAlternativeInterval.AutoCompleteSource = AutoCompleteSource.CustomSource

        AbilitaDisabilitaTriggermode()
        AbilitaDisabilitaAlternateInteval()

        'Using tooltip in sw
        HintToolTip().SetToolTip(ConditionTextBox, AppContext.AppContext.LoadPhrase("ToolTip", "LOGTRIGGERCONDITION", Nothing))
        HintToolTip().SetToolTip(ConditionTextBoxAlternativeInterval, AppContext.AppContext.LoadPhrase("ToolTip", "ALTERNATIVEINTERVALTRIGGERCONDITION", Nothing))

        Dim result As String = ""
        ' This is the default directory, for example "...\USER\DEV1.USR" for the device DEV1. It
        ' is kept even if it does not exist.
        Dim Dir_Path As String = GET_Directory_Data_ECT("") & "\USER\" & ClientHelpers.ClientUtilityModule.LastDeviceName & ".USR"

        result = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, cn_table, "Directory", False)
        ' The stored directory replaces the default only when it names a folder that exists now.
        If IO.Directory.Exists(result) Then
            Dir_Path = result
        End If

        ' The resolved directory is stored in the field so that other members of the form can use
        ' it.
        _logDirectory = Dir_Path
        RinfrescaOutputdirectoryValue(_logDirectory)

        MarkerColorPreview.BackColor = GetNETColorFromInt(LogService.LOG_Marker_color)


        ' When this returns True, the settings are saved at once with the values the form has just
        ' shown, without waiting for OK.
        If GetFreezeRayStatus() Then
            SaveLogSettings()
        End If


    End Sub

    Public Sub RinfrescaOutputdirectoryValue(ByVal PercorsoDefault As String)

        ' This only changes the displayed text: "C:\X" is shown as "C:\X\LOG...*", and
        ' _logDirectory is not touched.
        OutputDirectoryValue.Text = PercorsoDefault & "\LOG...*"

    End Sub

    ''' <summary>
    ''' The form gets Escape while a child control has focus only if KeyPreview is set. Other keys
    ''' are ignored.
    ''' </summary>
    Private Sub HandleEscapeKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim key = e.KeyCode
        Select Case key
            Case Keys.Escape

                Me.Close()

            Case Else

        End Select


    End Sub

    ''' <summary>
    ''' Saves the settings but leaves the window open; only Escape closes it here.
    ''' </summary>
    Private Sub HandleRefreshClick(sender As Object, e As EventArgs) Handles OK_Button.Click

        SaveLogSettings()

    End Sub

End Class
End Namespace
