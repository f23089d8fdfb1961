' Dialog that edits the four scaling parameters G1, O1, G2 and O2 of the row in
' frmS.DatiScalatura.RigaSelezionata, and previews what that scaling gives over a chosen byte
' width, signed or unsigned. Inizializza must run first: it fills the four boxes from the row and
' computes the preview, and only then sets FormInizializzato, which keeps the change handlers
' inert during setup. A parameter box is checked on every text change. On Enter or on leaving the
' box, a value that validates makes the form recalculate the limits of calibration rows using this
' scaling, then the preview and chart, then the text description. Typing engineering limits in the
' preview boxes and pressing Enter works the other way, deriving new parameters through
' Ricava_conv_lineare_da_limiti. The shared InAggiornamento flag stops these chains from starting
' one another, and the OK, cancel and Escape paths record the outcome in ConfermaModifiche before
' closing.
Imports CalneZa.EvneZa
Imports CalneZa.StringModule

Namespace IxdeLio
Public Class FrmScalingEdit

#Region "Funzioni di controllo"

    ''' <summary>
    ''' Escape behaves like the cancel button _cmd_1: ConfermaModifiche is cleared before Close.
    ''' Every other key falls through to the empty Case Else.
    ''' </summary>
    Private Sub FrmScalingEdit_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' handles KeyDown
        '*******************************************************************

        Dim keyUnicodeChar As Integer = e.KeyCode
        Dim kEyCodedAscii As Integer = CInt(e.KeyData \ &H10000)

        Select Case keyUnicodeChar
            Case System.Windows.Forms.Keys.Escape
                frmS.DatiScalatura.ConfermaModifiche = False
                Close()

            Case Else

        End Select

    End Sub

    Private Sub FrmScalingEdit_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' FormClosed fires after the form has already closed, so nothing done in Chiudi can cancel
        ' the close.
        Chiudi()
    End Sub

