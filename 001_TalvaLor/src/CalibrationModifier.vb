Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.MathModule
Imports CalneZa.FontModule
Imports CalneZa.FormAndControlModule
Imports RemoteDeviceManagementInterface

Public Class CalibrationModifier
    Implements IDisposable

#Region " Destroy "
    ''' <summary>
    ''' Set by Dispose(Boolean) after its first call; that method's body runs only while this is
    ''' False, so repeated Dispose calls do nothing more.
    ''' </summary>
    Protected disposed As Boolean = False
    ''' <summary>
    ''' Frees resources
    ''' </summary>
    ''' <param name="disposing"></param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                'dispose managed resources
            End If

            'free unmanaged resources

        End If
        Me.disposed = True
    End Sub
    ''' <summary>
    ''' Frees resources
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Skip final
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region " dichiarazioni all'interno della classe "
    ''' <summary>
    ''' Device-level description of the calibration: device name, start address of the selected
    ''' table, table size, and page size and delay settings for writing. The read, compare and write
    ''' helpers near the end of the class use it.
    ''' </summary>
    Dim CalibrationBase As CalibrationInfoType
    ''' <summary>
    ''' Log of bytes written to the device, one entry per byte with its offset and the value it had
    ''' before. ScritturaDellePartiDiverse grows it with ReDim Preserve, which makes a new array, so
    ''' the caller sees the grown log only through RecuperaDatiModificati.
    ''' </summary>
    Dim ChangedBuffer() As ModifiedByteInfo

    ''' <summary>
    ''' Communication object for the device: reads memory, locks the link for this client, and
    ''' enables or disables writing. It is used only on the online read and write paths.
    ''' </summary>
    Dim CalibECTCommObj As SyneBex
    ''' <summary>
    ''' Control that owns the pop-up input boxes and toast messages shown during single-value edits.
    ''' </summary>
    Dim ControlloPadre As System.Windows.Forms.Control
    ''' <summary>
    ''' Descriptor of the table being edited: type code, byte offset and length, breakpoint counts,
    ''' bytes per value, sign, increments and per-language texts. Almost every branch in this class
    ''' dispatches on its fields.
    ''' </summary>
    Dim OggettoInModifica As OggettoDescrittoreClass

    ''' <summary>
    ''' Text tables for localized messages and prompts. ApplicationMenu serves VoceDiDatabaseMenu
    ''' and the input dialogs; CommonMenu goes to the message box and the interpolation dialog.
    ''' </summary>
    Dim ApplicationMenu As DataSet
    Dim CommonMenu As DataSet

    ''' <summary>
    ''' Language of the texts. The string ID selects the language in the menu tables; the number,
    ''' plus one, indexes the descriptor's per-language descriptions and identifiers.
    ''' </summary>
    Dim LinguaSelStringID As String
    Dim LinguaSelNumber As Integer
    ''' <summary>
    ''' Grid of raw cell values indexed as (window, Bp2 index, Bp1 index). Row 0 holds the Bp1 axis,
    ''' column 0 the Bp2 axis and the rest the table values, as the writers' offset formulas show.
    ''' Its Vettore_default member holds the baseline that cells are compared with and restored to.
    ''' </summary>
    Dim vettori As ContenutoArray
    ''' <summary>
    ''' Byte image of the whole calibration, indexed from 0. Writers change it only through
    ''' ScrivMateInTmpArr, at offsets counted from the descriptor's byte_inizio.
    ''' </summary>
    Dim tabella_array_0based As Byte()
    ''' <summary>
    ''' Set to True by every write into the byte image and returned to the caller by
    ''' RecuperaDatiModificati; no method here sets it back to False.
    ''' </summary>
    Dim tabella_modificata As Boolean
    ''' <summary>
    ''' Byte order flag passed to DA_USHORT_RICAVA_2_BYTES for every two-byte write. On a
    ''' little-endian machine, False stores the high byte first and True the low byte first.
    ''' </summary>
    Dim Device_LSBMSB As Boolean
    ''' <summary>
    ''' Selects the step used by the increment and decrement commands: 0 picks the base step and 12
    ''' the shift step. Any other value leaves the step at zero, which the code then raises to one
    ''' minimum increment.
    ''' </summary>
    Dim algeSubMultiplier As Integer
    ''' <summary>
    ''' Multiplier applied to the descriptor's base engineering step when algeSubMultiplier is 0 and
    ''' the table does not change by percentage.
    ''' </summary>
    Dim ADDSUB_Base_GFactor As Integer
    ''' <summary>
    ''' Index of the first visible breakpoint in each direction. When that breakpoint is edited,
    ''' DopoModBPAppiattisciValoriPrecSePrimoVisibile copies it over all hidden positions before it.
    ''' </summary>
    Dim primo_Bp1_visibile_f As Integer
    Dim primo_Bp2_visibile_f As Integer
    ''' <summary>
    ''' Highest index in each direction of the grid. Loops over the grid run from 0 to these values
    ''' inclusive, so the axis row and column are included.
    ''' </summary>
    Dim m_Bp1Count As Integer
    Dim m_Bp2Count As Integer
    ''' <summary>
    ''' True when breakpoints of the current table may be edited. Except for types 60 and 61,
    ''' RiordinaBP_su_vettore_visualizzato sorts axes only when this is set.
    ''' </summary>
    Dim BPModificabileNelVettoreCorrente As Boolean
    Dim ShowAllBP As Integer
    ''' <summary>
    ''' Data block sent to another window by NotifySomethingAboutCalibration, which first records
    ''' the changed memory area in it.
    ''' </summary>
    Dim passaggella As PassaggioDatiEditazioneCalibrazione
    ''' <summary>
    ''' First index of vettori: the grid window that every read and write in this class addresses.
    ''' </summary>
    Dim finestraVirtuale As Integer
    ''' <summary>
    ''' Optional link to the device manager. When it is Nothing, the per-table passwords are kept in
    ''' LocalCommonDeviceSpok and the skip-check property reads False.
    ''' </summary>
    Dim MyRemotableInterface As IRemoteDeviceManagementInterface

#Region " Dati su title form "
    Dim MyTitle As String
    ''' <summary>
    ''' Added to the custom base to form the message parameter in NotifySomethingAboutCalibration.
    ''' </summary>
    Dim AppID As Integer
#End Region


#Region " Traduzioni "
    ''' <summary>
    ''' Device description object, handed to the Programming helper that performs the paged writes.
    ''' </summary>
    Dim CalibECTDevicesXMLClassObj As DorroLio.EvmeLor

    Public extern_frmCustomInputBox_var As FrmCustomInputBox_var_type
    ''' <summary>
    ''' Fallback store for per-table passwords when no device manager is connected. It has 31 slots,
    ''' indexes 0 to 30, and GetCommonDeviceSpok and SetCommonDeviceSpok read and replace it whole.
    ''' </summary>
    Dim LocalCommonDeviceSpok(30) As String
#End Region

    Public Enum InterpolazioneDirEnum As Integer
        BP2s = 0
        BP1s = 1
    End Enum

#End Region

#Region " Questo codice inserito inizialmente solo per provare il debugger "
    ''' <summary>
    ''' Field set for a custom input box: prompt, title, notes, default text and its length, result,
    ''' cancel flag, multiline and word mode. These mirror the fields CustomInputBox fills on the
    ''' dialog before showing it.
    ''' </summary>
    Structure FrmCustomInputBox_var_type
        Dim Prompt As String
        Dim titolo As String
        Dim note As String
        Dim default_Renamed As String
        Dim defaultLength As Integer
        Dim Risultato As String
        Dim cancel As Boolean
        Dim multiline As Boolean
        Dim ParolaMode As Boolean
    End Structure

#End Region


    ''' <summary>
    ''' Keeps the device-manager link, the window title and the application ID. All other state
    ''' arrives through InizializzaDati, which must be called before any editing or writing method.
    ''' </summary>
    Sub New(ByVal in_MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal IN_MyTitle As String, ByVal IN_AppID As Integer)

        Me.MyRemotableInterface = in_MyRemotableInterface
        Me.MyTitle = IN_MyTitle
        Me.AppID = IN_AppID

    End Sub

    ''' <summary>
    ''' Copies the caller's table, grid, descriptor and editing settings into fields. Arrays are
    ''' stored by reference, so writes to the byte image also land in the caller's array. Note the
    ''' parameter order: for both the first-visible indices and the counts, Bp2 comes before Bp1.
    ''' </summary>
    Public Sub InizializzaDati(ByVal IN_finestraVirtuale As Integer, _
                               ByVal IN_CalibrationBase As CalibrationInfoType, _
                               ByVal IN_ChangedBufferInfo() As ModifiedByteInfo, _
                               ByVal IN_CalibECTCommObj As SyneBex, _
                               ByVal IN_CalibECTDevicesXMLClassObj As DorroLio.EvmeLor, _
                               ByVal IN_Parentcontrol As System.Windows.Forms.Control, _
                               ByVal IN_OggettoInModifica As OggettoDescrittoreClass, _
                               ByVal IN_ApplicationMenu As DataSet, _
                               ByVal IN_CommonMenu As DataSet, _
                               ByVal IN_LinguaSelStringID As String, _
                               ByVal IN_LinguaSelNumber As Integer, _
                               ByVal IN_vettori As ContenutoArray, _
                               ByVal IN_tabella_array_0based As Byte(), _
                               ByVal IN_tabella_modificata As Boolean, _
                               ByVal IN_Device_LSBMSB As Boolean, _
                               ByVal IN_algeSubMultiplier As Integer, _
                               ByVal IN_ADDSUB_Base_GFactor As Integer, _
                               ByVal IN_primo_Bp2_visibile_f As Integer, _
                               ByVal IN_primo_Bp1_visibile_f As Integer, _
                               ByVal IN_Bp2Count As Integer, _
                               ByVal IN_Bp1Count As Integer, _
                               ByVal IN_BPModificabileNelVettoreCorrente As Boolean, _
                               ByVal IN_ShowAllBP As Integer, _
                               ByVal IN_passaggella As PassaggioDatiEditazioneCalibrazione _
                               )

        Me.finestraVirtuale = IN_finestraVirtuale
        Me.CalibrationBase = IN_CalibrationBase
        Me.ChangedBuffer = IN_ChangedBufferInfo
        Me.CalibECTCommObj = IN_CalibECTCommObj
        Me.CalibECTDevicesXMLClassObj = IN_CalibECTDevicesXMLClassObj

        Me.ControlloPadre = IN_Parentcontrol
        Me.OggettoInModifica = IN_OggettoInModifica
        Me.ApplicationMenu = IN_ApplicationMenu
        Me.CommonMenu = IN_CommonMenu
        Me.LinguaSelStringID = IN_LinguaSelStringID
        Me.LinguaSelNumber = IN_LinguaSelNumber
        Me.Device_LSBMSB = IN_Device_LSBMSB
        Me.algeSubMultiplier = IN_algeSubMultiplier
        Me.ADDSUB_Base_GFactor = IN_ADDSUB_Base_GFactor
        Me.primo_Bp1_visibile_f = IN_primo_Bp1_visibile_f
        Me.primo_Bp2_visibile_f = IN_primo_Bp2_visibile_f
        Me.m_Bp1Count = IN_Bp1Count
        Me.m_Bp2Count = IN_Bp2Count
        Me.vettori = IN_vettori
        Dim Bp2Count As Integer, Bp1Count As Integer
        ' Passes the incoming counts to vettori; the two counts it reports back stay in locals of
        ' this method.
        Me.vettori.Dimensioni_vettore_visualizzato(IN_Bp2Count, IN_Bp1Count, Bp2Count, Bp1Count)
        Me.tabella_array_0based = IN_tabella_array_0based
        Me.tabella_modificata = IN_tabella_modificata
        Me.BPModificabileNelVettoreCorrente = IN_BPModificabileNelVettoreCorrente
        Me.ShowAllBP = IN_ShowAllBP
        Me.passaggella = IN_passaggella

    End Sub

    ''' <summary>
    ''' Hands back the grid, byte image, modified flag and change log after editing. The change log
    ''' must be taken from here, because growing it replaces the array the caller passed in.
    ''' </summary>
    Public Sub RecuperaDatiModificati( _
                            ByRef INOUT_vettori As ContenutoArray, _
                            ByRef INOUT_tabella_array_0based As Byte(), _
                            ByRef INOUT_tabella_modificata As Boolean, _
                            ByRef INOUT_ChangedBufferInfo() As ModifiedByteInfo _
                             )
        INOUT_vettori = Me.vettori
        INOUT_tabella_array_0based = Me.tabella_array_0based
        INOUT_tabella_modificata = Me.tabella_modificata
        INOUT_ChangedBufferInfo = Me.ChangedBuffer

    End Sub

#Region " Routine di Grid view "
    ''' <summary>
    ''' Applies one editing command to the selected grid cells and returns True when at least one
    ''' cell was written. comandoDiretto selects the command: 1 interpolation through a dialog, 8
    ''' interpolation with the given end values, 2 absolute correction from the textbox, 3
    ''' percentage of each cell's default, 4 value from the textbox, 5 step up, 6 step down, 7 value
    ''' from an input box. Values are handled in engineering units through scaling, clamped to both
    ''' the raw range and MinEdit/MaxEdit, converted back to raw, and written with
    ''' Assegna_nuovo_valore_array.
    ''' </summary>
    Public Function Grid_key_filter(ByVal ownerform As System.Windows.Forms.Form, ByVal BpInfaseDiEditazione As Boolean, ByVal comandoDiretto As Integer, ByVal BP2_corrente As Integer, ByVal BP1_corrente As Integer, ByVal scaling As GallaNor.ScaleConverter, ByVal MinEdit As Double, ByVal MaxEdit As Double, ByVal VarName As String, ByVal Formato As String, ByVal Unit As String, ByVal Selezionati As List(Of CalneZa.EvneZa.GridBPsIndexes), ByVal Valore_RC1 As Double, ByVal Valore_RC2 As Double, ByVal VarName_BP1RC1 As String, ByVal VarName_BP1RC2 As String, ByVal Formato_BP1 As String, ByVal Valore_BP1RC() As Double, ByVal VarName_BP2RC1 As String, ByVal VarName_BP2RC2 As String, ByVal Formato_BP2 As String, ByVal Valore_BP2RC() As Double, ByVal correzione_assoluta_valore As System.Windows.Forms.ToolStripTextBox, ByVal correzione_percentuale_valore As System.Windows.Forms.ToolStripTextBox, ByVal Valore_input_diretto As System.Windows.Forms.ToolStripTextBox) As Boolean

        Dim VALORE_CORRENTE As Double, VALORE_BASE As Double, correzione As Double, correzione_percentuale As Double
        Dim correzione_percentuale_applicata As Double

        ' Becomes the return value; it is set only after a write has actually happened.
        Dim BPModificato_preso As Boolean = False
        Dim InputAnnullato As Boolean
        Dim BPModificabile As Boolean
        Dim VALORE_WF As Double
        Dim Bp2Index_Base1 As Integer
        Dim Bp1Index_Base1 As Integer
        Dim min_base0based, min_base1based, max_base0based, max_base1based As Double
        ' Set when a percentage change rounds back to the raw value a cell already holds; after
        ' the edits it triggers the MSG154 notice.
        Dim correzione_diversa_da_0_per_mato_tondo As Boolean = False

