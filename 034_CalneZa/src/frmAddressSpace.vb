' Dialog offering three options, bit16, bit24 and bit32, that reports the user's choice through
' frmAddressSpace_var. The caller fills that field, then calls caricoValori to load the translated
' texts and to set which options are enabled and checked, then shows the form. The OK button
' stores index 0, 1 or 2 in ResultIndex, while Escape and the cancel button set cancel and a
' ResultIndex of -1.
Option Strict Off
Option Explicit On


Public Class frmAddressSpace
    Inherits System.Windows.Forms.Form

    Dim CodewordTable(100) As Byte
    Dim CodeNumber As Integer

    ''' <summary>
    ''' Carries the dialog's input and output: caricoValori reads FirstAvailableIndex and
    ''' DefaultIndex, and ResultIndex and cancel are the only members the form writes.
    ''' </summary>
    Public frmAddressSpace_var As EvneZa.frmAddressSpace_var_type


    Private Sub frmAddressSpace_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub
    Private Sub frmAddressSpace_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                frmAddressSpace_var.cancel = True
                frmAddressSpace_var.ResultIndex = -1
                Me.Close()

        End Select
    End Sub


    Public Sub caricoValori(ByVal applicationmenu As System.Data.DataSet, ByVal Linguasel As String)
        Carico_lingua_form(applicationmenu, Linguasel, Me, Me.Name, False)
        With frmAddressSpace_var
            ' Options below FirstAvailableIndex are disabled, so 1 disables only bit16. A value
            ' outside 0–2 leaves the enabled states as designed.
            Select Case .FirstAvailableIndex
                Case 0
                    bit16.Enabled = True
                    bit24.Enabled = True
                    bit32.Enabled = True
                Case 1
                    bit16.Enabled = False
                    bit24.Enabled = True
                    bit32.Enabled = True
                Case 2
                    bit16.Enabled = False
                    bit24.Enabled = False
                    bit32.Enabled = True
                Case Else

            End Select
            ' Checks the one option named by DefaultIndex and leaves the others as they were; any
            ' other value checks nothing.
            Select Case .DefaultIndex
                Case 0
                    bit16.Checked = True
                Case 1
                    bit24.Checked = True
                Case 2
                    bit32.Checked = True
            End Select
        End With
    End Sub
    Private Sub frmAddressSpace_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub frmAddressSpace_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    End Sub


    Private Sub bit16_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bit16.CheckedChanged

    End Sub

    Private Sub comandi_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_0.Click
        ' If no option is checked, ResultIndex keeps whatever value the caller left in it, and
        ' cancel is not touched on this path.
        If bit16.Checked Then
            frmAddressSpace_var.ResultIndex = 0
        ElseIf bit24.Checked Then
            frmAddressSpace_var.ResultIndex = 1
        ElseIf bit32.Checked Then
            frmAddressSpace_var.ResultIndex = 2
        End If
        Me.Close()
    End Sub

    Private Sub Comando_cancella(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_1.Click
        frmAddressSpace_var.cancel = True
        frmAddressSpace_var.ResultIndex = -1
        Me.Close()
    End Sub

    Private Sub frmAddressSpace_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


    End Sub
End Class
