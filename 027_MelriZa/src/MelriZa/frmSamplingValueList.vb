' Shows a grid with one row for each updatable control of the window selected by the index given
' to the constructor, skipping controls of type CTRL_TYPE_DIAGCONTROLNET. Each row shows the
' control's title and its sampling interval or a localized word for its sampling mode. The
' constructor stores the window index and sets the column headers, and the Load handler reads
' ControlCache with that index to fill the rows. Pressing Escape closes the form.
Imports AppContext
Imports MelriZaCommon

Namespace MelriZa
Public Class frmSamplingValueList

    ''' <summary>
    ''' Index into ControlCache, set in the constructor before Load uses it.
    ''' </summary>
    Dim wincounter As Integer

    Private Sub form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim keyCode As Integer = e.KeyCode
        Dim shift As Integer = e.KeyData \ &H10000
        Select Case keyCode
            ' KeyPreview, set in Load, lets the form receive Escape even when the grid has focus.
            Case System.Windows.Forms.Keys.Escape
                ClosePopupForm()
            Case Else
        End Select
    End Sub

    Private Sub ClosePopupForm()
        Me.Close()
    End Sub

    Private Sub frmSamplingValueList_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        CalneZa.EvneZa.Carico_lingua_form(AppContext.AppContext.LanguageData, OperatorName, Me, CType(Me.Name, String), False)

        KeyPreview = True

        ' Counts matching controls first so that all rows can be added in one call, then fills
        ' them in a second pass.
        Dim ctrl_aggiornabile_counter As Integer = 0

        For Each CTRLTABELLA As TalvaLor.CtrlWinClass In ControlCache(wincounter).Values
            If CTRLTABELLA.CtrlAggiornabile = True And CTRLTABELLA.tipo <> TalvaLor.CtrlWinType.CTRL_TYPE_DIAGCONTROLNET Then
                ctrl_aggiornabile_counter += 1
            End If
        Next
        ' DataGridViewRowCollection.Add with a count throws when the count is less than 1, so
        ' nothing is added when no control matches.
        If ctrl_aggiornabile_counter > 0 Then
            SamplingValueList.Rows.Add(ctrl_aggiornabile_counter)
        End If

        ctrl_aggiornabile_counter = 0
        ' This loop must use the same filter and go over the same collection as the counting loop,
        ' so that row index ctrl_aggiornabile_counter - 1 lines up with the rows added above.
        For Each CTRLTABELLA As TalvaLor.CtrlWinClass In ControlCache(wincounter).Values
            If CTRLTABELLA.CtrlAggiornabile = True And CTRLTABELLA.tipo <> TalvaLor.CtrlWinType.CTRL_TYPE_DIAGCONTROLNET Then
                ctrl_aggiornabile_counter += 1
                SamplingValueList.Rows(ctrl_aggiornabile_counter - 1).Cells("VariableName").Value = CTRLTABELLA.CustomTitle
                ' The three time-based types show the minimum interval in seconds as a number.
                ' Disabled and Continous show localized phrases. Any other type leaves the
                ' Interval cell empty.
                Select Case CTRLTABELLA.SamplingType
                    Case TalvaLor.SampleType.TimeOnChange_Type, TalvaLor.SampleType.TimeOnRequest_Type, TalvaLor.SampleType.TimePolling_type
                        SamplingValueList.Rows(ctrl_aggiornabile_counter - 1).Cells("Interval").Value = CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CTRLTABELLA.MinimumSamplingIntervalInSeconds)
                    Case TalvaLor.SampleType.Disabled_Type
                        SamplingValueList.Rows(ctrl_aggiornabile_counter - 1).Cells("Interval").Value = Trim(AppContext.LoadPhrase("frmSamplingValueList", "DISABLED", Nothing))
                    Case TalvaLor.SampleType.Continous
                        SamplingValueList.Rows(ctrl_aggiornabile_counter - 1).Cells("Interval").Value = Trim(AppContext.LoadPhrase("frmSamplingValueList", "MAXSPEED", Nothing))
                End Select
            End If
        Next

    End Sub

    Private Sub SamplingValueList_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SamplingValueList.CellContentClick

    End Sub

    ''' <summary>
    ''' The grid columns "VariableName" and "Interval" must exist after InitializeComponent, because
    ''' their headers are looked up by name.
    ''' </summary>
    Sub New(ByVal WindowIndex_In As Integer)
        InitializeComponent()
        wincounter = WindowIndex_In
        SamplingValueList.Columns("VariableName").HeaderText = Trim(AppContext.LoadPhrase("frmSamplingValueList", "NameColumnHeader", Nothing))
        SamplingValueList.Columns("Interval").HeaderText = Trim(AppContext.LoadPhrase("frmSamplingValueList", "IntervalColumnHeader", Nothing))
    End Sub
End Class
End Namespace
