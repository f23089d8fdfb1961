' Shows a pick list of calibration types for one category. The caller sets MyDb and Categoria
' before showing the form. OK or a double-click stores the chosen item in DescriptorName and
' returns OK; Cancel returns Cancel.
Imports CalneZa

Namespace IxdeLio
Public Class FrmDescriptorType
    
    ''' <summary>
    ''' Set only when the dialog ends with OK; otherwise it keeps its earlier value.
    ''' </summary>
    Public DescriptorName As String
    Public MyDb As DataSet
    Public Categoria As Integer
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        ' With nothing selected, the click is ignored and the dialog stays open.
        If DescList.SelectedIndex = -1 Then Return
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub DescList_DoubleClick(sender As Object, e As EventArgs) Handles DescList.DoubleClick

        If DescList.SelectedIndex = -1 Then Return
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        annulla()

    End Sub
    Public Sub annulla()

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
    Private Sub FrmDescriptorType_Load(sender As Object, e As EventArgs) Handles Me.Load
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, Me.Name, True)

        If ECTCalibrationMethods.CalibrazioniValide(MyDb) Then

            ' Str puts a leading space before non-negative numbers, so Categoria 3 gives the
            ' filter "Category =  3".
            DorroLio.EFIDbModule.CollegaTabellaALista(MyDb, MyDb.Tables("CalibrationTypes"), DescList, "ID", "Category = " & Str(Categoria))

        End If

        ' An empty list, for example when the calibrations check fails, disables OK and shows a
        ' localized tooltip instead.
        OK_Button.Enabled = (DescList.Items.Count > 0)
        If (DescList.Items.Count = 0) Then
            ToolTip1.SetToolTip(DescList, GetLangItem(Name, "TXT1", Nothing))
        End If
    End Sub

    Private Sub TimerChiusura_Tick(sender As Object, e As EventArgs) Handles TimerChiusura.Tick
        If ChiusuraAutomatica Then
            ' Errors from Close are swallowed so the timer tick never raises.
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If

    End Sub
End Class
End Namespace
