' Shows one record of the "TabDownloadAddresses" table at a time, chosen through
' MemoryDownloadNavigator, and writes user edits back to that table.
' LeggiValoriRecordMemoryDownload copies the current row into the text boxes, check box and combo,
' and records its index in Pointer. Most edit handlers then use Pointer as the row to update, so a
' record must be loaded before edits are stored. AllowDataLoading blocks loading, and
' AllowUserInteraction blocks edit handling, until the constructor has finished. The add, delete
' and visibility handlers reload the record and refresh the group box and the delete button.
Imports CalneZa
Imports CalneZa.FormAndControlModule
Namespace IxdeLio
Partial Public Class MemoryDownloadControl

    ''' <summary>
    ''' Created in the constructor rather than by the designer; LeggiValoriRecordMemoryDownload uses
    ''' it, which is safe only because AllowDataLoading turns True after it exists.
    ''' </summary>
    Private ToolTip1 As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Index of the loaded record in the binding source; it is -1 when the list is empty. It serves
    ''' as the row index into TabDownloadAddresses and as the position passed to the CommonModule1
    ''' handlers.
    ''' </summary>
    Private Pointer As Integer
    ''' <summary>
    ''' Stays False until the constructor ends, so navigator events raised during setup do not load
    ''' a record.
    ''' </summary>
    Private AllowDataLoading As Boolean

    Public Sub LeggiValoriRecordMemoryDownload()

        Dim SourceRow As DataRow

        Dim ForceCultureSave As Boolean

        If AllowDataLoading = False Then Exit Sub


        If MemoryDownloadNavigator.BindingSource Is Nothing Then
            Exit Sub
        End If


        ' The returned value is passed back to ForceCulture after the Try block, so the earlier
        ' setting comes back even when reading the row fails.
        ForceCultureSave = ForceCulture(True)


        Try

            'remember the current position
            Pointer = MemoryDownloadNavigator.BindingSource.Position

            ' An empty list gives position -1, and the boxes then keep whatever they showed
            ' before.
            If Pointer >= 0 Then


                ' Each item in the binding source's list is a DataRowView, so the underlying
                ' DataRow is reached through its Row property.
                SourceRow = CType(CType(MemoryDownloadNavigator.BindingSource.List(MemoryDownloadNavigator.BindingSource.Position), System.Data.DataRowView).Row, DataRow)

                Check_Comparison.Checked = SourceRow("Comparison")


                ' Stored values 0, 1 and 2 are used directly as the combo index, 4 maps to index
                ' 3, and any other value falls back to index 0. For example, a stored 4 selects
                ' index 3. The reverse direction in Combo_ASCII_SelectedIndexChanged uses the
                ' item's text, not its index.
                Select Case Convert.ToInt32(SourceRow("ASCII"))

                    Case 0
                        Combo_ASCII.SelectedIndex = CInt(SourceRow("ASCII"))
                    Case 1
                        Combo_ASCII.SelectedIndex = CInt(SourceRow("ASCII"))
                    Case 2
                        Combo_ASCII.SelectedIndex = CInt(SourceRow("ASCII"))
                    Case 4
                        Combo_ASCII.SelectedIndex = 3
                    Case Else
                        Combo_ASCII.SelectedIndex = 0
                End Select


                ' Setting Text here raises the TextChanged handlers, which validate and pass on
                ' the value whenever AllowUserInteraction is True.
                Value_XA_StartAddress.Text = SourceRow("XA_StartAddress")
                ' Replaces the tooltip set in the constructor with two localized entries separated
                ' by a blank line.
                ToolTip1.SetToolTip(Value_XA_StartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                Value_Description.Text = SourceRow("Description")

                Value_Type.Text = SourceRow("Type")


                Value_Size.Text = SourceRow("Size")

                Value_MaxDownloadBuffer.Text = SourceRow("MaxDownloadBuffer")

            End If

        Catch
            ' Any failure, such as a column value that cannot be converted, is only logged.
            ' Controls set before the failure keep their new values.
            SuperDebugPrint("catch")
        End Try


        ForceCulture(ForceCultureSave)

    End Sub


    ''' <summary>
    ''' Handlers are attached and the language and tooltip are set up before the two flags turn
    ''' True. Events raised during setup therefore neither load records nor store edits.
    ''' </summary>
    Sub New()

        ' Chiamata richiesta da Progettazione Windows Form
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent

        AddHandler Value_XA_StartAddress.TextChanged, AddressOf Value_XA_StartAddress_TextChanged
        AddHandler Value_XA_StartAddress.LostFocus, AddressOf Value_XA_StartAddress_LostFocus


        AddHandler Value_XA_StartAddress.DoubleClick, AddressOf Value_XA_StartAddress_DoubleClick
        AddHandler Value_XA_StartAddress.KeyDown, AddressOf Value_XA_StartAddress_KeyDown

        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor")

        ' Setup ToolTip
        Me.ToolTip1 = New System.Windows.Forms.ToolTip()
        Me.ToolTip1.AutoPopDelay = 5000
        ' Zero delay, so the tip appears as soon as the pointer rests on the box.
        Me.ToolTip1.InitialDelay = 000
        Me.ToolTip1.ReshowDelay = 200
        Me.ToolTip1.ShowAlways = True

        ' Enable the tips
        Me.Value_XA_StartAddress.Enabled = True

        AddHandler Value_XA_StartAddress.MouseEnter, AddressOf Value_XA_StartAddress_MouseEnter
        AddHandler Value_XA_StartAddress.MouseLeave, AddressOf Value_XA_StartAddress_MouseLeave


        ' Prepare ToolTip text
        Me.ToolTip1.SetToolTip(Me.Value_XA_StartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "OLNYDECIMAL", Nothing))

        ' From here on the records are read into the boxes and what is typed is stored.
        AllowDataLoading = True
        AllowUserInteraction = True
    End Sub
    ''' <summary>
    ''' Shows the tip explicitly for 30000 ms, which overrides the 5000 ms AutoPopDelay set in the
    ''' constructor.
    ''' </summary>
    Private Sub Value_XA_StartAddress_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)

        Dim tmpBox As TextBox = CType(sender, TextBox)

        Dim strToolTip As String = ToolTip1.GetToolTip(tmpBox)
        ToolTip1.Show(strToolTip, tmpBox, 30000)

    End Sub
    Private Sub Value_XA_StartAddress_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)

        Dim tmpBox As TextBox = CType(sender, TextBox)

        ToolTip1.Hide(tmpBox)

    End Sub

    Private Sub Value_XA_StartAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        VerificaCorrettezzaIndirizzo(sender)


    End Sub

    ''' <summary>
    ''' Public, so any text box can be passed as sender. The checked text is always stored against
    ''' the row in Pointer.
    ''' </summary>
    Public Sub VerificaCorrettezzaIndirizzo(ByVal sender As Object)

        Dim newTag As String


        If AllowUserInteraction = False Then Exit Sub

        newTag = CType(sender, TextBox).Text

        ' An address rejected by checkValueRule turns the box red and is not passed on to
        ' be stored.
        If checkValueRule(newTag, False, True, False, False, False, "") = False Then
            CType(sender, TextBox).BackColor = Color.Red
        Else
            CType(sender, TextBox).BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

        End If


    End Sub

    Private Sub Value_XA_StartAddress_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Pointer, "TabDownloadAddresses")

    End Sub
    ''' <summary>
    ''' Converts the address text through ECT_150_EsaDec, then puts focus back on the box.
    ''' </summary>
    Private Sub Value_XA_StartAddress_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim Valore As String
        Dim AmbarHex As Boolean


        If AllowUserInteraction = False Then Exit Sub

        ' Conversion happens only while featureConf is set. Otherwise a double-click does
        ' nothing.
        If featureConf Then
            Valore = CType(sender, TextBox).Text
            AmbarHex = False
            Valore = ECT_150_EsaDec(Me, Valore, True, True)
            ' Assigning only when the text differs avoids raising TextChanged, and with it
            ' validation and storing, for an unchanged value.
            If Valore <> CType(sender, TextBox).Text Then
                CType(sender, TextBox).Text = Valore
            End If
            CType(sender, TextBox).Select()
        End If

    End Sub


    Private Sub Value_XA_StartAddress_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    ''' <summary>
    ''' The position box is 1-based while BindingSource.Position is 0-based, so text "3" selects
    ''' index 2. Text that CInt cannot convert is caught, and the record at the unchanged position
    ''' is reloaded.
    ''' </summary>
    Private Sub MemoryDownloadNavigatorPositionItem_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MemoryDownloadNavigatorPositionItem.TextChanged

        If AllowDataLoading = False Then Exit Sub

        Try
            If Not (MemoryDownloadNavigator.BindingSource Is Nothing) Then
                MemoryDownloadNavigator.BindingSource.Position = CInt(MemoryDownloadNavigatorPositionItem.Text) - 1
            End If
        Catch
            SuperDebugPrint("catch")
        End Try

        LeggiValoriRecordMemoryDownload()

    End Sub

    Private Sub MemoryDownloadNavigatorPositionItem_Click(sender As Object, e As EventArgs) Handles MemoryDownloadNavigatorPositionItem.Click

    End Sub

    Private Sub Value_Size_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_Size.KeyDown


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_Size_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Value_Size.LostFocus


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_Size_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_Size.TextChanged

        If AllowUserInteraction = False Then Exit Sub

        ' The value must parse as an integer greater than zero. For example, "0" or non-numeric
        ' text turns the box red and nothing is stored. Or evaluates both parts, so the text is
        ' parsed twice.
        If Not (IsInt(ValTollerante_EsaDecSeparatori(Value_Size.Text))) Or (ValTollerante_EsaDecSeparatori(Value_Size.Text) <= 0) Then
            Value_Size.BackColor = Color.Red
        Else

            Value_Size.BackColor = Color.White
            ' Uses the binding source's live position rather than Pointer.
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), MemoryDownloadNavigator.BindingSource.Position(), "TabDownloadAddresses")
        End If

    End Sub

    Private Sub Value_MaxDownloadBuffer_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_MaxDownloadBuffer.KeyDown


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_MaxDownloadBuffer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Value_MaxDownloadBuffer.LostFocus


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_MaxDownloadBuffer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_MaxDownloadBuffer.TextChanged

        If AllowUserInteraction = False Then Exit Sub

        If Not (IsInt(ValTollerante_EsaDecSeparatori(Value_MaxDownloadBuffer.Text))) Or (ValTollerante_EsaDecSeparatori(Value_MaxDownloadBuffer.Text) <= 0) Then
            Value_MaxDownloadBuffer.BackColor = Color.Red
        Else

            Value_MaxDownloadBuffer.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), MemoryDownloadNavigator.BindingSource.Position(), "TabDownloadAddresses")
        End If

    End Sub

    Private Sub Value_Description_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_Description.KeyDown

        If AllowUserInteraction = False Then Exit Sub


        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Pointer, "TabDownloadAddresses")


    End Sub

    Private Sub Value_Description_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Value_Description.LostFocus


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_Description_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_Description.TextChanged

        If AllowUserInteraction = False Then Exit Sub

        ' Description and Type accept any text, so they are always shown as valid.
        Value_Description.BackColor = Color.White
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Value_Type_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_Type.KeyDown

        If AllowUserInteraction = False Then Exit Sub


        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Pointer, "TabDownloadAddresses")


    End Sub

    Private Sub Value_Type_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Value_Type.LostFocus


        If AllowUserInteraction = False Then Exit Sub

        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub


    Private Sub Value_Type_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Value_Type.TextChanged

        If AllowUserInteraction = False Then Exit Sub

        Value_Type.BackColor = Color.White
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Pointer, "TabDownloadAddresses")

    End Sub

    Private Sub Check_Comparison_CheckedChanged(sender As Object, e As EventArgs) Handles Check_Comparison.CheckedChanged

        If AllowUserInteraction = False Then Exit Sub


        ' The column holds an integer; Math.Abs makes a stored -1 compare equal to the checked
        ' value 1. Writing only when the values differ keeps a record reload from setting the
        ' changed flag.
        If Math.Abs(CInt(DeviceDataSet.Tables("TabDownloadAddresses").Rows(Pointer).Item("Comparison"))) <> BoolToInt01(Check_Comparison.Checked) Then

            DeviceDataSet.Tables("TabDownloadAddresses").Rows(Pointer).Item("Comparison") = BoolToInt01(Check_Comparison.Checked)
            SetChangedflag(True)
        End If
    End Sub

    Private Sub Combo_ASCII_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Combo_ASCII.SelectedIndexChanged
        Dim Valore As Integer


        If AllowUserInteraction = False Then Exit Sub

        If Combo_ASCII.SelectedIndex >= 0 Then

            ' The stored value comes from the selected item's text converted with CShort, not from
            ' the index.
            Valore = CShort(Combo_ASCII.Items(Combo_ASCII.SelectedIndex))

            If CInt(DeviceDataSet.Tables("TabDownloadAddresses").Rows(Pointer).Item("ASCII")) <> Valore Then

                DeviceDataSet.Tables("TabDownloadAddresses").Rows(Pointer).Item("ASCII") = Valore
                SetChangedflag(True)
            End If
        End If
    End Sub

    Private Sub BindingNavigatorAddNewItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BindingNavigatorAddNewItem.Click


        ' The new row gets only the table's default column values before it is appended.
        Dim newRow As DataRow = DeviceDataSet.Tables("TabDownloadAddresses").NewRow()

        DeviceDataSet.Tables("TabDownloadAddresses").Rows.Add(newRow)

        VerificaVariabilita()
        ' The new row is the last in Rows, so the navigator moves to it before the record is
        ' loaded.
        MemoryDownloadNavigator.BindingSource.Position() = DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() - 1

        SalvataggioFlagSoloCommit(True)

        SetChangedflag(True)
        LeggiValoriRecordMemoryDownload()


        ' The edit group is shown only while the table has at least one row.
        dataGroupBox.Visible = DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

        VerificaVisibilityButtonsMemoryControl()

    End Sub

    Private Sub BindingNavigatorDeleteItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BindingNavigatorDeleteItem.Click


        Dim newRow As DataRow

        ' Guards against deleting when the list is empty, where Current has no row.
        If MemoryDownloadNavigator.BindingSource.List.Count > 0 Then

            newRow = CType(CType(MemoryDownloadNavigator.BindingSource.Current, DataRowView).Row, DataRow)
            ' Delete marks the row as deleted, and it drops out of the binding source's list.
            newRow.Delete()

            SalvataggioFlagSoloCommit(True)
            SetChangedflag(True)

            VerificaVariabilita()

            SalvataggioFlagSoloCommit(True)
            SetChangedflag(True)

            ' Loads whichever record the binding source now points to after the deletion.
            LeggiValoriRecordMemoryDownload()

            dataGroupBox.Visible = DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

            VerificaVisibilityButtonsMemoryControl()

        End If

    End Sub

    ''' <summary>
    ''' Each time the control is shown or hidden, the group box and the delete button are brought in
    ''' line with the table's row count.
    ''' </summary>
    Private Sub MemorySelectionControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        dataGroupBox.Visible = DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

        VerificaVisibilityButtonsMemoryControl()

    End Sub


    Public Sub VerificaVisibilityButtonsMemoryControl()

        ' Does nothing while hidden. When visible, the delete button is enabled only if the
        ' binding source has rows.
        If Me.Visible Then

            If Not (MemoryDownloadNavigator.BindingSource Is Nothing) Then
                Try

                    BindingNavigatorDeleteItem.Enabled = (MemoryDownloadNavigator.BindingSource.Count > 0)

                Catch err As Exception
                    SuperDebugPrint(err.Message)
                End Try
            End If
        End If

    End Sub

End Class
End Namespace
