Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>
''' The handlers the panels' text boxes share: the box's Tag names its column in row riga of the device's table
''' tabella; a value its panel has checked is stored there, and leaving the box shows the stored value again.
''' </summary>
Partial Module CommonModule1

    ''' <summary>Typing in a box: Enter goes on to the next box.</summary>
    Public Sub TextBoxKeyDownHandler(ByVal box As TextBox, ByVal e As KeyEventArgs, ByVal riga As Integer, ByVal tabella As String)
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            box.Parent.SelectNextControl(box, True, True, True, True)
        End If
    End Sub

    ''' <summary>Leaving a box: it shows the stored value again (a value its panel refused is dropped).</summary>
    Public Sub TextBoxLostFocusHandler(ByVal box As TextBox, ByVal riga As Integer, ByVal tabella As String)
        If riga < 0 OrElse riga >= DeviceDataSet.Tables(tabella).Rows.Count Then Exit Sub
        box.Text = DeviceDataSet.Tables(tabella).Rows(riga)(CStr(box.Tag)).ToString()
        box.BackColor = Color.White
    End Sub

    ''' <summary>The box's text stored in its column; the device is marked changed.</summary>
    Public Sub TextBoxTextChangedHandler(ByVal box As TextBox, ByVal riga As Integer, ByVal tabella As String)
        If riga < 0 OrElse riga >= DeviceDataSet.Tables(tabella).Rows.Count Then Exit Sub
        Dim record As DataRow = DeviceDataSet.Tables(tabella).Rows(riga)
        If record(CStr(box.Tag)).ToString() <> box.Text Then
            record(CStr(box.Tag)) = box.Text
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' A box's value: an address or memory-map value an 0x hex number, a value any number, a size a whole number above 0
    ''' (hex or decimal); any of the kinds asked passes; with none asked, any text but empty.
    ''' </summary>
    Public Function checkValueRule(ByVal valore As String, ByVal IsMemMap As Boolean, ByVal IsAddress As Boolean, ByVal IsValue As Boolean, ByVal IsSize As Boolean, ByVal IsSigned As Boolean, ByVal unita As String) As Boolean
        If valore = "" Then Return False
        If Not (IsMemMap Or IsAddress Or IsValue Or IsSize) Then Return True
        If ValidEsa0x(valore) Then Return True
        If IsValue AndAlso IsNumeric(valore) Then Return True
        Return IsSize AndAlso IsInt(valore) AndAlso Val(valore) > 0
    End Function

End Module
End Namespace
