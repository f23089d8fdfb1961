Imports CalneZa.EvneZa, CalneZa.StringModule
Namespace Global.DorroLio

''' <summary>
''' Asks the values at the two ends of a linear interpolation over the selected cells of a
''' calibration table. CaricaDati shows the prompt and the present values; RecuperaDati hands back
''' the new values, or cancel when the user closes without a valid pair inside val_min..val_max.
''' </summary>
Public Class frmInterpInputBox
    Inherits Form

    Private _dati As DatiInterpolazioneType
    Private ReadOnly _prompt As New Label With {.Dock = DockStyle.Top, .Height = 48}
    Private ReadOnly _rc1 As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _rc2 As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        ClientSize = New Size(360, 140)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {_rc2, _rc1, _prompt, _ok})
        AcceptButton = _ok
    End Sub

    Public Sub CaricaDati(ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal dati As DatiInterpolazioneType)
        _dati = dati
        _dati.cancel = True
        _prompt.Text = dati.Prompt
        _rc1.Text = FORMATTA_VALORE(dati.VALORE_RC1, dati.Formato_VALORI)
        _rc2.Text = FORMATTA_VALORE(dati.VALORE_RC2, dati.Formato_VALORI)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If DialogResult = DialogResult.OK Then
            Dim v1, v2 As Double
            If Double.TryParse(_rc1.Text, v1) AndAlso Double.TryParse(_rc2.Text, v2) _
                AndAlso v1 >= _dati.val_min AndAlso v1 <= _dati.val_max AndAlso v2 >= _dati.val_min AndAlso v2 <= _dati.val_max Then
                _dati.VALORE_RC1 = v1
                _dati.VALORE_RC2 = v2
                _dati.cancel = False
            Else
                e.Cancel = True
            End If
        End If
        MyBase.OnFormClosing(e)
    End Sub

    Public Sub RecuperaDati(ByRef dati As DatiInterpolazioneType)
        dati.VALORE_RC1 = _dati.VALORE_RC1
        dati.VALORE_RC2 = _dati.VALORE_RC2
        dati.cancel = _dati.cancel
    End Sub
End Class
End Namespace