#Region "PURI Parti from IntegraScalingInGrid in FORM3.FRM"

    ''' <summary>
    ''' Enter in the lower engineering-limit box derives new scaling parameters from both limit
    ''' boxes through AggiornaScaleDaLimiti. InAggiornamento stays set for the whole run, so the
    ''' SCALING_ KeyDown and LostFocus handlers that fire during it return without acting.
    ''' </summary>
    Private Sub ScalingPreviewMin_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ScalingPreviewMin.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' If an update is already in progress, the key is ignored rather than starting a
            ' nested one.
            If InAggiornamento Then
            Else
                InAggiornamento = True
                AggiornaScaleDaLimiti()
                InAggiornamento = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same as the lower-limit box. Either box starts the derivation, and the derivation always
    ''' reads both boxes.
    ''' </summary>
    Private Sub ScalingPreviewMax_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ScalingPreviewMax.KeyDown

        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If InAggiornamento Then
            Else
                InAggiornamento = True
                AggiornaScaleDaLimiti()
                InAggiornamento = False
            End If
        End If
    End Sub

#End Region

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O2_TextChanged(sender As Object, e As System.EventArgs) Handles SCALING_O2.TextChanged
        ' Runs on every text change, including the writes AggiornaScaleDaLimiti makes. It does not
        ' run during Inizializza or inside RicalcolaPreviewScala, where FormInizializzato is
        ' False. The fifth argument True marks this per-keystroke check; its result is ignored, so
        ' nothing is recalculated here.
        If FormInizializzato Then
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim Scalatura As System.Data.DataRow
            Scalatura = frmS.DatiScalatura.RigaSelezionata

            ' The box goes through a local and is written back afterwards, so SCALING_O2 ends up
            ' referring to whatever the call leaves in CampoNellaRiga.
            CampoNellaRiga = SCALING_O2
            frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", True, True)
            SCALING_O2 = CampoNellaRiga
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O2_LostFocus(sender As Object, e As System.EventArgs) Handles SCALING_O2.LostFocus
        ' Leaving the box commits it: the same validation with the fifth argument False. Only when
        ' it returns True are the dependent calibration rows, the preview and chart, and the
        ' description refreshed. Unlike the KeyDown handlers, this one also requires
        ' FormInizializzato, so focus changes during setup do nothing.
        If FormInizializzato Then
            If InAggiornamento Then
            Else
                InAggiornamento = True
                Dim CampoNellaRiga As System.Windows.Forms.TextBox
                Dim SwperRestituitoCoerenza As Boolean
                Dim ERRORS As New List(Of String)
                Dim Scalatura As System.Data.DataRow
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_O2
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_O2 = CampoNellaRiga

                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    ' The ID selects which calibration rows get their limits recalculated, and
                    ' Type is passed on to the description builder.
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                End If
                InAggiornamento = False
            End If
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SCALING_G2.KeyDown
        ' The guard is taken on every key, not only Enter, and released at the end. A non-Enter
        ' key therefore just sets and clears InAggiornamento. No FormInizializzato check is made
        ' here.
        If InAggiornamento Then
        Else
            InAggiornamento = True
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim SwperRestituitoCoerenza As Boolean
            Dim ERRORS As New List(Of String)
            Dim Scalatura As System.Data.DataRow

            ' Enter commits the value exactly as leaving the box does, so the effect shows without
            ' moving focus.
            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_G2
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_G2 = CampoNellaRiga
                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                Else

                End If

            End If

            InAggiornamento = False
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G2_LostFocus(sender As Object, e As System.EventArgs) Handles SCALING_G2.LostFocus
        ' Commit on leaving SCALING_G2: the same sequence as the other parameter boxes, refreshing
        ' only when validation returns True.
        If FormInizializzato Then
            If InAggiornamento Then
            Else
                InAggiornamento = True
                Dim CampoNellaRiga As System.Windows.Forms.TextBox
                Dim SwperRestituitoCoerenza As Boolean
                Dim ERRORS As New List(Of String)
                Dim Scalatura As System.Data.DataRow
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_G2
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_G2 = CampoNellaRiga

                ' The refresh order is the same everywhere: dependent rows, then preview and
                ' chart, then the description built from all four boxes.
                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                End If
                InAggiornamento = False
            End If
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G1_TextChanged(sender As Object, e As System.EventArgs) Handles SCALING_G1.TextChanged
        ' Per-keystroke check for SCALING_G1. The result is not used, and no recalculation
        ' follows.
        If FormInizializzato Then
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim Scalatura As System.Data.DataRow
            Scalatura = frmS.DatiScalatura.RigaSelezionata

            CampoNellaRiga = SCALING_G1
            frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", True, True)
            SCALING_G1 = CampoNellaRiga
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SCALING_G1.KeyDown
        ' Enter in SCALING_G1 commits it. The guard is held for every key, as in the other KeyDown
        ' handlers.
        If InAggiornamento Then
        Else
            InAggiornamento = True
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim SwperRestituitoCoerenza As Boolean
            Dim ERRORS As New List(Of String)
            Dim Scalatura As System.Data.DataRow

            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_G1
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_G1 = CampoNellaRiga
                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                Else

                End If

            End If

            InAggiornamento = False
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G1_LostFocus(sender As Object, e As System.EventArgs) Handles SCALING_G1.LostFocus
        ' Commit on leaving SCALING_G1, skipped while another chain holds InAggiornamento or
        ' before setup has finished.
        If FormInizializzato Then
            If InAggiornamento Then
            Else
                InAggiornamento = True
                Dim CampoNellaRiga As System.Windows.Forms.TextBox
                Dim SwperRestituitoCoerenza As Boolean
                Dim ERRORS As New List(Of String)
                Dim Scalatura As System.Data.DataRow
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_G1
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_G1 = CampoNellaRiga

                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                End If
                InAggiornamento = False
            End If
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SCALING_O1.KeyDown
        ' Enter in SCALING_O1 commits it through the same validate-then-refresh sequence.
        If InAggiornamento Then
        Else
            InAggiornamento = True
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim SwperRestituitoCoerenza As Boolean
            Dim ERRORS As New List(Of String)
            Dim Scalatura As System.Data.DataRow

            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_O1
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_O1 = CampoNellaRiga
                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                Else

                End If

            End If

            InAggiornamento = False
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O1_LostFocus(sender As Object, e As System.EventArgs) Handles SCALING_O1.LostFocus
        ' Commit on leaving SCALING_O1, using the same guards as the other LostFocus handlers.
        If FormInizializzato Then
            If InAggiornamento Then
            Else
                InAggiornamento = True
                Dim CampoNellaRiga As System.Windows.Forms.TextBox
                Dim SwperRestituitoCoerenza As Boolean
                Dim ERRORS As New List(Of String)
                Dim Scalatura As System.Data.DataRow
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_O1
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_O1 = CampoNellaRiga

                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                End If
                InAggiornamento = False
            End If
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O1_TextChanged(sender As Object, e As System.EventArgs) Handles SCALING_O1.TextChanged
        ' Per-keystroke check for SCALING_O1. The Call keyword makes no difference to how the
        ' result is discarded.
        If FormInizializzato Then
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim Scalatura As System.Data.DataRow
            Scalatura = frmS.DatiScalatura.RigaSelezionata

            CampoNellaRiga = SCALING_O1
            Call frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", True, True)
            SCALING_O1 = CampoNellaRiga
        End If

    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_G2_TextChanged(sender As Object, e As System.EventArgs) Handles SCALING_G2.TextChanged
        ' Per-keystroke check for SCALING_G2. It is inert until Inizializza has set
        ' FormInizializzato.
        If FormInizializzato Then
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim Scalatura As System.Data.DataRow
            Scalatura = frmS.DatiScalatura.RigaSelezionata

            CampoNellaRiga = SCALING_G2
            frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", True, True)
            SCALING_G2 = CampoNellaRiga
        End If
    End Sub

    ' modificato in ver 4.7.1.8
    Private Sub SCALING_O2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SCALING_O2.KeyDown
        ' Enter in SCALING_O2 commits it. Any other key only sets and clears the guard.
        If InAggiornamento Then
        Else
            InAggiornamento = True
            Dim CampoNellaRiga As System.Windows.Forms.TextBox
            Dim SwperRestituitoCoerenza As Boolean
            Dim ERRORS As New List(Of String)
            Dim Scalatura As System.Data.DataRow

            If e.KeyCode = System.Windows.Forms.Keys.Enter Then
                Scalatura = frmS.DatiScalatura.RigaSelezionata

                CampoNellaRiga = SCALING_O2
                SwperRestituitoCoerenza = frmS.ValidaCampoScalatura(Scalatura, CampoNellaRiga, False, "", False, True)
                SCALING_O2 = CampoNellaRiga
                If SwperRestituitoCoerenza Then
                    Scalatura = frmS.DatiScalatura.RigaSelezionata
                    RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))
                    RicalcolaPreviewScala()
                    frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))
                Else

                End If
            Else

            End If
            InAggiornamento = False
        End If
    End Sub

    Private Sub LabeldBMin_Click(sender As System.Object, e As System.EventArgs) Handles LabeldBMin.Click
    End Sub

#Region "PURI Parti from IntegraScalingInGrid in FORM3.FRM"

    '''<summary>
    ''' Ricalcola i limiti delle righe di calibrazione che usano la scalatura indicata
    ''' </summary>
    Public Sub RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(ByVal IDScalatura As String)


        ' Scans every table of DeviceDataSet whose name contains "Calibration", except
        ' "CalibrationScalings" itself. For each of four parameters (Var_, BreakPoint1,
        ' BreakPoint2, BreakPoint3), it recalculates the limits of every row whose scaling-ID
        ' column equals IDScalatura and whose parameter ParametroBloccato does not report as
        ' locked.
        For Each TAB As System.Data.DataTable In DeviceDataSet.Tables

            ' This test comes before the Contains check below, which this name would also pass.
            If TAB.TableName = "CalibrationScalings" Then Continue For

            If TAB.TableName.Contains("Calibration") Then

                ' Each ID column is optional per table; a table that lacks it is skipped for that
                ' parameter only.
                If TAB.Columns.Contains("Var_ScalingID") Then
                    For Each RIGA As System.Data.DataRow In TAB.Rows
                        ' IDs are compared as strings through StringaNonNull. And does not
                        ' short-circuit, so ParametroBloccato is evaluated for every row, matching
                        ' or not. A row with several columns pointing at this scaling is
                        ' recalculated once per matching column.
                        If StringaNonNull(RIGA, "Var_ScalingID") = IDScalatura And frmS.ParametroBloccato(RIGA, "Var_") = False Then
                            frmS.RicalcolaLimitiRiga(RIGA)
                        End If
                    Next
                End If

                If TAB.Columns.Contains("BreakPoint1_ScalingID") Then
                    For Each RIGA As System.Data.DataRow In TAB.Rows
                        If StringaNonNull(RIGA, "BreakPoint1_ScalingID") = IDScalatura And frmS.ParametroBloccato(RIGA, "BreakPoint1") = False Then
                            frmS.RicalcolaLimitiRiga(RIGA)
                        End If
                    Next
                End If
                If TAB.Columns.Contains("BreakPoint2_ScalingID") Then
                    For Each RIGA As System.Data.DataRow In TAB.Rows
                        If StringaNonNull(RIGA, "BreakPoint2_ScalingID") = IDScalatura And frmS.ParametroBloccato(RIGA, "BreakPoint2") = False Then
                            frmS.RicalcolaLimitiRiga(RIGA)
                        End If
                    Next
                End If
                If TAB.Columns.Contains("BreakPoint3_ScalingID") Then
                    For Each RIGA As System.Data.DataRow In TAB.Rows
                        If StringaNonNull(RIGA, "BreakPoint3_ScalingID") = IDScalatura And frmS.ParametroBloccato(RIGA, "BreakPoint3") = False Then
                            frmS.RicalcolaLimitiRiga(RIGA)
                        End If
                    Next
                End If

            End If


        Next
    End Sub

