Imports CalneZa

Namespace IxdeLio
Partial Public Class InterfaceControl

    Private Sub _Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Texts come from the editor form's language section, not this control's name.
        Carico_lingua_form(PathFolderLanguageForm, lingua, Me, "frmDeviceEditor", True)
    End Sub

    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ApplicationStyleSetup(Me)

    End Sub
    Private Sub ColoreNomeFore_Click(sender As Object, e As EventArgs) Handles ColoreNomeFore.Click
        ' Seeding with the label's colour means Cancel, which is not checked, returns that colour,
        ' so only a label already out of step with the table gets written.
        dlgColor.Color = nametxt.ForeColor
        Dim ColoreTestoMisure As Integer
        ' Restore the earlier value rather than False, so an outer dialog that already set the
        ' flag keeps it set after this one closes.
        Dim PrevDialogOpen As Boolean = DialogOpen
        DialogOpen = True
        dlgColor.ShowDialog(Form_inuse)
        DialogOpen = PrevDialogOpen
        ' Going through the integer form makes the sample show exactly what will be stored.
        ColoreTestoMisure = GetIntColorFromNET(dlgColor.Color)
        nametxt.ForeColor = GetNETColorFromInt(ColoreTestoMisure)
        ' Compared as strings; CHANGE_CANDEV runs only on a real difference. TabCan must hold at
        ' least one row.
        If CStr(ds.Tables("TabCan").Rows(0).Item("ColoreTestoMisure")) <> CStr(ColoreTestoMisure) Then
            ds.Tables("TabCan").Rows(0).Item("ColoreTestoMisure") = CStr(ColoreTestoMisure)
            CHANGE_CANDEV()
        End If
    End Sub

#Region "Form Design"

    Private Sub ColoreNomeBack_Click(sender As Object, e As EventArgs) Handles ColoreNomeBack.Click
        dlgColor.Color = nametxt.BackColor
        Dim ColoreSfondoMisure As Integer
        Dim PrevDialogOpen As Boolean = DialogOpen
        DialogOpen = True
        dlgColor.ShowDialog(Form_inuse)
        DialogOpen = PrevDialogOpen
        ColoreSfondoMisure = GetIntColorFromNET(dlgColor.Color)
        nametxt.BackColor = GetNETColorFromInt(ColoreSfondoMisure)
        If CStr(ds.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure")) <> CStr(ColoreSfondoMisure) Then
            ds.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure") = CStr(ColoreSfondoMisure)
            CHANGE_CANDEV()
        End If
    End Sub

    Private Sub ColoreValoreFore_Click(sender As Object, e As EventArgs) Handles ColoreValoreFore.Click
        dlgColor.Color = valuetxt.ForeColor
        Dim ColoreTestoValori As Integer
        Dim PrevDialogOpen As Boolean = DialogOpen
        DialogOpen = True
        dlgColor.ShowDialog(Form_inuse)
        DialogOpen = PrevDialogOpen
        ColoreTestoValori = GetIntColorFromNET(dlgColor.Color)
        valuetxt.ForeColor = GetNETColorFromInt(ColoreTestoValori)
        If CStr(ds.Tables("TabCan").Rows(0).Item("ColoreTestoValori")) <> CStr(ColoreTestoValori) Then
            ds.Tables("TabCan").Rows(0).Item("ColoreTestoValori") = CStr(ColoreTestoValori)
            CHANGE_CANDEV()
        End If
    End Sub

    Private Sub ColoreValoreBack_Click(sender As Object, e As EventArgs) Handles ColoreValoreBack.Click
        dlgColor.Color = valuetxt.BackColor
        Dim ColoreSfondoValori As Integer
        Dim PrevDialogOpen As Boolean = DialogOpen
        DialogOpen = True
        dlgColor.ShowDialog(Form_inuse)
        DialogOpen = PrevDialogOpen
        ColoreSfondoValori = GetIntColorFromNET(dlgColor.Color)
        valuetxt.BackColor = GetNETColorFromInt(ColoreSfondoValori)
        If CStr(ds.Tables("TabCan").Rows(0).Item("ColoreSfondoValori")) <> CStr(ColoreSfondoValori) Then
            ds.Tables("TabCan").Rows(0).Item("ColoreSfondoValori") = CStr(ColoreSfondoValori)
            CHANGE_CANDEV()
        End If
    End Sub

#End Region


End Class
End Namespace