#Region " Selezione singola del grid (comando diretto e edit puntuale "
        'Selezione singola del grid comprensiva di comando diretto e di tutto il resto
        If Selezionati.Count = 1 Or BpInfaseDiEditazione Then

            ' Single-cell path, taken for one selected cell or a cell being edited. Negative
            ' indices mean there is no current cell, so nothing is done and False is returned.
            If BP2_corrente < 0 Or BP1_corrente < 0 Then
                Grid_key_filter = False
                Exit Function
            End If

            ' Interpolation needs a line of at least three cells, so with a single cell it is
            ' refused with MSG155 and False.
            If comandoDiretto = 1 Or comandoDiretto = 8 Then
                Avviso(ownerform, VoceDiDatabaseMenu("MsgBox", "MSG155"))
                Grid_key_filter = False
                Exit Function
            End If

            Dim MIN_WF As Double
            MIN_WF = Double.MaxValue
            Dim BASE_WF As Double = Double.MinValue

            ' Gets the engineering values of the raw range ends for this variable's size, sign and
            ' float kind. The pair is not assumed to be ordered, so the next step sorts it into
            ' MIN_WF (lower limit) and BASE_WF (upper limit).
            MinMaxIngCalcolato( _
                              scaling, _
                              Me.OggettoInModifica.BytesSingolaVar, _
                              Me.OggettoInModifica.lunghezza_in_bytes.QBit, _
                              Me.OggettoInModifica.Signed, _
                              Me.OggettoInModifica.FloatValue, _
                              min_base0based, _
                              max_base0based, _
                              0UL, _
                              0UL _
                               )

            If min_base0based < max_base0based Then
                MIN_WF = min_base0based
                BASE_WF = max_base0based
            Else
                MIN_WF = max_base0based
                BASE_WF = min_base0based
            End If

            ' Narrows each limit to the editable range, then rounds the new limit to raw and back,
            ' so the limit itself is a value the variable can hold. With a step of 0.5, for
            ' example, MinEdit 1.2 ends on 1.0 or 1.5 depending on how Ingtobin_X rounds.
            If MIN_WF < MinEdit Then
                MIN_WF = MinEdit
                MIN_WF = scaling.Bintoing_X(scaling.Ingtobin_X(MIN_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False), Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            End If
            If BASE_WF > MaxEdit Then
                BASE_WF = MaxEdit
                BASE_WF = scaling.Bintoing_X(scaling.Ingtobin_X(BASE_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False), Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            End If

            ' Current value of the cell in engineering units. The raw cell is read as a Byte for
            ' one-byte variables and as a UInt64 for wider ones before conversion.
            If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                Dim cr As Byte
                cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                VALORE_WF = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            Else
                Dim cr As UInt64
                cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                VALORE_WF = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            End If

            ' Each case leaves the new engineering value in VALORE_WF; the shared step after the
            ' Select converts it to raw and stores it.
            Select Case comandoDiretto

                Case 2

                    ' Absolute correction. The typed amount is capped at the minimum step times
                    ' the largest raw count, then rounded to a whole number of steps with CInt,
                    ' which rounds halves to even. Example: step 0.5 and text 1.3 give 2.6 steps,
                    ' rounded to 3, so the correction is 1.5 and the textbox is rewritten to show
                    ' 1.5.
                    correzione = Val(correzione_assoluta_valore.Text)
                    If (Math.Abs(correzione) / Me.OggettoInModifica.IncrementoIngMinimo) > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then
                        correzione = (Me.OggettoInModifica.IncrementoIngMinimo * MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)) * Math.Sign(correzione)
                    End If
                    correzione = CInt(correzione / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo
                    correzione_assoluta_valore.Text = Trim(Str(correzione))

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    ' Adds the correction to the current value and clamps. When clamping cuts the
                    ' correction, the textbox is rewritten with the amount actually applied.
                    ' Example: current 10, upper limit 11 and correction 1.5 give 11, and the box
                    ' shows 1.
                    VALORE_WF = VALORE_BASE + correzione
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                        correzione = VALORE_WF - VALORE_BASE
                        correzione_assoluta_valore.Text = Trim(Str(correzione))
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                        correzione = VALORE_WF - VALORE_BASE
                        correzione_assoluta_valore.Text = Trim(Str(correzione))
                    End If

                ' Percentage correction. The percentage is taken of the cell's default value, not
                ' its current value, and then added to the current value. Example: default 20,
                ' current 22 and 10 % add 2, giving 24.
                Case 3

                    Try
                        ' Val returns 0 for text that does not start with a number, so a blank box
                        ' gives no change.
                        correzione_percentuale = Val(correzione_percentuale_valore.Text)
                    Catch ex As Exception
                        correzione_percentuale = 0
                    End Try

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte, cr_WF As Byte
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64, cr_WF As UInt64
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    correzione = VALORE_BASE * (correzione_percentuale / 100)
                    VALORE_WF = VALORE_CORRENTE + correzione

                    'Intervento di prevenzione perche' in scrivibuffer e in assegna_nuovo_valore queste linee vengono fatte subito
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                    End If
                    ' Round-trips the clamped value through raw, with the raw count held to
                    ' 0..MAXBYTEWORD, so the engineering value and the correction shown equal what
                    ' will really be stored. Rounding can step past a limit, so the limits are
                    ' applied once more afterwards.
                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim V_WF As Integer
                        V_WF = scaling.Ingtobin_X(VALORE_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                        If V_WF < 0 Then V_WF = 0
                        If V_WF > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then V_WF = MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)
                        Dim y As Byte
                        y = V_WF
                        VALORE_WF = scaling.Bintoing_X(y, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim V_WF As UInt64
                        V_WF = scaling.Ingtobin_X(VALORE_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                        If V_WF < 0 Then V_WF = 0
                        If V_WF > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then V_WF = MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)
                        Dim y As UInt64
                        y = V_WF
                        VALORE_WF = scaling.Bintoing_X(y, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If
                    'Fine intervento
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                    End If

                    ' Shows the correction actually applied to the current value, after rounding
                    ' and clamping.
                    correzione = VALORE_WF - VALORE_CORRENTE
                    correzione_assoluta_valore.Text = Trim(Str(correzione))

                ' Direct value from the textbox. A value outside the limits is clamped; a value
                ' inside them is rounded through raw and back, then clamped again in case rounding
                ' crossed a limit.
                Case 4

                    VALORE_WF = Val(Valore_input_diretto.Text)
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                    Else
                        Dim tmp As UInt64
                        tmp = scaling.Ingtobin_X(VALORE_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                        VALORE_WF = scaling.Bintoing_X(tmp, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        If VALORE_WF > BASE_WF Then
                            VALORE_WF = BASE_WF
                        ElseIf VALORE_WF < MIN_WF Then
                            VALORE_WF = MIN_WF
                        End If
                    End If

                ' Step up. The step is either a percentage of the absolute default value or a
                ' fixed engineering amount, chosen by PercentChange and algeSubMultiplier (0 for
                ' the base step, 12 for the shift step). It is rounded to whole minimum steps and
                ' raised to at least one minimum step, so a press always moves the value. Example:
                ' base step 0.25, factor 4 and minimum 0.5 give 1.0.
                Case 5

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte, cr_WF As Byte
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64, cr_WF As UInt64
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    If Me.algeSubMultiplier = 0 Then
                        If Me.OggettoInModifica.PercentChange Then
                            correzione = Math.Abs(VALORE_BASE) * (Me.OggettoInModifica.IncrementoPercBase / 100)
                        Else
                            correzione = (Me.OggettoInModifica.IncrementoIngBase * Me.ADDSUB_Base_GFactor)
                        End If
                    ElseIf Me.algeSubMultiplier = 12 Then
                        If Me.OggettoInModifica.PercentChange Then
                            correzione = Math.Abs(VALORE_BASE) * (Me.OggettoInModifica.IncrementoPercShift / 100)
                        Else
                            correzione = Me.OggettoInModifica.IncrementoIngShift
                        End If
                    End If
                    If Me.OggettoInModifica.IncrementoIngMinimo <> 0 Then
                        correzione = CInt(correzione / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo
                    End If
                    If correzione < Me.OggettoInModifica.IncrementoIngMinimo Then correzione = Me.OggettoInModifica.IncrementoIngMinimo
                    ' VALORE_WF still holds the current cell value read before the Select, so the
                    ' step is added to that value.
                    VALORE_WF = VALORE_WF + correzione
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                    End If

                ' Step down. The step is computed as for the step up, then made negative and at
                ' least one minimum step in size. Example: a step of 1.0 becomes -1.0; a step of
                ' 0.2 with minimum 0.5 rounds to 0 and becomes -0.5.
                Case 6

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte, cr_WF As Byte
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64, cr_WF As UInt64
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_CORRENTE = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    If Me.algeSubMultiplier = 0 Then
                        If Me.OggettoInModifica.PercentChange Then
                            correzione = Math.Abs(VALORE_BASE) * (Me.OggettoInModifica.IncrementoPercBase / 100)
                        Else
                            correzione = (Me.OggettoInModifica.IncrementoIngBase * Me.ADDSUB_Base_GFactor)
                        End If
                    ElseIf Me.algeSubMultiplier = 12 Then
                        If Me.OggettoInModifica.PercentChange Then
                            correzione = Math.Abs(VALORE_BASE) * (Me.OggettoInModifica.IncrementoPercShift / 100)
                        Else
                            correzione = Me.OggettoInModifica.IncrementoIngShift
                        End If
                    End If
                    If Me.OggettoInModifica.IncrementoIngMinimo <> 0 Then
                        correzione = CInt(correzione / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo
                    End If
                    correzione = -Math.Abs(correzione)
                    If correzione > -Me.OggettoInModifica.IncrementoIngMinimo Then correzione = -Me.OggettoInModifica.IncrementoIngMinimo
                    VALORE_WF = VALORE_WF + correzione
                    If VALORE_WF > BASE_WF Then
                        VALORE_WF = BASE_WF
                    ElseIf VALORE_WF < MIN_WF Then
                        VALORE_WF = MIN_WF
                    End If

                ' Opens an input box with the current value as default, limited to
                ' MIN_WF..BASE_WF; the helper chosen by variable size returns the checked value in
                ' VALORE_WF. Cancelling writes nothing and returns False.
                Case 7
                    'È stato premuto il tasto destro del mouse con una variabile sola selezionata

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Assegna_nuovo_valore_BYTE(Me.ControlloPadre, VALORE_WF, "", Me.OggettoInModifica.DescrizioneOggetto(Me.LinguaSelNumber + 1), VarName, Formato, Unit, scaling, MIN_WF, BASE_WF, Me.OggettoInModifica.Signed, InputAnnullato, False)
                    Else
                        Assegna_nuovo_valore_long(Me.ControlloPadre, VALORE_WF, "", Me.OggettoInModifica.DescrizioneOggetto(Me.LinguaSelNumber + 1), VarName, Formato, Unit, scaling, MIN_WF, BASE_WF, Me.OggettoInModifica.Signed, InputAnnullato, False)
                    End If
                    If InputAnnullato Then
                        Grid_key_filter = False
                        Exit Function
                    End If

                ' Any other command code writes nothing and returns False.
                Case Else

                    Grid_key_filter = False
                    Exit Function

            End Select

            ' Converts the final engineering value to raw and writes it to both the grid and the
            ' byte image. If the cell is the first visible axis position, the hidden axis
            ' positions before it are then filled from it.
            Dim V_BYTES As UInt64
            V_BYTES = scaling.Ingtobin_X(VALORE_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)

            Assegna_nuovo_valore_array(V_BYTES, BP2_corrente, BP1_corrente)
            BPModificato_preso = True

            DopoModBPAppiattisciValoriPrecSePrimoVisibile(BP2_corrente, BP1_corrente)

#End Region

            'Selezione multipla del grid comprensiva di tutti i comandi di incremento decremento
        Else

            ' Multi-cell path. For interpolation, the selection is first sorted along its line; it
            ' must have at least three cells and start and end on the same row or column,
            ' otherwise MSG155 is shown and False returned.
            If comandoDiretto = 1 Or comandoDiretto = 8 Then

                Dim VarDipendenteDaAssi As Boolean
                VarDipendenteDaAssi = False
                RiordinaSelezione(Selezionati, VarDipendenteDaAssi)

                If Selezionati.Count < 3 Then
                    Avviso(ownerform, VoceDiDatabaseMenu("MsgBox", "MSG155"))
                    Grid_key_filter = False
                    Exit Function
                ElseIf Not (Selezionati(0).Bp2Index_Base1 = Selezionati(Selezionati.Count - 1).Bp2Index_Base1 Or Selezionati(0).Bp1Index_Base1 = Selezionati(Selezionati.Count - 1).Bp1Index_Base1) Then
                    Avviso(ownerform, VoceDiDatabaseMenu("MsgBox", "MSG155"))
                    Grid_key_filter = False
                    Exit Function
                End If

            End If

            ' Index 0 is an axis position. When the current cell lies on an axis row or column,
            ' the multi-cell commands are not applied.
            If BP2_corrente = 0 Or BP1_corrente = 0 Then
                Grid_key_filter = False
                Exit Function
            End If

            ' Same limit computation as in the single-cell path, held in separate variables for
            ' the multi-cell commands.
            Dim VALORE_BASE0, VALORE_WF0, MIN_WF0, BASE_WF0 As Double
            MIN_WF0 = Double.MaxValue
            BASE_WF0 = Double.MinValue
            MinMaxIngCalcolato( _
                                 scaling, _
                                 Me.OggettoInModifica.BytesSingolaVar, _
                                 Me.OggettoInModifica.lunghezza_in_bytes.QBit, _
                                 Me.OggettoInModifica.Signed, _
                                 Me.OggettoInModifica.FloatValue, _
                                 min_base0based, _
                                 max_base0based, _
                                 0UL, _
                                 0UL _
                                  )

            If min_base0based < max_base0based Then
                MIN_WF0 = min_base0based
                BASE_WF0 = max_base0based
            Else
                MIN_WF0 = max_base0based
                BASE_WF0 = min_base0based
            End If

            If MIN_WF0 < MinEdit Then
                MIN_WF0 = MinEdit
                Dim tmp As UInt64
                tmp = scaling.Ingtobin_X(MIN_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                MIN_WF0 = scaling.Bintoing_X(tmp, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            End If
            If BASE_WF0 > MaxEdit Then
                BASE_WF0 = MaxEdit
                Dim tmp As UInt64
                tmp = scaling.Ingtobin_X(BASE_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                BASE_WF0 = scaling.Bintoing_X(tmp, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
            End If

            ' Assumed writable until a command's range check says otherwise. False skips the write
            ' block at verificaE_eventualeScrittura.
            BPModificabile = True

            Select Case comandoDiretto

                ' Absolute correction for all selected cells. The typed amount is capped and
                ' rounded to whole minimum steps as in the single-cell path, and the box is
                ' rewritten with the rounded amount.
                Case 2

                    Dim correzioneUser As Double
                    correzioneUser = Val(correzione_assoluta_valore.Text)

                    If (Math.Abs(correzioneUser) / Me.OggettoInModifica.IncrementoIngMinimo) > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then
                        correzioneUser = (Me.OggettoInModifica.IncrementoIngMinimo * MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)) * Math.Sign(correzioneUser)
                    End If

                    correzioneUser = CInt(correzioneUser / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo

                    correzione_assoluta_valore.Text = Trim(Str(correzioneUser))

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt32
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_BASE0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64
                        cr = vettori(Me.finestraVirtuale, BP2_corrente, BP1_corrente)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If

                    correzione = correzioneUser - (VALORE_WF0 - VALORE_BASE0)

                ' Percentage correction. Before anything is written, every selected cell is
                ' checked: if its current value plus the percentage of its default would leave the
                ' limits by more than 0.0001, the whole command is dropped and no cell changes.
                Case 3

                    Try
                        correzione_percentuale = Val(correzione_percentuale_valore.Text)
                    Catch ex As Exception
                        correzione_percentuale = 0
                    End Try

                    Dim percentualeNoVal_scartato As Boolean
                    percentualeNoVal_scartato = False

                    For i As Integer = 0 To Selezionati.Count - 1

                        Bp2Index_Base1 = Selezionati(i).Bp2Index_Base1 : Bp1Index_Base1 = Selezionati(i).Bp1Index_Base1

                        If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                            Dim cr As Byte
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            Dim crB As Byte
                            crB = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_BASE0 = scaling.Bintoing_X(crB, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        Else
                            Dim cr As UInt64
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            Dim crB As UInt64
                            crB = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_BASE0 = scaling.Bintoing_X(crB, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        End If

                        correzione = VALORE_BASE0 * (correzione_percentuale / 100)

                        If VALORE_WF0 + correzione - 0.0001 > BASE_WF0 Then
                            percentualeNoVal_scartato = True
                            Exit For
                        ElseIf VALORE_WF0 + correzione + 0.0001 < MIN_WF0 Then
                            percentualeNoVal_scartato = True
                            Exit For
                        End If

                    Next

                    If percentualeNoVal_scartato Then
                        BPModificabile = False
                        GoTo verificaE_eventualeScrittura
                    End If

                ' Interpolation. Command 1 asks for the two end values in a dialog; command 8 uses
                ' Valore_RC1 and Valore_RC2 as passed. A cancelled dialog returns False; otherwise
                ' the write block computes each cell from its axis position.
                Case 1, 8

                    If comandoDiretto = 1 Then
                        Me.InputDatiInterpolazione(ownerform, Me.OggettoInModifica, Selezionati, Formato, MIN_WF0, BASE_WF0, Valore_RC1, Valore_RC2, VarName_BP1RC1, VarName_BP1RC2, Formato_BP1, Valore_BP1RC, VarName_BP2RC1, VarName_BP2RC2, Formato_BP2, Valore_BP2RC, InputAnnullato)
                    End If

                    If InputAnnullato Then
                        Grid_key_filter = False
                        Exit Function
                    Else
                        BPModificabile = True
                        GoTo verificaE_eventualeScrittura
                    End If

                ' Sets all cells to one value. Command 7 offers the mean of the selected cells as
                ' the default in an input box, command 4 takes the textbox. Example: cells 10, 12
                ' and 17 give a default of 13. The value is clamped to the limits and then written
                ' to every cell.
                Case 4, 7

                    If comandoDiretto = 7 Then

                        Dim somma As Double = 0
                        For i As Integer = 0 To Selezionati.Count - 1

                            Bp2Index_Base1 = Selezionati(i).Bp2Index_Base1 : Bp1Index_Base1 = Selezionati(i).Bp1Index_Base1
                            If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                                Dim cr As Byte
                                cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                                VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            Else
                                Dim cr As UInt64
                                cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                                VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            End If
                            somma += VALORE_WF0

                        Next

                        Valore_RC1 = somma / Selezionati.Count

                        If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                            Assegna_nuovo_valore_BYTE(Me.ControlloPadre, Valore_RC1, "", Me.OggettoInModifica.DescrizioneOggetto(Me.LinguaSelNumber + 1), VarName, Formato, Unit, scaling, MIN_WF0, BASE_WF0, Me.OggettoInModifica.Signed, InputAnnullato, False)
                        Else
                            Assegna_nuovo_valore_long(Me.ControlloPadre, Valore_RC1, "", Me.OggettoInModifica.DescrizioneOggetto(Me.LinguaSelNumber + 1), VarName, Formato, Unit, scaling, MIN_WF0, BASE_WF0, Me.OggettoInModifica.Signed, InputAnnullato, False)
                        End If

                        If InputAnnullato Then
                            BPModificabile = False
                            GoTo verificaE_eventualeScrittura
                        End If

                    Else

                        Valore_RC1 = Val(Valore_input_diretto.Text)

                    End If

                    BPModificabile = True

                    If Valore_RC1 < MIN_WF0 Then Valore_RC1 = MIN_WF0
                    If Valore_RC1 > BASE_WF0 Then Valore_RC1 = BASE_WF0

                    GoTo verificaE_eventualeScrittura

                Case 5

                    ' A step up over several cells is turned into an absolute correction (command
                    ' 2) or a percentage correction (command 3), so it runs through the shared
                    ' range check and write loop below. The raw step is rounded to whole minimum
                    ' steps and is at least one minimum step.
                    If Not Me.OggettoInModifica.PercentChange Then
                        If Me.algeSubMultiplier = 0 Then
                            correzione = (Me.OggettoInModifica.IncrementoIngBase * Me.ADDSUB_Base_GFactor)
                        ElseIf Me.algeSubMultiplier = 12 Then
                            correzione = Me.OggettoInModifica.IncrementoIngShift
                        End If
                        If Me.OggettoInModifica.IncrementoIngMinimo <> 0 Then
                            correzione = CInt(correzione / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo
                        End If
                        comandoDiretto = 2
                        If correzione < Me.OggettoInModifica.IncrementoIngMinimo Then correzione = Me.OggettoInModifica.IncrementoIngMinimo
                    Else

                        If Me.algeSubMultiplier = 0 Then
                            correzione_percentuale = Me.OggettoInModifica.IncrementoPercBase
                        ElseIf Me.algeSubMultiplier = 12 Then
                            correzione_percentuale = Me.OggettoInModifica.IncrementoPercShift
                        End If
                        comandoDiretto = 3

                    End If

                ' Step down, converted the same way but with a negative amount; the raw step is
                ' still at least one minimum step in size.
                Case 6

                    If Not Me.OggettoInModifica.PercentChange Then

                        If Me.algeSubMultiplier = 0 Then
                            correzione = (Me.OggettoInModifica.IncrementoIngBase * Me.ADDSUB_Base_GFactor)
                        ElseIf Me.algeSubMultiplier = 12 Then
                            correzione = Me.OggettoInModifica.IncrementoIngShift
                        End If
                        If Me.OggettoInModifica.IncrementoIngMinimo <> 0 Then
                            correzione = CInt(correzione / Me.OggettoInModifica.IncrementoIngMinimo) * Me.OggettoInModifica.IncrementoIngMinimo
                        End If
                        correzione = -Math.Abs(correzione)

                        comandoDiretto = 2

                        If correzione > -Me.OggettoInModifica.IncrementoIngMinimo Then correzione = -Me.OggettoInModifica.IncrementoIngMinimo

                    Else

                        If Me.algeSubMultiplier = 0 Then
                            correzione_percentuale = -Me.OggettoInModifica.IncrementoPercBase
                        ElseIf Me.algeSubMultiplier = 12 Then
                            correzione_percentuale = -Me.OggettoInModifica.IncrementoPercShift
                        End If

                        comandoDiretto = 3

                    End If

                Case Else
                    Grid_key_filter = False
                    Exit Function

            End Select

            'correzione dev'essere stata calcolata solo per casi RAW (percent = 0) e quindi OK
            'correzione_percentuale dev'essere stata calcolata solo per casi percentuali (percent = 1), e quindi OK
            If comandoDiretto = 3 Then
                ' Only the percentage command uses this value, and it is limited to -100..100
                ' before the check loop. Example: a base percentage step of 150 is applied as 100.
                correzione_percentuale_applicata = correzione_percentuale
            End If

            If correzione_percentuale_applicata > 100 Then correzione_percentuale_applicata = 100
            If correzione_percentuale_applicata < -100 Then correzione_percentuale_applicata = -100

            ' Range check for commands 2 and 3; the other commands reach the write block by GoTo.
            ' Each cell's new value is computed, and if any lands more than 0.001 outside the
            ' limits, nothing is written. For command 3 the percentage is of the absolute default
            ' value. If the new value converts to the raw count the cell already holds, the change
            ' is too small to store and a notice follows later.
            For i As Integer = 0 To Selezionati.Count - 1
                Bp2Index_Base1 = Selezionati(i).Bp2Index_Base1 : Bp1Index_Base1 = Selezionati(i).Bp1Index_Base1

                If comandoDiretto = 2 Then
                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte
                        cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64
                        cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If
                    VALORE_WF0 = VALORE_WF0 + correzione
                ElseIf comandoDiretto = 3 Then
                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim cr As Byte, cr_WF As Byte
                        cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_BASE0 = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim cr As UInt64, cr_WF As UInt64
                        cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        cr_WF = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                        VALORE_BASE0 = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If
                    VALORE_WF0 = VALORE_WF0 + Math.Abs(VALORE_BASE0) * (correzione_percentuale_applicata / 100)

                    If scaling.Ingtobin_X(VALORE_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False) = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1) Then
                        correzione_diversa_da_0_per_mato_tondo = True
                    End If
                End If
                BPModificabile = True
                If VALORE_WF0 - BASE_WF0 > 0.001 Or MIN_WF0 - VALORE_WF0 > 0.001 Then
                    BPModificabile = False
                    Exit For
                End If
            Next

' Shared write block. The selection is sorted along its line first, so that for interpolation the
' i-th selected cell lines up with the i-th axis value. Interpolation requires an unbroken line
' and is refused otherwise.
verificaE_eventualeScrittura:

            If BPModificabile Then

                Dim SelezioneContinua As Boolean
                SelezioneContinua = False
                RiordinaSelezione(Selezionati, SelezioneContinua)
                Dim ValoriTabella_Base As Double() = {}

                If comandoDiretto = 1 Or comandoDiretto = 8 Then

                    If Not SelezioneContinua Then
                        Avviso(ownerform, VoceDiDatabaseMenu("MsgBox", "MSG155"))
                        Grid_key_filter = False
                        Exit Function
                    End If

                    ' Picks the axis whose values change along the selection: always the Bp1 axis
                    ' for one-dimensional tables; for two-dimensional tables, the Bp1 axis when
                    ' the ends differ in Bp1 index and the Bp2 axis when they differ in Bp2 index.
                    ' The first and last entries become the interpolation ends, and the array must
                    ' hold one entry per selected cell in line order. Other table kinds return
                    ' False.
                    Select Case Me.OggettoInModifica.tipondim
                        Case 1
                            min_base1based = Valore_BP1RC(0)
                            max_base1based = Valore_BP1RC(UBound(Valore_BP1RC))
                            ValoriTabella_Base = Valore_BP1RC
                        Case 2

                            If Math.Abs(Selezionati(0).Bp1Index_Base1 - Selezionati(Selezionati.Count - 1).Bp1Index_Base1) > 0 Then

                                min_base1based = Valore_BP1RC(0)
                                max_base1based = Valore_BP1RC(UBound(Valore_BP1RC))
                                ValoriTabella_Base = Valore_BP1RC

                            End If
                            If Math.Abs(Selezionati(0).Bp2Index_Base1 - Selezionati(Selezionati.Count - 1).Bp2Index_Base1) > 0 Then

                                min_base1based = Valore_BP2RC(0)
                                max_base1based = Valore_BP2RC(UBound(Valore_BP2RC))
                                ValoriTabella_Base = Valore_BP2RC

                            End If
                        Case Else
                            Grid_key_filter = False
                            Exit Function
                    End Select

                End If

                Dim VALORE_Bline1based As Double

                For i As Integer = 0 To Selezionati.Count - 1
                    Bp2Index_Base1 = Selezionati(i).Bp2Index_Base1 : Bp1Index_Base1 = Selezionati(i).Bp1Index_Base1

                    If comandoDiretto = 1 Or comandoDiretto = 8 Then
                        ' Linear interpolation on the axis value: xx is the cell's relative
                        ' position between the first and last axis values, and the value runs from
                        ' RC1 to RC2. Example: axis 1000, 2000, 4000 with RC1 10 and RC2 40 gives
                        ' xx of 0, 1/3 and 1, so values 10, 20 and 40. When the axis ends differ
                        ' by less than 0.001, every cell gets RC1.
                        VALORE_Bline1based = ValoriTabella_Base(i)
                        Dim xx As Double
                        If Math.Abs(max_base1based - min_base1based) < 0.001 Then
                            xx = 0
                        Else
                            xx = (VALORE_Bline1based - min_base1based) / (max_base1based - min_base1based)
                        End If
                        VALORE_WF0 = Valore_RC1 + (Valore_RC2 - Valore_RC1) * (xx)

                    ElseIf comandoDiretto = 7 Or comandoDiretto = 4 Then

                        VALORE_WF0 = Valore_RC1

                    ElseIf comandoDiretto = 2 Then
                        If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                            Dim cr As Byte
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        Else
                            Dim cr As UInt64
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        End If
                        VALORE_WF0 = VALORE_WF0 + correzione
                    ElseIf comandoDiretto = 3 Then

                        If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                            Dim cr As Byte, cr_WF As Byte
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            cr_WF = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_BASE0 = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        Else
                            Dim cr As UInt64, cr_WF As UInt64
                            cr = vettori(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_WF0 = scaling.Bintoing_X(cr, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            cr_WF = vettori.Vettore_default(Me.finestraVirtuale, Bp2Index_Base1, Bp1Index_Base1)
                            VALORE_BASE0 = scaling.Bintoing_X(cr_WF, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                        End If
                        VALORE_WF0 = VALORE_WF0 + Math.Abs(VALORE_BASE0) * (correzione_percentuale_applicata / 100)

                    End If

                    ' Final per-cell clamp, then a round trip through raw with the raw count held
                    ' to 0..MAXBYTEWORD, then conversion to raw for the write, as in the
                    ' single-cell path.
                    If VALORE_WF0 < MIN_WF0 Then VALORE_WF0 = MIN_WF0
                    If VALORE_WF0 > BASE_WF0 Then VALORE_WF0 = BASE_WF0

                    If Me.OggettoInModifica.BytesSingolaVar = 1 Then
                        Dim V_WF As Integer
                        V_WF = scaling.Ingtobin_X(VALORE_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                        If V_WF < 0 Then V_WF = 0
                        If V_WF > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then V_WF = MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)
                        Dim y As Byte
                        y = V_WF
                        VALORE_WF0 = scaling.Bintoing_X(y, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    Else
                        Dim V_WF As UInt64
                        V_WF = scaling.Ingtobin_X(VALORE_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)
                        If V_WF < 0 Then V_WF = 0
                        If V_WF > MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar) Then V_WF = MAXBYTEWORD(Me.OggettoInModifica.BytesSingolaVar)
                        Dim y As UInt64
                        y = V_WF
                        VALORE_WF0 = scaling.Bintoing_X(y, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                    End If
                    Dim V_BYTES As UInt64
                    V_BYTES = scaling.Ingtobin_X(VALORE_WF0, Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed, False)

                    ' Each cell is written and, when it is the first visible axis position, copied
                    ' over the hidden earlier positions before the next cell is handled.
                    Assegna_nuovo_valore_array(V_BYTES, Bp2Index_Base1, Bp1Index_Base1)
                    DopoModBPAppiattisciValoriPrecSePrimoVisibile(Bp2Index_Base1, Bp1Index_Base1)

                Next

                BPModificato_preso = True

            End If

        End If

        ' MSG154 tells the user that a percentage change left at least one cell unchanged after
        ' rounding; it is shown once, after all writes.
        If correzione_diversa_da_0_per_mato_tondo Then
            Avviso(Me.ControlloPadre, VoceDiDatabaseMenu("MsgBox", "MSG154"))
        End If

        Grid_key_filter = BPModificato_preso

    End Function

    ''' <summary>
    ''' Checks whether the selected cells form one unbroken straight line. If so, it replaces the
    ''' list with the same cells in ascending order along the line and sets SelezioneContinua. The
    ''' direction comes from the first two cells: the same Bp2 index means the line runs along Bp1,
    ''' the same Bp1 index means it runs along Bp2. A cell off the line, a gap or a duplicate leaves
    ''' the list as it was and reports False. Example: (3,5), (3,7), (3,6) becomes (3,5), (3,6),
    ''' (3,7).
    ''' </summary>
    Public Sub RiordinaSelezione(ByRef Selezionati As List(Of CalneZa.EvneZa.GridBPsIndexes), ByRef SelezioneContinua As Boolean)

        ' Zero or one cell is not treated as a line.
        If Selezionati.Count <= 1 Then
            SelezioneContinua = False
            Exit Sub
        End If

        Dim AsseVariabile As Boolean
        AsseVariabile = False
        Dim Bp2Corrente As Integer = Selezionati(0).Bp2Index_Base1
        Dim Bp1Corrente As Integer = Selezionati(0).Bp1Index_Base1
        If Selezionati(1).Bp2Index_Base1 = Bp2Corrente Then
            AsseVariabile = False
        ElseIf Selezionati(1).Bp1Index_Base1 = Bp1Corrente Then
            AsseVariabile = True
        Else
            SelezioneContinua = False
            Exit Sub
        End If

        Dim SelezioneNuova As New List(Of CalneZa.EvneZa.GridBPsIndexes)
        SelezioneNuova.AddRange(Selezionati)

        ' For each direction, the method first checks that every cell keeps the fixed index and
        ' finds the lowest varying index; then it looks for each following index in turn.
        If AsseVariabile Then
            Dim minBp1Index_B1 As Integer = 99999999
            For i As Integer = 0 To Selezionati.Count - 1
                If Selezionati(i).Bp1Index_Base1 <> Bp1Corrente Then GoTo SelezioneIncoerente
                If Selezionati(i).Bp2Index_Base1 < minBp1Index_B1 Then minBp1Index_B1 = Selezionati(i).Bp2Index_Base1
            Next
            Dim BpIndex_B1CorrenteDellaScansione As Integer = minBp1Index_B1
            ' Fills position i0 with the cell whose varying index equals the lowest one plus i0.
            ' The scan runs exactly Count times, so duplicates leave some index unfound: two
            ' identical cells at index n make it look for n and n+1, and it fails on n+1.
            For i0 As Integer = 0 To Selezionati.Count - 1
                Dim Bp1Index_B1TrovatoInSelezione As Boolean = False
                For i As Integer = 0 To Selezionati.Count - 1
                    If Selezionati(i).Bp2Index_Base1 = BpIndex_B1CorrenteDellaScansione Then
                        SelezioneNuova(i0) = Selezionati(i)
                        Bp1Index_B1TrovatoInSelezione = True
                        Exit For
                    End If
                Next
                If Not Bp1Index_B1TrovatoInSelezione Then GoTo SelezioneIncoerente
                BpIndex_B1CorrenteDellaScansione += 1
            Next
        Else
            Dim minBp2Index_B1 As Integer = 99999999
            For i As Integer = 0 To Selezionati.Count - 1
                If Selezionati(i).Bp2Index_Base1 <> Bp2Corrente Then GoTo SelezioneIncoerente
                If Selezionati(i).Bp1Index_Base1 < minBp2Index_B1 Then minBp2Index_B1 = Selezionati(i).Bp1Index_Base1
            Next
            Dim BpIndex_B1CorrenteDellaScansione As Integer = minBp2Index_B1
            For i0 As Integer = 0 To Selezionati.Count - 1
                Dim Bp2Index_B1TrovatoInSelezione As Boolean = False
                For i As Integer = 0 To Selezionati.Count - 1
                    If Selezionati(i).Bp1Index_Base1 = BpIndex_B1CorrenteDellaScansione Then
                        SelezioneNuova(i0) = Selezionati(i)
                        Bp2Index_B1TrovatoInSelezione = True
                        Exit For
                    End If
                Next
                If Not Bp2Index_B1TrovatoInSelezione Then GoTo SelezioneIncoerente
                BpIndex_B1CorrenteDellaScansione += 1
            Next
        End If

        'Se arrivo qui significa che la lista riordinata valeva la pena e la posso restituire.
        Selezionati = SelezioneNuova
        ' Only a complete scan gets here; the ByRef list has just been swapped for the ordered
        ' copy.
        SelezioneContinua = True
        Exit Sub

SelezioneIncoerente:
        SelezioneContinua = False

    End Sub

    ''' <summary>
    ''' Asks the user for a new value of a one-byte variable or, with buio True, takes it from
    ''' ValoreBuio without a dialog. VALORE comes in as the current value, which serves as the
    ''' default and is restored on cancel. It goes out inside min..max and exactly representable in
    ''' one raw byte. cancel is True only when the dialog was cancelled or left empty.
    ''' </summary>
    Sub Assegna_nuovo_valore_BYTE( _
            ByVal parentcontrol As System.Windows.Forms.Control, _
            ByRef VALORE As Double, ByVal Operazione As String, _
             ByVal Descrizione As String, ByVal VarName As String, _
             ByVal Formato As String, ByVal Unit As String, _
             ByVal scaling As GallaNor.ScaleConverter, _
             ByVal min As Double, ByVal max As Double, ByVal Signed As Boolean, _
             ByRef cancel As Boolean, Optional ByVal buio As Boolean = False, _
             Optional ByVal ValoreBuio As String = "")

        Dim VALORE_visibile As String = ""
        cancel = False

        Dim VariabiliByte As Byte
        ' Copy of the incoming value, put back into VALORE whenever no new value is accepted.
        Dim ValoreOutOfMemory As Double = VALORE
        ' Builds the prompt: the description, the variable label when the table has at least one
        ' dimension, the allowed range in the display format and the unit. A non-empty Operazione
        ' line goes on top.
        VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_DESCRIPTION") & " " & Descrizione & vbNewLine & vbNewLine
        If Me.OggettoInModifica.tipondim > 0 Then
            VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_LABEL") & " " & Trim(VarName) & vbNewLine & vbNewLine
        End If
        VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_RANGE") & " (" & Trim(FORMATTA_VALORE(min, Formato)) & " ; " & Trim(FORMATTA_VALORE(max, Formato)) & ")" & vbNewLine & vbNewLine & VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_UNIT") & " " & Unit
        If Not Operazione = "" Then
            VALORE_visibile = Operazione & vbNewLine & VALORE_visibile
        End If

        Dim etichetta As String = Me.OggettoInModifica.DisplayIdentifierOggetto(Me.LinguaSelNumber + 1)

        Dim note As String = Me.OggettoInModifica.Notes
        Dim default_Renamed As String = Trim(FORMATTA_VALORE(VALORE, Formato))
        Dim Vbase As String
        If Not buio Then

            ' Shows the modal input box with the current value, formatted, as the default.
            Vbase = CustomInputBox(parentcontrol.FindForm, VALORE_visibile, etichetta, note, default_Renamed, cancel)
            If cancel Then
                VALORE = ValoreOutOfMemory
                Exit Sub
            End If
            If Not Vbase = "" Then

                ' Parses the text with the helper that accepts hexadecimal and either decimal
                ' separator.
                VALORE = ValTollerante_EsaDecSeparatori(Vbase, False)

                ' A value beyond a limit by more than 1e-8 is pulled to that limit. The warning
                ' appears only if the difference survives the display format, so a value that
                ' prints the same as the limit is clamped silently.
                If confrontoTollerante(VALORE, DirezioniCOnfronto.Minore, min, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = min
                End If

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Maggiore, max, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = max
                End If

                ' Converts to one raw byte and back, so VALORE becomes the value that will be
                ' stored. This rounding can cross a limit, hence the second pair of checks.
                VariabiliByte = scaling.Ingtobin_X(VALORE, 1, Signed, False)
                VALORE = scaling.Bintoing_X(VariabiliByte, 1, Signed)

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Minore, min, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = min
                End If

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Maggiore, max, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = max
                    Exit Sub
                End If
            Else
                ' An empty answer counts as a cancel and keeps the old value.
                cancel = True
                VALORE = ValoreOutOfMemory
                Exit Sub
            End If
        Else
            ' Silent mode. Val parses the text (0 if it does not start with a number), then the
            ' value is clamped, rounded through one raw byte and clamped again, all without
            ' messages.
            VALORE = Val(ValoreBuio)
            If VALORE < min Then
                VALORE = min
            ElseIf VALORE > max Then
                VALORE = max
            End If

            VariabiliByte = scaling.Ingtobin_X(VALORE, 1, Signed, False)
            VALORE = scaling.Bintoing_X(VariabiliByte, 1, Signed)

            If VALORE < min Then
                VALORE = min
                Exit Sub
            ElseIf VALORE > max Then
                VALORE = max
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same flow as Assegna_nuovo_valore_BYTE for wider variables; here the raw round trip uses the
    ''' descriptor's BytesSingolaVar and a UInt32. One difference: an empty answer restores the old
    ''' value but leaves cancel False, so the caller goes on with the unchanged value.
    ''' </summary>
    Sub Assegna_nuovo_valore_long( _
            ByVal parentcontrol As System.Windows.Forms.Control, _
            ByRef VALORE As Double, ByVal Operazione As String, _
             ByVal Descrizione As String, ByVal VarName As String, _
             ByVal Formato As String, ByVal Unit As String, _
             ByVal scaling As GallaNor.ScaleConverter, _
             ByVal min As Double, ByVal max As Double, ByVal Signed As Boolean, _
             ByRef cancel As Boolean, Optional ByVal buio As Boolean = False, _
             Optional ByVal ValoreBuio As String = "")

        Dim VALORE_visibile As String = ""
        cancel = False

        Dim VariabiliLong As UInt32
        Dim ValoreOutOfMemory As Double = VALORE
        VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_DESCRIPTION") & " " & Descrizione & vbNewLine & vbNewLine
        If Me.OggettoInModifica.tipondim > 0 Then
            VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_LABEL") & " " & Trim(VarName) & vbNewLine & vbNewLine
        End If
        VALORE_visibile &= VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_RANGE") & " (" & Trim(FORMATTA_VALORE(min, Formato)) & " ; " & Trim(FORMATTA_VALORE(max, Formato)) & ")" & vbNewLine & vbNewLine & VoceDiDatabaseMenu("CalibrationModifier", "INPUT_BOX_UNIT") & " " & Unit

        If Not Operazione = "" Then
            VALORE_visibile = Operazione & vbNewLine & VALORE_visibile
        End If

        Dim etichetta As String = Me.OggettoInModifica.DisplayIdentifierOggetto(Me.LinguaSelNumber + 1)

        Dim note As String = Me.OggettoInModifica.Notes
        Dim default_Renamed As String = Trim(FORMATTA_VALORE(VALORE, Formato))
        Dim Vbase As String
        If Not buio Then
            Vbase = CustomInputBox(parentcontrol.FindForm, VALORE_visibile, etichetta, note, default_Renamed, cancel)
            If cancel Then
                VALORE = ValoreOutOfMemory
                Exit Sub
            End If
            If Not Vbase = "" Then

                VALORE = ValTollerante_EsaDecSeparatori(Vbase, False)

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Minore, min, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = min
                End If

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Maggiore, max, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = max
                End If

                ' Round trip through the raw width of this variable. The value can move by up to
                ' one raw step, so the limits are checked again after it.
                VariabiliLong = scaling.Ingtobin_X(VALORE, Me.OggettoInModifica.BytesSingolaVar, Signed, False)
                VALORE = scaling.Bintoing_X(VariabiliLong, Me.OggettoInModifica.BytesSingolaVar, Signed)

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Minore, min, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = min
                End If

                If confrontoTollerante(VALORE, DirezioniCOnfronto.Maggiore, max, 0.00000001) Then
                    If DifferenzaVisibile(Formato, VALORE, min, max) Then
                        Avviso(parentcontrol, VoceDiDatabaseMenu("MsgBox", "MSG157", {Trim(FORMATTA_VALORE(VALORE, Formato)), Trim(FORMATTA_VALORE(min, Formato)), Trim(FORMATTA_VALORE(max, Formato))}))
                    End If
                    VALORE = max
                    Exit Sub
                End If
            Else
                VALORE = ValoreOutOfMemory
                Exit Sub
            End If
        Else
            VALORE = Val(ValoreBuio)
            If VALORE < min Then
                VALORE = min
            ElseIf VALORE > max Then
                VALORE = max
            End If

            VariabiliLong = scaling.Ingtobin_X(VALORE, Me.OggettoInModifica.BytesSingolaVar, Signed, False)
            VALORE = scaling.Bintoing_X(VariabiliLong, Me.OggettoInModifica.BytesSingolaVar, Signed)

            If VALORE < min Then
                VALORE = min
                Exit Sub
            ElseIf VALORE > max Then
                VALORE = max
                Exit Sub
            End If

        End If


    End Sub
    Sub Avviso(ByVal controllo As System.Windows.Forms.Control, ByVal messaggio As String)

        '*****************************************************************************
        'Routine che mostra i messaggi come notifica a comparsa
        '*****************************************************************************
        Dim multiplier As Single
        multiplier = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(controllo)
        If messaggio <> "" Then
            ' These settings are shared on the toast class, so they stay in effect for later
            ' toasts as well. The font size follows the screen-based multiplier.
            DevComponents.DotNetBar.ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
            DevComponents.DotNetBar.ToastNotification.ToastBackColor = Color.Orange
            DevComponents.DotNetBar.ToastNotification.ToastForeColor = Color.DarkBlue
            DevComponents.DotNetBar.ToastNotification.ToastFont = New Font("Microsoft Sans Serif", GetCustomFontSize(multiplier))
            Dim ColoreGlow As DevComponents.DotNetBar.eToastGlowColor
            ColoreGlow = DevComponents.DotNetBar.eToastGlowColor.Red
            Dim Posizione As DevComponents.DotNetBar.eToastPosition
            Posizione = DevComponents.DotNetBar.eToastPosition.BottomCenter
            ' Shown at the bottom centre of the control with a timeout of 50 per character; a
            ' 40-character message, for example, gets 2000. An empty message shows nothing.
            DevComponents.DotNetBar.ToastNotification.Show(controllo, messaggio, Nothing, Len(messaggio) * 50, ColoreGlow, Posizione)
        End If

    End Sub


    ''' <summary>
    ''' Tells whether a value lies outside min..max once all three are printed in the display format
    ''' and read back, which is when an Avviso is worth showing. Any formatting failure counts as
    ''' visible, so the user is warned rather than not.
    ''' </summary>
    Function DifferenzaVisibile(ByVal formato As String, ByVal VALORE As Double, ByVal min As Double, ByVal max As Double) As Boolean
        Try
            DifferenzaVisibile = (Val(FORMATTA_VALORE(VALORE, formato)) < Val(FORMATTA_VALORE(min, formato))) Or (Val(FORMATTA_VALORE(VALORE, formato)) > Val(FORMATTA_VALORE(max, formato)))
        Catch ex As Exception
            DifferenzaVisibile = True
        End Try
    End Function

    ''' <summary>
    ''' Routes a raw value for grid cell (Bp2Index, Bp1Index) to the writer for the table's type
    ''' code. Each writer stores the value in vettori and its bytes in the byte image; index 0 in a
    ''' direction means an axis position. Types 6, 66, 69, 70 and 71, and codes not listed, write
    ''' nothing and leave the grid cell as it was.
    ''' </summary>
    Sub Assegna_nuovo_valore_array(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        ' Bp1Index invece è base 0 come Bp2Index. Come Bp2Index,
        ' se è = 0 significa che la tabella è mono-assiale o bi-
        ' assiale e dipendente solo dall'asse X. Partendo da 1 devo
        ' ignorare il primo elemento per convenzione e mi serve
        ' Bp2Index>=1 per andare a scrivere in replica tutte
        ' le tabelle sottostanti
        ' Bp2Index determina la tabella da modificare. Si puo'

        ' 0 se è l'ultima tabella o una mono tabella
        ' o una monotabella 2D
        ' ed elemento [0,k] di tabelle 3D,
        ' da 1 a n altrimenti (n= bp2-1)

        Select Case Me.OggettoInModifica.tipo

            Case 60         'Tabella monodim. ottimizzata con assi condivisi

                Me.Assegna_nuovo_valore_array_asse_condiviso_byte(VALORE, Bp2Index, Bp1Index)

            Case 61         'Tabella monodim. ottimizzata con assi condivisi (word)

                Me.Assegna_nuovo_valore_array_asse_condiviso_WORD(VALORE, Bp2Index, Bp1Index)

            Case 2          'Tabella monodim. con correzione di range

                Me.Assegna_nuovo_valore_array_mono_BYTE(VALORE, Bp2Index, Bp1Index)

            Case 3              'Tabella bidim.

                Me.Assegna_nuovo_valore_array_bidim_BYTE(VALORE, Bp2Index, Bp1Index)

            Case 7              'Tabella monodim. di gradoni

                Me.Assegna_nuovo_valore_array_gradoni_mono(VALORE, Bp2Index, Bp1Index)

            Case 8              'Tabella bidim. di gradoni

                Me.Assegna_nuovo_valore_array_gradoni_bidim(VALORE, Bp2Index, Bp1Index)

            Case 4              'Tabella monodim. con correzione di range

                Me.Assegna_nuovo_valore_array_mono_WORD(VALORE, Bp2Index, Bp1Index)

            Case 5              'Tabella bidim.

                Me.Assegna_nuovo_valore_array_bidim_WORD(VALORE, Bp2Index, Bp1Index)

            Case 62        'Tabella monodim. con assi condivisi

                Me.Assegna_nuovo_valore_array_mono_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 63        'Tabella bidim. con assi condivisi

                Me.Assegna_nuovo_valore_array_bidim_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 67        'Tabella monodim. di gradoni con assi condivisi

                Me.Assegna_nuovo_valore_array_gradoni_mono_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 68             'Tabella bidim. di gradoni con assi condivisi

                Me.Assegna_nuovo_valore_array_gradoni_bidim_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 64        'Tabella monodim. con assi condivisi

                Me.Assegna_nuovo_valore_array_mono_WORD_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 65             'Tabella bidim. - corretto codice del 20-11-2000 10:26 AM

                Me.Assegna_nuovo_valore_array_bidim_WORD_ASSICONDIVISI(VALORE, Bp2Index, Bp1Index)

            Case 72        'Tabella monodim. senza assi

                Me.Assegna_nuovo_valore_array_mono_NOASSE(VALORE, Bp2Index, Bp1Index)

            Case 73             'Tabella bidim. senza assi

                Me.Assegna_nuovo_valore_array_bidim_NOASSE(VALORE, Bp2Index, Bp1Index)

            Case 74        'Tabella monodim. senza assi

                Me.Assegna_nuovo_valore_array_mono_WORD_NOASSE(VALORE, Bp2Index, Bp1Index)

            Case 75             'Tabella bidim. senza assi

                Me.Assegna_nuovo_valore_array_bidim_WORD_NOASSE(VALORE, Bp2Index, Bp1Index)

            ' Listed so that these types fall into the Select and take no action.
            Case 6, 66, 69, 70, 71

        End Select

    End Sub


#Region "Calcolo dell'indice per tabelle ottimizzate con assi condivisi"
    ''' <summary>
    ''' Shared-axis byte table (type 60). Only Bp1 positions from 1 are stored, one byte each, at
    ''' byte_inizio + Bp1Index - 1; the Bp2 index is used only for the grid cell. Index 0 is
    ''' skipped. Example: byte_inizio 100 and Bp1Index 4 write byte 103.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_asse_condiviso_byte(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim NewVal As Byte
        Dim Buffer(10) As Byte

        'll valore data dall'utente va sempre scritto nella cella Bp1Index
        'infatti se Bp1Index=0 la scrittura non entra nel IF
        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1
            Word_counter = 0
            NewVal = CType(VALORE, Byte)

            Buffer(0) = NewVal

            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + dove + Word_counter, Buffer, 1)

            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

        End If

    End Sub

    ''' <summary>
    ''' Word version of the above (type 61): two bytes at byte_inizio + (Bp1Index - 1) * 2, ordered
    ''' by Device_LSBMSB. A raw value above 65535 fails the UInt16 conversion, and the cell is left
    ''' untouched.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_asse_condiviso_WORD(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        Dim byte0 As Integer
        Dim inv As Boolean

        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1
            Word_counter = 0

            Try
                NewVal = CType(VALORE, UInt16)
            Catch ex As Exception
                Exit Sub
            End Try
            DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)

            If Not inv Then

                byte0 = Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)) * 2 'dove era + 1
                ScrivMateInTmpArr(byte0, Buffer, 2)

                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            End If
        End If

    End Sub

    ''' <summary>
    ''' Shared-axis one-dimensional byte table (type 62). Only the values are stored, one byte per
    ''' Bp1 position from 1, at byte_inizio + Bp1Index - 1.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not (Bp1Index = 0) Then
            dove = Bp1Index - 1
            Word_counter = 0
            If (Bp1Index > 0) Then

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1

                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)

                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            End If

        End If

    End Sub

    ''' <summary>
    ''' No-axis one-dimensional byte table (type 72), with the same layout as type 62: one value
    ''' byte per Bp1 position, axis positions ignored.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_NOASSE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not (Bp1Index = 0) Then
            dove = Bp1Index - 1
            Word_counter = 0
            If (Bp1Index > 0) Then

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1

                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)

                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            End If

        End If

    End Sub


    ''' <summary>
    ''' Shared-axis two-dimensional byte table (type 63). Only interior cells are stored, row by
    ''' row, at byte_inizio + (Bp2Index - 1) * Bp1Count + (Bp1Index - 1). Example: Bp1Count 8 and
    ''' cell (2,3) write byte_inizio + 10. Axis cells write nothing.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        Word_counter = 0

        If Bp2Index > 0 And Bp1Index > 0 Then
            byte1 = CType(VALORE, Byte)
            buffer(0) = byte1
            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1
        End If


    End Sub

    ''' <summary>
    ''' No-axis two-dimensional byte table (type 73), with the same row-by-row layout as type 63.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_NOASSE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        Word_counter = 0

        If Bp2Index > 0 And Bp1Index > 0 Then
            byte1 = CType(VALORE, Byte)
            buffer(0) = byte1
            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1
        End If


    End Sub

    ''' <summary>
    ''' Shared-axis one-dimensional word table (type 64). Only values are stored, two bytes each at
    ''' byte_inizio + (Bp1Index - 1) * 2. Row 0 (Bp2Index 0) is the axis and is not written; a raw
    ''' value that does not fit in 16 bits is skipped.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_WORD_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        'non e' nulla
        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1

            Select Case Bp2Index

                Case 0

                Case Else

                    Word_counter = 0

                    'get new scale value in bits, is a word value :
                    Try
                        NewVal = CType(VALORE, UInt16)
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)

                    Dim byte0 As Integer
                    byte0 = Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)) * 2 'dove era + 1
                    ScrivMateInTmpArr(byte0, Buffer, 2)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            End Select

        End If

    End Sub

    ''' <summary>
    ''' No-axis one-dimensional word table (type 74), with the same layout as type 64.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_WORD_NOASSE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        'non e' nulla
        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1

            Select Case Bp2Index

                Case 0

                Case Else

                    Word_counter = 0

                    'get new scale value in bits, is a word value :
                    Try
                        NewVal = CType(VALORE, UInt16)
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)

                    Dim byte0 As Integer
                    byte0 = Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)) * 2 'dove era + 1
                    ScrivMateInTmpArr(byte0, Buffer, 2)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Shared-axis two-dimensional word table (type 65). Only interior cells are stored, row by
    ''' row, two bytes each. Example: Bp1Count 8 and cell (2,3) start at byte_inizio + (8 + 2) * 2,
    ''' which is byte_inizio + 20.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_WORD_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        Word_counter = 0

        If Bp2Index > 0 And Bp1Index > 0 Then
            Try
                NewVal = CType(VALORE, UInt16)
            Catch ex As Exception
                Exit Sub
            End Try
            DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)
            Dim win As Integer
            win = Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1) + Word_counter) * 2
            ScrivMateInTmpArr(win, Buffer, 2)
            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal
        End If

    End Sub

    ''' <summary>
    ''' No-axis two-dimensional word table (type 75), with the same layout as type 65.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_WORD_NOASSE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        Word_counter = 0

        If Bp2Index > 0 And Bp1Index > 0 Then
            Try
                NewVal = CType(VALORE, UInt16)
            Catch ex As Exception
                Exit Sub
            End Try
            DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)
            Dim win As Integer
            win = Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1) + Word_counter) * 2
            ScrivMateInTmpArr(win, Buffer, 2)
            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal
        End If

    End Sub

#End Region

#Region "Calcolo dell'indice per tabelle originali"
    ''' <summary>
    ''' Shared-axis one-dimensional step table (type 67). Only values are stored, one byte per Bp1
    ''' position; the axis row is ignored.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_gradoni_mono_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not (Bp1Index = 0) Then
            dove = Bp1Index - 1
            Select Case Bp2Index
                Case 0

                Case Else
                    Word_counter = 0

                    byte1 = CType(VALORE, Byte)
                    buffer(0) = byte1

                    ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Shared-axis two-dimensional step table (type 68). Only interior cells are stored, one byte
    ''' each, row by row.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_gradoni_bidim_ASSICONDIVISI(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        Word_counter = 0

        If Bp2Index > 0 And Bp1Index > 0 Then
            Word_counter = 0

            byte1 = CType(VALORE, Byte)
            buffer(0) = byte1
            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1
        End If

    End Sub
    ''' <summary>
    ''' One-dimensional byte table (type 2). With RangeCorrectionModeForEquiSpacedBP 0, the Bp1 axis
    ''' is stored first (row 0) and the values follow after Bp1Count bytes. With modes 1 to 3 only
    ''' the values are stored, from byte_inizio, and axis edits are ignored; other modes write
    ''' nothing. Example, mode 0 with Bp1Count 6: the value at Bp1Index 2 goes to byte_inizio + 7.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_BYTE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1
            Select Case Me.OggettoInModifica.RangeCorrectionModeForEquiSpacedBP
                Case 0
                    Select Case Bp2Index
                        Case 0
                            Word_counter = 0

                            byte1 = CType(VALORE, Byte)
                            buffer(0) = byte1
                            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)
                            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                        Case Else
                            Word_counter = Me.OggettoInModifica.Bp1Count

                            byte1 = CType(VALORE, Byte)
                            buffer(0) = byte1
                            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)
                            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    End Select
                Case 1, 2, 3
                    Select Case Bp2Index
                        Case 0

                        Case Else
                            Word_counter = 0

                            byte1 = CType(VALORE, Byte)
                            buffer(0) = byte1
                            ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)
                            Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    End Select
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Two-dimensional byte table (type 3). With real axes, the image holds the Bp1 axis, then the
    ''' Bp2 axis, then the values row by row; the ThreeD_type variant has one leading byte before
    ''' all of them. Equispaced tables store only values, so axis edits are ignored there. Cell
    ''' (0,0) has no byte and is never written.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_BYTE(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer = 0
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not Me.OggettoInModifica.Equispaziato Then

            If Not Me.OggettoInModifica.ThreeD_type Then

                Word_counter = 0

                If Not (Bp2Index = 0 And Bp1Index = 0) Then

                    If Bp2Index = 0 Then

                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp1Index - 1) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    ElseIf Bp1Index = 0 Then

                        ' Bp2 axis cell: it skips the Bp1Count bytes of the Bp1 axis.
                        Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp2Index - 1) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    Else

                        ' Value cell offset: both axes, then the full rows before this one, then
                        ' the column. Example: Bp1Count 8, Bp2Count 4 and cell (2,3) give 8 + 4 +
                        ' 8 + 2 = 22 bytes after byte_inizio, or 23 in the ThreeD_type layout.
                        Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                        Word_counter = Word_counter + Me.OggettoInModifica.Bp2Count
                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    End If

                End If

            Else

                ' ThreeD_type: one leading byte comes before the axes, so every offset shifts by
                ' one.
                Word_counter = 1

                If Not (Bp2Index = 0 And Bp1Index = 0) Then

                    If Bp2Index = 0 Then

                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp1Index - 1) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    ElseIf Bp1Index = 0 Then

                        Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp2Index - 1) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    Else

                        Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                        Word_counter = Word_counter + Me.OggettoInModifica.Bp2Count
                        byte1 = CType(VALORE, Byte)
                        buffer(0) = byte1
                        ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
                        Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

                    End If

                End If

            End If

        Else

            Word_counter = 0

            If Not (Bp2Index = 0 Or Bp1Index = 0) Then

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1
                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            End If

        End If


    End Sub

    ''' <summary>
    ''' One-dimensional word table (type 4). The Bp1 axis words come first and the value words start
    ''' after Bp1Count words. Example: Bp1Count 6 and the value at Bp1Index 2 start at byte_inizio +
    ''' (1 + 6) * 2, which is byte_inizio + 14.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_mono_WORD(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        'non e' nulla
        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1
            Select Case Bp2Index

                Case 0

                    Word_counter = 0

                    'get new scale value in bits, is a word value :
                    Try
                        NewVal = CType(VALORE, UInt16)
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)

                    'La tabella non ha variabili dipendenti con condensazione Odd/Even

                    Dim byte0 As Integer
                    byte0 = Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)) * 2 'dove era + 1
                    ScrivMateInTmpArr(byte0, Buffer, 2)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

                Case Else

                    Word_counter = Me.OggettoInModifica.Bp1Count

                    'get new scale value in bits, is a word value :
                    Try
                        NewVal = CType(VALORE, UInt16)
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)

                    'La tabella non ha variabili dipendenti con condensazione Odd/Even

                    Dim byte0 As Integer
                    byte0 = Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)) * 2 'dove era + 1
                    ScrivMateInTmpArr(byte0, Buffer, 2)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Two-dimensional word table (type 5): Bp1 axis, Bp2 axis, then values row by row, all in
    ''' words, with one leading word in the ThreeD_type layout. Example: Bp1Count 8, Bp2Count 4,
    ''' ThreeD_type and cell (2,3) start at byte_inizio + (1 + 8 + 4 + 8 + 2) * 2, which is
    ''' byte_inizio + 46.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_bidim_WORD(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer = 0
        Dim NewVal As UInt16
        Dim Buffer(10) As Byte

        If Me.OggettoInModifica.ThreeD_type Then
            Word_counter = 1
        End If

        If Not (Bp2Index = 0 And Bp1Index = 0) Then

            If Bp2Index = 0 Then

                Try
                    NewVal = CType(VALORE, UInt16)
                Catch ex As Exception
                    Exit Sub
                End Try
                DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)
                Dim win As Integer
                win = Me.OggettoInModifica.byte_inizio.QByte + ((Bp1Index - 1 + Word_counter) * 2)
                ScrivMateInTmpArr(win, Buffer, 2)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            ElseIf Bp1Index = 0 Then

                Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count

                Try
                    NewVal = CType(VALORE, UInt16)
                Catch ex As Exception
                    Exit Sub
                End Try
                DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)
                Dim win As Integer
                win = Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1 + Word_counter) * 2)
                ScrivMateInTmpArr(win, Buffer, 2)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            Else

                Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                Word_counter = Word_counter + Me.OggettoInModifica.Bp2Count

                Try
                    NewVal = CType(VALORE, UInt16)
                Catch ex As Exception
                    Exit Sub
                End Try
                DA_USHORT_RICAVA_2_BYTES(NewVal, Buffer, Device_LSBMSB)
                Dim win As Integer
                win = Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1) + Word_counter) * 2
                ScrivMateInTmpArr(win, Buffer, 2)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = NewVal

            End If

        End If

    End Sub

    ''' <summary>
    ''' One-dimensional step table (type 7): Bp1 axis bytes first and value bytes after Bp1Count
    ''' bytes, the same layout CalcolaLimitiBP reports for this type.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_gradoni_mono(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        Dim dove As Integer, Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        If Not (Bp1Index = 0) Then

            dove = Bp1Index - 1
            Select Case Bp2Index
                Case 0
                    Word_counter = 0

                    byte1 = CType(VALORE, Byte)
                    buffer(0) = byte1

                    ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1


                Case Else
                    Word_counter = Me.OggettoInModifica.Bp1Count

                    byte1 = CType(VALORE, Byte)
                    buffer(0) = byte1

                    ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((dove) + (Word_counter)), buffer, 1)

                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Two-dimensional step table (type 8): Bp1 axis, Bp2 axis, then values row by row, one byte
    ''' each. Cell (0,0) is not stored.
    ''' </summary>
    Sub Assegna_nuovo_valore_array_gradoni_bidim(ByVal VALORE As UInt64, ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)
        Dim Word_counter As Integer
        Dim byte1 As Byte
        Dim buffer(10) As Byte

        Word_counter = 0

        If Not (Bp2Index = 0 And Bp1Index = 0) Then

            If Bp2Index = 0 Then

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1
                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp1Index - 1) + Word_counter, buffer, 1)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            ElseIf Bp1Index = 0 Then


                Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1
                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + (Bp2Index - 1) + Word_counter, buffer, 1)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            Else

                Word_counter = Word_counter + Me.OggettoInModifica.Bp1Count
                Word_counter = Word_counter + Me.OggettoInModifica.Bp2Count

                byte1 = CType(VALORE, Byte)
                buffer(0) = byte1
                ScrivMateInTmpArr(Me.OggettoInModifica.byte_inizio.QByte + ((Bp2Index - 1) * Me.OggettoInModifica.Bp1Count + (Bp1Index - 1)) + Word_counter, buffer, 1)
                Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = byte1

            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Only writer of the byte image. It marks the table as modified and copies the first o bytes
    ''' of d to positions b through b + o - 1, which must lie inside the image or the array access
    ''' throws.
    ''' </summary>
    Private Sub ScrivMateInTmpArr(ByVal b As Integer, ByVal d As Byte(), ByVal o As Integer)

        Me.tabella_modificata = True

        For i As Integer = 1 To o
            Me.tabella_array_0based(b + i - 1) = d(i - 1)
        Next

    End Sub

    ''' <summary>
    ''' Splits a 16-bit raw value into two bytes in MORSO_ARRAY(0) and (1). BitConverter returns the
    ''' bytes in the machine's order, least significant first on little-endian machines; there,
    ''' datainv False puts the high byte first and True the low byte first. Example: 0x1234 gives 12
    ''' 34 with False and 34 12 with True.
    ''' </summary>
    Public Sub DA_USHORT_RICAVA_2_BYTES(ByVal ushorto As UInt16, ByRef MORSO_ARRAY() As Byte, ByVal datainv As Boolean)

        Dim p_wo_16() As Byte = BitConverter.GetBytes(ushorto)
        If Not datainv Then
            MORSO_ARRAY(0) = p_wo_16(1)
            MORSO_ARRAY(1) = p_wo_16(0)
        Else
            MORSO_ARRAY(0) = p_wo_16(0)
            MORSO_ARRAY(1) = p_wo_16(1)
        End If

    End Sub

    ''' <summary>
    ''' Shows a message box by numeric ID with the application title as caption; here it carries the
    ''' write-error message.
    ''' </summary>
    Function Filtered_Gestione_MsgBox _
                                (ByVal owner As System.Windows.Forms.Form, _
                                ByVal ApplicationMenu As DataSet, _
                                ByVal CommonMenu As DataSet, _
                                ByVal LinguaSelStringID As String, _
                                ByVal tipo As MsgBoxStyle, _
                                ByVal ID As Short, _
                                Optional ByVal Arg() As String = Nothing) As MsgBoxResult

        Return Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSelStringID, tipo, ID, Arg)

    End Function


    ''' <summary>
    ''' Shows the custom input dialog modally and returns its answer with trailing spaces removed;
    ''' cancel reports whether the user cancelled. The dialog is sized from the screen multiplier,
    ''' loaded with texts for the current language, and disposed before returning, so its result is
    ''' copied out first.
    ''' </summary>
    Public Function CustomInputBox(ByVal ownerform As System.Windows.Forms.Form, ByVal Prompt As String, _
                                             ByVal titolo As String, _
                                             ByVal note As String, _
                                             ByVal default_Renamed As String, _
                                             ByRef cancel As Boolean, _
                                             Optional ByVal multiline As Boolean = False, _
                                             Optional ByVal ParolaMode As Boolean = False) As String
        Dim multiplier As Single
        multiplier = ECTSCLibrary2.screenInfo.GetScreenBasedMultiplier(ownerform)

        Dim Risultato As String

        Dim FRMInputBox As New FrmCustomInputBox
        FRMInputBox.frmCustomInputBox_var.Prompt = Prompt
        FRMInputBox.frmCustomInputBox_var.titolo = titolo
        FRMInputBox.frmCustomInputBox_var.note = note
        FRMInputBox.frmCustomInputBox_var.default_Renamed = default_Renamed
        FRMInputBox.frmCustomInputBox_var.defaultLength = Len(default_Renamed)
        FRMInputBox.frmCustomInputBox_var.cancel = False
        FRMInputBox.frmCustomInputBox_var.multiline = multiline
        FRMInputBox.frmCustomInputBox_var.ParolaMode = ParolaMode
        FRMInputBox.caricoValori(Me.ApplicationMenu, Me.LinguaSelStringID, multiplier)

        FRMInputBox.ShowDialog(ownerform)

        Risultato = RTrim(FRMInputBox.frmCustomInputBox_var.Risultato)

        cancel = FRMInputBox.frmCustomInputBox_var.cancel

        FRMInputBox.Dispose()

        Return Risultato

    End Function

    ''' <summary>
    ''' After an axis cell is written, copies it over the hidden positions before the first visible
    ''' one so those positions match it; interior cells are ignored. Editing the first visible Bp2
    ''' position (column 0) copies that whole row, axis cell included, into rows 1 up to it. Editing
    ''' the first visible Bp1 position (row 0) copies that column into the earlier columns. Example:
    ''' the first visible Bp2 is 3; editing (3,0) copies row 3 into rows 1 and 2.
    ''' </summary>
    Public Sub DopoModBPAppiattisciValoriPrecSePrimoVisibile(ByVal Bp2Index As Integer, ByVal Bp1Index As Integer)

        If Bp2Index > 0 And Bp1Index > 0 Then Exit Sub

        Dim Bp2Count As Integer = Me.m_Bp2Count
        Dim Bp1Count As Integer = Me.m_Bp1Count
        If Bp1Index = 0 Then
            If Bp2Index = Me.primo_Bp2_visibile_f Then
                Dim bp2 As Integer
                Dim bp1 As Integer
                For bp2 = 1 To Bp2Index - 1
                    For bp1 = 0 To Bp1Count
                        Me.vettori(Me.finestraVirtuale, bp2, bp1) = Me.vettori(Me.finestraVirtuale, Bp2Index, bp1)
                    Next bp1
                Next bp2
            End If
        ElseIf Bp1Index = Me.primo_Bp1_visibile_f Then
            Dim bp2 As Integer
            Dim bp1 As Integer
            For bp1 = 1 To Bp1Index - 1
                For bp2 = 0 To Bp2Count
                    Me.vettori(Me.finestraVirtuale, bp2, bp1) = Me.vettori(Me.finestraVirtuale, bp2, Bp1Index)
                Next bp2
            Next bp1

        End If
    End Sub

    ''' <summary>
    ''' Collects the selection, limits, axis names, formats and values into one record, shows the
    ''' interpolation dialog, and returns its two end values and cancel flag. The selection is
    ''' sorted first so that RigCell/ColCell 1 and 2 are the ends of the line. The sort result is
    ''' not checked here; Grid_key_filter checks the line before calling.
    ''' </summary>
    Sub InputDatiInterpolazione( _
                        ByVal ownerform As System.Windows.Forms.Form, _
                        ByVal OggettoInModifica As OggettoDescrittoreClass, _
                        ByVal Selezionati As List(Of CalneZa.EvneZa.GridBPsIndexes), _
                        ByVal Formato As String, _
                        ByVal val_min As Double, _
                        ByVal val_max As Double, _
                        ByRef VALORE_RC1 As Double, _
                        ByRef VALORE_RC2 As Double, _
                        ByVal VarName_BP1RC1 As String, _
                        ByVal VarName_BP1RC2 As String, _
                        ByVal Formato_BP1 As String, _
                        ByVal Valore_BP1RC() As Double, _
                        ByVal VarName_BP2RC1 As String, _
                        ByVal VarName_BP2RC2 As String, _
                        ByVal Formato_BP2 As String, _
                        ByVal Valore_BP2RC() As Double, _
                        ByRef cancel As Boolean)

        Dim datiInterpol As DatiInterpolazioneType
        datiInterpol.Prompt = OggettoInModifica.DescrizioneOggetto(Me.LinguaSelNumber + 1) & vbNewLine & " (" & Trim(FORMATTA_VALORE(val_min, Formato)) & " - " & Trim(FORMATTA_VALORE(val_max, Formato)) & ")"
        datiInterpol.OggettoInModifica = OggettoInModifica
        datiInterpol.val_min = val_min
        datiInterpol.val_max = val_max
        datiInterpol.AsseCondiviso = OggettoInModifica.AsseCondiviso
        datiInterpol.Selezionati = Selezionati
        Dim CondizioneDiUscita As Boolean = False
        RiordinaSelezione(datiInterpol.Selezionati, CondizioneDiUscita)
        datiInterpol.RigCell1 = datiInterpol.Selezionati(0).Bp2Index_Base1
        datiInterpol.ColCell1 = datiInterpol.Selezionati(0).Bp1Index_Base1
        datiInterpol.RigCell2 = datiInterpol.Selezionati(datiInterpol.Selezionati.Count - 1).Bp2Index_Base1
        datiInterpol.ColCell2 = datiInterpol.Selezionati(datiInterpol.Selezionati.Count - 1).Bp1Index_Base1
        datiInterpol.Formato_VALORI = Formato
        datiInterpol.VarName_BP1RC1 = VarName_BP1RC1
        datiInterpol.VarName_BP1RC2 = VarName_BP1RC2
        datiInterpol.Formato_BP1 = Formato_BP1
        datiInterpol.Valore_BP1RC = Valore_BP1RC
        datiInterpol.VarName_BP2RC1 = VarName_BP2RC1
        datiInterpol.VarName_BP2RC2 = VarName_BP2RC2
        datiInterpol.Formato_BP2 = Formato_BP2
        datiInterpol.Valore_BP2RC = Valore_BP2RC
        datiInterpol.VALORE_RC1 = VALORE_RC1
        datiInterpol.VALORE_RC2 = VALORE_RC2

        Dim FRMInterp As New DorroLio.frmInterpInputBox
        FRMInterp.CaricaDati(Me.ApplicationMenu, Me.CommonMenu, Me.LinguaSelStringID, datiInterpol)
        FRMInterp.ShowDialog(ownerform)
        ' The record is read back after the modal dialog closes and before the dialog is disposed.
        FRMInterp.RecuperaDati(datiInterpol)
        FRMInterp.Dispose()

        VALORE_RC1 = datiInterpol.VALORE_RC1
        VALORE_RC2 = datiInterpol.VALORE_RC2
        cancel = datiInterpol.cancel

    End Sub

