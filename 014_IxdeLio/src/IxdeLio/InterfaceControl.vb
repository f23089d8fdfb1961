' Lets the user pick four device colours (text and background for measure names and for values)
' and previews them on two sample boxes, nametxt and valuetxt. On load the samples take their
' colours from the first row of the TabCan table in DeviceDataSet. Each of the four click handlers
' opens the shared dlgColor, seeded with the sample's current colour, with
' SharedVars.extern_DialogIsActive raised for the time the dialog is open. The handler then shows
' the chosen colour on the sample and writes it back as a string to the same TabCan row, setting
' the changed flag only when the stored text differs.
Imports CalneZa

Namespace IxdeLio
Partial Public Class InterfaceControl

    Private Sub _Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        ' The samples show the device's colours (TabCan).
        Dim riga As DataRow = DeviceDataSet.Tables("TabCan").Rows(0)
        nametxt.ForeColor = GetNETColorFromInt(CInt(riga("ColoreTestoMisure")))
        nametxt.BackColor = GetNETColorFromInt(CInt(riga("ColoreSfondoMisure")))
        valuetxt.ForeColor = GetNETColorFromInt(CInt(riga("ColoreTestoValori")))
        valuetxt.BackColor = GetNETColorFromInt(CInt(riga("ColoreSfondoValori")))
    End Sub

    ''' <summary>
    ''' ImpostaControllo runs after InitializeComponent, so the designer-created controls already
    ''' exist when it receives the panel.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ImpostaControllo(Me)

    End Sub
    Private Sub ColoreNomeFore_Click(sender As Object, e As EventArgs) Handles ColoreNomeFore.Click
        ' Seeding the dialog with the sample's colour means a cancelled dialog hands back the
        ' colour already shown, so the comparison below normally finds no change.
        dlgColor.Color = nametxt.ForeColor
        Dim ColoreTestoMisure As Integer
        ' Restoring the saved value, not False, leaves the flag set if another dialog was already
        ' open when this one started.
        Dim PrevDialogOpen As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        ' The containing window owns the dialog, so it is modal over that window.
        dlgColor.ShowDialog(Form_inuse)
        SharedVars.extern_DialogIsActive = PrevDialogOpen
        ColoreTestoMisure = GetIntColorFromNET(dlgColor.Color)
        ' The sample is set from the converted integer, not from dlgColor.Color, so it shows the
        ' value that gets stored.
        nametxt.ForeColor = GetNETColorFromInt(ColoreTestoMisure)
        ' Compared as strings; the device is marked changed only on a real difference. TabCan must hold at
        ' least one row.
        If CStr(DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoMisure")) <> CStr(ColoreTestoMisure) Then
            DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoMisure") = CStr(ColoreTestoMisure)
            SetChangedflag(True)
        End If
    End Sub

#Region "Form Design"

    ''' <summary>
    ''' Same flow as ColoreNomeFore_Click, for the name sample's background and ColoreSfondoMisure.
    ''' </summary>
    Private Sub ColoreNomeBack_Click(sender As Object, e As EventArgs) Handles ColoreNomeBack.Click
        dlgColor.Color = nametxt.BackColor
        Dim ColoreSfondoMisure As Integer
        Dim PrevDialogOpen As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        dlgColor.ShowDialog(Form_inuse)
        SharedVars.extern_DialogIsActive = PrevDialogOpen
        ColoreSfondoMisure = GetIntColorFromNET(dlgColor.Color)
        nametxt.BackColor = GetNETColorFromInt(ColoreSfondoMisure)
        If CStr(DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure")) <> CStr(ColoreSfondoMisure) Then
            DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure") = CStr(ColoreSfondoMisure)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Same flow, for the value sample's text and ColoreTestoValori.
    ''' </summary>
    Private Sub ColoreValoreFore_Click(sender As Object, e As EventArgs) Handles ColoreValoreFore.Click
        dlgColor.Color = valuetxt.ForeColor
        Dim ColoreTestoValori As Integer
        Dim PrevDialogOpen As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        dlgColor.ShowDialog(Form_inuse)
        SharedVars.extern_DialogIsActive = PrevDialogOpen
        ColoreTestoValori = GetIntColorFromNET(dlgColor.Color)
        valuetxt.ForeColor = GetNETColorFromInt(ColoreTestoValori)
        If CStr(DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoValori")) <> CStr(ColoreTestoValori) Then
            DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoValori") = CStr(ColoreTestoValori)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Same flow, for the value sample's background and ColoreSfondoValori.
    ''' </summary>
    Private Sub ColoreValoreBack_Click(sender As Object, e As EventArgs) Handles ColoreValoreBack.Click
        dlgColor.Color = valuetxt.BackColor
        Dim ColoreSfondoValori As Integer
        Dim PrevDialogOpen As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        dlgColor.ShowDialog(Form_inuse)
        SharedVars.extern_DialogIsActive = PrevDialogOpen
        ColoreSfondoValori = GetIntColorFromNET(dlgColor.Color)
        valuetxt.BackColor = GetNETColorFromInt(ColoreSfondoValori)
        If CStr(DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoValori")) <> CStr(ColoreSfondoValori) Then
            DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoValori") = CStr(ColoreSfondoValori)
            SetChangedflag(True)
        End If
    End Sub

#End Region

    ''' <summary>The window the panel is in, owner of its dialogs.</summary>
    Private ReadOnly Property Form_inuse As Form
        Get
            ' FindForm is called on each use, so the owner follows the panel's current parent
            ' form.
            Return FindForm()
        End Get
    End Property

End Class
End Namespace
