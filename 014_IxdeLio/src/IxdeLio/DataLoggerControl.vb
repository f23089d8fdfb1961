' Edits a device's data-logger settings as text boxes bound to the single row of the TabDatalogger
' table in DeviceDataSet. The constructor first fills every Value_ box from that row, using the
' column named in the box's Tag. It then loads the form's language texts and wires tooltips and
' shared handlers to the Value_XA address boxes in ValueLayoutPanel. As text changes, numeric
' boxes are checked with IsInt and Val and address boxes with checkValueRule; a rejected box turns
' red, and an accepted one turns white and is passed to CommonModule1's handlers. Double-clicking
' an address box opens the loaded ELF's variable list and writes the chosen address into the box.
Imports DorroLio
Imports CalneZa.FormAndControlModule
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Namespace IxdeLio
Public Class DataLoggerControl
    Public Sub New()

        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        ' Fills the boxes from the data set and sets i_exit to True, the flag that every handler
        ' here checks before it does anything.
        inizializza_controllo(Me)

        ' Aggiungere tutte le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        ' Two localized texts are joined by a blank line (two CR-LF pairs), and the same string is
        ' given to every address box.
        Dim sToolTip As String = Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS_DATALOGGER", Nothing) & vbCrLf + vbCrLf + Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing)
        ' Only direct children of ValueLayoutPanel are scanned, unlike the recursive
        ' inizializza_controllo, so an address box nested deeper gets no tooltip or handlers.
        ' These handlers are attached after the boxes were filled, so loading never raises them.
        For Each child As Control In ValueLayoutPanel.Controls
            If child.Name.StartsWith("Value_XA") Then
                ToolTip1.SetToolTip(child, sToolTip)
                AddHandler child.DoubleClick, AddressOf Value_XA_DoubleClick
                AddHandler child.LostFocus, AddressOf Value_XLostFocus
                AddHandler child.TextChanged, AddressOf Value_X_TextChanged

                AddHandler child.KeyDown, AddressOf Value_X_KeyDown
            End If

        Next
    End Sub

