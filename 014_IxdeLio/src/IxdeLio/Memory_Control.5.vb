' Validates and forwards edits for the memory-map panel of a device editor: text boxes for
' addresses, sizes, S-record settings and shutdown values get KeyDown, TextChanged, LostFocus,
' DoubleClick and tooltip handlers, most of them attached in the constructor. Most event handlers
' first return when blnFinestraMostrata is False or TxRx_Mode is True. Otherwise they pass the box
' to a CommonModule1 handler along with Current_Memory_Pos and the "MemoryMap" table name. The
' S-record checks turn a box red when its text is rejected, or when it is empty while another
' S-record box is filled. Handlers on the base address boxes also re-run the two enablement checks
' for the fields that depend on them, and VerificheInizialiAIndirizzi re-runs every address check
' in a fixed group order.
Imports CalneZa.EvneZa
Imports CalneZa.FormAndControlModule
Imports GallaNor.ConstantsAndEnums
Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits UserControl

    ''' <summary>
    ''' One ToolTip shared by every box wired to the MouseEnter and MouseLeave handlers. It is
    ''' created in the constructor, so it must exist before the mouse reaches any of those boxes.
    ''' </summary>
    Private ToolTipControlli As ToolTip

    'progressivo Memory Expert Page

    Public Sub VerificaCorrettezzaSRecordPureAddress(ByVal sender As Object)
        ' Used for SRecordStartAddress and SRecordMaxSize. Nothing is recoloured or forwarded
        ' while blnFinestraMostrata is False or TxRx_Mode is True.
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        ' The sender must be a TextBox; the CType throws for anything else.
        Dim testo As String = CType(sender, TextBox).Text
        ' An empty box is an error only when the S-record set is partly filled. The three texts
        ' are joined: start "", size "", fill "FF" gives "FF", so the empty box turns red; all
        ' three empty gives "" and it stays white.
        If testo = "" Then
            If SRecordStartAddress.Text & SRecordMaxSize.Text & SRecordFill.Text <> "" Then
                CType(sender, TextBox).BackColor = Color.Red
            Else
                CType(sender, TextBox).BackColor = Color.White
            End If
            ' Empty text is passed to TextBoxTextChangedHandler in both colour cases, so clearing
            ' an address box is forwarded even while it shows red.
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
        Else
            ' Non-empty text that ValidEsa3OD rejects is only coloured red and never forwarded.
            If Not ValidEsa3OD(testo) Then
                CType(sender, TextBox).BackColor = Color.Red
            Else
                CType(sender, TextBox).BackColor = Color.White
                CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Whether an empty start or size box counts as an error depends on the fill box. So after the
    ''' fill is checked, both other boxes are re-checked. Their own TextChanged goes to
    ''' SRecordMaxSize_Changed instead.
    ''' </summary>
    Private Sub SRecordFill_TextChanged(e As Object, m As EventArgs)
        VerificaCorrettezzaSRecordFillByte(e)
        VerificaCorrettezzaSRecordPureAddress(SRecordMaxSize)
        VerificaCorrettezzaSRecordPureAddress(SRecordStartAddress)
    End Sub
    ''' <summary>
    ''' Used for SRecordFill. The colour rules mirror the address check, but the empty case is
    ''' handled inside the rejected branch.
    ''' </summary>
    Public Sub VerificaCorrettezzaSRecordFillByte(ByVal sender As Object)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        Dim testo As String = CType(sender, TextBox).Text
        ' When ByteOK rejects the text, a non-empty fill is red. An empty fill is red only while
        ' the start or size box holds text, and white when all three are empty. Neither case is
        ' forwarded to TextBoxTextChangedHandler.
        If Not ByteOK(testo) Then
            If SRecordFill.Text <> "" Then
                CType(sender, TextBox).BackColor = Color.Red
            Else
                If SRecordStartAddress.Text <> "" Or SRecordMaxSize.Text <> "" Then
                    CType(sender, TextBox).BackColor = Color.Red
                Else
                    CType(sender, TextBox).BackColor = Color.White
                End If
            End If
        Else
            ' Only text that ByteOK accepts reaches CommonModule1.
            CType(sender, TextBox).BackColor = Color.White
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
        End If
    End Sub

    ''' <summary>
    ''' ValidEsa0x checks the text first, so ValEsa only runs on text it accepts. The value is
    ''' unsigned, so the lower bound always holds and 255 is the real limit: a text whose ValEsa
    ''' value is 255 passes, while one giving 256 fails.
    ''' </summary>
    Public Function ByteOK(ByVal Testo As String) As Boolean
        Dim ValoreInt As UInt64
        If ValidEsa0x(Testo) = False Then
            ByteOK = False
        Else
            ValoreInt = ValEsa(Testo)
            ByteOK = (ValoreInt >= 0) And (ValoreInt <= 255)
        End If
    End Function

    ''' <summary>
    ''' Keys in the base address boxes and in SRecordStartAddress are forwarded first. Then both
    ''' enablement checks run, so fields that depend on the start address follow each keystroke in
    ''' the normal and PermanentWrite groups.
    ''' </summary>
    Private Sub VerificaDigitazioneCampiBase_KeyDown(e As Object, m As KeyEventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
        VerificaAbilitazioneCampiSubordinatiAStartAddress()
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
    End Sub
    ''' <summary>
    ''' Forwards the key to TextBoxKeyDownHandler under the usual gate, without refreshing any
    ''' dependent field.
    ''' </summary>
    Private Sub VerificaDigitazioneCampiGenerici_KeyDown(e As Object, m As KeyEventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' Attached to SRecordMaxSize; it only forwards, like the generic handler.
    ''' </summary>
    Private Sub VerificaDigitazioneCampiSRecord_KeyDown(e As Object, m As KeyEventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' Attached to SRecordFill; it only forwards, like the generic handler.
    ''' </summary>
    Private Sub VerificaDigitazioneCampiDecimali_KeyDown(e As Object, m As KeyEventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' Double-click converts the box's text through ECT_150_EsaDec, and only when featureConf is
    ''' set.
    ''' </summary>
    Private Sub VerificaNumericheCampiBase_DoubleClickHex(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        Dim testo As String
        Dim Stripped As String
        Dim IsRamAddress As Boolean

        If featureConf Then

            testo = CType(e, TextBox).Text
            ' The Tag, not the text, decides whether the result gets the v(...) wrapper. A box
            ' tagged XAV_ is rewrapped even if its text had none, and any other box loses a
            ' wrapper it had.
            If CType(CType(e, TextBox).Tag, String).StartsWith("XAV_") Then
                IsRamAddress = True
            End If

            ' The wrapper is matched regardless of case, and upper case is folded first so one
            ' Replace removes both forms; then every ")" is dropped. For example "V(100)" becomes
            ' "v(100)", then "100)", then "100".
            If testo.ToLower.Contains("v(") Then
                testo = testo.Replace("V(", "v(")
                testo = testo.Replace("v(", "")
                Stripped = testo.Replace(")", "")
            Else
                Stripped = testo
            End If
            ' Only a changed result is written back, so a conversion that returns the same text
            ' raises no TextChanged and skips the enablement refresh. Focus returns to the box
            ' either way.
            testo = ECT_150_EsaDec(Me, Stripped, True, True)
            If testo <> Stripped Then
                If IsRamAddress Then testo = "v(" & testo & ")"
                CType(e, TextBox).Text = testo
                VerificaAbilitazioneCampiSubordinatiAStartAddress()
                VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
            End If
            CType(e, TextBox).Select()
        End If
    End Sub

    ''' <summary>
    ''' The shared UInt32min and UInt32Max are set to 0 and Long.MaxValue just before
    ''' EBC_003_StrToDec, replacing whatever values an earlier caller left there. The text is
    ''' written back only when the result differs.
    ''' </summary>
    Private Sub VerificaNumericheCampiSRecord_DoubleClickDec(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        If featureConf Then
            Dim st As String
            Dim Stripped As String
            st = CType(e, TextBox).Text
            Stripped = st
            UInt32min = 0
            UInt32Max = Long.MaxValue
            st = EBC_003_StrToDec(Me, Stripped)
            If st <> Stripped Then CType(e, TextBox).Text = st
            CType(e, TextBox).Select()
        End If
    End Sub

    ''' <summary>
    ''' The base address boxes and SRecordStartAddress share this LostFocus handler. Leaving any of
    ''' them also refreshes both dependent-field enablement checks.
    ''' </summary>
    Private Sub XA_FlashStartAddress_EvidenziaNome_LostFocus(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
        VerificaAbilitazioneCampiSubordinatiAStartAddress()
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
    End Sub
    ''' <summary>
    ''' Forwards only; the SRecordMaxSize and SRecordFill LostFocus handlers below do the same.
    ''' </summary>
    Private Sub CampiGenerici_EvidenziaNome_LostFocus(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub SRecordMaxSize_EvidenziaNome_LostFocus(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub SRecordFill_EvidenziaNome_LostFocus(e As Object, m As EventArgs)
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub


    ''' <summary>
    ''' Handlers are attached after InitializeComponent, then language texts and tooltips are
    ''' loaded, and the two ready flags come last. Events raised by Carico_lingua_form or by filling
    ''' ModeComboBox reach handlers that return early as long as blnFinestraMostrata is still False.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        AddHandler XA_FlashStartAddress.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_ResetECUAddress.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_AMMStopAddress.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_AMMStartAddress.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XAV_SizeBox.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XAV_PageSizeValue.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_AMMStopAddress_PermanentWrite.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_AMMStartAddress_PermanentWrite.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XAV_SizeBox_PermanentWrite.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XAV_PageSizeValue_PermanentWrite.TextChanged, AddressOf VerificaCampiBase_TextChanged
        AddHandler XA_ShutDownTimeAddressBox.TextChanged, AddressOf VerificaCampiBase_TextChanged
        ' The S-record start and size boxes use their own TextChanged handler instead of
        ' VerificaCorrettezzaIndirizzo, and a change to the fill box re-checks all three.
        AddHandler SRecordStartAddress.TextChanged, AddressOf SRecordMaxSize_Changed
        AddHandler SRecordMaxSize.TextChanged, AddressOf SRecordMaxSize_Changed
        AddHandler SRecordFill.TextChanged, AddressOf SRecordFill_TextChanged

        AddHandler XA_FlashStartAddress.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_ResetECUAddress.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_AMMStopAddress.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_AMMStartAddress.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XAV_SizeBox.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XAV_PageSizeValue.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_AMMStopAddress_PermanentWrite.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_AMMStartAddress_PermanentWrite.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XAV_SizeBox_PermanentWrite.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XAV_PageSizeValue_PermanentWrite.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler XA_ShutDownTimeAddressBox.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        ' For LostFocus, KeyDown and DoubleClick, SRecordStartAddress is grouped with the base
        ' boxes, so editing it refreshes dependent fields like the other addresses do.
        AddHandler SRecordStartAddress.LostFocus, AddressOf XA_FlashStartAddress_EvidenziaNome_LostFocus
        AddHandler SRecordMaxSize.LostFocus, AddressOf SRecordMaxSize_EvidenziaNome_LostFocus
        AddHandler SRecordFill.LostFocus, AddressOf SRecordFill_EvidenziaNome_LostFocus

        ' XAV_PageSizeValue, its PermanentWrite twin, and the S-record size and fill boxes get no
        ' hex double-click conversion.
        AddHandler XA_FlashStartAddress.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_ResetECUAddress.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_AMMStopAddress.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_AMMStartAddress.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XAV_SizeBox.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_AMMStopAddress_PermanentWrite.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_AMMStartAddress_PermanentWrite.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XAV_SizeBox_PermanentWrite.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler XA_ShutDownTimeAddressBox.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex
        AddHandler SRecordStartAddress.DoubleClick, AddressOf VerificaNumericheCampiBase_DoubleClickHex

        AddHandler XA_FlashStartAddress.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_ResetECUAddress.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_AMMStopAddress.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_AMMStartAddress.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XAV_SizeBox.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XAV_PageSizeValue.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_AMMStopAddress_PermanentWrite.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_AMMStartAddress_PermanentWrite.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XAV_SizeBox_PermanentWrite.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XAV_PageSizeValue_PermanentWrite.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler XA_ShutDownTimeAddressBox.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        AddHandler SRecordStartAddress.KeyDown, AddressOf VerificaDigitazioneCampiBase_KeyDown
        ' SRecordMaxSize and SRecordFill take key handlers that only forward.
        AddHandler SRecordMaxSize.KeyDown, AddressOf VerificaDigitazioneCampiSRecord_KeyDown
        AddHandler SRecordFill.KeyDown, AddressOf VerificaDigitazioneCampiDecimali_KeyDown

        '---------------------------------------------
        '---SETTO TUTTE LE LABELS E GLI ALTRI CONTROL
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor")
        '---------------------------------------------
        ToolTipControlli = New ToolTip With {
            .AutoPopDelay = 5000,
            .InitialDelay = 0,
            .ReshowDelay = 0,
            .ShowAlways = True
        }

        ' MouseEnter shows the tooltip for 30000 ms through an explicit Show call, so the
        ' AutoPopDelay of 5000 set above does not limit these boxes.
        AddHandler XA_FlashStartAddress.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_AMMStartAddress.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XAV_SizeBox.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_AMMStopAddress.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XAV_PageSizeValue.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_AMMStartAddress_PermanentWrite.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XAV_SizeBox_PermanentWrite.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_AMMStopAddress_PermanentWrite.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XAV_PageSizeValue_PermanentWrite.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_ResetECUAddress.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler XA_ShutDownTimeAddressBox.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler FlashCodeStart.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler FlashCodeSize.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler IDBox.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler SRecordStartAddress.MouseEnter, AddressOf MostraToolTip_MouseEnter
        AddHandler SRecordMaxSize.MouseEnter, AddressOf MostraToolTip_MouseEnter


        AddHandler XA_FlashStartAddress.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_AMMStartAddress.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XAV_SizeBox.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_AMMStopAddress.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XAV_PageSizeValue.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_AMMStartAddress_PermanentWrite.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XAV_SizeBox_PermanentWrite.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_AMMStopAddress_PermanentWrite.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XAV_PageSizeValue_PermanentWrite.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_ResetECUAddress.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler XA_ShutDownTimeAddressBox.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler FlashCodeStart.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler FlashCodeSize.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler IDBox.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler SRecordStartAddress.MouseLeave, AddressOf NascondiToolTip_MouseLeave
        AddHandler SRecordMaxSize.MouseLeave, AddressOf NascondiToolTip_MouseLeave


        ' Only these three boxes get tooltip text here. The other boxes wired to MouseEnter show
        ' whatever text has been set for them on this ToolTip.
        ToolTipControlli.SetToolTip(
            FlashCodeStart,
            Gestione_ToolTip _
                (SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel,
                 "OLNYDECIMAL")
        )

        ToolTipControlli.SetToolTip(
            FlashCodeSize,
            Gestione_ToolTip _
                (SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel,
                 "OLNYDECIMAL")
        )


        ToolTipControlli.SetToolTip(
            IDBox,
            Gestione_ToolTip _
                (SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel,
                 "EXTENSION")
        )


        ' Tab captions come from the same "frmDeviceEditor" language section that
        ' Carico_lingua_form used above.
        MainTab.Text = GetLangItem("frmDeviceEditor", "FRAME_MM_MAIN")
        FlashingTab.Text = GetLangItem("frmDeviceEditor", "FRAME_MM_FLASHING")
        CalibrationEditingTab.Text =
            GetLangItem("frmDeviceEditor", "FRAME_MM_CALIBRATIONMAMAGEMENT")
        MMainCalibrationParametersTab.Text =
            GetLangItem("frmDeviceEditor", "FRAME_MM_MAINCALIBRATIONPARAMETERS")
        MSRecordTab.Text = GetLangItem("frmDeviceEditor", "FRAME_MM_SRecord")
        ' The mode list's index is the area's CalibrationType: 0 binary, then the calibration
        ' categories 1 main, 2 learn, 3 setup.
        For mode As Integer = 0 To 3
            ' Items are added in order 0 to 3, so each item's index equals the key suffix it was
            ' loaded with.
            ModeComboBox.Items.Add(GetLangItem("frmDeviceEditor", "LISTCATEGORY" & mode))
        Next

        ' From here on the panel's handlers store what is typed.
        MMReadyToWork = True
        blnFinestraMostrata = True
    End Sub

    ''' <summary>
    ''' Every base box, normal and PermanentWrite, sends each text change to
    ''' VerificaCorrettezzaIndirizzo.
    ''' </summary>
    Private Sub VerificaCampiBase_TextChanged(sender As Object, e As EventArgs)
        VerificaCorrettezzaIndirizzo(sender)
    End Sub

    ''' <summary>Sets the panel's initializing flag (its handlers store nothing meanwhile); returns the one before.</summary>
    Private Function SetMemoryInitializing(ByVal valore As Boolean) As Boolean
        ' The old value is read before it is overwritten. A caller can save it, do its work, and
        ' pass it back to restore the earlier state, which also keeps nested uses correct.
        SetMemoryInitializing = DuranteInizializzazione
        DuranteInizializzazione = valore
    End Function

    Private Sub MostraToolTip_MouseEnter(e As Object, m As EventArgs)
        ' Reads the text already registered for this box; GetToolTip gives an empty string for a
        ' box that has none.
        Dim o As TextBox = CType(e, TextBox)
        Dim s As String = ToolTipControlli.GetToolTip(o)
        ToolTipControlli.Show(s, o, 30000)
    End Sub

    Private Sub NascondiToolTip_MouseLeave(e As Object, m As EventArgs)
        Dim o As TextBox = CType(e, TextBox)
        ' Hides this box's tooltip so a 30000 ms display does not outlast the mouse.
        ToolTipControlli.Hide(o)
    End Sub

    ''' <summary>
    ''' Checks run in group order: the S-record boxes, then the normal base boxes followed by their
    ''' enablement check, then the PermanentWrite boxes and theirs, then the reset and shutdown
    ''' addresses. Each enablement check runs after its own group's boxes are checked. The S-record
    ''' checks return at once while blnFinestraMostrata is False or TxRx_Mode is True.
    ''' </summary>
    Public Sub VerificheInizialiAIndirizzi()

        VerificaCorrettezzaSRecordPureAddress(SRecordStartAddress)
        VerificaCorrettezzaSRecordPureAddress(SRecordMaxSize)
        VerificaCorrettezzaSRecordFillByte(SRecordFill)

        VerificaCorrettezzaIndirizzo(XA_FlashStartAddress)
        VerificaCorrettezzaIndirizzo(XA_AMMStartAddress)
        VerificaCorrettezzaIndirizzo(XA_AMMStopAddress)
        VerificaCorrettezzaIndirizzo(XAV_SizeBox)
        VerificaCorrettezzaIndirizzo(XAV_PageSizeValue)
        VerificaAbilitazioneCampiSubordinatiAStartAddress()

        VerificaCorrettezzaIndirizzo(XA_AMMStartAddress_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XA_AMMStopAddress_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XAV_SizeBox_PermanentWrite)
        VerificaCorrettezzaIndirizzo(XAV_PageSizeValue_PermanentWrite)
        VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()

        VerificaCorrettezzaIndirizzo(XA_ResetECUAddress)
        VerificaCorrettezzaIndirizzo(XA_ShutDownTimeAddressBox)
    End Sub

    ''' <summary>
    ''' The row is the one at the navigator's BindingSource position. The column is written and
    ''' SetChangedflag raised only when the value differs, so setting the box to the stored value
    ''' leaves the changed flag alone.
    ''' </summary>
    Private Sub ReadableByApplicationCheck_CheckedChanged(e As Object, m As EventArgs) Handles _
        ReadableByApplicationCheck.CheckedChanged
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        Dim TempRow As Int32
        TempRow = MemoryMapNavigator.BindingSource.Position
        If CBool(DeviceDataSet.Tables("MemoryMap").Rows(TempRow)("ReadableByApplication")) <>
           ReadableByApplicationCheck.Checked Then
            DeviceDataSet.Tables("MemoryMap").Rows(TempRow)("ReadableByApplication") =
                ReadableByApplicationCheck.Checked
            SetChangedflag(True)
        End If
        ' The address group's visibility follows the box every time this handler passes its gate,
        ' even when the stored value was unchanged.
        ' EvidenziaPannelloCorrispondenteATipoTrasmissione then runs after it.
        MMAddressGB.Visible = ReadableByApplicationCheck.Checked

        EvidenziaPannelloCorrispondenteATipoTrasmissione()
    End Sub
    ''' <summary>
    ''' MaxShutDownTime and G1ScalingShutDownTime are wired through Handles clauses rather than in
    ''' the constructor. Each of their handlers only forwards to the matching CommonModule1 handler
    ''' under the usual gate.
    ''' </summary>
    Private Sub MaxShutDownTime_KeyDown(e As Object, m As KeyEventArgs) Handles MaxShutDownTime.KeyDown
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub MaxShutDownTime_LostFocus(e As Object, m As EventArgs) Handles MaxShutDownTime.LostFocus
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' Unlike the S-record boxes, every change here is forwarded with no validation or colouring in
    ''' this handler.
    ''' </summary>
    Private Sub MaxShutDownTime_TextChanged(e As Object, m As EventArgs) Handles MaxShutDownTime.TextChanged
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' Same forwarding as MaxShutDownTime, applied to the scaling box.
    ''' </summary>
    Private Sub G1ScalingShutDownTime_KeyDown(e As Object, m As KeyEventArgs) Handles G1ScalingShutDownTime.KeyDown
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub G1ScalingShutDownTime_LostFocus(e As Object, m As EventArgs) Handles G1ScalingShutDownTime.LostFocus
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' Forwards every change unchecked; while TxRx_Mode is True, edits here are not passed on.
    ''' </summary>
    Private Sub G1ScalingShutDownTime_TextChanged(e As Object, m As EventArgs) Handles G1ScalingShutDownTime.TextChanged
        If blnFinestraMostrata = False Then
            Exit Sub
        End If
        If TxRx_Mode = True Then
            Exit Sub
        End If
        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

End Class
End Namespace