#Region " Gestione dell'inizializzazione MENU e menù semplice VB6 "

    '*********************************************************************************
    'Funzione che restituisce la menu_string appropriata
    '*********************************************************************************
    Function VoceDiDatabaseMenu( _
                        ByVal TABELLA As String, _
                        ByVal VOCE As String, _
                        Optional ByVal arg() As String = Nothing) As String


        ' Looks up a localized text by table and entry name in the application menu for the
        ' current language; arg values are passed for substitution into the text.
        VoceDiDatabaseMenu = _
         CalneZa.EvneZa.GetMenuItem(Me.ApplicationMenu, TABELLA, Me.LinguaSelStringID, VOCE, "", arg, False)

    End Function

#End Region

#Region " Variazioni come originali dalle precedenti versioni "

    ''' <summary>
    ''' Puts every grid cell, axes and (0,0) included, back to its default and writes each changed
    ''' one through the type writers, so the byte image follows. Cells already at their default are
    ''' not written.
    ''' </summary>
    Sub RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE()

        Dim ApplicationData As OggettoDescrittoreClass
        Dim V_WF As UInt64
        Dim Bp2Index As Integer
        Dim Bp1Index As Integer

        ApplicationData = Me.OggettoInModifica

        For Bp2Index = 0 To Me.m_Bp2Count
            For Bp1Index = 0 To Me.m_Bp1Count
                If Me.vettori.Vettore_default(Me.finestraVirtuale, Bp2Index, Bp1Index) <> Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) Then
                    Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) = Me.vettori.Vettore_default(Me.finestraVirtuale, Bp2Index, Bp1Index)
                    V_WF = Me.vettori.Vettore_default(Me.finestraVirtuale, Bp2Index, Bp1Index)
                    Assegna_nuovo_valore_array(V_WF, Bp2Index, Bp1Index)
                End If
            Next Bp1Index
        Next Bp2Index

    End Sub

    ''' <summary>
    ''' True when every cell except (0,0) still equals its default; the first difference ends both
    ''' loops.
    ''' </summary>
    Function Vettore_immutato() As Boolean

        Dim Bp2Index As Integer, Bp1Index As Integer, s As Boolean

        s = True

        For Bp2Index = 0 To Me.m_Bp2Count
            For Bp1Index = 0 To Me.m_Bp1Count
                If ((Bp2Index <> 0) Or (Bp1Index <> 0)) Then
                    If Me.vettori.Vettore_default(Me.finestraVirtuale, Bp2Index, Bp1Index) <> Me.vettori(Me.finestraVirtuale, Bp2Index, Bp1Index) Then
                        s = False
                        Exit For
                    End If
                End If
            Next Bp1Index
            If s = False Then
                Exit For
            End If
        Next Bp2Index

        Vettore_immutato = s

    End Function

    ''' <summary>
    ''' Commits the edited grid. Every cell (from index 1 for shared-axis or virtual-breakpoint
    ''' tables) is written into the byte image and made the new default. Axes are then sorted and
    ''' repeated leading breakpoints filled, and any cell that moved is written and made default
    ''' again. Offline that is all, and the result is True; online, the table's bytes are compared
    ''' with device memory and written only on a mismatch, with a final read-back deciding the
    ''' result.
    ''' </summary>
    Function SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE(ByVal owner As System.Windows.Forms.Form, ByVal online As Boolean) As Boolean

        Dim VariabiliByteWord As UInt64
        Dim VariabiliMemoria As UInt32
        Dim len As Integer
        Dim byte_inizio As Integer
        Dim Bp2Index As Integer
        Dim Bp1Index As Integer
        Dim SCRITTURA_OK As Boolean

        SCRITTURA_OK = True
        Bp1Index = 0 : Bp2Index = 0

        ' These tables keep row and column 0 out of the stored bytes, so writing starts from index
        ' 1.
        If Me.OggettoInModifica.ArrayConAssiCondivisi Or Me.OggettoInModifica.BpVirtuali Then
            Bp1Index = 1
            Bp2Index = 1
        End If

        For bp2 As Integer = Bp2Index To Me.m_Bp2Count
            For bp1 As Integer = Bp1Index To Me.m_Bp1Count
                If bp1 > 0 Or bp2 > 0 Then
                    VariabiliByteWord = Me.vettori(Me.finestraVirtuale, bp2, bp1)
                    Assegna_nuovo_valore_array(VariabiliByteWord, bp2, bp1)
                    Me.vettori.Vettore_default(Me.finestraVirtuale, bp2, bp1) = Me.vettori(Me.finestraVirtuale, bp2, bp1)
                End If
            Next bp1
        Next bp2
        'riordina e verifica BP in Memory buffer
        RiordinaBP_su_vettore_visualizzato()
        ' Sorting and filling can move cells after they were made the default, so the next pass
        ' writes just those that now differ.
        VerificaBPUtili_su_vettore_visualizzato(False)

        For bp2 As Integer = 0 To Me.m_Bp2Count
            For bp1 As Integer = 0 To Me.m_Bp1Count
                If bp1 > 0 Or bp2 > 0 Then
                    If Me.vettori(Me.finestraVirtuale, bp2, bp1) <> Me.vettori.Vettore_default(Me.finestraVirtuale, bp2, bp1) Then
                        VariabiliByteWord = Me.vettori(Me.finestraVirtuale, bp2, bp1)
                        Assegna_nuovo_valore_array(VariabiliByteWord, bp2, bp1)
                        Me.vettori.Vettore_default(Me.finestraVirtuale, bp2, bp1) = Me.vettori(Me.finestraVirtuale, bp2, bp1)
                    End If
                End If
            Next bp1
        Next bp2

        If online = False Then
            SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE = True
        Else
            With Me.OggettoInModifica
                byte_inizio = .byte_inizio.QByte
                len = .lunghezza_in_bytes.QByte

                Dim Bufferappoggio() As Byte
                ' 1-based copy of the object's bytes (index 0 unused), the layout the read and
                ' compare helpers expect.
                ReDim Bufferappoggio(len)
                For i As Integer = 1 To len
                    Bufferappoggio(i) = Me.tabella_array_0based(byte_inizio + (i - 1))
                Next

                Dim CurrentTabBuf(len) As Byte
                ' Absolute device address of this object: the start of the selected table plus the
                ' object's offset.
                VariabiliMemoria = Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + byte_inizio
                ' Writes only when device memory differs. The link is locked for this client
                ' first; if the lock is not granted nothing is written, and the re-check below
                ' reports failure. Writing is enabled before the partial write and disabled after
                ' it, and then the lock is released.
                If VerificaScrittura(VariabiliMemoria, len, Bufferappoggio, CurrentTabBuf) = False Then
                    If CalibECTCommObj.SCO_Client_LockForMe() = 1 Then
                        CalibECTCommObj.SCO_EnWren()
                        If ScritturaDellePartiDiverse(byte_inizio, len, Bufferappoggio, CurrentTabBuf, Me.OggettoInModifica.BytesSingolaVar) = False Then
                            Errore_scrittura_in_tabella(owner, CalibrationBase.Devicename)
                            SCRITTURA_OK = False
                        End If
                        CalibECTCommObj.SCO_DisWren()
                        CalibECTCommObj.SCO_Client_UnLockForMe()
                    End If
                    ' Final read-back: the result stays True only when device memory equals the
                    ' image.
                    If VerificaScrittura(VariabiliMemoria, len, Bufferappoggio, CurrentTabBuf) = False Then SCRITTURA_OK = False
                End If

                SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE_CORE = SCRITTURA_OK
            End With

        End If

    End Function

    Sub Errore_scrittura_in_tabella(ByVal owner As System.Windows.Forms.Form, ByVal DeviceName As String)

        Dim arg(0) As String
        arg(0) = DeviceName
        ' Message 33, with the device name as its argument.
        Call Filtered_Gestione_MsgBox(owner, Me.ApplicationMenu, Me.CommonMenu, Me.LinguaSelStringID, MsgBoxStyle.OkOnly, 33, arg)

    End Sub

    ''' <summary>
    ''' Reads NBytes of device memory, starting posizione_assoluta bytes after the selected table
    ''' start, into a 1-based buffer. The read goes in 128-byte pieces, or in one piece when the
    ''' table is larger than 4096 bytes, and the method returns the read helper's success.
    ''' </summary>
    Function CurrentBuffer(ByVal posizione_assoluta As Integer, ByVal NBytes As Integer, ByRef CANRxBuffer() As Byte) As Boolean

        ReDim CANRxBuffer(NBytes)

        Dim chunk As Integer
        If Me.CalibrationBase.num_bytes_tabella > 4096 Then
            chunk = NBytes
        Else
            chunk = 128
        End If

        Return Me.LetturaAPezzoloniSuBufferBase1( _
                    Me.CalibrationBase.Devicename, _
                    CUInt(Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + posizione_assoluta), _
                    NBytes, _
                    chunk, _
                    True, _
                    CANRxBuffer _
                    )

    End Function

    ''' <summary>
    ''' Reads lunghezza bytes from the absolute address into BufferrealeBase1 (1-based) and returns
    ''' True only when every byte equals bytestowriteBase1 at the same index. If the read fails, the
    ''' buffer keeps the zeros from the ReDim and the comparison runs against those.
    ''' </summary>
    Function VerificaScrittura(ByVal Indirizzo_Assoluto_Inizio_Lettura As ULong, ByVal lunghezza As Integer, ByVal bytestowriteBase1() As Byte, ByRef BufferrealeBase1() As Byte) As Boolean

        ReDim BufferrealeBase1(lunghezza)

        Dim chunk As Integer
        If Me.CalibrationBase.num_bytes_tabella > 4096 Then
            chunk = lunghezza
        Else
            chunk = 128
        End If

        Me.LetturaAPezzoloniSuBufferBase1( _
                    Me.CalibrationBase.Devicename, _
                    Indirizzo_Assoluto_Inizio_Lettura, _
                    lunghezza, _
                    chunk, _
                    True, _
                    BufferrealeBase1 _
                    )

        Dim veronoli As Boolean
        veronoli = True

        For i As Integer = 1 To lunghezza
            If Not (BufferrealeBase1(i) = bytestowriteBase1(i)) Then
                veronoli = False
                Exit For
            End If
        Next

        VerificaScrittura = veronoli


    End Function

    ''' <summary>
    ''' Writes to the device only the runs of bytes that differ between the new image and the device
    ''' copy, both 1-based. Consecutive differing bytes are gathered into one run. When the run
    ''' ends, at an equal byte or a jump, the device's current bytes for it are read and logged in
    ''' ChangedBuffer with their offsets, and the run is written in pages through the Programming
    ''' helper. The first failed read or write stops the loop, and False is returned.
    ''' </summary>
    Function ScritturaDellePartiDiverse(ByVal Inizio_relativo_oggetto As Long, ByVal lunghezza_oggetto As Integer, _
                                        ByVal bytestowriteBase1() As Byte, ByVal bufferrealeBase1() As Byte, _
                                        ByVal VariableSize As Byte) As Boolean
        Dim ecue As Integer = 0
        Dim ecueSub As Short

        Dim BpCounter As Integer = 0
        Dim scriv As Boolean = True

        Dim DX_MemoryAddress, Dx_Num_Of_Bytes As UInt64
        Dim Indice_partenza As Long = -10
        Dim UX_Source_Ptr As Long = 0
        Dim new_bytes_buffer() As Byte

        ' Helper for paged device writes; it is disposed before returning, so it lives only for
        ' this call.
        Dim EcuActions As New Programming(Me.ApplicationMenu, Me.CommonMenu, _
                                                Me.LinguaSelStringID, _
                                                Me.CalibECTCommObj, Me.CalibECTDevicesXMLClassObj, Me.MyRemotableInterface)

        Dx_Num_Of_Bytes = 0
        For i As Integer = 1 To lunghezza_oggetto
            Dim IsRawValueDifferent As Boolean = False

            'Internal format is Bytes for CAN protection
            'when deciding if passing from a changed value to an unchanged one the page can be actually written or not
            'For trivial 1 byte variable, changed value is an unchanged one
            'For WORD or long the situation is not so trivial, a single byte in a couple of bytes can result changed, different from the original one,
            'also if the written final value is coincident with the original one
            Select Case VariableSize
                ' For one-byte variables each byte differs on its own. For two-byte variables,
                ' both bytes of a pair count as differing when either does, so a word is always
                ' written whole. Example: if only byte 4 differs, bytes 3 and 4 both join the run.
                Case 1
                    IsRawValueDifferent = bytestowriteBase1(i) <> bufferrealeBase1(i)
                Case 2
                    Select Case (i - 1) Mod VariableSize
                        Case 0
                            IsRawValueDifferent = (bytestowriteBase1(i) <> bufferrealeBase1(i)) Or (bytestowriteBase1(i + 1) <> bufferrealeBase1(i + 1))
                        Case 1
                            IsRawValueDifferent = (bytestowriteBase1(i) <> bufferrealeBase1(i)) Or (bytestowriteBase1(i - 1) <> bufferrealeBase1(i - 1))
                    End Select
            End Select
            If IsRawValueDifferent Then
                ' Indice_partenza is the last differing index. The next index extends the run; any
                ' other index ends the pending run and starts a new one at i.
                If i = Indice_partenza + 1 Then  'e' un byte consecutivo al precedente accantonato
                    Dx_Num_Of_Bytes += 1
                Else
                    If Dx_Num_Of_Bytes > 0 Then
                        ReDim new_bytes_buffer(CType(Dx_Num_Of_Bytes, Integer))
                        Array.Copy(bytestowriteBase1, UX_Source_Ptr, new_bytes_buffer, 1L, CType(Dx_Num_Of_Bytes, Long))
                        DX_MemoryAddress = CULng(Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + Inizio_relativo_oggetto + UX_Source_Ptr)
                        'LOCAL MEMORY UPDATE
                        'In questo particolare punto di programmazione in cui vengono aggiornati tutti i bytes da scrivere in centralina, si prepara
                        'il buffer delle variazioni per la pagina in modalita' online e successivamente l'aggiornamento finale del registro di testo flash
                        'In analogia a quanto gia' fatto per l'online perchè in questo modo i cambiamenti possono essere riportati in tmpArray.

                        Dim Old_Buf_size As Integer = ChangedBuffer.Length
                        ' Grows the log by one entry per byte of the run; each new entry gets its
                        ' object-relative offset and the byte read from the device before writing.
                        ReDim Preserve ChangedBuffer(CType(ChangedBuffer.Length + Dx_Num_Of_Bytes - 1, Integer))
                        Dim BufferOfCurrentBytesToPush() As Byte
                        ReDim BufferOfCurrentBytesToPush(-1)
                        If Me.CurrentBuffer(CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer), CType(Dx_Num_Of_Bytes, Integer), BufferOfCurrentBytesToPush) = True Then
                            Dim index2 As Integer = 0
                            For Bl As Integer = Old_Buf_size To ChangedBuffer.Length - 1
                                ChangedBuffer(Bl).offset = CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer) + index2
                                ChangedBuffer(Bl).valueBefore = BufferOfCurrentBytesToPush(index2 + 1)
                                index2 = index2 + 1
                            Next

                            'ECU MEMORY UPDATE
                            scriv = EcuActions.ScritturaMemoriaAPagine(Nothing, Me.CalibrationBase.Devicename, _
                                                                 Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                                                 DX_MemoryAddress, Dx_Num_Of_Bytes, new_bytes_buffer, _
                                                                 Me.CalibrationBase.DD_ByteUpdateDelay > 0, _
                                                                 Me.CalibrationBase.DD_ByteUpdateDelay, _
                                                                 Me.CalibrationBase.DD_PageSize, _
                                                                 "", ecue, ecueSub, ChangedBuffer, BpCounter)
                            ' BpCounter tells the write helper how many log entries earlier runs
                            ' have already used.
                            BpCounter += Dx_Num_Of_Bytes
                        Else
                            scriv = False
                        End If
                        If scriv = False Then
                            Exit For
                        End If

                        Dx_Num_Of_Bytes = 0

                    End If
                    Dx_Num_Of_Bytes += 1
                    UX_Source_Ptr = i
                End If
                Indice_partenza = i
            Else
                ' An equal byte closes the pending run, which is flushed in the same way.
                If Dx_Num_Of_Bytes > 0 Then
                    ReDim new_bytes_buffer(CType(Dx_Num_Of_Bytes, Integer))
                    Array.Copy(bytestowriteBase1, UX_Source_Ptr, new_bytes_buffer, 1L, CType(Dx_Num_Of_Bytes, Long))
                    DX_MemoryAddress = CULng(Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + Inizio_relativo_oggetto + (UX_Source_Ptr - 1))
                    'LOCAL MEMORY UPDATE
                    'In questo particolare punto di programmazione in cui vengono aggiornati tutti i bytes da scrivere in centralina, si prepara
                    'il buffer delle variazioni per la pagina in modalita' online e successivamente l'aggiornamento finale del registro di testo flash
                    'In analogia a quanto gia' fatto per l'online perchè in questo modo i cambiamenti possono essere riportati in tmpArray.

                    Dim Old_Buf_size As Integer = ChangedBuffer.Length
                    ReDim Preserve ChangedBuffer(CType(ChangedBuffer.Length + Dx_Num_Of_Bytes - 1, Integer))
                    Dim BufferOfCurrentBytesToPush() As Byte
                    ReDim BufferOfCurrentBytesToPush(-1)

                    If Me.CurrentBuffer(CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer), CType(Dx_Num_Of_Bytes, Integer), BufferOfCurrentBytesToPush) = True Then
                        Dim index2 As Integer = 0
                        For Bl As Integer = Old_Buf_size To ChangedBuffer.Length - 1
                            ChangedBuffer(Bl).offset = CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer) + index2
                            ChangedBuffer(Bl).valueBefore = BufferOfCurrentBytesToPush(index2 + 1)
                            index2 = index2 + 1
                        Next

                        'ECU MEMORY UPDATE
                        scriv = EcuActions.ScritturaMemoriaAPagine(Nothing, Me.CalibrationBase.Devicename, _
                                                                     Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                                                     DX_MemoryAddress, Dx_Num_Of_Bytes, new_bytes_buffer, _
                                                                     Me.CalibrationBase.DD_ByteUpdateDelay > 0, _
                                                                     Me.CalibrationBase.DD_ByteUpdateDelay, _
                                                                     Me.CalibrationBase.DD_PageSize, _
                                                                     "", ecue, ecueSub, ChangedBuffer, BpCounter)
                        BpCounter += Dx_Num_Of_Bytes
                    Else
                        scriv = False
                    End If
                    If scriv = False Then
                        Exit For
                    End If
                    Dx_Num_Of_Bytes = 0
                End If
            End If
        Next
        ' A run still open at the end of the object is flushed after the loop.
        If Dx_Num_Of_Bytes > 0 Then
            ReDim new_bytes_buffer(CType(Dx_Num_Of_Bytes, Integer))
            Array.Copy(bytestowriteBase1, UX_Source_Ptr, new_bytes_buffer, 1L, CType(Dx_Num_Of_Bytes, Long))
            DX_MemoryAddress = CULng(Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + Inizio_relativo_oggetto + (UX_Source_Ptr - 1))
            'LOCAL MEMORY UPDATE
            'In questo particolare punto di programmazione in cui vengono aggiornati tutti i bytes da scrivere in centralina, si prepara
            'il buffer delle variazioni per la pagina in modalita' online e successivamente l'aggiornamento finale del registro di testo flash
            'In analogia a quanto gia' fatto per l'online perchè in questo modo i cambiamenti possono essere riportati in tmpArray.

            Dim Old_Buf_size As Integer = ChangedBuffer.Length
            ReDim Preserve ChangedBuffer(CType(ChangedBuffer.Length + Dx_Num_Of_Bytes - 1, Integer))
            Dim BufferOfCurrentBytesToPush() As Byte
            ReDim BufferOfCurrentBytesToPush(-1)
            If Me.CurrentBuffer(CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer), CType(Dx_Num_Of_Bytes, Integer), BufferOfCurrentBytesToPush) = True Then
                Dim index2 As Integer = 0
                For Bl As Integer = Old_Buf_size To ChangedBuffer.Length - 1
                    ChangedBuffer(Bl).offset = CType(Inizio_relativo_oggetto + UX_Source_Ptr - 1, Integer) + index2
                    ChangedBuffer(Bl).valueBefore = BufferOfCurrentBytesToPush(index2 + 1)
                    index2 = index2 + 1
                Next

                'ECU MEMORY UPDATE
                scriv = EcuActions.ScritturaMemoriaAPagine(Nothing, Me.CalibrationBase.Devicename, _
                                                                 Me.CalibrationBase.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                                                 DX_MemoryAddress, Dx_Num_Of_Bytes, new_bytes_buffer, _
                                                                 Me.CalibrationBase.DD_ByteUpdateDelay > 0, _
                                                                 Me.CalibrationBase.DD_ByteUpdateDelay, _
                                                                 Me.CalibrationBase.DD_PageSize, _
                                                                 "", ecue, ecueSub, ChangedBuffer, BpCounter)
                BpCounter += Dx_Num_Of_Bytes
            Else
                scriv = False
            End If
        End If
        EcuActions.Dispose()
        ScritturaDellePartiDiverse = scriv

    End Function

    ''' <summary>
    ''' Reads lunghezza bytes of device memory into a 1-based Buffer, in pieces of MaxDownloadBuffer
    ''' bytes plus a final remainder. Each piece must return exactly the requested count; otherwise
    ''' the read stops with False and Buffer is left as it was. Example: 300 bytes in pieces of 128
    ''' give two pieces and a remainder of 44.
    ''' </summary>
    Public Function LetturaAPezzoloniSuBufferBase1(ByVal DeviceName As String, ByVal Indirizzo_assoluto As ULong, ByVal lunghezza As Integer, ByVal MaxDownloadBuffer As Integer, ByVal LowSpeed As Boolean, ByRef Buffer() As Byte) As Boolean

        LetturaAPezzoloniSuBufferBase1 = False

        'controlli
        If MaxDownloadBuffer = 0 Then Exit Function
        ' A zero piece size would divide by zero below, and a length of zero or less has nothing
        ' to read; both cases return False.
        If Indirizzo_assoluto < 0 Or lunghezza <= 0 Then Exit Function

        Dim result As Boolean, max_letti As Integer
        Dim num_of_chunck As Integer, i As Integer
        Dim bytes_resto As Integer, index As Integer
        Dim Buffer_rem() As Byte
        ReDim Buffer_rem(-1)
        Dim Tmp_out_byte() As Byte
        Dim bytes_letti As Integer
        max_letti = MaxDownloadBuffer
        num_of_chunck = CType(Int(lunghezza / max_letti), Integer)
        bytes_resto = lunghezza - (max_letti * num_of_chunck)

        ReDim Tmp_out_byte(lunghezza)

        For i = 1 To num_of_chunck

            result = CalibECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(LowSpeed, DeviceName, Indirizzo_assoluto, max_letti, Buffer_rem) = 1

            If result = False Then GoTo m_exit
            ' The device helper fills Buffer_rem from index 1, so its upper bound equals the
            ' number of bytes returned.
            bytes_letti = UBound(Buffer_rem)
            If bytes_letti <> max_letti Then
                result = False
                GoTo m_exit
            End If
            Array.ConstrainedCopy(Buffer_rem, 1, Tmp_out_byte, index + 1, bytes_letti)
            index += bytes_letti

            Indirizzo_assoluto += max_letti

        Next

        If bytes_resto > 0 Then

            result = CalibECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(LowSpeed, DeviceName, Indirizzo_assoluto, bytes_resto, Buffer_rem) = 1

            If result = False Then GoTo m_exit
            bytes_letti = UBound(Buffer_rem)
            If bytes_letti <> bytes_resto Then
                result = False
                GoTo m_exit
            End If
            Array.ConstrainedCopy(Buffer_rem, 1, Tmp_out_byte, index + 1, bytes_letti)
            index += bytes_letti

        End If
        ' Only a complete read reaches this point and replaces the caller's buffer.
        ReDim Buffer(index)
        Array.ConstrainedCopy(Tmp_out_byte, 1, Buffer, 1, index)

