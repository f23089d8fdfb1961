' Shows two integers packed into one 29-bit word as a grid of check boxes and eight hex digits,
' and lets the user edit the upper part. The constructor places b11 in bits 0 to 10 and b18,
' shifted left by 11, in bits 11 to 28. It ticks the boxes to match, then fills the hex labels.
' Ticking X11 to X28 rebuilds the b18 value and the hex display. The caller reads the result
' through Get_b18.
Imports CalneZa
Imports DevComponents.DotNetBar

Namespace IxdeLio
Public Class frmBits
    ''' <summary>
    ''' Set while the constructor sets the boxes so that CheckedChanged does not rebuild M_b18 from
    ''' a grid that is only partly filled.
    ''' </summary>
    Dim FirstTime As Boolean
    Dim M_b18 As Integer
    Dim V_b11 As Integer

    ''' <summary>
    ''' Returns M_b18 as last rebuilt by a check box change or by OK. After Cancel it still holds
    ''' any edits made before closing.
    ''' </summary>
    Public Function Get_b18() As Integer
        Return M_b18
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        M_b18 = MSB18CALC()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New(ByVal b18 As Integer, ByVal b11 As Integer)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ImpostaControllo(Me)
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmBits", True)

        FirstTime = True
        ' load bits from parent form
        M_b18 = b18
        V_b11 = b11

        ' A nonzero masked Integer converts to True, so each box mirrors one bit of b11.
        X00.Checked = (V_b11 And &H1)
        X01.Checked = (V_b11 And &H2)
        X02.Checked = (V_b11 And &H4)
        X03.Checked = (V_b11 And &H8)
        X04.Checked = (V_b11 And &H10)
        X05.Checked = (V_b11 And &H20)
        X06.Checked = (V_b11 And &H40)
        X07.Checked = (V_b11 And &H80)
        X08.Checked = (V_b11 And &H100)
        X09.Checked = (V_b11 And &H200)
        X10.Checked = (V_b11 And &H400)


        ' Only bits 0 to 17 of b18 land on the masks X11 to X28 test. Higher bits are not shown
        ' and are dropped when M_b18 is rebuilt.
        Dim t As Integer = (M_b18 << 11)
        X11.Checked = (t And &H800)
        X12.Checked = (t And &H1000)
        X13.Checked = (t And &H2000)
        X14.Checked = (t And &H4000)
        X15.Checked = (t And &H8000)
        X16.Checked = (t And &H10000)
        X17.Checked = (t And &H20000)
        X18.Checked = (t And &H40000)
        X19.Checked = (t And &H80000)
        X20.Checked = (t And &H100000)
        X21.Checked = (t And &H200000)
        X22.Checked = (t And &H400000)
        X23.Checked = (t And &H800000)
        X24.Checked = (t And &H1000000)
        X25.Checked = (t And &H2000000)
        X26.Checked = (t And &H4000000)
        X27.Checked = (t And &H8000000)
        X28.Checked = (t And &H10000000)

        CreaHex()
        FirstTime = False

    End Sub

    Sub CreaHex()
        ' crea Hex18 value
        Dim t As Integer = (M_b18 << 11)
        Dim tt As Integer = t Or V_b11
        ' Pads to eight digits so the fixed Substring indexes never fail. For b18 = 5 and b11 = 3,
        ' tt = 10240 Or 3 = &H2803, giving "00002803".
        Dim wk$ = Hex(tt).PadLeft(8, "0")
        ' HEX0 takes the last character, the least significant digit. In the example it is "3",
        ' HEX2 is "8" and HEX3 is "2".
        HEX0.Text = wk.Substring(7, 1)
        HEX1.Text = wk.Substring(6, 1)
        HEX2.Text = wk.Substring(5, 1)
        HEX3.Text = wk.Substring(4, 1)
        HEX4.Text = wk.Substring(3, 1)
        HEX5.Text = wk.Substring(2, 1)
        HEX6.Text = wk.Substring(1, 1)
        HEX7.Text = wk.Substring(0, 1)

    End Sub
    Public Function MSB18CALC() As Integer
        Dim tmp1 As Integer

        ' CInt(True) is -1 in VB, so Math.Abs turns each ticked box into 1 before scaling it by
        ' its bit weight. With X11 and X13 ticked, 2048 Or 8192 = 10240.
        tmp1 = (Math.Abs(CInt(CBool(X11.Checked))) * CInt(2 ^ 11)) Or
               (Math.Abs(CInt(CBool(X12.Checked))) * CInt(2 ^ 12)) Or
               (Math.Abs(CInt(CBool(X13.Checked))) * CInt(2 ^ 13)) Or
               (Math.Abs(CInt(CBool(X14.Checked))) * CInt(2 ^ 14)) Or
               (Math.Abs(CInt(CBool(X15.Checked))) * CInt(2 ^ 15)) Or
               (Math.Abs(CInt(CBool(X16.Checked))) * CInt(2 ^ 16)) Or
               (Math.Abs(CInt(CBool(X17.Checked))) * CInt(2 ^ 17)) Or
               (Math.Abs(CInt(CBool(X18.Checked))) * CInt(2 ^ 18)) Or
               (Math.Abs(CInt(CBool(X19.Checked))) * CInt(2 ^ 19)) Or
               (Math.Abs(CInt(CBool(X20.Checked))) * CInt(2 ^ 20)) Or
               (Math.Abs(CInt(CBool(X21.Checked))) * CInt(2 ^ 21)) Or
               (Math.Abs(CInt(CBool(X22.Checked))) * CInt(2 ^ 22)) Or
               (Math.Abs(CInt(CBool(X23.Checked))) * CInt(2 ^ 23)) Or
               (Math.Abs(CInt(CBool(X24.Checked))) * CInt(2 ^ 24)) Or
               (Math.Abs(CInt(CBool(X25.Checked))) * CInt(2 ^ 25)) Or
               (Math.Abs(CInt(CBool(X26.Checked))) * CInt(2 ^ 26)) Or
               (Math.Abs(CInt(CBool(X27.Checked))) * CInt(2 ^ 27)) Or
               (Math.Abs(CInt(CBool(X28.Checked))) * CInt(2 ^ 28))
        ' Shifting right by 11 brings bit 11 back to bit 0. In the example, 10240 >> 11 = 5.
        Return tmp1 >> 11
    End Function

    Private Sub frmBits_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' One handler serves all eighteen upper boxes. It is skipped during construction because
    ''' FirstTime is still True then.
    ''' </summary>
    Private Sub X11_CheckedChanged(sender As Object, e As EventArgs) Handles X11.CheckedChanged, X13.CheckedChanged, X17.CheckedChanged, X19.CheckedChanged, X21.CheckedChanged, X23.CheckedChanged, X25.CheckedChanged, X27.CheckedChanged, X12.CheckedChanged, X14.CheckedChanged, X16.CheckedChanged, X18.CheckedChanged, X20.CheckedChanged, X22.CheckedChanged, X24.CheckedChanged, X26.CheckedChanged, X28.CheckedChanged, X15.CheckedChanged
        If Not FirstTime Then
            M_b18 = MSB18CALC()
            CreaHex()
        End If

    End Sub

End Class
End Namespace