#End Region

#End Region

#Region "Dichiarazione variabili e costanti"

    ''' <summary>
    ''' Finestra di dialogo di editing delle scalature
    ''' </summary>
    Public Sub New()
        InitializeComponent()

#Region "Inizializzazione della licenza del Grafico LightningChart"

        'Inizializzazione della licenza del Grafico LightningChart
        Dim chartLicense As String = "YOUR-LIGHTNINGCHART-DEPLOYMENT-KEY"
        ' The deployment key is registered before IniGraficoXY below creates the chart instance.
        Arction.WinForms.Charting.LightningChartUltimate.SetDeploymentKey(chartLicense)

#End Region

        ' Set True here, so IniGraficoXY builds the chart and DisegnaGraficoScala draws into it.
        UsaLKCPerXY = True

        'Inizializzazione del grafico
        IniGraficoXY(UsaLKCPerXY)

    End Sub

    ''' <summary>
    ''' False until the end of Inizializza, and cleared for the duration of RicalcolaPreviewScala.
    ''' While it is False, the parameter TextChanged and LostFocus handlers and the combo and
    ''' checkbox handlers do nothing.
    ''' </summary>
    Private FormInizializzato As Boolean = False

#End Region

#Region "Variabili dei controlli utente"

    'Variabili dei controlli

#Region "Variabili del Grafico Legenda Y-X"
    ' Variabili del Grafico Legenda Y-X