m_exit:
        LetturaAPezzoloniSuBufferBase1 = result

    End Function

    ''' <summary>
    ''' Sorts breakpoint axes into ascending order of their signed value, moving the values that
    ''' belong to each breakpoint along with it. A scratch DataGridView serves as the sort engine:
    ''' each row holds a breakpoint's raw cells plus a decimal key from Segnato, the grid is sorted
    ''' on the key, and the raw cells are read back. Sorting on the signed key matters for signed
    ''' variables, whose negative values have large raw counts. Returns True if any cell moved.
    ''' </summary>
    Public Function RiordinaBP_su_vettore_visualizzato() As Boolean

        Dim Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
            Valori_F, Valori_L, AsseBp2_F, AsseBp2_L As Integer

        Dim BP1Index_base1, BP2Index_base1, BP1TmpArray_size, BP2TmpArray_size_visibile As Integer
        Dim BP1Index_base0 As Integer = 0
        Dim BP2Index_base0, BP1TmpArray_base0, BP1TmpArray_max As Integer

        Dim DataGrid2 As System.Windows.Forms.DataGridView

        RiordinaBP_su_vettore_visualizzato = False

        ' Runs always for types 60 and 61, and for other types only when breakpoints are editable.
        ' Shared-axis and no-axis types (62 to 65, 67, 68, 72 to 75) are left alone.
        If (Me.OggettoInModifica.tipo = 60 OrElse Me.OggettoInModifica.tipo = 61) OrElse Me.BPModificabileNelVettoreCorrente Then

            Select Case Me.OggettoInModifica.tipo
                Case 62, 63, 64, 65, 67, 68, 72, 73, 74, 75
                    Exit Function
            End Select

            DataGrid2 = New DataGridView

            Dim ApplicationData As OggettoDescrittoreClass
            ApplicationData = Me.OggettoInModifica

            Select Case ApplicationData.tipo

                ' Types 60 and 61: the axis lives in row 1 of the grid, and the row count comes
                ' from the axis byte range divided by the variable size. Only the raw value is
                ' carried, since these tables store no values with the axis.
                Case 60, 61

                    '*** inversione e verifica bp se assi condivisi ***

                    Me.CalcolaLimitiBP(Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
                                        Valori_F, Valori_L, AsseBp2_F, AsseBp2_L)

                    DataGrid2.Rows.Clear()
                    DataGrid2.Columns.Clear()

                    ' Example: type 61 with Bp1Count 6 has axis bytes 0..11, so (1 + 11 - 0) / 2
                    ' gives 6 rows.
                    BP1TmpArray_size = CType((1 + AsseBp1_L - AsseBp1_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)
                    BP1Index_base1 = 0
                    Dim tipo_dato As System.Type

                    For BP1Index_base0 = 0 To BP1Index_base1
                        tipo_dato = GetType(System.Int32)
                        DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                        DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato
                    Next
                    BP1Index_base0 = BP1Index_base1 + 1
                    tipo_dato = GetType(System.Decimal)
                    DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                    DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato

                    DataGrid2.Rows.Add(BP1TmpArray_size)
                    BP1TmpArray_base0 = 0
                    BP1TmpArray_max = 1

                    For BP1TmpArray_size_index_base1 As Integer = 1 To BP1TmpArray_size
                        DataGrid2.Rows(BP1TmpArray_size_index_base1 - 1).Cells.Item(BP1TmpArray_base0).Value = Me.vettori(Me.finestraVirtuale, 1, BP1TmpArray_size_index_base1)
                        DataGrid2.Rows(BP1TmpArray_size_index_base1 - 1).Cells.Item(BP1TmpArray_max).Value = Segnato(Me.vettori(Me.finestraVirtuale, 1, BP1TmpArray_size_index_base1), ApplicationData.BytesSingolaVar, ApplicationData.Signed)
                    Next

                    DataGrid2.Sort(DataGrid2.Columns(BP1TmpArray_max), System.ComponentModel.ListSortDirection.Ascending)
                    For BP1TmpArray_size_index_base0_visibile As Integer = 1 To BP1TmpArray_size
                        Dim BP2Zero As Integer = 1
                        If Not Me.vettori(Me.finestraVirtuale, BP2Zero, BP1TmpArray_size_index_base0_visibile) = CInt(Val(DataGrid2.Rows(BP1TmpArray_size_index_base0_visibile - 1).Cells.Item(BP1TmpArray_base0).Value)) Then
                            Me.vettori(Me.finestraVirtuale, BP2Zero, BP1TmpArray_size_index_base0_visibile) = CInt(Val(DataGrid2.Rows(BP1TmpArray_size_index_base0_visibile - 1).Cells.Item(BP1TmpArray_base0).Value))
                            RiordinaBP_su_vettore_visualizzato = True
                        End If
                    Next

                Case Else

                    Select Case ApplicationData.tipondim

                        ' One-dimensional tables: each scratch row holds one Bp1 position with its
                        ' axis cell (row 0) and its value (row 1), keyed by the signed axis value.
                        ' Example: axis 30, 10, 20 with values a, b, c becomes 10, 20, 30 with b,
                        ' c, a. An axis whose byte range is one byte or less is skipped.
                        Case 1
                            Me.CalcolaLimitiBP(Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
                                                Valori_F, Valori_L, AsseBp2_F, AsseBp2_L)

                            If AsseBp1_L - AsseBp1_F <= 0 Then GoTo 9999

                            DataGrid2.Rows.Clear()
                            DataGrid2.Columns.Clear()

                            BP2TmpArray_size_visibile = CType((1 + AsseBp1_L - AsseBp1_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)
                            BP2Index_base1 = 1
                            Dim tipo_dato As System.Type

                            For BP2Index_base0 = 0 To BP2Index_base1
                                tipo_dato = GetType(System.Int32)
                                DataGrid2.Columns.Add("C" & Trim(Str(BP2Index_base0)), "C" & Trim(Str(BP2Index_base0)))
                                DataGrid2.Columns.Item(BP2Index_base0).ValueType = tipo_dato
                            Next
                            BP2Index_base0 = BP2Index_base1 + 1
                            tipo_dato = GetType(System.Decimal)
                            DataGrid2.Columns.Add("C" & Trim(Str(BP2Index_base0)), "C" & Trim(Str(BP2Index_base0)))
                            DataGrid2.Columns.Item(BP2Index_base0).ValueType = tipo_dato

                            DataGrid2.Rows.Add(BP2TmpArray_size_visibile)

                            For BP2TmpArray_size_visibile_index_base1 As Integer = 1 To BP2TmpArray_size_visibile
                                For BP2Index_base0 = 0 To BP2Index_base1
                                    DataGrid2.Rows(BP2TmpArray_size_visibile_index_base1 - 1).Cells.Item(BP2Index_base0).Value = Me.vettori(Me.finestraVirtuale, BP2Index_base0, BP2TmpArray_size_visibile_index_base1)
                                Next BP2Index_base0
                                DataGrid2.Rows(BP2TmpArray_size_visibile_index_base1 - 1).Cells.Item(BP2Index_base1 + 1).Value = Segnato(Me.vettori(Me.finestraVirtuale, 0, BP2TmpArray_size_visibile_index_base1), Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                            Next

                            DataGrid2.Sort(DataGrid2.Columns(BP2Index_base1 + 1), System.ComponentModel.ListSortDirection.Ascending)
                            For BP2TmpArray_size_visibile_index_base0 As Integer = 1 To BP2TmpArray_size_visibile
                                For BP1TmpArray_size_index_base0 As Integer = 0 To BP2Index_base1
                                    If Not Me.vettori(Me.finestraVirtuale, BP1TmpArray_size_index_base0, BP2TmpArray_size_visibile_index_base0) = CInt(Val(DataGrid2.Rows(BP2TmpArray_size_visibile_index_base0 - 1).Cells.Item(BP1TmpArray_size_index_base0).Value)) Then
                                        Me.vettori(Me.finestraVirtuale, BP1TmpArray_size_index_base0, BP2TmpArray_size_visibile_index_base0) = CInt(Val(DataGrid2.Rows(BP2TmpArray_size_visibile_index_base0 - 1).Cells.Item(BP1TmpArray_size_index_base0).Value))
                                        RiordinaBP_su_vettore_visualizzato = True
                                    End If
                                Next
                            Next

                        ' Two-dimensional tables: first the rows are sorted by their Bp2 axis cell
                        ' (column 0), each full row moving together; then the columns are sorted
                        ' by their Bp1 axis cell (row 0), each full column moving together, row 0
                        ' included.
                        Case 2

                            '*** inversione e verifica bp ***

                            Me.CalcolaLimitiBP(Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
                                                Valori_F, Valori_L, AsseBp2_F, AsseBp2_L)

                            If AsseBp1_L - AsseBp1_F > 0 Then

                                DataGrid2.Rows.Clear()
                                DataGrid2.Columns.Clear()

                                BP2Index_base1 = CType((1 + AsseBp2_L - AsseBp2_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)
                                BP1Index_base1 = CType((1 + AsseBp1_L - AsseBp1_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)
                                Dim tipo_dato As System.Type

                                For BP1Index_base0 = 0 To BP1Index_base1
                                    tipo_dato = GetType(System.Int32)
                                    DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                                    DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato
                                Next
                                BP1Index_base0 = BP1Index_base1 + 1
                                tipo_dato = GetType(System.Decimal)
                                DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                                DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato

                                DataGrid2.Rows.Add(BP2Index_base1)

                                For BP2TmpArray_index As Integer = 1 To BP2Index_base1
                                    For BP1TmpArray_index As Integer = 0 To BP1Index_base1
                                        DataGrid2.Rows(BP2TmpArray_index - 1).Cells.Item(BP1TmpArray_index).Value = _
                                                        Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index)
                                    Next
                                    DataGrid2.Rows(BP2TmpArray_index - 1).Cells.Item(BP1Index_base1 + 1).Value = Segnato(Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, 0), Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                                Next
                                DataGrid2.Sort(DataGrid2.Columns(BP1Index_base1 + 1), System.ComponentModel.ListSortDirection.Ascending)
                                For BP2TmpArray_index As Integer = 1 To BP2Index_base1
                                    For BP1TmpArray_index As Integer = 0 To BP1Index_base1
                                        If Not Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index) = CInt(Val(DataGrid2.Rows(BP2TmpArray_index - 1).Cells.Item(BP1TmpArray_index).Value)) Then
                                            Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index) = CInt(Val(DataGrid2.Rows(BP2TmpArray_index - 1).Cells.Item(BP1TmpArray_index).Value))
                                            RiordinaBP_su_vettore_visualizzato = True
                                        End If
                                    Next
                                Next

                                ' The scratch grid is cleared and rebuilt with one row per Bp1
                                ' position for the column sort.
                                DataGrid2.Rows.Clear()
                                DataGrid2.Columns.Clear()

                                '*** inversione e verifica asse bp ***

                                BP2Index_base1 = CType((1 + AsseBp2_L - AsseBp2_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)
                                BP1Index_base1 = CType((1 + AsseBp1_L - AsseBp1_F) / Me.OggettoInModifica.BytesSingolaVar, Integer)

                                For BP1Index_base0 = 0 To BP2Index_base1
                                    tipo_dato = GetType(System.Int32)
                                    DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                                    DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato
                                Next
                                BP1Index_base0 = BP2Index_base1 + 1
                                tipo_dato = GetType(System.Decimal)
                                DataGrid2.Columns.Add("C" & Trim(Str(BP1Index_base0)), "C" & Trim(Str(BP1Index_base0)))
                                DataGrid2.Columns.Item(BP1Index_base0).ValueType = tipo_dato

                                DataGrid2.Rows.Add(BP1Index_base1)

                                For BP1TmpArray_index As Integer = 1 To BP1Index_base1
                                    For BP2TmpArray_index As Integer = 0 To BP2Index_base1
                                        DataGrid2.Rows(BP1TmpArray_index - 1).Cells.Item(BP2TmpArray_index).Value = _
                                                        Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index)
                                    Next
                                    DataGrid2.Rows(BP1TmpArray_index - 1).Cells.Item(BP2Index_base1 + 1).Value = Segnato(Me.vettori(Me.finestraVirtuale, 0, BP1TmpArray_index), Me.OggettoInModifica.BytesSingolaVar, Me.OggettoInModifica.Signed)
                                Next

                                DataGrid2.Sort(DataGrid2.Columns(BP2Index_base1 + 1), System.ComponentModel.ListSortDirection.Ascending)

                                For BP2TmpArray_index As Integer = 0 To BP2Index_base1
                                    For BP1TmpArray_index As Integer = 1 To BP1Index_base1
                                        If Not Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index) = CInt(Val(DataGrid2.Rows(BP1TmpArray_index - 1).Cells.Item(BP2TmpArray_index).Value)) Then
                                            Me.vettori(Me.finestraVirtuale, BP2TmpArray_index, BP1TmpArray_index) = CInt(Val(DataGrid2.Rows(BP1TmpArray_index - 1).Cells.Item(BP2TmpArray_index).Value))
                                            RiordinaBP_su_vettore_visualizzato = True
                                        End If
                                    Next
                                Next

                            End If

                    End Select

            End Select

9999:       ApplicationData = Nothing

        End If

    End Function

    ''*****************************************************************************************
    ''*********Funzione che restituisce se il BP è utile se ritorna TRUE
    ''*********************************************************************************
    Function VerificaBPUtili_su_vettore_visualizzato(ByVal SoloControllo As Boolean) As Boolean

        ' Gives repeated leading breakpoints consistent data: for every later axis position whose
        ' value equals the first one, the values at that position are copied into all positions
        ' before it. Returns True if any cell changed. Only one- and two-dimensional tables with
        ' stored axes are handled; shared-axis, no-axis, virtual and equispaced ones return False
        ' at once.
        Dim Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
            Valori_F, Valori_L, AsseBp2_F, AsseBp2_L As Integer

        Dim BP1Index_base1, BP2Index_base1 As Integer


        VerificaBPUtili_su_vettore_visualizzato = False

        Dim ApplicationData As OggettoDescrittoreClass
        ApplicationData = Me.OggettoInModifica

        If Not ((ApplicationData.tipondim = 1 Or ApplicationData.tipondim = 2) AndAlso _
                Not (ApplicationData.tipo = 60 Or ApplicationData.tipo = 61 Or ApplicationData.tipo = 72 Or ApplicationData.tipo = 73 Or ApplicationData.tipo = 74 Or ApplicationData.tipo = 75) AndAlso _
                Not ApplicationData.BpVirtuali) Then GoTo finemessaggio

        Select Case ApplicationData.tipondim
            Case 1
                If ApplicationData.tipo = 2 Then
                    If ApplicationData.Equispaziato Then GoTo finemessaggio
                End If
            Case 2
                If ApplicationData.tipo = 3 Then
                    If ApplicationData.Equispaziato Then GoTo finemessaggio
                End If
        End Select

        Dim valoreC As Integer
        Select Case ApplicationData.tipondim

            Case 1

                Me.CalcolaLimitiBP(Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
                                    Valori_F, Valori_L, AsseBp2_F, AsseBp2_L)


                valoreC = Me.vettori(Me.finestraVirtuale, 0, 1)
                BP2Index_base1 = ApplicationData.Bp1Count

                ' Example: axis 0, 0, 0, 500 with values 5, 7, 9, 11. Position 2 copies 7 into
                ' position 1, then position 3 copies 9 into positions 1 and 2, giving 9, 9, 9, 11,
                ' so the last repeat wins.
                For BP1Index_ripetuto As Integer = 2 To BP2Index_base1
                    If Me.vettori(Me.finestraVirtuale, 0, BP1Index_ripetuto) = valoreC Then
                        For BP1Index_precedente As Integer = 1 To BP1Index_ripetuto - 1
                            For BP2Index As Integer = 1 To 1
                                If Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_precedente) <> Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_ripetuto) Then
                                    Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_precedente) = Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_ripetuto)
                                    VerificaBPUtili_su_vettore_visualizzato = True
                                End If
                            Next
                        Next
                    End If
                Next
            Case 2

                Me.CalcolaLimitiBP(Intestazione_F, Intestazione_L, AsseBp1_F, AsseBp1_L, _
                                   Valori_F, Valori_L, AsseBp2_F, AsseBp2_L)


                ' Two-dimensional: the same fill is applied to rows repeating the first Bp2 axis
                ' value, copying whole rows, and then to columns repeating the first Bp1 axis
                ' value, copying whole columns.
                BP1Index_base1 = ApplicationData.Bp2Count
                BP2Index_base1 = ApplicationData.Bp1Count

                valoreC = Me.vettori(Me.finestraVirtuale, 1, 0)

                Dim checkSum((BP1Index_base1 + 1)) As Boolean
                checkSum(BP1Index_base1) = True
                checkSum(1) = True
                For BP2Index_ripetuto As Integer = 2 To BP1Index_base1
                    If Me.vettori(Me.finestraVirtuale, BP2Index_ripetuto, 0) = valoreC Then
                        checkSum(BP2Index_ripetuto - 1) = False
                        checkSum(BP2Index_ripetuto) = True
                        For BP2Index_precedente As Integer = 1 To BP2Index_ripetuto - 1
                            For BP1Index As Integer = 1 To BP2Index_base1
                                If Me.vettori(Me.finestraVirtuale, BP2Index_precedente, BP1Index) <> Me.vettori(Me.finestraVirtuale, BP2Index_ripetuto, BP1Index) Then
                                    Me.vettori(Me.finestraVirtuale, BP2Index_precedente, BP1Index) = Me.vettori(Me.finestraVirtuale, BP2Index_ripetuto, BP1Index)
                                    VerificaBPUtili_su_vettore_visualizzato = True
                                End If
                            Next
                        Next
                    Else
                        checkSum(BP2Index_ripetuto) = True
                    End If
                Next

                valoreC = Me.vettori(Me.finestraVirtuale, 0, 1)

                Dim checkSum0((BP2Index_base1 + 1)) As Boolean
                checkSum0(BP2Index_base1) = True
                checkSum0(1) = True
                For BP1Index_ripetuto As Integer = 2 To BP2Index_base1
                    If Me.vettori(Me.finestraVirtuale, 0, BP1Index_ripetuto) = valoreC Then
                        checkSum0(BP1Index_ripetuto - 1) = False
                        checkSum0(BP1Index_ripetuto) = True
                        For BP1Index_precedente As Integer = 1 To BP1Index_ripetuto - 1
                            For BP2Index As Integer = 1 To BP1Index_base1
                                If Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_precedente) <> Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_ripetuto) Then
                                    Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_precedente) = Me.vettori(Me.finestraVirtuale, BP2Index, BP1Index_ripetuto)
                                    VerificaBPUtili_su_vettore_visualizzato = True
                                End If
                            Next
                        Next
                    Else
                        checkSum0(BP1Index_ripetuto) = True
                    End If
                Next

        End Select
        ApplicationData = Nothing

finemessaggio:

    End Function

    ''' <summary>
    ''' Reports where each part of the table lies inside the object's bytes, as first and last byte
    ''' offsets counted from byte_inizio: a header, the Bp1 axis, the Bp2 axis and the values. A
    ''' part the type does not store keeps -1 at both ends, and word types count two bytes per
    ''' entry. Example, type 5 with Bp1Count 8 and Bp2Count 4: Bp1 axis 0..15, Bp2 axis 16..23,
    ''' values 24..87.
    ''' </summary>
    Private Sub CalcolaLimitiBP( _
                    ByRef Intestazione_F_base0 As Integer, _
                    ByRef Intestazione_L_base0 As Integer, _
                    ByRef AsseBp1_F_base0 As Integer, _
                    ByRef AsseBp1_L_base0 As Integer, _
                    ByRef Valori_F_base0 As Integer, _
                    ByRef Valori_L_base0 As Integer, _
                    ByRef AsseBp2_F_base0 As Integer, _
                    ByRef AsseBp2_L_base0 As Integer _
                    )

        Dim tmp As Integer = 0

        Intestazione_F_base0 = -1
        Intestazione_L_base0 = -1
        Valori_F_base0 = -1
        Valori_L_base0 = -1
        AsseBp1_F_base0 = -1
        AsseBp1_L_base0 = -1
        AsseBp2_F_base0 = -1
        AsseBp2_L_base0 = -1

        Dim ApplicationData As OggettoDescrittoreClass
        ApplicationData = Me.OggettoInModifica

        Select Case ApplicationData.tipo

            Case 7
                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                tmp += ApplicationData.Bp1Count
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

            Case 60

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + 0

            Case 67

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

            Case 8

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                tmp += ApplicationData.Bp1Count
                AsseBp2_F_base0 = tmp + 0
                AsseBp2_L_base0 = tmp + (ApplicationData.Bp2Count - 1)

                tmp += ApplicationData.Bp2Count
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count - 1)

            Case 68

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + 0

                tmp = 0
                AsseBp2_F_base0 = tmp + 0
                AsseBp2_L_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count - 1)

            ' Type 2: the Bp1 axis is stored only in range-correction mode 0, and the values start
            ' right after it; in the other modes the values start at 0. Example, mode 0 with
            ' Bp1Count 6: axis 0..5, values 6..11.
            Case 2

                Select Case ApplicationData.RangeCorrectionModeForEquiSpacedBP
                    Case 0
                        tmp = 0
                        AsseBp1_F_base0 = tmp + 0
                        AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                        tmp += ApplicationData.Bp1Count

                    Case Else
                        tmp = 0

                End Select

                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count - 1)


            ' Types 62 and 72 set only the first end of the Bp1 axis, so its last end stays -1 and
            ' callers see no axis bytes.
            Case 62, 72

                AsseBp1_F_base0 = tmp + 0
                Valori_F_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

            ' Type 3: with real axes, the Bp1 axis and then the Bp2 axis come first, and the
            ' ThreeD_type variant puts a one-byte header at 0 ahead of them. Equispaced tables
            ' have only the values, from 0.
            Case 3

                If Not ApplicationData.Equispaziato Then
                    If Not ApplicationData.ThreeD_type Then

                        tmp = 0
                        AsseBp1_F_base0 = tmp + 0
                        AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                        tmp += ApplicationData.Bp1Count

                        AsseBp2_F_base0 = tmp + 0
                        AsseBp2_L_base0 = tmp + (ApplicationData.Bp2Count - 1)

                        tmp += ApplicationData.Bp2Count

                    Else

                        Intestazione_F_base0 = tmp + 0
                        Intestazione_L_base0 = tmp + 0

                        tmp = 1
                        AsseBp1_F_base0 = tmp + 0
                        AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count - 1)

                        tmp += ApplicationData.Bp1Count

                        AsseBp2_F_base0 = tmp + 0
                        AsseBp2_L_base0 = tmp + (ApplicationData.Bp2Count - 1)

                        tmp += ApplicationData.Bp2Count
                    End If
                End If

                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count - 1)


            Case 63, 73

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + 0

                tmp = 0
                AsseBp2_F_base0 = tmp + 0
                AsseBp2_L_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count - 1)

            Case 4

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count * 2 - 1)

                tmp += ApplicationData.Bp1Count * 2
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count * 2 - 1)

            Case 61

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count * 2 - 1)

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + 0

            Case 64, 74

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp1Count * 2 - 1)

            Case 5

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + (ApplicationData.Bp1Count * 2 - 1)

                tmp += ApplicationData.Bp1Count * 2
                AsseBp2_F_base0 = tmp + 0
                AsseBp2_L_base0 = tmp + (ApplicationData.Bp2Count * 2 - 1)

                tmp += ApplicationData.Bp2Count * 2
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count * 2 - 1)

            Case 65, 75

                tmp = 0
                AsseBp1_F_base0 = tmp + 0
                AsseBp1_L_base0 = tmp + 0

                tmp = 0
                AsseBp2_F_base0 = tmp + 0
                AsseBp2_L_base0 = tmp + 0

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + (ApplicationData.Bp2Count * ApplicationData.Bp1Count * 2 - 1)

            ' Type 1 and types not listed report the whole object length as values.
            Case 1

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + ApplicationData.lunghezza_in_bytes.QByte

            Case 9

                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + 0


            Case Else
                tmp = 0
                Valori_F_base0 = tmp + 0
                Valori_L_base0 = tmp + ApplicationData.lunghezza_in_bytes.QByte

        End Select

        ApplicationData = Nothing

    End Sub

    ''' <summary>
    ''' Reverts every edited cell except (0,0) to its default and writes it to the byte image; for
    ''' types 60 and 61, column 0 is skipped.
    ''' </summary>
    Sub Annulla_modifiche_ARRAY()

        Dim ApplicationData As OggettoDescrittoreClass
        Dim bp2, bp1, bp2min, bp1min As Integer

        ApplicationData = Me.OggettoInModifica

        bp2min = 0 : bp1min = 0
        Select Case ApplicationData.tipo
            Case 60, 61
                bp1min = 1
            Case Else
                bp1min = 0
        End Select

        For bp2 = bp2min To Me.m_Bp2Count
            For bp1 = bp1min To Me.m_Bp1Count
                If bp2 > 0 Or bp1 > 0 Then
                    If Me.vettori(Me.finestraVirtuale, bp2, bp1) <> Me.vettori.Vettore_default(Me.finestraVirtuale, bp2, bp1) Then
                        Me.vettori(Me.finestraVirtuale, bp2, bp1) = Me.vettori.Vettore_default(Me.finestraVirtuale, bp2, bp1)
                        Dim V_WF As UInt64
                        V_WF = Me.vettori(Me.finestraVirtuale, bp2, bp1)
                        Assegna_nuovo_valore_array(V_WF, bp2, bp1)
                    End If
                End If
            Next bp1
        Next bp2

    End Sub
