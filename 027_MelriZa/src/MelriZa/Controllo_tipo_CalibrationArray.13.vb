' A user control shows one calibration array in a grid and handles several jobs around it: it
' turns the grid into fixed-width text lines for printing, keeps fixed pixel margins on its 2D
' chart, and applies Enter-key edits. An edit runs in this order: PrimaDiModificaSu_Grid_New saves
' the current cell and selection, then Grid_Key_Filter_Edit_Data_ready checks the edit and gathers
' scaling, limits, names and the values at the selection corners. Next, CreaTabella0Based places
' the control's bytes in a full calibration table, which the shared GridFilterService initialises,
' filters and hands back. RiCreaTabellaValori then copies the bytes back, and
' DopoModificaSu_Grid_New finishes the edit. All steps read and write the shared per-window state
' in MelriZaCommonModule.FormStates(_currentIndex), the descriptor and DevVar.
#Region " Imports "

Imports TalvaLor.EvneZa
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports GallaNor.ECTReportClassModule
Imports CalneZa.EvneZa

#End Region


Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

#Region " Dichiarazioni "

    ''' <summary>
    ''' Descriptor of the edited array. byte_inizio.QByte is the offset of this array's bytes in the
    ''' full calibration table, tipondim must be 1 or 2 for editing, and BytesSingolaVar and Signed
    ''' drive raw-to-engineering conversion. The increment settings are rewritten from the UI before
    ''' every edit.
    ''' </summary>
    Private tipo_oggetto_descrittore As OggettoDescrittoreClass

    ''' <summary>
    ''' Grid data whose Vettore_visualizzato(0, row, col) gives the raw cell values read for an
    ''' edit. It is handed to the grid filter service and passed again to RecuperaDatiModificati
    ''' after an accepted edit.
    ''' </summary>
    Private DevVar As TalvaLor.ContenutoArray
    ''' <summary>
    ''' While True, AggiornaPorporzioniGrafico2d returns at once and leaves the chart layout
    ''' untouched.
    ''' </summary>
    Private InitInCorso As Boolean

#End Region

#Region " Metodi "

    ''' <summary>
    ''' Appends lines to the caller's array, keeping what it already holds, so the array must not be
    ''' Nothing (UBound would throw), while an empty array works. The grid is printed in bands of as
    ''' many value columns as fit in 80 characters. Each band repeats every row, with the row label
    ''' first.
    ''' </summary>
    Public Sub Ricava_vettore_stringolone_per_stampa_tabella(ByRef stringolone_per_stampa_tabella() As String)
        '"legge" le variabili impostate nel controllo e mette in stringolone_per_stampa_tabella() tutte le stringhe che andranno stampate 
        '  In ogni caso, indipendentemente dalla larghezza delle colonne e dal numero totale delle colonne stesse, 
        '      all'inizio di ogni riga va stampato il numero di riga stesso, questa funzione
        '      restituisce un vettore di stringhe quindi manterrà quanto richiesto dall'utente

        '' variabili delle costanti OTTIMALI per la tabella
        Dim larghezza_da_stampare As Integer = 80
        ' A one-character separator, so each printed value column costs 7 characters (6 of value
        ' plus 1 of separator).
        Dim separatore_colonne As String = " "

        Dim numero_colonne_da_stampare As Integer
        Dim larghezza_colonna_valore As Integer
        Dim SpazioNumeroRiga As Integer
        Dim larghezza_tabella_numerica As Integer
        Dim larghezza_utile As Integer
        Dim FittingsValoriColonne As Boolean
        Dim k2 As Integer
        Dim var0 As Integer

        Dim GridArray(,) As String


        larghezza_tabella_numerica = 15
        ' Every value cell is padded or cut to exactly 6 characters by the Left(... & Space(6), 6)
        ' pattern below, so longer header texts are truncated.
        larghezza_colonna_valore = 6
        FittingsValoriColonne = True

        ' The first four appended entries are a blank line, the group box title, the text of
        ' vettore2 and another blank line.
        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = " "

        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = GroupBoxPrincipaleArrayCalibrazione.Text

        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = vettore2.Text

        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = " "

        With MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow

            ' VB ReDim takes upper bounds, so the array is (GridTotRows+1) by (GridTotCols+1). The
            ' loops below print column 0 as the row label and treat row 0 as the heading line.
            ReDim GridArray(MelriZaCommonModule.FormStates(Me._currentIndex).GridTotRows, MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols)

            For nr As Integer = 0 To MelriZaCommonModule.FormStates(Me._currentIndex).GridTotRows
                For nc As Integer = 0 To MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols
                    GridArray(nr, nc) = Me.GetHeaderText(nr, nc)
                Next
            Next

            'esempio di riga
            ' 3) Int. 0
            ' 123456789012345 123 123456 123456 123456 is header

            'SPAZIO NUMERO DI RIGA ( 123)

            SpazioNumeroRiga = Len(GridArray(0, 0)) + 4
            ' Opens an empty entry that the first printed row is concatenated onto; & treats
            ' Nothing as an empty string, so the first append simply yields the text.
            ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)

            'numero max di colonne da stampare
            larghezza_utile = larghezza_da_stampare - SpazioNumeroRiga

            ' CInt rounds to the nearest integer, so this can overshoot. For example, an empty
            ' corner cell gives SpazioNumeroRiga 4, usable width 76 and 76/7 = 10.86, which rounds
            ' to 11 columns.
            numero_colonne_da_stampare = CInt(larghezza_utile / (larghezza_colonna_valore + Len(separatore_colonne)))

            ' Drops one column when rounding went up. Continuing the example, 4 + 11*7 = 81 > 80,
            ' so 10 columns are kept. With a 5-character corner cell, 71/7 rounds to 10 and 9 + 70
            ' = 79 fits unchanged.
            If SpazioNumeroRiga + (numero_colonne_da_stampare * (larghezza_colonna_valore + Len(separatore_colonne))) > (larghezza_da_stampare) Then
                numero_colonne_da_stampare = numero_colonne_da_stampare - 1
            End If

            Dim colonna_da As Integer
            Dim colonna_a As Integer

            ' Column 0 holds the row labels, so value columns start at 1.
            colonna_da = 1
            colonna_a = numero_colonne_da_stampare

            ' A grid narrower than one band is printed in a single band.
            If colonna_a > MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols Then colonna_a = MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols

            'these are not byte0!!!!!
            Do
                ' Each pass of the Do loop prints all rows for columns colonna_da to colonna_a,
                ' then either exits on the last column or moves to the next band.
                For k2 = 0 To MelriZaCommonModule.FormStates(Me._currentIndex).GridTotRows 'righe 0 based
                    var0 = 0

                    ' The label is prefixed with a space, padded and cut to SpazioNumeroRiga
                    ' characters, so the label column always has the same width in every row and
                    ' band.
                    stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) & Strings.Left(" " & GridArray(k2, var0) & Space(SpazioNumeroRiga), SpazioNumeroRiga)


                    For var0 = colonna_da To colonna_a
                        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) & separatore_colonne & Strings.Left(GridArray(k2, var0) & Space(larghezza_colonna_valore), larghezza_colonna_valore)
                    Next

                    ' Closes the row by adding a new empty entry. The array therefore always ends
                    ' with an empty entry ready for the next append, including after the last row.
                    ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)

                    ' Only after the heading row, an extra empty entry is added, so every band
                    ' shows a blank line under its headings.
                    If k2 = 0 Then
                        'si aggiunge una riga!
                        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)  'riga VUOTA
                    End If
                Next
                ' colonna_a is always clamped to GridTotCols, so the equality test is reached once
                ' the last band is printed.
                If colonna_a = MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols Then
                    Exit Do
                End If

                ' For example, with 10 columns per band and 25 value columns, the bands are 1–10,
                ' 11–20 and 21–25.
                colonna_da = colonna_a + 1
                colonna_a = colonna_da + numero_colonne_da_stampare - 1

                If colonna_a > MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols Then colonna_a = MelriZaCommonModule.FormStates(Me._currentIndex).GridTotCols
                ' Leaves a blank entry between consecutive bands.
                ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)  'riga VUOTA

            Loop
        End With

    End Sub

    ''' <summary>
    ''' Debounces presses. Any press within 250 ms of the last accepted one is ignored. Only right
    ''' presses raise the event, but ElapsedTicks is reset for any accepted press, so a left click
    ''' also starts a new 250 ms window.
    ''' </summary>
    Private Sub OnCalibrationMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        If Math.Abs(Environment.TickCount - ElapsedTicks) < CLng(250) Then
            Exit Sub
        Else
            If e.Button = MouseButtons.Right Then
                RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
            End If
            ElapsedTicks = Environment.TickCount
        End If
    End Sub

    Private Sub OnGridCellClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellContentClick

    End Sub

    ''' <summary>
    ''' Keeps a fixed 10-pixel margin on every side of the first chart, whatever the control's size.
    ''' The margin is expressed as a percentage of the chart control's width or height, so it must
    ''' be recomputed after each resize. It does nothing during initialisation, when the 2D chart is
    ''' hidden or when there is no chart control.
    ''' </summary>
    Public Sub AggiornaPorporzioniGrafico2d()
        If Me.InitInCorso Then
            Exit Sub
        End If

        If Not Me.Is2dChartVisible() Then
            Return
        End If

        If Me.StripGrafico Is Nothing Then
            Return
        End If
        Dim marginTopPixels As Integer = 10
        Dim marginLeftPixels As Integer = 10
        Dim marginBottomPixels As Integer = 10
        Dim marginRightPixels As Integer = 10
        ' Guards the percentage divisions against a zero-sized control; the margins are left as
        ' they are until it has a real size.
        If Me.StripGrafico.Width > 0 And Me.StripGrafico.Height > 0 Then
            ' Any exception while reaching or configuring the chart is printed through
            ' SuperDebugPrint and not rethrown, so a layout failure does not stop the caller.
            Try
                Dim curr_chart As Nevron.Chart.NChart = Me.StripGrafico.Charts(0)
                If curr_chart IsNot Nothing Then
                    ' For example, a width of 400 pixels gives 10 / 400 * 100 = 2.5 percent of the
                    ' parent.
                    Dim leftRelativePercent As Single = CSng(marginLeftPixels / CSng(Me.StripGrafico.Width) * 100)
                    Dim topRelativePercent As Single = CSng(marginTopPixels / CSng(Me.StripGrafico.Height) * 100)
                    Dim rightRelativePercent As Single = CSng(marginRightPixels / CSng(Me.StripGrafico.Width) * 100)
                    Dim bottomRelativePercent As Single = CSng(marginBottomPixels / CSng(Me.StripGrafico.Height) * 100)

                    ' A bounds mode is assigned only when none is set: Stretch for cartesian
                    ' charts and Fit for any other chart. A mode already chosen elsewhere is kept.
                    If curr_chart.BoundsMode = Nevron.GraphicsCore.BoundsMode.None Then
                        If TypeOf curr_chart Is Nevron.Chart.NCartesianChart Then
                            curr_chart.BoundsMode = Nevron.GraphicsCore.BoundsMode.Stretch
                        Else
                            curr_chart.BoundsMode = Nevron.GraphicsCore.BoundsMode.Fit
                        End If
                    End If
                    curr_chart.DockMode = Nevron.Chart.PanelDockMode.Fill   ' 20170712

                    curr_chart.Padding =
                        New Nevron.GraphicsCore.NMarginsL(
                            New Nevron.GraphicsCore.NLength(leftRelativePercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage),
                            New Nevron.GraphicsCore.NLength(topRelativePercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage),
                            New Nevron.GraphicsCore.NLength(rightRelativePercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage),
                            New Nevron.GraphicsCore.NLength(bottomRelativePercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage)
                        )
                End If

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Builds the full calibration table of NumByteCalibrazione bytes and places this control's
    ''' values at offset byte_inizio.QByte. Values that would fall past the end are dropped. For
    ''' example, with an offset of 100, 8 values and a size of 104, values 0–3 land at 100–103 and
    ''' values 4–7 are skipped.
    ''' </summary>
    Public Sub CreaTabella0Based(
                                ByRef Tabella_array_0based() As Byte,
                                ByVal NumByteCalibrazione As Int64
                                )

        ' ReDim without Preserve discards whatever the caller passed and zero-fills the table, so
        ' only this array's bytes are non-zero. A size of 0 gives an empty table, and nothing is
        ' copied.
        ReDim Tabella_array_0based(NumByteCalibrazione - 1)

        For j As Integer = 0 To UBound(Me.Tabella_array_valori)
            Dim indice_composto As Integer = tipo_oggetto_descrittore.byte_inizio.QByte + j
            If indice_composto < NumByteCalibrazione Then
                Tabella_array_0based(indice_composto) = Tabella_array_valori(j)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Inverse of CreaTabella0Based: reads each value back from the same offset. Values whose index
    ''' lies past the table's end keep their previous content.
    ''' </summary>
    Public Sub RiCreaTabellaValori(
                                    ByRef Tabella_array_0based() As Byte
                                    )


        Dim NumByteTabella As Integer = Tabella_array_0based.Length

        For j As Integer = 0 To UBound(Me.Tabella_array_valori)
            Dim indice_composto As Integer = tipo_oggetto_descrittore.byte_inizio.QByte + j
            If indice_composto < NumByteTabella Then
                Tabella_array_valori(j) = Tabella_array_0based(indice_composto)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs the whole edit on Enter; every other key returns without action. The order of steps
    ''' matters. The current cell and selection are saved first, then the edit data is validated.
    ''' Only after that is the full table built and passed through the grid filter service.
    ''' </summary>
    Private Sub OnGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = Keys.Enter Then

            ' Window index used for FormStates; it equals _currentIndex, so the
            ' FormStates(_currentIndex) reads below refer to the same entry.
            Dim finestra As Integer = Me._currentIndex

            Dim scalingV2 As ScaleConverter

            Dim BP2inizialeV3 As Integer
            Dim BP1inizialeV3 As Integer
            Dim VarName As String
            Dim Formato As String
            Dim Unit As String

            Dim Selezionati As List(Of GridBPsIndexes)

            Dim ValoreCorrenteArrayBP2 As Double
            Dim ValoreCorrenteArrayBP1 As Double

            Dim minedit As Double
            Dim maxedit As Double

            Dim VarName_BP1RC1 As String
            Dim VarName_BP1RC2 As String
            Dim Formato_BP1 As String
            Dim Valore_BP1RC() As Double

            Dim VarName_BP2RC1 As String
            Dim VarName_BP2RC2 As String
            Dim Formato_BP2 As String
            Dim Valore_BP2RC() As Double

            scalingV2 = New ScaleConverter
            VarName = ""
            Formato = ""
            Unit = ""

            Selezionati = New List(Of GridBPsIndexes)

            VarName_BP1RC1 = ""
            VarName_BP1RC2 = ""
            Formato_BP1 = ""
            ' ReDim to -1 makes empty arrays rather than Nothing, so the callee always receives a
            ' usable array even when it does not fill one.
            ReDim Valore_BP1RC(-1)
            VarName_BP2RC1 = ""
            VarName_BP2RC2 = ""
            Formato_BP2 = ""
            ReDim Valore_BP2RC(-1)

            PrimaDiModificaSu_Grid_New()

            ' -1 for both breakpoints tells the function to use the grid's current cell instead of
            ' given indices.
            If Grid_Key_Filter_Edit_Data_ready(finestra,
                                                -1,
                                                -1,
                                                BP2inizialeV3,
                                                BP1inizialeV3,
                                                scalingV2,
                                                minedit, maxedit,
                                                VarName, Formato, Unit,
                                                Selezionati,
                                                ValoreCorrenteArrayBP2, ValoreCorrenteArrayBP1,
                                                VarName_BP1RC1, VarName_BP1RC2, Formato_BP1, Valore_BP1RC,
                                                VarName_BP2RC1, VarName_BP2RC2, Formato_BP2, Valore_BP2RC
                                              ) Then

                With MelriZaCommonModule.FormStates(finestra)

                    ' Set while the edit runs and cleared at the end whether or not the filter
                    ' accepted the edit.
                    .selchange_proibito = True

                    Dim Tabella0Based() As Byte = {}
                    ' The table is rebuilt from Tabella_array_valori on every Enter press, so the
                    ' service always starts from the control's current bytes.
                    Me.CreaTabella0Based(Tabella0Based, MelriZaCommonModule.FormStates(Me._currentIndex).Base.num_bytes_tabella)

                    Dim infosbyte() As ModifiedByteInfo = {}

                    ' Carries the control's modified flag into the service. After an accepted
                    ' edit, whatever perchd holds once RecuperaDatiModificati has run becomes
                    ' _dataModified.
                    Dim perchd As Boolean = Me._dataModified
                    AppContext.AppContext.GridFilterService.InizializzaDati(
                                                                    0,
                                                                    MelriZaCommonModule.FormStates(finestra).Base,
                                                                    infosbyte,
                                                                    AppContext.AppContext.Devices(0).ECTCommObj,
                                                                    AppContext.AppContext.DeviceCatalog,
                                                                    Me,
                                                                    Me.tipo_oggetto_descrittore,
                                                                    AppContext.AppContext.LanguageData,
                                                                    AppContext.AppContext.CommonMenu,
                                                                    MelriZaCommonModule.OperatorName,
                                                                    MelriZaCommonModule.ThresholdLevel,
                                                                    Me.DevVar,
                                                                    Tabella0Based,
                                                                    perchd,
                                                                    AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(finestra).Base.Devicename).LSBMSB,
                                                                    Me.PendingCount,
                                                                    Me.HeaderHeight,
                                                                    Me.GetRowCount2(),
                                                                    Me.GetColumnCount2(),
                                                                    Me.tipo_oggetto_descrittore.Bp2Count,
                                                                    Me.tipo_oggetto_descrittore.Bp1Count,
                                                                    Me.IsRefreshing,
                                                                    MelriZaCommonModule.NextIndex,
                                                                    MelriZaCommonModule.FormStates(Me._currentIndex).CalibrazionePassaggio
                                                                       )

                    ' Only a True result means the edit was applied. On False, the temporary table
                    ' is discarded and the control's values are left untouched.
                    If AppContext.AppContext.GridFilterService.Grid_key_filter(
                                                                               AppContext.AppContext.MainForm,
                                                                               Me.IsDirty,
                                                                               4,
                                                                               BP2inizialeV3,
                                                                               BP1inizialeV3,
                                                                               scalingV2,
                                                                               minedit, maxedit,
                                                                               VarName,
                                                                               Formato,
                                                                               Unit,
                                                                               Selezionati,
                                                                               ValoreCorrenteArrayBP2, ValoreCorrenteArrayBP1,
                                                                               VarName_BP1RC1, VarName_BP1RC2, Formato_BP1, Valore_BP1RC,
                                                                               VarName_BP2RC1, VarName_BP2RC2, Formato_BP2, Valore_BP2RC,
                                                                               Me.correzione_assoluta_valore,
                                                                               Me.correzione_percentuale_valore,
                                                                               Me.Valore_input_diretto
                                                                               ) Then


                        AppContext.AppContext.GridFilterService.RecuperaDatiModificati(
                                                                        Me.DevVar,
                                                                        Tabella0Based,
                                                                        perchd,
                                                                        infosbyte)

                        ' Must follow RecuperaDatiModificati, so that Tabella_array_valori
                        ' receives the bytes the service wrote into Tabella0Based.
                        Me.RiCreaTabellaValori(Tabella0Based)
                        Me._dataModified = perchd

                        Me.DopoModificaSu_Grid_New()


                    End If
                    .selchange_proibito = False
                End With
            End If
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Stores the current cell in _calibrationArrayState.Currow and CurCol and its selected
    ''' breakpoints in _calibrationArrayState.Selezionati, ahead of the edit.
    ''' </summary>
    Public Sub PrimaDiModificaSu_Grid_New()
        'QUI dovrebbe essere diverso per BP e per array con due BPs

        Me.GetCurrentCell(Me._calibrationArrayState.Currow, Me._calibrationArrayState.CurCol)
        Me.CollectSelectedBreakpoints(Me._calibrationArrayState.Selezionati)

    End Sub

    ''' <summary>
    ''' Checks whether an edit may proceed and fills the ByRef outputs. It returns False for a
    ''' read-only window, for a tipondim other than 1 or 2, or when the computed limits are all
    ''' zero. When the current cell lies before ActiveRowIndex or SelectedColumnIndex, or the
    ''' descriptor is Nothing, it falls through to End Function and so returns the Boolean default,
    ''' False.
    ''' </summary>
    Public Function Grid_Key_Filter_Edit_Data_ready(
                                                ByVal finestra As Integer,
                                                ByVal BP2x As Integer,
                                                ByVal BP1x As Integer,
                                                ByRef BP2_corrente As Integer,
                                                ByRef BP1_corrente As Integer,
                                                ByRef scaling As ScaleConverter,
                                                ByRef MinEdit As Double,
                                                ByRef MaxEdit As Double,
                                                ByRef VarName As String,
                                                ByRef Formato As String,
                                                ByRef Unit As String,
                                                ByRef Selezionati As List(Of GridBPsIndexes),
                                                ByRef VALORE_RC1 As Double,
                                                ByRef VALORE_RC2 As Double,
                                                ByRef VarName_BP1RC1 As String,
                                                ByRef VarName_BP1RC2 As String,
                                                ByRef Formato_BP1 As String,
                                                ByRef Valore_BP1RC() As Double,
                                                ByRef VarName_BP2RC1 As String,
                                                ByRef VarName_BP2RC2 As String,
                                                ByRef Formato_BP2 As String,
                                                ByRef Valore_BP2RC() As Double
                                                ) As Boolean

        Dim massimo As Double
        Dim minimo As Double
        Dim tempMinEdit As ULong
        Dim tempMaxEdit As ULong

        If MelriZaCommonModule.FormStates(finestra).Base.ReadOnlyFlag Then
            Return False
        End If


        ' Indices given by the caller take priority; only BP2x is tested, and BP1x is copied with
        ' it.
        If BP2x > -1 Then
            BP2_corrente = BP2x
            BP1_corrente = BP1x
        Else
            Me.GetCurrentCell(BP2_corrente, BP1_corrente)

        End If


        If BP2_corrente = 0 And BP1_corrente = 0 Then

        End If

        If BP2_corrente >= Me.ActiveRowIndex _
         AndAlso BP1_corrente >= Me.SelectedColumnIndex _
         AndAlso Not Me.tipo_oggetto_descrittore Is Nothing Then


            ' Copies the UI increment and percentage settings into the descriptor, so the edit
            ' uses the values on screen at the moment Enter is pressed.
            Me.tipo_oggetto_descrittore.PercentChange = Me.PercCheckBox.Checked
            Me.tipo_oggetto_descrittore.IncrementoIngShift = Me.AbsShiftIncDI.Value
            Me.tipo_oggetto_descrittore.IncrementoIngBase = Me.AbsIncDI.Value
            Me.tipo_oggetto_descrittore.IncrementoPercBase = Me.PercDI.Value
            Me.tipo_oggetto_descrittore.IncrementoPercShift = Me.PercShiftDI.Value

            With Me.tipo_oggetto_descrittore

                Select Case .tipondim

                    Case 1, 2

                    Case Else
                        Return False

                End Select

                scaling = MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementScalingVObject.Clone()

                MinEdit = CDbl(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_MinEdit"))
                MaxEdit = CDbl(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_MaxEdit"))


                ' The name column depends on the threshold level; for example, level 2 reads
                ' column "VarNameL2".
                VarName = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow.Item("VarNameL" & CStr(MelriZaCommonModule.ThresholdLevel).Trim))
                Formato = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_Format"))
                Unit = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementValuesDataRow.Item("Var_Unit"))

                'Controllo che i limiti di ingegneri siano configurati bene
                Call MinMaxIngCalcolato(scaling,
                                            CInt(.BytesSingolaVar),
                                            .lunghezza_in_bytes.QBit,
                                            .Signed,
                                            .FloatValue,
                                            minimo,
                                            massimo,
                                            tempMinEdit,
                                            tempMaxEdit)

                ' All four limits at zero is treated as limits not configured, and the edit is
                ' refused.
                If (minimo = 0 And massimo = 0 And tempMinEdit = 0 And tempMaxEdit = 0) Then
                    Return False
                End If
            End With


            ' Refills the caller's list with the current selection. RiordinaSelezione then puts it
            ' in the order that the first and last entries below rely on as the range corners.
            Call Me.CollectSelectedBreakpoints(Selezionati)

            Dim inv As Boolean
            ' inv starts False; only a True left in it after RiordinaSelezione makes the
            ' breakpoint labels and axis values below get filled.
            inv = False

            AppContext.AppContext.GridFilterService.RiordinaSelezione(Selezionati, inv)

            If Selezionati.Count > 0 Then
                Dim r21 As Integer

                ' The corner indices are 1-based and are used directly as the row and column
                ' indices of Vettore_visualizzato.
                r21 = Selezionati(0).Bp2Index_Base1

                Dim r11 As Integer
                r11 = Selezionati(0).Bp1Index_Base1

                Dim r22 As Integer
                r22 = Selezionati(Selezionati.Count - 1).Bp2Index_Base1

                Dim r12 As Integer
                r12 = Selezionati(Selezionati.Count - 1).Bp1Index_Base1

                Dim numero_R1 As Byte
                Dim numero_R2 As UInt64

                Dim scalingV2 As New ScaleConverter

                scalingV2 = MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementScalingVObject.Clone()

                ' One-byte variables are read as Byte and wider ones as UInt64 before Bintoing_X
                ' turns the raw value into an engineering value. VALORE_RC1 is for the first
                ' corner and VALORE_RC2 for the last.
                If Me.tipo_oggetto_descrittore.BytesSingolaVar = 1 Then
                    numero_R1 = CType(
                                    Me.DevVar.Vettore_visualizzato(0, r21, r11),
                                    Byte)

                    VALORE_RC1 = scalingV2.Bintoing_X(numero_R1,
                                                   CInt(Me.tipo_oggetto_descrittore.BytesSingolaVar),
                                                   Me.tipo_oggetto_descrittore.Signed)
                Else

                    numero_R2 = CType(
                                    Me.DevVar.Vettore_visualizzato(0, r21, r11),
                                    UInt64)

                    VALORE_RC1 = scalingV2.Bintoing_X(numero_R2,
                                                                 CInt(Me.tipo_oggetto_descrittore.BytesSingolaVar),
                                                                 Me.tipo_oggetto_descrittore.Signed)
                End If


                If Me.tipo_oggetto_descrittore.BytesSingolaVar = 1 Then
                    numero_R1 = CType(
                                        Me.DevVar.Vettore_visualizzato(0, r22, r12),
                                        Byte)

                    VALORE_RC2 = scalingV2.Bintoing_X(numero_R1,
                                                CInt(Me.tipo_oggetto_descrittore.BytesSingolaVar),
                                                Me.tipo_oggetto_descrittore.Signed)
                Else

                    numero_R2 = CType(
                                            Me.DevVar.Vettore_visualizzato(0, r22, r12),
                                            UInt64)

                    VALORE_RC2 = scalingV2.Bintoing_X(numero_R2,
                                                 CInt(Me.tipo_oggetto_descrittore.BytesSingolaVar),
                                                 Me.tipo_oggetto_descrittore.Signed)

                End If

                If inv Then
                    Dim i As Integer
                    i = 0
                    With Me.tipo_oggetto_descrittore

                        If .tipondim = 1 Then

                            Formato_BP1 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Format"))
                            VarName_BP1RC1 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Label"))
                            VarName_BP1RC2 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Label"))


                            ' Axis values come from the grid's column headers, with the 1-based
                            ' index minus 1 giving the Grid_New column. For example, r11 = 3 and
                            ' r12 = 5 give three values from columns 2, 3 and 4. Val turns a
                            ' non-numeric header into 0.
                            ReDim Valore_BP1RC(Math.Abs(r12 - r11))
                            For j As Integer = r11 To r12
                                Dim numero_RC As Double = Val(Me.Grid_New.Columns.Item(j - 1).HeaderCell.Value)
                                Valore_BP1RC(j - r11) = numero_RC
                            Next


                        ' For two-dimensional arrays, the BP1 outputs take their format and label
                        ' from the Bp2 data row and the column headers. The BP2 outputs take
                        ' theirs from the Bp1 data row and the row headers.
                        ElseIf .tipondim = 2 Then

                            Formato_BP1 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2Prefix & "Format"))
                            VarName_BP1RC1 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2Prefix & "Label"))
                            VarName_BP1RC2 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp2Prefix & "Label"))

                            ReDim Valore_BP1RC(Math.Abs(r12 - r11))
                            For j As Integer = r11 To r12
                                Dim numero_RC As Double = Val(Me.Grid_New.Columns.Item(j - 1).HeaderCell.Value)
                                Valore_BP1RC(j - r11) = numero_RC
                            Next


                            Formato_BP2 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Format"))
                            VarName_BP2RC1 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Label"))
                            VarName_BP2RC2 = CStr(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1DataRow.Item(MelriZaCommonModule.FormStates(Me._currentIndex).CalibrationArrayElementBp1Prefix & "Label"))

                            ReDim Valore_BP2RC(Math.Abs(r22 - r21))
                            For j As Integer = r21 To r22
                                Dim numero_RC As Double = Val(Me.Grid_New.Rows.Item(j - 1).HeaderCell.Value)
                                Valore_BP2RC(j - r21) = numero_RC
                            Next

                        End If


                    End With
                End If
            End If

            ' Returns True once the checks above pass, even when nothing is selected; in that case
            ' the value outputs keep what the caller passed in.
            Return True
        End If

    End Function

#End Region

End Class
End Namespace
