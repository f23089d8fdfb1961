' A dialog for choosing a descriptor ID. The caller sets MyDb, Categoria and DeviceName before
' showing it, because the Load handler reads them. Load lists the CalibrationTypes IDs in the
' given category. If the descriptor service returns any IDs for the device, entries missing from
' that result are dropped. OK or a double-click stores the chosen ID in DescriptorName and closes
' with DialogResult.OK; cancel and the timer close with Cancel.
Imports CalneZa
Imports AppContext
Imports MelriZaCommon

Namespace MelriZa
Public Class frmDescriptorType
    Dim FormTitle As String
    Public DeviceName As String
    Public DescriptorName As String
    Public MyDb As DataSet
    Public Categoria As Integer

    ''' <summary>
    ''' Set by the constructor and passed on to the descriptor service.
    ''' </summary>
    Public Calibration1basedindex As Integer


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' With nothing selected the dialog stays open and DescriptorName is unchanged.
        If (DescList.SelectedIndex = -1) Then Exit Sub
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub DescList_DoubleClick(sender As Object, e As EventArgs) Handles DescList.DoubleClick
        If (DescList.SelectedIndex = -1) Then Exit Sub
        DescriptorName = DescList.Items(DescList.SelectedIndex)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        annulla()
    End Sub
    Public Sub annulla()
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmDescriptorType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Carico_lingua_form(AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, Me, Me.Name, False)
        Dim needMenu As Boolean
        If CalibrazioniValide(MyDb) Then
            DescList.Items.Clear()

            ' Str puts a leading space before non-negative numbers, so category 3 gives the filter
            ' "Category =  3", which still parses.
            For Each row As DataRow In MyDb.Tables("CalibrationTypes").Select("Category = " & Str(Categoria))
                DescList.Items.Add(row("ID"))
            Next
            Dim FoundElements As List(Of String)
            FoundElements = AppContext.AppContext.DescriptorService.GetCurrentDescriptorECU(MelriZaCommonModule.IsGridVisible, AppContext.AppContext.Devices(0).ECTCommObj, DeviceCatalog, DeviceName, MyDb, Categoria, Calibration1basedindex, needMenu)
            ' rimuove dall'elenco tutti gli elementi che non matchano il general id
            If FoundElements.Count > 0 Then
                ' Walks backwards so that RemoveAt does not shift items not yet checked. Only the
                ' list item is uppercased, so the found IDs must be uppercase to match.
                For i = DescList.Items.Count - 1 To 0 Step -1
                    Dim ElemToLookfor As String
                    ElemToLookfor = DescList.Items(i).ToString
                    If Not (FoundElements.Contains(ElemToLookfor.ToUpper)) Then
                        DescList.Items.RemoveAt(i)
                    End If
                Next
            End If
        End If
        ' An empty list disables OK and explains why through the tooltip.
        OK_Button.Enabled = DescList.Items.Count > 0
        If DescList.Items.Count = 0 Then
            ToolTip1.SetToolTip(DescList, AppContext.LoadPhrase(Me.Name, "TXT1", Nothing))
        End If
        ' The constructor's title is appended to the designer caption.
        Text = Text & FormTitle
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Polled on each tick, so the dialog cancels itself while print preview or import is
        ' active.
        If IsPrintPreview = True Or IsImporting Then
            annulla()
        End If
    End Sub

    Public Sub New(title As String, in_calibration1basedindex As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FormTitle = title
        Calibration1basedindex = in_calibration1basedindex
    End Sub


End Class
End Namespace