#Region "Event"

    Private Sub Value_X_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Every handler returns at once while i_exit is False, so it acts only once
        ' inizializza_controllo has set the flag.
        If Not i_exit Then Exit Sub
        ' All KeyDown, LostFocus and TextChanged handlers pass the same table name the boxes were
        ' loaded from.
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")


    End Sub
    Private Sub Value_AvailableBytes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_AvailableBytes.KeyDown
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")
    End Sub

    Private Sub Value_AvailableBytes_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_AvailableBytes.LostFocus
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")

    End Sub

    Private Sub Value_AvailableBytes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_AvailableBytes.TextChanged
        If Not i_exit Then Exit Sub
        ' Accepts only integers above zero. "512" turns white and is passed on, while "0", "-4" or
        ' "abc" turns red and is not passed on, so a rejected value goes no further than the
        ' colour.
        If Not IsInt(Value_AvailableBytes.Text) Or Val(Value_AvailableBytes.Text) <= 0 Then
            Value_AvailableBytes.BackColor = Color.Red
        Else
            Value_AvailableBytes.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If

    End Sub

    Private Sub Value_ChannelsCount_OffLine_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_ChannelsCount_OffLine.KeyDown
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")
    End Sub

    Private Sub Value_ChannelsCount_OffLine_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_ChannelsCount_OffLine.LostFocus
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")

    End Sub

    Private Sub Value_ChannelsCount_OffLine_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_ChannelsCount_OffLine.TextChanged
        If Not i_exit Then Exit Sub
        If Not IsInt(Value_ChannelsCount_OffLine.Text) Or Val(Value_ChannelsCount_OffLine.Text) <= 0 Then
            Value_ChannelsCount_OffLine.BackColor = Color.Red
        Else
            Value_ChannelsCount_OffLine.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If

    End Sub


    Private Sub Value_MaxDownloadBuffer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_MaxDownloadBuffer.KeyDown
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")
    End Sub

    Private Sub Value_MaxDownloadBuffer_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_MaxDownloadBuffer.LostFocus
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")

    End Sub

    Private Sub Value_MaxDownloadBuffer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_MaxDownloadBuffer.TextChanged
        If Not i_exit Then Exit Sub
        If Not IsInt(Value_MaxDownloadBuffer.Text) Or Val(Value_MaxDownloadBuffer.Text) <= 0 Then
            Value_MaxDownloadBuffer.BackColor = Color.Red
        Else
            Value_MaxDownloadBuffer.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If

    End Sub

    Private Sub Value_ClearTimeOutSec_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_ClearTimeOutSec.KeyDown
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")
    End Sub

    Private Sub Value_ClearTimeOutSec_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_ClearTimeOutSec.LostFocus
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")

    End Sub

    Private Sub Value_ClearTimeOutSec_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_ClearTimeOutSec.TextChanged

        If Not i_exit Then Exit Sub
        ' Unlike the other numeric boxes, zero is accepted here: "0" stays white and is passed on,
        ' and only negative or non-integer text turns red.
        If Not IsInt(Value_ClearTimeOutSec.Text) Or Val(Value_ClearTimeOutSec.Text) < 0 Then
            Value_ClearTimeOutSec.BackColor = Color.Red
        Else
            Value_ClearTimeOutSec.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If
    End Sub

    Private Sub Value_PageAlignment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Value_PageAlignment.KeyDown
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(DirectCast(sender, TextBox), e, 0, "TabDatalogger")
    End Sub

    Private Sub Value_PageAlignment_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_PageAlignment.LostFocus
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")

    End Sub

    Private Sub Value_PageAlignment_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Value_PageAlignment.TextChanged
        If Not i_exit Then Exit Sub
        If Not IsInt(Value_PageAlignment.Text) Or Val(Value_PageAlignment.Text) <= 0 Then
            Value_PageAlignment.BackColor = Color.Red
        Else
            Value_PageAlignment.BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If

    End Sub

    Private Sub Value_XLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not i_exit Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
    End Sub

    Private Sub Value_X_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not i_exit Then Exit Sub

        ' The sender is the address box that raised the event, because this handler is attached
        ' only through AddHandler in the constructor.
        Dim s_Text As String = DirectCast(sender, TextBox).Text

        ' Address boxes are checked by checkValueRule, not IsInt, so their accepted format is
        ' whatever that call allows with these flags.
        If Not checkValueRule(s_Text, False, True, False, False, False, "") Then
            DirectCast(sender, TextBox).BackColor = Color.Red
        Else
            DirectCast(sender, TextBox).BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(DirectCast(sender, TextBox), 0, "TabDatalogger")
        End If
    End Sub
    Private Sub Value_XA_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not i_exit Then Exit Sub
        ' Nothing happens unless an ELF is loaded, because the symbol list is built from it.
        If continua Then
            Dim s_Text2 As String = DirectCast(sender, TextBox).Text
            ' Writing a different value into Text raises TextChanged, so Value_X_TextChanged
            ' validates the chosen address just like typed input. If the list is closed without a
            ' choice, the old text comes back unchanged. Select then returns focus to the box.
            DirectCast(sender, TextBox).Text = InserisciSimbolo(Me, s_Text2, True, False)
            DirectCast(sender, TextBox).Select()
        End If

    End Sub
#End Region

    Private Sub Value_XA_LoggerRunAddress_TextChanged(sender As Object, e As EventArgs) Handles Value_XA_LoggerRunAddress.TextChanged

    End Sub

    Private Sub ValueLayoutPanel_Paint(sender As Object, e As PaintEventArgs) Handles ValueLayoutPanel.Paint

    End Sub

    Private Sub DataLoggerControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Enabled is recomputed on every visibility change, so the control follows whether
        ' DeviceDataSet currently exists and holds TabDatalogger.
        Me.Enabled = enable_panels
    End Sub

    Private Sub Value_XA_DataBeginAddress_TextChanged(sender As Object, e As EventArgs) Handles Value_XA_DataBeginAddress.TextChanged

    End Sub

