' Edits the chart colours held in ChartColors on a working copy. The constructor copies the six
' colours into a dictionary keyed by name and the line width into a spinner. Each colour button
' opens a ColorDialog and updates only the copy. OnFormClosed writes all of them back only when
' the dialog ended with OK, so Cancel changes nothing.
Imports CalneZa
Imports ChartColors = ColorPalette.ColorSchemes.ChartColors

Namespace MelriZa
''' <summary>
''' The calibration-array chart's colours and line width (ColorPalette.ColorSchemes.ChartColors):
''' a button a colour opens the colour dialog; OK keeps the changes.
''' </summary>
Public Class frmGraphProp
    Inherits Form

    ''' <summary>
    ''' Keyed by the same text shown on each colour button, which is how PickColor finds the entry
    ''' to change.
    ''' </summary>
    Private ReadOnly _colors As New Dictionary(Of String, Integer)
    Private ReadOnly _width As New NumericUpDown With {.Minimum = 1, .Maximum = 10}

    Public Sub New()
        Text = AppContext.AppContext.LoadPhrase("frmGraphProp", "WINNAME", Nothing)
        Size = New Size(300, 300)
        StartPosition = FormStartPosition.CenterParent
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        _colors("Immagine") = ChartColors.Immagine : _colors("LineaCursore") = ChartColors.LineaCursore : _colors("LineaCorrente") = ChartColors.LineaCorrente
        _colors("LineaAttiva") = ChartColors.LineaAttiva : _colors("LineaDisattiva") = ChartColors.LineaDisattiva : _colors("Marker_color") = ChartColors.Marker_color
        ' Clamped to 1 through 10 because NumericUpDown throws on a Value outside its range.
        _width.Value = Math.Max(1, Math.Min(10, ChartColors.SpessoreLinea))
        For Each name As String In _colors.Keys.ToList()
            Dim colorButton As New Button With {.Text = name, .Width = 200, .BackColor = GetNETColorFromInt(_colors(name))}
            ' colorButton is declared inside the loop body, so each handler captures its own
            ' button rather than the last one.
            AddHandler colorButton.Click, Sub() PickColor(colorButton)
            panel.Controls.Add(colorButton)
        Next
        panel.Controls.Add(_width)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        buttons.Controls.AddRange(New Control() {ok, cancel})
        ' The panel is added first so it docks last and fills whatever space the bottom button row
        ' leaves.
        Controls.Add(panel)
        Controls.Add(buttons)
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Private Sub PickColor(ByVal colorButton As Button)
        Using dialog As New ColorDialog With {.Color = colorButton.BackColor}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                colorButton.BackColor = dialog.Color
                ' Stored as an OLE colour with red in the low byte: pure red (255, 0, 0) becomes
                ' 255.
                _colors(colorButton.Text) = ColorTranslator.ToOle(dialog.Color)
            End If
        End Using
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            ChartColors.Immagine = _colors("Immagine") : ChartColors.LineaCursore = _colors("LineaCursore") : ChartColors.LineaCorrente = _colors("LineaCorrente")
            ChartColors.LineaAttiva = _colors("LineaAttiva") : ChartColors.LineaDisattiva = _colors("LineaDisattiva") : ChartColors.Marker_color = _colors("Marker_color")
            ChartColors.SpessoreLinea = CInt(_width.Value)
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