#End Region
    ''' <summary>
    ''' Tells another window which memory area changed. It returns without sending when the data
    ''' block lacks a device name, a calibration index or an object ID. Otherwise the block is
    ''' serialized and copied into unmanaged memory, then sent as WM_COPYDATA with CustomBase +
    ''' AppID as the message parameter; the memory is freed after the send call returns. Any
    ''' exception is swallowed, so a missing or failing receiver never reaches the caller.
    ''' </summary>
    Sub NotifySomethingAboutCalibration(ByVal CustomBase As Integer, ByVal StartAddress As UInt32, ByVal Size As Integer)

        If (Me.passaggella.FullDeviceNameWithMultiIDAndElf = "") Or (Me.passaggella.CalibrationIndex1based = 0) Or (Me.passaggella.ECTObjectGUID = "") Then Exit Sub
        Me.passaggella.ChangedMemoryAreaStartAddress = StartAddress
        Me.passaggella.ChangedMemoryAreaSize = Size

        Try
            ' Finds the receiving window by a fixed window name; a zero handle means there is no
            ' receiver and nothing is sent.
            Dim cippato As IntPtr = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER")
            If Not cippato.ToInt32 = 0 Then
                Dim strToSend(Me.passaggella.StructureSize()) As Byte 'Prepare the values to be passed
                Dim ByteArrayToSend() As Byte = Me.passaggella.ToByteArray()
                Dim lpBuffer As IntPtr = Marshal.AllocCoTaskMem(Me.passaggella.StructureSize())
                Marshal.Copy(ByteArrayToSend, 0, lpBuffer, Me.passaggella.StructureSize())
                Dim CopyDataStruct As New CalneZa.MessageModule.COPYDATASTRUCT
                With CopyDataStruct
                    .cbData = Me.passaggella.StructureSize()
                    .dwData = IntPtr.Zero
                    .lpData = lpBuffer
                End With
                Call CalneZa.MessageModule.SuperSendMessageCopy(cippato, CalneZa.MessageModule.WM_COPYDATA, CustomBase + Me.AppID, CopyDataStruct)
                Marshal.FreeCoTaskMem(lpBuffer)
            End If
        Catch ex As Exception
            'nop
        End Try

    End Sub

#Region " Comunicazione con la COnsole di GESTIONE DEVICES "

    ''' <summary>
    ''' Fetches the per-table password array for a device from the device manager; a failing remote
    ''' call returns False. Without a manager, it hands out the local array and returns True.
    ''' </summary>
    Private Function GetCommonDeviceSpok _
                (ByVal IN_DevMngr As IRemoteDeviceManagementInterface, _
                 ByVal IN_DeviceName As String, _
                 ByRef OUT_CommonDeviceSpok() As String) As Boolean

        If IN_DevMngr IsNot Nothing Then
            Try
                GetCommonDeviceSpok = _
                    IN_DevMngr.GetCommonDeviceSpok _
                        (IN_DeviceName, _
                         OUT_CommonDeviceSpok)
            Catch ex As Exception
                GetCommonDeviceSpok = False
            End Try
        Else
            OUT_CommonDeviceSpok = LocalCommonDeviceSpok
            GetCommonDeviceSpok = True
        End If

    End Function

    ''' <summary>
    ''' Stores the array with the device manager, or in the local fallback array when there is none;
    ''' a failing remote call returns False.
    ''' </summary>
    Private Function SetCommonDeviceSpok _
                (ByVal IN_DevMngr As IRemoteDeviceManagementInterface, _
                 ByVal IN_DeviceName As String, _
                 ByVal IN_CommonDeviceSpok() As String) As Boolean

        If IN_DevMngr IsNot Nothing Then
            Try
                IN_DevMngr.SetCommonDeviceSpok(IN_DeviceName, _
                                               IN_CommonDeviceSpok)
            Catch ex As Exception
                Return False
            End Try
        Else
            LocalCommonDeviceSpok = IN_CommonDeviceSpok
            Return True
        End If

    End Function


    ''' <summary>
    ''' Returns the cached password for one table index of the device; the index must lie inside the
    ''' array the store returns.
    ''' </summary>
    Function GetCommonPassword(ByVal DeviceName As String, ByVal CalibrationIndex As Integer) As String

        Dim DeviceSpok() As String
        ReDim DeviceSpok(-1)
        GetCommonDeviceSpok(Me.MyRemotableInterface, DeviceName, DeviceSpok)
        Return DeviceSpok(CalibrationIndex)

    End Function

    ''' <summary>
    ''' Stores a password for one table index by replacing the whole array in the store, and returns
    ''' True only when the value actually changed.
    ''' </summary>
    Function SetCommonPassword(ByVal DeviceName As String, ByVal CalibrationIndex As Integer, ByVal Value As String) As Boolean

        Dim DeviceSpok() As String
        ReDim DeviceSpok(-1)
        GetCommonDeviceSpok(Me.MyRemotableInterface, DeviceName, DeviceSpok)
        If Not (DeviceSpok(CalibrationIndex) = Value) Then
            DeviceSpok(CalibrationIndex) = Value
            SetCommonDeviceSpok(Me.MyRemotableInterface, DeviceName, DeviceSpok)
            SetCommonPassword = True
            Exit Function
        Else
            SetCommonPassword = False
        End If

    End Function

#End Region


#Region " Controllo della Password "
    ''' <summary>
    ''' Decides whether the tables of a device may be edited. It reads a 32-byte block from the
    ''' given address, derives an 8-character code from it and checks the block with a checksum.
    ''' When the code matches a fixed pattern, access is granted without a prompt; otherwise, unless
    ''' FreeFlag is set, the user must enter the code, and the last accepted entry per table is
    ''' tried first. changed reports whether the cached entry was updated; ErroreInFaseDiLettura is
    ''' set when the device could not be read.
    ''' </summary>
    Function Check_Parola_Tabelle(ByVal modulename As String, _
                                        ByVal on_line_mode As Boolean, _
                                        ByVal localECTCommObj As SyneBex, _
                                        ByVal DeviceName As String, _
                                        ByVal IndirizzoAssolutoWwTabSelezionata As UInt64, _
                                        ByVal IndiceTabella As Short, _
                                        ByVal LocalCommonMenu As DataSet, _
                                        ByVal LinguaSel As String, _
                                        ByVal FreeFlag As Boolean, _
                                        ByRef ErroreInFaseDiLettura As Boolean, _
                                        ByRef changed As Boolean _
                                        ) As Boolean


        ErroreInFaseDiLettura = False
        Dim risposta As Boolean = True
        Dim oflessa As UInt64
        Dim si As Short
        Dim ho As Short
        Dim comparisonString As String = ""

        Dim StringaCory() As Short

        ReDim StringaCory(32)

        ' An empty device name, or a failed query of the static table start, ends with False; only
        ' the second case counts as a read error.
        If DeviceName = "" Then

            Check_Parola_Tabelle = False

            Exit Function

        ElseIf Not localECTCommObj.SCO_get_indirizzo_inizio_tab_statica(on_line_mode, DeviceName, False, True).IsOK Then

            Check_Parola_Tabelle = False
            ErroreInFaseDiLettura = True

            Exit Function

        Else
            oflessa = IndirizzoAssolutoWwTabSelezionata
            si = 0
            ho = 0
            ' Reads the 32 bytes in 8-byte blocks. A failed block is retried after 500 ms, and
            ' more than 10 failures in a row stop the loop with a read error; the counter resets
            ' after each good block.
            While si < 32

                Dim readBuffer() As Byte
                ReDim readBuffer(-1)
                Dim ChecksumOfTransmission As Boolean

                If localECTCommObj.SCO_ReadCAN_versioni(on_line_mode, DeviceName, oflessa, 8, readBuffer, ChecksumOfTransmission) = 8 Then
                    ho = 0
                    StringaCory(si + 0) = readBuffer(1)
                    StringaCory(si + 1) = readBuffer(2)
                    StringaCory(si + 2) = readBuffer(3)
                    StringaCory(si + 3) = readBuffer(4)
                    StringaCory(si + 4) = readBuffer(5)
                    StringaCory(si + 5) = readBuffer(6)
                    StringaCory(si + 6) = readBuffer(7)
                    StringaCory(si + 7) = readBuffer(8)

                    si = CType(si + 8, Short)
                    oflessa += 8

                Else
                    CalneZa.TimeModule.msPause(500)
                    ho = CType(ho + 1, Short)
                    If ho > 10 Then
                        ErroreInFaseDiLettura = True
                        Exit While
                    End If
                End If
            End While

            If ErroreInFaseDiLettura Then

                Check_Parola_Tabelle = False

                Exit Function
            Else

                ' The 8-character code: each character is the XOR of two of the 32 bytes.
                comparisonString = Chr(StringaCory(27) Xor StringaCory(1))
                comparisonString &= Chr(StringaCory(4) Xor StringaCory(26))
                comparisonString &= Chr(StringaCory(17) Xor StringaCory(10))
                comparisonString &= Chr(StringaCory(23) Xor StringaCory(31))
                comparisonString &= Chr(StringaCory(7) Xor StringaCory(19))
                comparisonString &= Chr(StringaCory(30) Xor StringaCory(3))
                comparisonString &= Chr(StringaCory(18) Xor StringaCory(21))
                comparisonString &= Chr(StringaCory(15) Xor StringaCory(16))

                Dim pwChksum As Short

                ' Checksum over the 16 bytes that form the code: their sum with only the low 8
                ' bits kept, then every bit inverted. Each byte is at most 255, so the sum fits in
                ' a Short. It must equal byte 13, or access is refused without a prompt. Example:
                ' a sum of 0x1A5 keeps 0xA5, which inverts to 0x5A.
                pwChksum = CType(StringaCory(27) + StringaCory(1), Short)
                pwChksum = CType(pwChksum + StringaCory(4), Short)
                pwChksum = CType(pwChksum + StringaCory(26), Short)
                pwChksum = CType(pwChksum + StringaCory(17), Short)
                pwChksum = CType(pwChksum + StringaCory(10), Short)
                pwChksum = CType(pwChksum + StringaCory(23), Short)
                pwChksum = CType(pwChksum + StringaCory(31), Short)
                pwChksum = CType(pwChksum + StringaCory(7), Short)
                pwChksum = CType(pwChksum + StringaCory(19), Short)
                pwChksum = CType(pwChksum + StringaCory(30), Short)
                pwChksum = CType(pwChksum + StringaCory(3), Short)
                pwChksum = CType(pwChksum + StringaCory(18), Short)
                pwChksum = CType(pwChksum + StringaCory(21), Short)
                pwChksum = CType(pwChksum + StringaCory(15), Short)
                pwChksum = CType(pwChksum + StringaCory(16), Short)

                pwChksum = CType(pwChksum And &HFF, Short)
                pwChksum = CType(pwChksum Xor &HFF, Short)

                If StringaCory(13) <> pwChksum Then

                    Check_Parola_Tabelle = False

                    Exit Function
                Else

                    ' A code whose first and last four characters equal the fixed literals grants
                    ' access without asking and clears the cached entry for this table.
                    If Left(comparisonString, 4) = "SME1" And Right(comparisonString, 4) = "P3WC" Then

                        Check_Parola_Tabelle = True

                        changed = Me.SetCommonPassword(DeviceName, IndiceTabella, "")

                        Exit Function
                    End If

                    ' With FreeFlag set the user is never asked, and a table that needs a code
                    ' returns False.
                    If FreeFlag Then

                        Check_Parola_Tabelle = False

                        Exit Function
                    End If

                End If
            End If
        End If

        Dim UserEnteredLockString As String
        Dim InputCancel As Boolean
        UserEnteredLockString = ""


' Prompt loop. On the first pass, a non-empty cached entry is tried instead of asking; risposta
' becomes False after the first entry, so every later pass asks the user. Empty input or cancel
' returns False.
RipristinoRichiestaPWFrommodifiche: 'routine per ripristinare la rich. pwd dopo la ch. modifiche

        If risposta And Me.GetCommonPassword(DeviceName, IndiceTabella) <> "" Then
            UserEnteredLockString = Me.GetCommonPassword(DeviceName, IndiceTabella)
        Else
            UserEnteredLockString = Me.CustomInputBox(Nothing, CalneZa.EvneZa.GetMenuItem(LocalCommonMenu, "InputBox", LinguaSel, "INP2", "", {Str(IndiceTabella)}, False), modulename, "", "", InputCancel, False, True)
        End If

        If UserEnteredLockString = "" Or InputCancel Then

            Check_Parola_Tabelle = False

            Exit Function

        Else

            ' Entries are cut or padded with spaces to 8 characters and upper-cased before
            ' comparison. Example: abc becomes ABC followed by five spaces.
            UserEnteredLockString = (UCase(Left(UserEnteredLockString & Space(8), 8)))

            risposta = False

        End If

        ' A wrong entry, cached or typed, leads back to the prompt.
        If UserEnteredLockString <> comparisonString Then

            GoTo RipristinoRichiestaPWFrommodifiche

        End If

        Check_Parola_Tabelle = True

        ' The accepted entry is cached for this table; changed is True only when it differs from
        ' the stored one.
        changed = Me.SetCommonPassword(DeviceName, IndiceTabella, UserEnteredLockString)

    End Function


#Region " Controllo sulle Read Static Table degli altri coo "
    ''' <summary>
    ''' Forwards to the device manager. Without one, or once its program (the main menu) has ended,
    ''' it reads False and setting it has no effect.
    ''' </summary>
    Public Property SkipCommunicationCheckBecauseAWritingOperationIsBeingDone() As Boolean
        Get
            If Me.MyRemotableInterface IsNot Nothing Then
                Try
                    ' Only RemotingException is caught, here and in the setter; other exception
                    ' types from the remote call reach the caller.
                    Return Me.MyRemotableInterface.SkipCommunicationCheck
                Catch ex As System.Runtime.Remoting.RemotingException
                    Return False
                End Try
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Me.MyRemotableInterface IsNot Nothing Then
                Try
                    Me.MyRemotableInterface.SkipCommunicationCheck = Value
                Catch ex As System.Runtime.Remoting.RemotingException
                End Try
            End If
        End Set
    End Property

#End Region

#End Region

#End Region

End Class