#Region "Inizio: DICHIARAZIONE VARIABILI GESTIONE GRAFICO XY"

    ''' <summary>
    ''' Grafico della conversione binario-ingegneristico
    ''' </summary>
    Private GraficoL As Arction.WinForms.Charting.LightningChartUltimate

    ''' <summary>
    ''' Usa LightningChart per il grafico XY
    ''' </summary>
    Private UsaLKCPerXY As Boolean

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Builds the chart only when UsaGrafico is True and places it, docked to fill, in column 0,
    ''' row 1 of GeneralLayout.
    ''' </summary>
    Private Sub IniGraficoXY(ByVal UsaGrafico As Boolean)
        ' Inizializza il Grafico [XY]

        If UsaGrafico = True Then
            'aggiungo una posizione del grafico

            'Creating a new chart instance
            GraficoL = New Arction.WinForms.Charting.LightningChartUltimate()

            'Setting the parent of the lightningchartultimate. In this example, the current form
            GraficoL.Parent = Me


            ' The column and row arguments put the chart in that layout cell. With Dock set to
            ' Fill below, the cell decides its bounds, so the Location and Size set afterwards do
            ' not decide where it appears.
            Me.GeneralLayout.Controls.Add(GraficoL, 0, 1)

            'Setting the chart's title and visibility.
            GraficoL.Title.Visible = False

            'Removes default legend boxes
            GraficoL.ViewXY.LegendBoxes.Clear()

            'Setting the back color of the lightningchartultimate. This property will change background color of the chart.
            GraficoL.BackColor = Color.White
            ' Both the plain and gradient background colours are white, so the chart shows no
            ' gradient.
            GraficoL.Background.Color = Color.White
            GraficoL.Background.GradientColor = Color.White

            'Setting the ChartManager
            GraficoL.ChartManager = Nothing

            'Setting the dock property of the lightningchartultimate
            GraficoL.Dock = System.Windows.Forms.DockStyle.Fill

            'Setting the location of the lightningchartultimate
            GraficoL.Location = New System.Drawing.Point(3, 118)

            'Setting the minimum size of the lightningchartultimate.
            GraficoL.MinimumSize = New System.Drawing.Size(110, 90)

            'Setting the name property
            GraficoL.Name = "GraficoL"

            'Setting the size property of the lightningchartultimate
            GraficoL.Size = New System.Drawing.Size(686, 310)

            'Setting the tab of the lightningchartultimate
            GraficoL.TabIndex = 7

        End If

    End Sub

    ''' <summary>
    ''' Leaving a limit box without Enter recomputes the preview, which rewrites both limit boxes
    ''' from the current scaling. Limits typed but not confirmed with Enter are therefore replaced.
    ''' </summary>
    Private Sub ScalingPreviewMin_LostFocus(sender As Object, e As System.EventArgs) Handles ScalingPreviewMin.LostFocus

        RicalcolaPreviewScala()

    End Sub

    ''' <summary>
    ''' Same as the lower-limit box: an unconfirmed upper limit is overwritten by the computed one.
    ''' </summary>
    Private Sub ScalingPreviewMax_LostFocus(sender As System.Object, e As System.EventArgs) Handles ScalingPreviewMax.LostFocus

        RicalcolaPreviewScala()

    End Sub

    Private Sub ScalingPreviewMin_TextChanged(sender As Object, e As System.EventArgs) Handles ScalingPreviewMin.TextChanged
    End Sub

#Region "Dichiarazione variabili e costanti"

    ''' <summary>
    ''' Re-entrancy guard shared by every commit path. It is held while one
    ''' validation-and-recalculation chain runs, so the KeyDown and LostFocus handlers it triggers
    ''' return without acting.
    ''' </summary>
    Private InAggiornamento As Boolean

#End Region

#Region "Aggiorna scalatura da limiti inseriti"

    ''' <summary>
    ''' Reacts only to user changes. RicalcolaPreviewScala clears FormInizializzato and disables the
    ''' combo while it may set SelectedIndex, so that change does not call it again.
    ''' </summary>
    Private Sub ScalingPreviewBytesCombo_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ScalingPreviewBytesCombo.SelectedIndexChanged
        If FormInizializzato Then
            If ScalingPreviewBytesCombo.Enabled Then
                RicalcolaPreviewScala()
            End If
        End If
    End Sub

#End Region

