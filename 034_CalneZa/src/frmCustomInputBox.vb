Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Public Class frmCustomInputBox
    'Questo è il form della input box personalizzata
    Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    Dim HWND_TOPMOST As New IntPtr(-1)
    Dim HWND_NOTOPMOST As New IntPtr(-2)
    Dim NoteRTB As New RichTextBox
    Dim PasswordChar(100) As Byte
    Public frmCustomInputBox_var As CommonModuleAC.FrmCustomInputBox_var_type
    ''' <summary>
    ''' Flags 1 and 2 keep the current size and position, so only the z-order changes.
    ''' </summary>
    Public Sub MakeTopMost()
        'Assegna in maniera forzata la modalita "sempre in primo piano" al form
        SetWindowPos(Me.Handle, HWND_TOPMOST, 0, 0, 0, 0, &H1 Or &H2)
    End Sub

    ''' <summary>
    ''' KeyPreview is on in the designer, so Escape reaches the form even while a text box has
    ''' focus.
    ''' </summary>
    Private Sub frmCustomInputBox_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Select Case KeyCode
            Case Keys.Escape
                'ESC
                frmCustomInputBox_var.cancel = True
                ' This returns the full default, not the part cut to defaultLength that was shown.
                frmCustomInputBox_var.Risultato = frmCustomInputBox_var.default_Renamed
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' frmCustomInputBox_var must be filled before this call. Each call adds more rows and labels,
    ''' so it runs once per form. With no DataSet, translation is skipped.
    ''' </summary>
    Public Sub caricoValori(ByVal applicationmenu As DataSet, ByVal Linguasel As String, Optional ByVal multiplier As Single = 1)
        ' The screen multiplier enlarges the font, and with it the rows and labels built below.
        If multiplier <> 1 Then Me.Font = New Font(Me.Font.FontFamily, Me.Font.Size * multiplier)
        'Carica il testo nella form personalizzata
        'Imposto la lingua della videata
        If Not applicationmenu Is Nothing Then EvneZa.Carico_lingua_form(applicationmenu, Linguasel, Me, Me.Name, False)

        'Questa è la subroutine del caricamento dei valori per la inputbox personalizzata
        With frmCustomInputBox_var
            'in questa sezione agisco sul prompt, trasformando questo da stringa a array su vari rigai della tabella per avere una
            'formattazione allineata a seconda del prompt
            'Prima creo un array che contiene il prompt suddiviso per righe
            Dim temp As String() = Split(.prompt, vbCrLf)
            Dim i As Integer

            'DEfinisco un oggetto che mi servirà come comparatore per verificare se non c'è il prompt
            Dim labels As New List(Of String)

            'Inserisco all'interno i vari oggetti che contengono le stringhe degli elementi con la formattazione trimmata
            For i = 0 To temp.Length - 1
                ' The empty check comes before Trim, so a line of only spaces still becomes an
                ' empty label and takes a row.
                If temp(i) <> "" Then labels.Add(Trim(temp(i)))
            Next i


            Dim newRowHeight As Single 'l'altezza che devono avere le celle sulla tabella
            Dim baseHeight As Single 'l'altezza totale che la tabella dovrà avere
            Dim formActualHeight As Single 'Questa misura mi serve per capire qual'è l'altezza che ha in pixel il mainframe
            Dim addSize As Single 'questa è la differenza fra quanto ho la base e quanto è la mia form attuale
            Dim myLabel As Label 'questo oggetto serve per contenere gli elementi del prompt
            Dim stack As TableLayoutPanel 'questa variabile mi serve per contenere la tabella che conterrà gli elementi

            'qui setto l'altezza che devono avere le celle quando le metterò sulla acella della tabella
            newRowHeight = Me.Font.Height * 2
            ' The designer starts PromptLayout with one row and one style, so the first label
            ' reuses row 0. Every later label adds one row and one style, keeping the style count
            ' equal to RowCount.
            For ind = 0 To labels.Count - 1
                'qui aggiorno la tabella in base a quante volte il promp è grande
                If PromptLayout.RowCount < ind + 1 Then
                    'qui aggiorno la tabella per vedere le righe low
                    PromptLayout.RowCount += 1
                    PromptLayout.RowStyles.Add(New RowStyle(SizeType.Absolute))
                End If
                'preparo la label che servirà a contenere il Prompt
                myLabel = New Label
                myLabel.Margin = New Padding(3, 3, 3, 3)
                ' Clone returns Object; Option Strict Off allows the implicit cast to Font.
                myLabel.Font = Me.Font.Clone()
                myLabel.Name = "lbl" + ind.ToString
                myLabel.TextAlign = ContentAlignment.TopLeft
                myLabel.Text = labels(ind)
                myLabel.Dock = DockStyle.Fill
                myLabel.AutoSize = True
                PromptLayout.Controls.Add(myLabel, 0, ind)
                baseHeight += newRowHeight
            Next
            'aggiungo una tabella vuota che mi serve per fare da spaziatura
            PromptLayout.RowCount += 1
            PromptLayout.RowStyles.Add(New RowStyle(SizeType.Absolute))
            'A questo punto, posso aggiungere la NOTE RICHTEXTBOX, con la NOTE

            If .note <> "" Then
                'Aggiunta di NOTE
                With NoteRTB
                    .Location = New System.Drawing.Point(3, 3)
                    .Margin = New Padding(3, 3, 3, 3)
                    .Font = Me.Font.Clone()
                    .ReadOnly = True
                    .Multiline = True
                    .ScrollBars = RichTextBoxScrollBars.Vertical
                    .Name = "txt" + (PromptLayout.RowCount - 1).ToString
                    .Text = frmCustomInputBox_var.note
                    .AutoSize = True
                    PromptLayout.Controls.Add(NoteRTB, 0, PromptLayout.RowCount - 1)
                    baseHeight += (newRowHeight * 3)
                End With
            End If 'NOTE>""

            'arrivato qui, devo modificare le dimensioni sia della tabella che della form mainstack
            'Applicazione per allineamento valori
            'A questo punto quindi posso adattare la tabella e la form in base all'altezza della tabella, che si adatta in base 
            'AL PROMPT.ROWCOUNT
            baseHeight += 60 'aggiunta di uno spazio per avere un pò di spazio in più anche dal bordo inferiore


            'verifico quant'è alta la form attualmente
            formActualHeight = MainLayout.Height - MainLayout.RowStyles(1).Height - MainLayout.RowStyles(2).Height
            'verifico quant'è la differenza di altezza fra le due e la aggiungo alla media di height della form
            Me.Height = Me.Height + (baseHeight - formActualHeight)
            'e ovviamente, la tabella la adatto al contenuto
            PromptLayout.Height = baseHeight

        'qui cerco di far espandere l'altezza della tabella in base a quanto sono le cell
            For rigapro = 0 To PromptLayout.RowCount - 2
                PromptLayout.RowStyles.Item(rigapro).Height = newRowHeight
            Next rigapro
            'per la riga contenente le note, lascio un pò di margine 
            If .note <> "" Then
                PromptLayout.RowStyles.Item(PromptLayout.RowCount - 1).Height = newRowHeight * 3
            End If
            Me.Text = Trim(.titolo)
            'Questo mi definisce lo spazio della textbox
            If .multiline = True Then
                TextSplitter.Panel2Collapsed = False
                TextSplitter.Panel1Collapsed = True
                ' The form and row 1 grow by the same 70 pixels so the multi-line box gets the
                ' extra height.
                Me.Height = Me.Height + 70
                MainLayout.RowStyles(1).Height += 70
                ' Left throws on a negative defaultLength. The prefilled text is selected so
                ' typing replaces it.
                TestoMultiline.Text = Microsoft.VisualBasic.Left(.default_Renamed, .defaultLength)
                TestoMultiline.SelectionStart = 0
                TestoMultiline.SelectionLength = .defaultLength
                TestoMultiline.Select()
            Else
                TextSplitter.Panel1Collapsed = False
                TextSplitter.Panel2Collapsed = True
                Testo.Text = Microsoft.VisualBasic.Left(.default_Renamed, .defaultLength)
                Testo.SelectionStart = 0
                Testo.SelectionLength = .defaultLength
                If .ParolaMode Then
                    ' The mask applies only in single-line mode; ParolaMode has no effect on the
                    ' multi-line box.
                    Testo.PasswordChar = "*"
                End If
                Testo.Select()
            End If
        End With
    End Sub

    Private Sub frmCustomInputBox_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Cancel is written back unchanged, so closing is never held back here.
        eventArgs.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Enter in the single-line box works like OK. Only Cancel and Escape write cancel; OK and
    ''' Enter leave it as the caller set it.
    ''' </summary>
    Private Sub Testo_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Testo.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)

        Select Case KeyAscii

            Case 13
                'Return
                frmCustomInputBox_var.Risultato = Testo.Text
                Me.Close()

        End Select

        ' Characters pass through unchanged; only a NUL character is marked handled.
        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub frmCustomInputBox_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    End Sub

    ''' <summary>
    ''' This reads whichever box matches .multiline, so the flag must not change after caricoValori.
    ''' </summary>
    Private Sub _comandi_0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_0.Click
        If frmCustomInputBox_var.multiline Then
            frmCustomInputBox_var.Risultato = TestoMultiline.Text
        Else
            frmCustomInputBox_var.Risultato = Testo.Text
        End If
        Me.Close()
    End Sub

    Private Sub _comandi_1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _comandi_1.Click
        frmCustomInputBox_var.cancel = True
        frmCustomInputBox_var.Risultato = frmCustomInputBox_var.default_Renamed
        Me.Close()
    End Sub

    Private Sub frmCustomInputBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        MakeTopMost()
    End Sub

    Private Sub frmCustomInputBox_QueryUnload(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    Private Sub frmCustomInputBox_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub Testo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Testo.TextChanged

    End Sub

    Private Sub TextSplitter_Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TextSplitter.Panel1.Paint

    End Sub

    ''' <summary>
    ''' The note box is docked only here, on every repaint, with a wider right margin of 15.
    ''' </summary>
    Private Sub MainLayout_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MainLayout.Paint
        If frmCustomInputBox_var.note <> "" Then
            NoteRTB.Margin = New Padding(3, 3, 15, 3)
            NoteRTB.Dock = DockStyle.Fill
        End If

    End Sub


End Class
