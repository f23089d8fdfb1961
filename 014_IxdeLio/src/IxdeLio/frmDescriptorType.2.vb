' A picker dialog for calibration descriptors. The caller sets MyDb and Categoria before showing
' it, because Load reads them. On load the form localizes its texts and passes the
' CalibrationTypes table, filtered by category, to CollegaTabellaALista for DescList. OK or a
' double-click copies the selected item into DescriptorName and closes with DialogResult.OK, while
' Cancel or annulla closes with DialogResult.Cancel.
Imports CalneZa
Imports DorroLio

Namespace IxdeLio
Public Class frmDescriptorType
    ''' <summary>
    ''' The caller reads this only after DialogResult.OK; cancelling leaves it unchanged.
    ''' </summary>
    Public DescriptorName As String
    Public MyDb As dataset
    Public Categoria As Integer
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A SelectedIndex of -1 means nothing is selected, so the dialog stays open and
        ' DialogResult is not set.
        If (DescList.SelectedIndex = -1) Then             ' se non è stata selezionata alcuna descrizione ...
            Exit Sub                                      ' ... esce subito!
        End If
        DescriptorName = DescList.Items.Item(DescList.SelectedIndex)                   ' altrimenti restituisci la descrizione selezionata
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub DescList_dbClick(ByVal sender As Object, ByVal e As EventArgs) Handles DescList.DoubleClick
        If (DescList.SelectedIndex = -1) Then             ' se non è stata selezionata alcuna descrizione ...
            Exit Sub                                      ' ... esce subito!
        End If
        DescriptorName = DescList.Items.Item(DescList.SelectedIndex)                   ' altrimenti restituisci la descrizione selezionata
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        annulla()
    End Sub

    Public Sub annulla()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmDescriptorType_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Carico_lingua_form(FRM_DESCRIPTOR_TYPE, LINGUA_PROGETTO, Me, Me.Name, True)
        If (CalibrazioniValide(MyDb)) Then
            ' Str puts a leading space before non-negative numbers, so a Categoria of 3 gives
            ' "Category =  3".
            CollegaTabellaALista(MyDb, MyDb.Tables("CalibrationTypes"), DescList, "ID", "Category = " & Str(Categoria))
        End If
        ' An empty list leaves nothing to confirm, so OK is disabled and the tooltip explains why.
        Me.OK_Button.Enabled = DescList.Items.Count > 0
        If (DescList.Items.Count = 0) Then
            ToolTip1.SetToolTip(DescList, Get_language_message(Me.Name, "TXT1", Nothing))
        End If

    End Sub

    Private Sub TimerChiusura_Tick(sender As Object, e As EventArgs) Handles TimerChiusura.Tick
        If (ClosePolicy.timer_chiusura_elf) Then

            Try
                ' Any exception from Close is caught and ignored, so a timer tick never raises
                ' one.
                Me.Close()
            Catch ex As Exception

            End Try
        End If

    End Sub

End Class
End Namespace
