' Adjusts the properties form to the selected item. On load it enlarges fonts to the zoom size and
' builds the window caption from the active window's device name. It also toggles read-only state
' and red warning colours on fixed rows of the LED, scaling and correction grids. The cell-writing
' grid methods all index cells through the shared column field, so it must hold the item's column
' before they run. VerificaAttivazioneCampiLedInBaseAtipoDiconfronto and
' GetConversionTypeAndSetFormatProperties both read the conversion choice in scaling row 10.
' Pialla disposes the edited controls and then clears the form's flags through ResetVariabili.
Imports System.Windows.Forms
Imports TalvaLor
Imports CalneZa
Imports MelriZaCommon
Imports PropertiesPanel
Imports App.DeviceStatus
Imports PotentiometerCalibration
Imports CalibrationData

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm


#Region "Variables"


    ''' <summary>
    ''' Column index used by every method here that reads or writes grid cells, so it picks the
    ''' current item's cell in the LED, scaling and correction grids alike; as a Byte it can only
    ''' address columns 0 to 255.
    ''' </summary>
    Dim column As Byte
    ''' <summary>
    ''' Grid whose rows 12 and 13 are filled by
    ''' RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione; while it is Nothing,
    ''' EnabledRow returns False and both rows are skipped.
    ''' </summary>
    Dim tGriDDBs As CalneZa.DBDataGridView
    Private Sub HandleFormLoad(b As Object, e As EventArgs) Handles Me.Load
        Dim fsize As Single
        Dim controllo As System.Type
        ' Target size for the current zoom; fonts below it are raised to it, larger ones are kept.
        fsize = GetCustomFontSize(MelriZaCommonModule.ZoomFactor)
        Dim Col As Windows.Forms.Control
        Dim ColForm As New ControlsCollection(Me)
        ' Walks the controls gathered by ControlsCollection, and only those whose type exposes a
        ' Font property are considered.
        For Each Col In ColForm.Controls
            controllo = Col.GetType
            If controllo.GetProperty("Font") IsNot Nothing Then
                ' Example: with fsize 10 a control at 8.25 pt is rebuilt at 10 pt in the same
                ' family, while one at 12 pt keeps its font; the rebuilt font uses the default
                ' style, so bold or italic is not carried over.
                If fsize > Col.Font.Size Then
                    Col.Font = New Font(Col.Font.FontFamily, fsize)
                End If
            End If
        Next
        ColForm = Nothing

        ' Sets the caption from the current selection, then loads both button captions from the
        ' frmProp section of the phrase table, trimming surrounding spaces.
        SetFormTitleBasedOnSelectedControlSituation()
        apply_command.Text = Trim(AppContext.AppContext.LoadPhrase("frmProp", "APPLY_COMMAND", Nothing))
        exit_Command.Text = Trim(AppContext.AppContext.LoadPhrase("frmProp", "EXIT_COMMAND", Nothing))
    End Sub

    ''' <summary>
    ''' Caption is the active window's device name, a colon and two spaces, then the active
    ''' control's custom title; that title is used only when exactly one item is selected, otherwise
    ''' the part after the colon stays empty. With no active control the caption is left as it is.
    ''' </summary>
    Public Sub SetFormTitleBasedOnSelectedControlSituation()
        Dim title As String = ""
        If FormController.ActiveControl IsNot Nothing Then
            If MelriZaCommonModule.ItemControllers(FormController.ActiveControl.windowindex).CountSelected() = 1 Then

                title = FormController.ActiveControl.CustomTitle
            End If
        Else
            Exit Sub
        End If


        Dim frmtitle As String = ""
        ' A missing controller table or a negative active window index also leaves the caption
        ' unchanged; an index past the end of the name array instead sets an empty caption.
        If MelriZaCommonModule.ItemControllers IsNot Nothing Then
            If Not (CalibrationTools.GetActiveWindowIndex() < 0) Then
                If MelriZaCommonModule.nomeapparato.Length > CalibrationTools.GetActiveWindowIndex() Then
                    ' Example: names {"A","B"}, active index 1 and one selected item titled "Pump"
                    ' give "B:  Pump".
                    frmtitle = MelriZaCommonModule.nomeapparato(CalibrationTools.GetActiveWindowIndex()) & ":  " & title
                End If

            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
        ' Assigns only when the text differs, so repeated calls from the polling handler don't
        ' rewrite an identical caption.
        If Me.Text <> frmtitle Then
            Me.Text = frmtitle
        End If
    End Sub



    ''' <summary>
    ''' Disposes the active control and the cloned control when present, then returns the form flags
    ''' and Apply button to their starting state.
    ''' </summary>
    Public Sub Pialla()
        If FormController.ActiveControl IsNot Nothing Then
            FormController.ActiveControl.Dispose()
        End If
        If _clonedControl IsNot Nothing Then
            _clonedControl.Dispose()
        End If
        ResetVariabili()


    End Sub
    ''' <summary>
    ''' Clears all six status flags and re-enables Apply, whatever an earlier edit or validation
    ''' left behind.
    ''' </summary>
    Public Sub ResetVariabili()
        _isBusy = False
        _isValidating = False
        _isSaved = False
        _hasChanges = False
        _isInitialized = False
        _isCellDirty = False

        apply_command.Enabled = True


    End Sub
    ''' <summary>
    ''' True only when the grid exists, has a row at index Riga and that row is visible, so rows
    ''' hidden for the current item type count as disabled. Example: a 5-row grid gives False for
    ''' Riga 7 without touching Rows. Riga must be zero or more; a negative value passes the count
    ''' test and reaches Rows.
    ''' </summary>
    Public Function EnabledRow(ByVal Gridda As CalneZa.DBDataGridView, ByVal Riga As Integer) As Boolean
        If Gridda IsNot Nothing Then
            If Gridda.Rows.Count > Riga Then
                If Gridda.Rows(Riga).Visible Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Opens LED grid rows for editing and marks invalid combinations red, chosen by
    ''' cc.CustomFormat. "T" opens threshold row 2 and accepts only item 4 of the scaling conversion
    ''' choice. "B0" and "B1" open row 7. Any other format opens hysteresis rows 3 and 5, then rows
    ''' 6 and 4, and accepts conversion items 0 and 1. Rows are only ever unlocked here, and only
    ''' when EnabledRow reports them visible.
    ''' </summary>
    Public Sub VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(ByVal cc As CtrlWinClass)
        ' Bold font at the zoomed size, applied to header and cells of the rows being opened.
        Dim newfont As New Font(DefaultFont.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor), FontStyle.Bold)
        Dim Comparison As String
        Dim findex As Byte
        Select Case cc.CustomFormat
            Case "T"
                '****************ABILITO TRASHOLD riga 2
                If EnabledRow(_ledGrid, 2) Then
                    _ledGrid.Rows(2).HeaderCell.Style.Font = newfont
                    _ledGrid.Rows(2).DefaultCellStyle.Font = newfont
                    _ledGrid.Rows(2).DefaultCellStyle.BackColor = Color.White
                    If _ledGrid.Rows(2).ReadOnly Then
                        _ledGrid.Rows(2).ReadOnly = False
                    End If
                End If
                '**********LEGGI LO STATO DEL CAMPO THRESHOLD RISPETTO ALL ACMPO COMPARISON********************
                Comparison = CStr(_scalingGrid.Rows(10).Cells(CInt(column)).Value)
                '********CONFRONTO i CAMPI***************

                If Comparison = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(4)) Then
                    ' Item 4 passes scaling rows 10 and 9 to ComboDifference and turns LED row 1's
                    ' cell white; any other choice marks both cells red. This branch reads scaling
                    ' row 10 without an EnabledRow check, so that row must exist.
                    ComboDifference(_scalingGrid, 10, 9)
                    CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.White
                Else
                    CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.Red
                    CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.Red
                End If
            Case "B1"
                ' Clears any red left on LED row 1 by an earlier threshold check, then opens row
                ' 7; B0 and B1 take exactly the same steps.
                CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.White
                '****************ABILITO cLATCH**************
                If EnabledRow(_ledGrid, 7) Then
                    _ledGrid.Rows(7).DefaultCellStyle.BackColor = Color.White
                    If _ledGrid.Rows(7).ReadOnly Then
                        _ledGrid.Rows(7).ReadOnly = False
                    End If
                End If
            Case "B0"
                CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.White
                '****************ABILITO clatch*******************

                If EnabledRow(_ledGrid, 7) Then
                    _ledGrid.Rows(7).DefaultCellStyle.BackColor = Color.White
                    If _ledGrid.Rows(7).ReadOnly Then
                        _ledGrid.Rows(7).ReadOnly = False
                    End If
                End If
            Case Else

                ' findex records which of the first five combo items equals LED row 1's text; with
                ' no match it keeps its initial 0, so unmatched text is treated like item 0 below.
                Comparison = CStr(_ledGrid.Rows(1).Cells(CInt(column)).Value)

                If Comparison = CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(0).ToString Then
                    findex = 0
                ElseIf Comparison = CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(1).ToString Then
                    findex = 1
                ElseIf Comparison = CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(2).ToString Then
                    findex = 2
                ElseIf Comparison = CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(3).ToString Then
                    findex = 3
                ElseIf Comparison = CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(4).ToString Then
                    findex = 4
                Else

                End If
                Select Case findex
                    Case 0

                    Case 1

                    Case 2

                    Case 3

                    Case 4

                    Case Else

                End Select

                '********************************
                ' ATTIVO HYSTERESIS  se lante active high - up minore di low minore di 1 minore di high   

                If EnabledRow(_ledGrid, 3) And EnabledRow(_ledGrid, 5) Then

                    '****************ABILITO UP**************
                    _ledGrid.Rows(3).HeaderCell.Style.Font = newfont
                    _ledGrid.Rows(3).DefaultCellStyle.Font = newfont
                    If _ledGrid.Rows(3).ReadOnly Then
                        _ledGrid.Rows(3).ReadOnly = False
                    End If
                    _ledGrid.Rows(5).HeaderCell.Style.Font = newfont
                    _ledGrid.Rows(5).DefaultCellStyle.Font = newfont
                    '****************ABILITO Low**************
                    If _ledGrid.Rows(5).ReadOnly Then
                        _ledGrid.Rows(5).ReadOnly = False
                    End If
                    ' Rows 3 and 5 are compared as numbers through Val, which reads leading digits
                    ' and gives 0 for text. Example: 2 and 8 turn both rows white; 8 and 2, or
                    ' equal values, turn them red unless findex is 0.
                    If Val(_ledGrid.Rows(3).Cells(CInt(column)).Value) < Val(_ledGrid.Rows(5).Cells(CInt(column)).Value) Then
                        _ledGrid.Rows(3).DefaultCellStyle.BackColor = Color.White
                        _ledGrid.Rows(5).DefaultCellStyle.BackColor = Color.White


                    Else
                        If findex = 0 Then
                            _ledGrid.Rows(3).DefaultCellStyle.BackColor = Color.White
                            _ledGrid.Rows(5).DefaultCellStyle.BackColor = Color.White
                        Else
                            _ledGrid.Rows(3).DefaultCellStyle.BackColor = Color.Red
                            _ledGrid.Rows(5).DefaultCellStyle.BackColor = Color.Red
                        End If

                    End If
                End If
                '****************ABILITO dEADBAND**************

                If EnabledRow(_ledGrid, 6) Then
                    ' Deadband row 6 and then activation delay row 4 are opened with a white
                    ' background whenever visible, independent of the hysteresis result.
                    _ledGrid.Rows(6).DefaultCellStyle.BackColor = Color.White
                    If _ledGrid.Rows(6).ReadOnly Then
                        _ledGrid.Rows(6).ReadOnly = False
                    End If
                End If
                '****************ABILITO ACTIVATION DELAY**************
                If EnabledRow(_ledGrid, 4) Then
                    _ledGrid.Rows(4).DefaultCellStyle.BackColor = Color.White
                    If _ledGrid.Rows(4).ReadOnly Then
                        _ledGrid.Rows(4).ReadOnly = False
                    End If
                End If
                '**********LEGGI LO STATO DEL CAMPO THRESHOLD RISPETTO ALL ACMPO COMPARISON********************
                If EnabledRow(_scalingGrid, 10) Then
                    ' Only items 0 and 1 of the conversion choice are accepted here; either runs
                    ' ComboDifference on rows 10 and 9 and whitens LED row 1, anything else paints
                    ' the conversion cell and LED row 1 red. LED row 1 is touched only while
                    ' visible.
                    Comparison = CStr(_scalingGrid.Rows(10).Cells(CInt(column)).Value)

                    '********CONFRONTO i CAMPI***************

                    If Comparison = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(0)) Then
                        ComboDifference(_scalingGrid, 10, 9)
                        If EnabledRow(_ledGrid, 1) Then
                            CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.White
                        End If
                    ElseIf Comparison = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(1)) Then


                        ComboDifference(_scalingGrid, 10, 9)
                        If EnabledRow(_ledGrid, 1) Then
                            CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.White
                        End If
                    Else
                        CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.Red
                        If EnabledRow(_ledGrid, 1) Then
                            CType(_ledGrid.Rows(1).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Style.BackColor = Color.Red
                        End If
                    End If
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Reloads controLocale's correction settings and shows them in rows 13 and 12 of tGriDDBs. The
    ''' potentiometer is looked up in the active window's controller, while the state refresh uses
    ''' controLocale's own window index. The loaded-table flag is cleared before
    ''' UpdatePotentiometerTable runs with 1100, True and False. The key must resolve to a
    ''' potentiometer, as the flag is written without a check.
    ''' </summary>
    Public Sub RicaricaImpostazioniDicorrezionedaDtbesettaVisibilityTipoCorrezione(ByVal testmode As Boolean, ByRef controLocale As CtrlWinClass)

        Dim cIndex As Integer
        cIndex = CalibrationTools.GetActiveWindowIndex()

        Dim ss_tp As Controllo_tipo_potenziometro
        Dim t As Boolean
        ss_tp = MelriZaCommonModule.ItemControllers(cIndex).FindPotentiometer(controLocale.MyKeyInCollection, t)
        MelriZaCommonModule.FormStates(controLocale.windowindex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        ss_tp.tabellaCollegatacaricataCorrettamente = False
        CalibrationTableTools.UpdatePotentiometerTable(testmode, controLocale, 1100, True, False)
        '*****Correction Type******
        If EnabledRow(tGriDDBs, 13) Then
            If controLocale.CorrectionTypeDaDDBReadOnly < 0 Then
                ' A negative correction type selects the first combo item; any other value is used
                ' directly as the item index and must be below the item count. Example: 2 selects
                ' the third entry.
                tGriDDBs.Rows(13).Cells(CInt(column)).Value = CType(tGriDDBs.Rows(13).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(0).ToString
            Else
                tGriDDBs.Rows(13).Cells(CInt(column)).Value = CType(tGriDDBs.Rows(13).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items.Item(controLocale.CorrectionTypeDaDDBReadOnly).ToString
            End If

            tGriDDBs.Rows(13).Visible = True

        End If

        '*******CORRECTION DESCRIPTOR SELEZIONATO NELL'ARMADIO CORRENTE*****
        If EnabledRow(tGriDDBs, 12) Then
            ' Descriptor name is written as plain text, only while row 12 is visible.
            tGriDDBs.Rows(12).Cells(CInt(column)).Value = controLocale.StoreDescriptorName

        End If
    End Sub
    ''' <summary>
    ''' Maps the text chosen in scaling row 10 to a conversion code and sets which scaling rows are
    ''' editable. The code is the item position times 256: item 0 gives 0, 1 gives 256, 2 gives 512,
    ''' 3 gives 768, 4 gives 1024, 5 gives 1280. Text matching no item returns 0 and leaves the grid
    ''' unchanged. WaitPlease stays True while rows change and ends False on every path.
    ''' </summary>
    Public Function GetConversionTypeAndSetFormatProperties(ByVal tipocontrollo As Integer) As Integer
        Dim ConversionType As Integer
        Dim oldwaitpl As Boolean = WaitPlease
        WaitPlease = True
        Dim tx As String
        tx = CStr(_scalingGrid.Rows(10).Cells(CInt(column)).Value)

        If tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(0)) Then
            ConversionType = 0
            ' Control type 11 only paints the five value rows white; other types pass each of rows
            ' 12, 2, 6, 4 and 8 with the row just above it to ValueDifference. For items 0 and 1
            ' all five rows end editable.
            If tipocontrollo = 11 Then
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White

            Else
                'se dia type vale 0 abilito la unita ingegneristiche le formule eccetera
                '**********Engineering************
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)
                '*******Multiplier  factor******
                ValueDifference(_scalingGrid, 6, 5)
                '*****Scan_factor*******
                ValueDifference(_scalingGrid, 4, 3)
                '*******Limit_Value******
                ValueDifference(_scalingGrid, 8, 7)
            End If
            _scalingGrid.Rows(12).ReadOnly = False
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            _scalingGrid.Rows(8).ReadOnly = False


        ElseIf tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(1)) Then
            ConversionType = 256
            If tipocontrollo = 11 Then
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White

            Else
                '**********Engineering************
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)
                '*******Multiplier  factor******
                ValueDifference(_scalingGrid, 6, 5)
                '*****Scan_factor*******
                ValueDifference(_scalingGrid, 4, 3)
                '*******Limit_Value******
                ValueDifference(_scalingGrid, 8, 7)
            End If

            _scalingGrid.Rows(12).ReadOnly = False
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            _scalingGrid.Rows(8).ReadOnly = False

        ElseIf tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(4)) Then
            ConversionType = 1024
            ' From item 2 upward, type 11 locks row 12 and greys it with the system Control colour
            ' while rows 2, 6, 4 and 8 stay white and editable; other types keep row 12 editable.
            ' The branches for items 5, 2 and 3 repeat this with their own code.
            If tipocontrollo = 11 Then
                '********Engineering e multiply********
                _scalingGrid.Rows(12).ReadOnly = True
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.FromKnownColor(KnownColor.Control)
                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White
            Else
                '*******Engineering********
                _scalingGrid.Rows(12).ReadOnly = False
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)

                ValueDifference(_scalingGrid, 6, 5)
                ValueDifference(_scalingGrid, 4, 3)
                ValueDifference(_scalingGrid, 8, 7)
            End If
            'temp offset puo variare
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            'LimitValue variable
            _scalingGrid.Rows(8).ReadOnly = False


        ElseIf tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(5)) Then
            ConversionType = 1280
            If tipocontrollo = 11 Then
                '********Engineering e multiply********
                _scalingGrid.Rows(12).ReadOnly = True
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.FromKnownColor(KnownColor.Control)
                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White

            Else
                '*******Engineering********
                _scalingGrid.Rows(12).ReadOnly = False
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)

                ValueDifference(_scalingGrid, 6, 5)
                ValueDifference(_scalingGrid, 4, 3)
                ValueDifference(_scalingGrid, 8, 7)
            End If

            'temp offset puo variare
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            'LimitValue variable
            _scalingGrid.Rows(8).ReadOnly = False
        ElseIf tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(2)) Then
            ConversionType = 512
            If tipocontrollo = 11 Then
                '********Engineering e multiply********
                _scalingGrid.Rows(12).ReadOnly = True
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.FromKnownColor(KnownColor.Control)
                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White
            Else
                '*******Engineering********
                _scalingGrid.Rows(12).ReadOnly = False
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)

                ValueDifference(_scalingGrid, 6, 5)
                ValueDifference(_scalingGrid, 4, 3)
                ValueDifference(_scalingGrid, 8, 7)
            End If

            'temp offset puo variare
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            'LimitValue variable
            _scalingGrid.Rows(8).ReadOnly = False


        ElseIf tx = CStr(CType(_scalingGrid.Rows(10).Cells(CInt(column)), Windows.Forms.DataGridViewComboBoxCell).Items(3)) Then
            ConversionType = 768
            If tipocontrollo = 11 Then
                '********Engineering e multiply********
                _scalingGrid.Rows(12).ReadOnly = True
                _scalingGrid.Rows(12).Cells(CInt(column)).Style.BackColor = Color.FromKnownColor(KnownColor.Control)

                _scalingGrid.Rows(2).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(6).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(4).Cells(CInt(column)).Style.BackColor = Color.White
                _scalingGrid.Rows(8).Cells(CInt(column)).Style.BackColor = Color.White
            Else
                '*******Engineering********
                _scalingGrid.Rows(12).ReadOnly = False
                ValueDifference(_scalingGrid, 12, 11)
                '*******Temp offset******
                ValueDifference(_scalingGrid, 2, 1)

                ValueDifference(_scalingGrid, 6, 5)
                ValueDifference(_scalingGrid, 4, 3)
                ValueDifference(_scalingGrid, 8, 7)
            End If
            'temp offset puo variare
            _scalingGrid.Rows(2).ReadOnly = False
            _scalingGrid.Rows(6).ReadOnly = False
            _scalingGrid.Rows(4).ReadOnly = False
            'LimitValue variable
            _scalingGrid.Rows(8).ReadOnly = False
        End If
        WaitPlease = False
        Return ConversionType
    End Function
    ''' <summary>
    ''' Accepts a comma-separated list of whole numbers from 0 through 31; an empty string is valid.
    ''' Example: "0,5,31" passes, "3,32" fails on 32, and "1,,2" or a trailing comma fails because
    ''' an empty piece is not numeric. "1.0" passes as numeric and whole.
    ''' </summary>
    Public Function BitSequenceOk(ByVal BitSequence As String) As Boolean
        If BitSequence = "" Then
            Return True
        Else
            Dim strgg() As String
            strgg = Split(BitSequence, ",")
            If strgg.Length = 0 Then
                Return False
            Else
                Dim i As Integer
                For i = 0 To strgg.Length - 1
                    If IsNumeric(strgg(i)) Then
                        ' Rounding to Integer and comparing with the Double rejects fractions:
                        ' "1.5" becomes 2, which differs from 1.5, so the list fails.
                        If CInt(strgg(i)) = CDbl(strgg(i)) Then
                            Dim nc As Integer
                            nc = CInt(strgg(i))
                            ' The first bad entry ends the check; later entries are not examined.
                            If nc < 0 Or nc > 31 Then
                                Return False

                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Next
                Return True
            End If

        End If

    End Function


    ''' <summary>
    ''' Hides the form through FormController when a form is pending and polling, importing or a 0
    ''' from RecoverFromCentralUnitOffline applies, then refreshes the caption either way. And and
    ''' Or don't short-circuit, so RecoverFromCentralUnitOffline is called on every invocation, even
    ''' when IsFormPending is False.
    ''' </summary>
    Private Sub LocalizeForm_NewHSP(b As Object, e As EventArgs)
        If MelriZaCommonModule.IsFormPending And (MelriZaCommonModule.ContinuousPolling Or MelriZaCommonModule.IsImporting Or ActiveWindowProvider.RecoverFromCentralUnitOffline() = 0) Then
            FormController.HideForm(True)
        End If
        SetFormTitleBasedOnSelectedControlSituation()

    End Sub
    ''' <summary>
    ''' Starts PropTimer; the local variable only refers to the form's timer, so the effect is
    ''' PropTimer.Enabled = True.
    ''' </summary>
    Public Sub AbilitaTimer()
        Dim Located_timer As Windows.Forms.Timer
        Located_timer = PropTimer
        Located_timer.Enabled = True
        Located_timer = Nothing
    End Sub

    ''' <summary>
    ''' Stops PropTimer the same way, leaving it set up for a later AbilitaTimer.
    ''' </summary>
    Public Sub DisabilitaTimer()
        Dim Located_timer As Windows.Forms.Timer
        Located_timer = PropTimer
        Located_timer.Enabled = False
        Located_timer = Nothing
    End Sub


#End Region
End Class
End Namespace