#Region "RiCALCOLA PREVIEW SCALATURA"

    ''' <summary>
    ''' Ricalcola la Preview della Scalatura selezionata
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RicalcolaPreviewScala()

        ' Both exits skip the whole recalculation. The form is disabled while Inizializza and
        ' AggiornaScaleDaLimiti write the parameter boxes, and nothing is done until
        ' frmDeviceEditor has been created.
        If Enabled = False Then Exit Sub
        If frmDeviceEditor.Created = False Then Exit Sub

        'Prendi dimensione dato
        Dim ByteNum As Byte

        ' Limits can be typed only for unsigned previews; in signed mode the boxes are
        ' display-only.
        ScalingPreviewMin.Enabled = Not (ScalingPreviewSigned.Checked)
        ScalingPreviewMax.Enabled = Not (ScalingPreviewSigned.Checked)

        ' FormInizializzato is saved and cleared, and the combo and checkbox are disabled, so the
        ' SelectedIndex change below does not re-enter through their handlers. Both are restored
        ' at the end.
        Dim OldSw As Boolean = FormInizializzato
        FormInizializzato = False
        ScalingPreviewBytesCombo.Enabled = False
        ScalingPreviewSigned.Enabled = False

        ' With no selection, the first entry is chosen before its text is read.
        If ScalingPreviewBytesCombo.SelectedIndex < 0 Then
            ScalingPreviewBytesCombo.SelectedIndex = 0
            ScalingPreviewBytesCombo.Refresh()
        End If

        ' Val gives 0 for empty or non-numeric text, which is then raised to 1 byte.
        ByteNum = Val(ScalingPreviewBytesCombo.Text)
        If ByteNum = 0 Then ByteNum = 1

        Dim TotaleByte As ULong = Math.Pow(256, (ByteNum))
        Dim ByteMin As ULong
        Dim ByteMax As ULong

        If ScalingPreviewSigned.Checked = False Then
            ByteMin = 0
            ByteMax = TotaleByte - 1
        Else
            ByteMin = TotaleByte / 2
            ByteMax = TotaleByte / 2 - 1
        End If

        Dim EngValMinPreview As Double
        Dim EngValMaxPreview As Double

        Dim Signed As Boolean = ScalingPreviewSigned.Checked
        Dim PuntoLs As Boolean = False

        Dim BinMin As ULong
        Dim BinMax As ULong

        Dim ConvCheck As New GallaNor.ScaleConverter
        ' The converter is built from the four values stored in the row, not from the text boxes.
        ' The remaining constructor arguments are fixed.
        ConvCheck = New GallaNor.ScaleConverter(CDbl(frmS.DatiScalatura.RigaSelezionata("G1")), CDbl(frmS.DatiScalatura.RigaSelezionata("O1")), CDbl(frmS.DatiScalatura.RigaSelezionata("G2")), CDbl(frmS.DatiScalatura.RigaSelezionata("O2")), 1.0#, 0.0#, 1, 0, 0, 0, 0)

        ' MinMaxIngCalcolato returns the engineering and binary limits for ByteNum bytes and the
        ' chosen sign through its last four arguments.
        MinMaxIngCalcolato(ConvCheck, ByteNum, 0, Signed, PuntoLs,
                           EngValMinPreview, EngValMaxPreview, BinMin, BinMax)

        LabeldBMin.Text = GetLangItem("frmScalingEdit", "LABEL_MIN", Nothing)
        LabeldBMax.Text = GetLangItem("frmScalingEdit", "LABEL_MAX", Nothing)
        ' Binary limits are shown in brackets. The engineering limits are written with "." as
        ' separator, the form AggiornaScaleDaLimiti reads back with Val.
        xdmin.Text = "[" & Trim(Str(BinMin)) & "]"
        xdmax.Text = "[" & Trim(Str(BinMax)) & "]"
        ScalingPreviewMin.Text = NUM_to_STRINGA_decimali_significativi(EngValMinPreview, 10, ".")
        ScalingPreviewMax.Text = NUM_to_STRINGA_decimali_significativi(EngValMaxPreview, 10, ".")

        ScalingPreviewBytesCombo.Enabled = True
        ScalingPreviewSigned.Enabled = True

        ' The chart is redrawn before FormInizializzato is restored, so any events it causes are
        ' still ignored.
        AggiornaGrafico()

        FormInizializzato = OldSw

    End Sub

#End Region

#Region "Grafico della scalatura"

    Private Sub AggiornaGrafico()
        DisegnaGraficoScala()
    End Sub

    ''' <summary>
    ''' Disegna nel grafico il valore ingegneristico per ogni valore binario
    ''' </summary>
    Private Sub DisegnaGraficoScala()
        ' Evaluates the scaling for every code of the chosen width and plots engineering value
        ' against code index as unconnected points. For 1 byte there are 256 points. In signed
        ' mode index j stands for code j − 128, so index 0 carries the value of −128 and index 255
        ' the value of 127.
        Dim NumByte As Byte
        Dim Segno As Boolean
        Dim Conv As New GallaNor.ScaleConverter
        ' The same converter as the preview, built from the row's stored parameters.
        Conv = New GallaNor.ScaleConverter(CDbl(frmS.DatiScalatura.RigaSelezionata("G1")), CDbl(frmS.DatiScalatura.RigaSelezionata("O1")), CDbl(frmS.DatiScalatura.RigaSelezionata("G2")), CDbl(frmS.DatiScalatura.RigaSelezionata("O2")), 1.0#, 0.0#, 1, 0, 0, 0, 0)

        Dim MinPreview As Double = CDbl(ScalingPreviewMin.Text)
        Dim MaxPreview As Double = CDbl(ScalingPreviewMax.Text)
        ' CByte is used here instead of Val, so text that is not a number raises an exception
        ' instead of becoming 0.
        NumByte = CByte(ScalingPreviewBytesCombo.Text)
        Segno = ScalingPreviewSigned.Checked

        ' 256 raised to the byte count: 1 byte gives 256 codes, 2 bytes give 65536.
        Dim NumPunti As Integer = CInt(Math.Pow(256, NumByte))
        ' Both start at the opposite extreme, so the first finite value sets each. If no value is
        ' finite, they stay at ±MaxValue, which the test after the loop detects.
        Dim MinIng As Double = Double.MaxValue
        Dim MaxIng As Double = Double.MinValue
        Dim ValoriIng(NumPunti - 1) As Double
        Dim ValoriBin(NumPunti - 1) As Double
        Dim ValoreBin As Double

        Dim i As Integer
        For i = 0 To NumPunti - 1
            If Segno Then
                ValoriBin(i) = CInt(i - NumPunti / 2)
            Else
                ValoriBin(i) = i
            End If
        Next

        For j As Integer = 0 To NumPunti - 1
            If Segno Then
                ValoreBin = j - NumPunti / 2
            Else
                ValoreBin = j
            End If

            ' In signed mode ValoreBin is negative for the lower half of j. ForcePositive is
            ' applied to it before Bintoing_X converts it.
            Dim ValoreIng As Double = Conv.Bintoing_X(ForcePositive(ValoreBin, NumByte, Segno), NumByte, Segno)

            ' Infinite results are stored as ±Double.MaxValue so the point array stays finite, but
            ' they do not widen the Y range.
            If Not Double.IsInfinity(ValoreIng) Then
                ValoriIng(j) = ValoreIng
                If ValoreIng < MinIng Then MinIng = ValoreIng
                If ValoreIng > MaxIng Then MaxIng = ValoreIng
            ElseIf Double.IsPositiveInfinity(ValoreIng) Then
                ValoriIng(j) = Double.MaxValue
            ElseIf Double.IsNegativeInfinity(ValoreIng) Then
                ValoriIng(j) = Double.MinValue
            End If
        Next

        ' True when no code gave a finite value, since Double.MinValue equals −Double.MaxValue.
        ' The previous series is removed and nothing is drawn.
        If Math.Abs(MinIng) = Double.MaxValue Or Math.Abs(MaxIng) = Double.MaxValue Then
            If UsaLKCPerXY Then
                If GraficoL IsNot Nothing Then
                    If GraficoL.ViewXY.FreeformPointLineSeries.Count > 0 Then GraficoL.ViewXY.FreeformPointLineSeries.Clear()
                End If
            End If
        Else
            If UsaLKCPerXY Then
                ' BeginUpdate and EndUpdate wrap the rebuild. Old series are cleared first, so
                ' FreeformPointLineSeries(0) below is the one added here.
                GraficoL.BeginUpdate()

                If GraficoL.ViewXY.FreeformPointLineSeries.Count > 0 Then GraficoL.ViewXY.FreeformPointLineSeries.Clear()

                ' X spans the code indices, and Y spans the finite engineering range just found.
                Dim AsseX As Arction.WinForms.Charting.Axes.AxisX = GraficoL.ViewXY.XAxes(0)
                AsseX.Minimum = 0
                AsseX.Maximum = NumPunti
                AsseX.ValueType = CType(1, Arction.WinForms.Charting.AxisValueType)
                AsseX.ScrollMode = Arction.WinForms.Charting.XAxisScrollMode.None
                AsseX.Title.Visible = False
                AsseX.LabelsVisible = True
                AsseX.LabelsColor = Color.Black

                Dim AsseY As Arction.WinForms.Charting.Axes.AxisY = GraficoL.ViewXY.YAxes(0)
                AsseY.Minimum = MinIng
                AsseY.Maximum = MaxIng
                AsseY.ValueType = CType(1, Arction.WinForms.Charting.AxisValueType)
                AsseY.Title.Visible = False
                AsseY.LabelsVisible = True
                AsseY.LabelsColor = Color.Black

                Dim Serie As New Arction.WinForms.Charting.SeriesXY.FreeformPointLineSeries(GraficoL.ViewXY, AsseX, GraficoL.ViewXY.YAxes(0))
                Serie.Title.Visible = False
                Serie.Title.Color = Serie.LineStyle.Color
                ' Points only, with no connecting line: hollow 3×3 markers with a yellow border,
                ' not interactive.
                Serie.LineVisible = False
                Serie.PointsVisible = True
                Serie.PointStyle.Shape = CType(7, Arction.WinForms.Charting.Shape)
                Serie.PointStyle.Color1 = Color.Transparent
                Serie.PointStyle.Color2 = Color.Transparent
                Serie.PointStyle.BorderColor = Color.Yellow
                Serie.PointStyle.BorderWidth = 1
                Serie.PointStyle.Height = 3
                Serie.PointStyle.Width = 3
                Serie.PointStyle.Angle = 0
                Serie.MouseInteraction = False
                GraficoL.ViewXY.FreeformPointLineSeries.Add(Serie)

                GraficoL.ViewXY.AxisLayout.AutoAdjustMargins = False
                GraficoL.ViewXY.AxisLayout.XAxisAutoPlacement = CType(2, Arction.WinForms.Charting.XAxisAutoPlacement)
                GraficoL.ViewXY.AxisLayout.XAxisAutoPlacement = CType(2, Arction.WinForms.Charting.XAxisAutoPlacement)
                GraficoL.ViewXY.Margins = New System.Windows.Forms.Padding(80, 80, 30, 30)

                Dim NumPuntiSerie As Integer = NumPunti
                Dim Punti As Arction.WinForms.Charting.SeriesPoint() = New Arction.WinForms.Charting.SeriesPoint() {}
                Array.Resize(Punti, NumPuntiSerie)
                ' X is the index k, not the signed code, so in signed mode the plot is shifted
                ' right by NumPunti/2.
                For k As Integer = 0 To NumPuntiSerie - 1
                    Punti(k).X = k
                    Punti(k).Y = ValoriIng(k)
                Next

                GraficoL.ViewXY.FreeformPointLineSeries(0).Points = Punti
                ' The X range runs one step past NumPunti so the last point sits inside the axis.
                GraficoL.ViewXY.XAxes(0).SetRange(0, NumPuntiSerie + 1)
                GraficoL.ViewXY.YAxes(0).SetRange(MinIng, MaxIng)
                GraficoL.Refresh()
                GraficoL.EndUpdate()
            End If
        End If
    End Sub

#End Region

    Public Sub Chiudi()


    End Sub

#Region "Inizializza form"

    ''' <summary>
    ''' Must run before the form is used. ConfermaModifiche starts False, so any close other than
    ''' _cmd_0 leaves the edit unconfirmed.
    ''' </summary>
    Public Sub Inizializza()

        frmS.DatiScalatura.ConfermaModifiche = False

        ImpostaControllo(Me)
        Call CalneZa.EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, Me.Name, True)

        ToolTip1.SetToolTip(ScalingPreviewMin, GetLangItem("frmScalingEdit", "TOOLTIP_LIMITSTOSCALING", Nothing))
        ToolTip1.SetToolTip(ScalingPreviewMax, GetLangItem("frmScalingEdit", "TOOLTIP_LIMITSTOSCALING", Nothing))

        ' While the form is disabled, RicalcolaPreviewScala returns at once. FormInizializzato is
        ' still False, so the TextChanged handlers also skip these four writes.
        Me.Enabled = False

        ' The boxes show the row's values with "." as decimal separator, the same form the rest of
        ' the dialog writes.
        SCALING_G1.Text = NUM_to_STRINGA_decimali_significativi(CDbl(frmS.DatiScalatura.RigaSelezionata("G1")), 10, ".")
        SCALING_O1.Text = NUM_to_STRINGA_decimali_significativi(CDbl(frmS.DatiScalatura.RigaSelezionata("O1")), 10, ".")
        SCALING_G2.Text = NUM_to_STRINGA_decimali_significativi(CDbl(frmS.DatiScalatura.RigaSelezionata("G2")), 10, ".")
        SCALING_O2.Text = NUM_to_STRINGA_decimali_significativi(CDbl(frmS.DatiScalatura.RigaSelezionata("O2")), 10, ".")

        Me.Enabled = True

        ' The preview runs after the form is re-enabled. FormInizializzato is set last, so no
        ' change handler acted during setup.
        RicalcolaPreviewScala()
        FormInizializzato = True   ' 05.06.1 Modifica per ciucciare iniziale

    End Sub

#End Region

    ''' <summary>
    ''' Ricava una conversione lineare dai limiti binari e ingegneristici
    ''' </summary>
    Public Sub Ricava_conv_lineare_da_limiti(ByVal MinBinV As Long, ByVal MaxBinV As Long, ByVal EngVdiMinBin As Double, ByVal EngVdiMaxBin As Double, ByRef lg1 As Double, ByRef lo1 As Double, ByRef lg2 As Double, ByRef lo2 As Double)
        ' Fits a straight line through (MinBinV, EngVdiMinBin) and (MaxBinV, EngVdiMaxBin): slope
        ' into lg1, offset EngVdiMinBin into lo1, lg2 = 0 and lo2 = 1. Any slope below 1, negative
        ' ones included, is replaced by lg1 = 1, with its reciprocal in lo2 and lo1 multiplied by
        ' it. Example, 0..255 to 0..1000: lg1 ≈ 3.9216, lo1 = 0, lo2 = 1. Example, 0..255 to
        ' 0..10: 10/255 < 1, so lg1 = 1, lo2 = 25.5, lo1 = 0.
        Dim Reciproco As Double
        Dim DeltaIng As Double = EngVdiMaxBin - EngVdiMinBin
        ' A zero span on either side returns before anything is assigned, leaving all four ByRef
        ' outputs as the caller passed them.
        If DeltaIng = 0 Then Exit Sub
        Dim DeltaBin As Double = MaxBinV - MinBinV
        If DeltaBin = 0 Then Exit Sub

        lg2 = 0
        lo2 = 1
        lg1 = DeltaIng / DeltaBin
        lo1 = EngVdiMinBin

        If lg1 < 1 Then
            Reciproco = 1 / lg1
            lg1 = 1
            lo2 = Reciproco
            lo1 = EngVdiMinBin * lo2
        End If
    End Sub

    ''' <summary>
    ''' Ricalcola i parametri di scalatura a partire dai limiti inseriti
    ''' </summary>
    Public Sub AggiornaScaleDaLimiti()
        'Prendi dimensione dato
        Dim ByteNum As Byte

        ' Same width handling as the preview: unreadable or empty text counts as 1 byte.
        ByteNum = Val(ScalingPreviewBytesCombo.Text)
        If ByteNum = 0 Then ByteNum = 1

        Dim ByteMin As Long
        Dim ByteMax As Long

        ' Unsigned ranges run from 0 to 256^n − 1: 1 byte gives 0..255, 2 bytes give 0..65535.
        If ScalingPreviewSigned.Checked = False Then
            ByteMin = 0
            ByteMax = Math.Pow(256, (ByteNum)) - 1
        Else
            ByteMin = Math.Pow(256, (ByteNum)) / 2
            ByteMax = Math.Pow(256, (ByteNum)) / 2 - 1
        End If

        Dim lg1 As Double = CDbl(frmS.DatiScalatura.RigaSelezionata("G1"))
        Dim lo1 As Double = CDbl(frmS.DatiScalatura.RigaSelezionata("O1"))
        Dim lg2 As Double = CDbl(frmS.DatiScalatura.RigaSelezionata("G2"))
        Dim lo2 As Double = CDbl(frmS.DatiScalatura.RigaSelezionata("O2"))

        ' Val reads "." as the decimal separator whatever the culture, matching how the boxes are
        ' written, and gives 0 for text it cannot read. If both limits read the same, the
        ' derivation returns early and the four fields keep the current scaling.
        Ricava_conv_lineare_da_limiti(ByteMin, ByteMax, Val(ScalingPreviewMin.Text), Val(ScalingPreviewMax.Text), lg1, lo1, lg2, lo2)

        Dim ERRORS As New List(Of String)
        ' The form is disabled while the boxes are rewritten, so RicalcolaPreviewScala does
        ' nothing in between. FormInizializzato stays True, so each write still fires that box's
        ' TextChanged check.
        Me.Enabled = False

        SCALING_G1.Text = NUM_to_STRINGA_decimali_significativi(lg1, 10, ".")
        SCALING_O1.Text = NUM_to_STRINGA_decimali_significativi(lo1, 10, ".")
        SCALING_G2.Text = NUM_to_STRINGA_decimali_significativi(lg2, 10, ".")
        SCALING_O2.Text = NUM_to_STRINGA_decimali_significativi(lo2, 10, ".")

        Dim So As System.Data.DataRow
        Dim CAMPO As System.Windows.Forms.TextBox

        ' Each box is then validated in commit mode (fifth argument False). The return values are
        ' not checked, and the recalculation below runs regardless.
        So = frmS.DatiScalatura.RigaSelezionata
        CAMPO = SCALING_G1
        frmS.ValidaCampoScalatura(So, CAMPO, False, "", False, True)
        SCALING_G1 = CAMPO

        So = frmS.DatiScalatura.RigaSelezionata
        CAMPO = SCALING_O1
        frmS.ValidaCampoScalatura(So, CAMPO, False, "", False, True)
        SCALING_O1 = CAMPO

        So = frmS.DatiScalatura.RigaSelezionata
        CAMPO = SCALING_G2
        frmS.ValidaCampoScalatura(So, CAMPO, False, "", False, True)
        SCALING_G2 = CAMPO

        So = frmS.DatiScalatura.RigaSelezionata
        CAMPO = SCALING_O2
        frmS.ValidaCampoScalatura(So, CAMPO, False, "", False, True)
        SCALING_O2 = CAMPO

        Me.Enabled = True

        Dim Scalatura As System.Data.DataRow
        Scalatura = frmS.DatiScalatura.RigaSelezionata
        ' The order matches the per-box commit: dependent calibration rows, then preview and
        ' chart, then the description.
        RicalcolaMinMaxAlVariareDiUnParametroDiScalatura(CStr(Scalatura("ID")))

        RicalcolaPreviewScala()

        frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(Scalatura("Type")))   ' AGGIORNA LA DESCRIZIONE IN LETTERALE DELLA SCALATURA

    End Sub

    ''' <summary>
    ''' Same guard as the byte combo. RicalcolaPreviewScala disables the checkbox while it runs, so
    ''' its own changes do not call it again.
    ''' </summary>
    Private Sub ScalingPreviewSigned_CheckedChanged(sender As Object, e As System.EventArgs) Handles ScalingPreviewSigned.CheckedChanged
        If FormInizializzato Then

            If ScalingPreviewSigned.Enabled Then
                RicalcolaPreviewScala()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancel path, identical to Escape: ConfermaModifiche is cleared, then the form closes.
    ''' </summary>
    Private Sub _cmd_1_Click(sender As System.Object, e As System.EventArgs) Handles _cmd_1.Click
        frmS.DatiScalatura.ConfermaModifiche = False
        Close()
    End Sub

    ''' <summary>
    ''' The only path in this form that sets ConfermaModifiche to True before closing.
    ''' </summary>
    Private Sub _cmd_0_Click(sender As System.Object, e As System.EventArgs) Handles _cmd_0.Click
        frmS.DatiScalatura.ConfermaModifiche = True
        Close()
    End Sub

    ''' <summary>
    ''' Gestisce la Chiusura Automatica della videata
    ''' </summary>
    Private Sub TimerChiusura_Tick(sender As Object, e As System.EventArgs) Handles TimerChiusura.Tick
        ' Closes only when ChiusuraAutomatica is set, leaving ConfermaModifiche at whatever value
        ' it has. Any exception from Close is swallowed, so the timer keeps ticking.
        If ChiusuraAutomatica Then
            Try
                Close()
            Catch ex As Exception

            End Try
        End If


    End Sub


End Class
End Namespace