#Region "Fields"

    ''' <summary>The panel is on when the device has a data logger (TabDatalogger, added by the special functions).</summary>
    Private ReadOnly Property enable_panels As Boolean
        Get
            ' AndAlso keeps Tables from being read when DeviceDataSet is Nothing.
            Return DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.Tables.Contains("TabDatalogger")
        End Get
    End Property

    ''' <summary>A symbol is inserted from the ELF the editor has loaded.</summary>
    Private ReadOnly Property continua As Boolean
        Get
            Return ElfClassObject IsNot Nothing AndAlso ElfClassObject.ElfIsLoaded
        End Get
    End Property

    ''' <summary>Each box Value_X of the container shows its column (its Tag) of the data logger's row; the handlers work from then on.</summary>
    Private Sub inizializza_controllo(ByVal contenitore As Control)
        ' A TextBox whose name starts with Value_ takes its value here. Any other control,
        ' including a TextBox without that prefix, is searched for nested boxes.
        For Each figlio As Control In contenitore.Controls
            If TypeOf figlio Is TextBox AndAlso figlio.Name.StartsWith("Value_") Then
                ' Reads only row 0, so the table must hold at least one row and each box's Tag
                ' must name one of its columns. A DBNull cell shows as empty text, since its
                ' ToString is empty.
                If enable_panels Then figlio.Text = DeviceDataSet.Tables("TabDatalogger").Rows(0)(CStr(figlio.Tag)).ToString()
            Else
                inizializza_controllo(figlio)
            End If
        Next
        i_exit = True
    End Sub

    ''' <summary>The address of a variable chosen in the list of the loaded ELF's variables; the text as it is when none is chosen.</summary>
    Private Function InserisciSimbolo(ByVal owner As Control, ByVal testo As String, ByVal indirizzo As Boolean, ByVal multiplo As Boolean) As String
        Using lista As New FrmListaOggettiELF
            ' The dialog gets a new table, Tabella0, in its own data set. Each "name:type" entry
            ' becomes a column: "Size:Int32" is split into the column name "Size" and the type
            ' Type.GetType("System.Int32").
            Dim tabella As DataTable = lista.My_Dataset.Tables.Add("Tabella0")
            For Each colonna As String In {"_isUsed:Boolean", "Index:Int32", "Livello:String", "Static:Boolean", "Module:String", "Function:String", "Name:String", "Address:String", "Size:Int32", "NByteSingleValue:Int32", "ELFVarType:Byte", "First:Boolean", "FullName:String", "StructuredVariables:Boolean"}
                tabella.Columns.Add(colonna.Split(":"c)(0), Type.GetType("System." & colonna.Split(":"c)(1)))
            Next
            ' Rows are sorted by Address with no row filter, and only the Name, Address and Size
            ' columns are listed, each given as a pair that repeats the same name.
            lista.My_ColumnNameToSort = "Address"
            lista.My_Rowfilter = ""
            lista.My_MultiSelectFlag = multiplo
            lista.My_ElfColumnsToShow = New String(,) {{"Name", "Name"}, {"Address", "Address"}, {"Size", "Size"}}
            ' The list is loaded before ShowDialog so it is full when it opens; the dialog is
            ' modal over the form that contains owner.
            lista.CaricaValoriElfici()
            lista.ShowDialog(owner.FindForm())
            ' With no record chosen, testo comes back unchanged. Otherwise only the first chosen
            ' record is used, even when multiple selection is on. indirizzo picks its Address
            ' column over FullName, and the double-click handler passes True. Using disposes the
            ' dialog on both returns.
            If lista.My_Record Is Nothing OrElse lista.My_RecordsCount = 0 Then Return testo
            Return CStr(lista.My_Record(0)(If(indirizzo, "Address", "FullName")))
        End Using
    End Function

#End Region
End Class
End Namespace
