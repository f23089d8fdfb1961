' Reads fuel-injection and boost maps from a connected device through ServerNodes(0).ECTCommObj,
' applies the device's learned corrections to a caller-owned DownloadBuffer, and saves that buffer
' with SalvaBuffer. It also handles the control's directory tree, path combo, device grid and
' source-list tooltip. Trova_gli_Offset_delle_Tabelle_di_Iniezione_Attive fills two ByRef arrays,
' a table offset and an active flag per index, which have the shape EFFETTUARE_CORREZIONI_DI_LEARN
' takes as TabellaIniezioneAttiva and OffsetTabelleIniezioneAttive. Both correction routines
' change DownloadBuffer in place before saving, so the caller's array keeps those changes even
' when saving fails.
Option Strict Off
Option Explicit On

Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls


Namespace ZenteVex
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Collection di stringhe (path file) utilizzata per riempire il tooltip sulla travitacchio quando viene posizionato il mouse sulla lista dei sorgenti
    ''' </summary>
    Private _entries As New List(Of String)


    ''' <summary>
    ''' Checks the descriptor the user picked against the descriptors the device scanner reports for
    ''' this category and map index, and warns with message 159 when it is not among them. An empty
    ''' list from the scanner means no check and no message.
    ''' </summary>
    Public Sub VerificaIlDescrittoreSelezionatoECU(ByVal db As DataSet, DeviceBaseName As String, DescriptorCategory As Int16, IndiceMappa1based As Int16, IndirizzoAssolutoWwTabSelezionata As AddressS, Descrittore_Scelto As String)
        Dim ListaDescrittoriConTabellaCorrezione As List(Of String)
        Dim TabellaCorrezionePresente As Boolean
        Dim row As DataRow
        If db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
            ' The filter is built by concatenation, so category 3 gives "Category=3". A row whose
            ' selector fields are missing or fail to convert is skipped by the empty Catch.
            For Each row In db.Tables("CalibrationTypes").Select("Category=" & DescriptorCategory)
                Try
                    Dim SelectorVariableOffset As String = row("SelectorVariableOffset")
                    Dim SelectorVariableSize As Integer = CType(row("SelectorVariableSize"), Integer)
                    Dim SelectorVariableValue As Integer = CType(row("SelectorVariableValue"), Integer)
                    ' Both tests are always evaluated because VB "And" does not short-circuit. The
                    ' loop stops at the first row with a non-empty offset and a positive size.
                    If SelectorVariableOffset <> "" And SelectorVariableSize > 0 Then
                        'tabella iniezione dipendente da variabile selezionata
                        Exit For        'trovato desc selezionato
                    End If
                Catch ex As Exception
                End Try
            Next row
        End If

        ' TabellaCorrezionePresente is passed in uninitialized, alongside the device mode, the
        ' first server node's comm object and the shared data.
        ListaDescrittoriConTabellaCorrezione = PriteVia.StartupModule.DeviceScanner.GetCurrentDescriptorECU(JalriRia.MainFormController._isDeviceMode, PriteVia.StartupModule.ServerNodes(0).ECTCommObj, PriteVia.StartupModule.SharedData, DeviceBaseName, db, DescriptorCategory, IndiceMappa1based, TabellaCorrezionePresente)   'vale anche per frmReceive
        If ListaDescrittoriConTabellaCorrezione.Count > 0 Then
            ' The chosen name is upper-cased before the lookup, so entries in the list must be
            ' upper case to match.
            If ListaDescrittoriConTabellaCorrezione.Contains(Descrittore_Scelto.ToUpper) = False Then
                ' The accepted descriptors are joined with commas, for example "A,B,C", and shown
                ' in the warning next to the rejected name.
                Dim ErrorMessage As String = Join(ListaDescrittoriConTabellaCorrezione.ToArray, ",")
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Exclamation, 159, ErrorMessage, Descrittore_Scelto)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds every injection table's offset and which tables the device marks as active. On return
    ''' OffsetTabelleIniezioneAttive(i) pairs with TabellaIniezioneAttiva(i), where 1 means active.
    ''' With no extra map names, or no usable selector, the result is one active table at the base
    ''' offset.
    ''' </summary>
    Public Sub Trova_gli_Offset_delle_Tabelle_di_Iniezione_Attive(ByVal DeviceName As String, ByVal IndirizzoAssolutoInizioTabSelezionata As ULong, Tabelladtb As DataTable, RigaDtb As DataRow, ByRef OffsetTabelleIniezioneAttive() As Integer, ByRef TabellaIniezioneAttiva() As Integer)
        Dim HH As Integer
        Dim pot As Integer
        Dim num_Offset_Iniezione As Integer
        Dim Cella1based As Integer
        Dim BBB As String
        Dim ValoreAssoluto As ULong
        Dim CODICE_VARIABILE_SELETTORE_TINJ As ULong
        Dim Valore_bandiera_tabella_iniezione_attiva As ULong
        Dim buffer() As Byte = {}

        ' This default applies whenever the selector step below is skipped: one table, flagged
        ' active.
        ReDim TabellaIniezioneAttiva(0)
        TabellaIniezioneAttiva(0) = 1
        ReDim OffsetTabelleIniezioneAttive(0)
        ' The base map name fills index 0. The return value of this first lookup is not tested.
        BBB = "XAV_OffsetTInjMapValue"
        'ANCHE doc ZF_Bosch_2009-08-11.txt  da XAV_OffsetTInjMapA a XAV_OffsetTInjMapI + add XAV_OffsetTInjMapOffset 
        PriteVia.StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, RigaDtb, BBB, ValoreAssoluto)
        OffsetTabelleIniezioneAttive(0) = ValoreAssoluto

        'BBB sono i caratteri che vado a cercare per trovare gli offset per la selezione della tabella iniezione
        For Cella1based = Asc("B") To Asc("Z")        'DA XAV_OffsetTInjMapB a XAV_OffsetTInjMapZ....converto in Byte(numero associato alla lettera) e poi in carattere Chr(Byte indicizzato)
            BBB = "XAV_OffsetTInjMap" & Chr(Cella1based) & "Value"

            If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, RigaDtb, BBB, ValoreAssoluto) = False Then
                Exit For
            End If

            'qui il valore assoluto è stato trovato
            num_Offset_Iniezione = num_Offset_Iniezione + 1
            ' Each found name grows the array by one while keeping earlier offsets, so its upper
            ' bound equals the count of extra names.
            ReDim Preserve OffsetTabelleIniezioneAttive(num_Offset_Iniezione)
            ' The value is a ULong stored into an Integer. An out-of-range value raises an
            ' overflow, which is logged, and the offset is stored as 0.
            Try
                OffsetTabelleIniezioneAttive(num_Offset_Iniezione) = ValoreAssoluto
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                OffsetTabelleIniezioneAttive(num_Offset_Iniezione) = 0
            End Try
        Next Cella1based

        ' The selector is only looked at when at least one extra table exists.
        If num_Offset_Iniezione <> 0 Then
            BBB = "XAV_OffsetActiveTinjMapByteValue"
            'se è variabile selettore fare quello che si fa con una lookup per cerare l'offset corretto
            If (PriteVia.StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, DeviceName, RigaDtb, BBB, ValoreAssoluto) = True) Then
                CODICE_VARIABILE_SELETTORE_TINJ = ValoreAssoluto

                ' A selector offset of 0 keeps the default single active table.
                If CODICE_VARIABILE_SELETTORE_TINJ <> 0 Then

                    ' ReDim without Preserve zeroes every flag, including the default at index 0,
                    ' so only bits set in the device byte turn tables on.
                    ReDim TabellaIniezioneAttiva(num_Offset_Iniezione)
                    ' Reads one byte at the selected table's start plus the selector offset. Each
                    ' bit of that byte is the active state of the table with the same index.
                    PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, DeviceName, IndirizzoAssolutoInizioTabSelezionata + CODICE_VARIABILE_SELETTORE_TINJ, 1, 0, Valore_bandiera_tabella_iniezione_attiva, buffer)
                    For HH = 0 To UBound(TabellaIniezioneAttiva)
                        ' The Double result of 2 ^ HH converts to 1, 2, 4, and so on. With three
                        ' tables and a flag byte of 5 (binary 101), tables 0 and 2 become active
                        ' and table 1 stays 0.
                        pot = 2 ^ HH
                        'HO TROVATO OFFSET SELETTORE AGGIORNO FLAG TABELLE INIEZIONE ATTIVE SU VARIABILE FLAG BIT A BIT CORRISPONDENTE ALLO STATO TABELLA INIEZIONE SELEZIONATO
                        If (Valore_bandiera_tabella_iniezione_attiva And pot) = pot Then 'and con potenza di 2
                            TabellaIniezioneAttiva(HH) = 1
                        End If
                    Next HH
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Apply the learn-map offset taking in account the device fuel learn map
    ''' </summary>
    Public Sub EFFETTUARE_CORREZIONI_DI_LEARN(ByVal FILETAB As String, ByVal Binary_format As Boolean, sizeAddressSpace As Integer, DeviceName As String, NomeCompletofileDevice As String, DescriptorName As String, ByVal IndirizzoAssolutoInizioTabSelezionata As ULong, ByVal IndirizzoAssolutoInizioLearn As ULong,
                                                                    ByVal OffsetTInjLim As Integer,
                                                                    ByVal OffsetTInjLearn As Integer,
                                                                    ByVal NumBrkX As Integer,
                                                                    ByVal NumBrkY As Integer,
                                                                    ByVal NumBrkT As Integer,
                                                                    ByVal TabellaIniezioneAttiva() As Integer,
                                                                    ByVal OffsetTabelleIniezioneAttive() As Integer,
                                                                    ByVal CpVersion As Integer,
                                                                    ByVal FuelLearnValueSize As Byte,
                                                                    ByVal TInjValueSize As Byte,
                                                                    ByVal UpdateNameAndDate As Boolean,
                                                                    ByRef DownloadBuffer() As Byte)


        ' Reads the learn map once, then scales every cell of each active injection table by its
        ' learn value over the midpoint, and writes the results big-endian into DownloadBuffer at
        ' that table's offset. Any read failure or a cancelled breakpoint choice leaves without
        ' saving.
        Dim IndirizzoAssolutoWwTabSelez As New AddressS
        Dim IndirizzoAssolutoInizioValoriCorrezLearn As ULong
        Dim IndirizzoAssolutoInizioInizioTabella As ULong

        Dim BBB As Integer
        Dim CCC As Integer
        Dim OffsetCella As Integer
        Dim bytecount As Integer
        Dim VALORE_CONTINUO_TINJ As UInteger() = {}
        Dim VALORE_apprendimento_BREAKPOINTED As UInteger() = {}   'dimensione dipende da NumBrkY e NumBrkX
        Dim IndirizzoDestinazione As ULong
        Dim Offset_Tabella_Iniezione_Attiva As Integer = 0
        Dim OffsetBreakPointCorretto As Integer = 0
        Dim Buffer_2() As Byte = {}
        Dim IndiceSelezioneBreakpoint As Integer
        Dim DummyHistory As ULong
        Dim scostamentoCorrezione As Double
        Dim nuovovalore As Double
        Dim nuovovalorevecchio As UInteger

        'calcolo indirizzo della prima tabella di learn
        IndirizzoAssolutoInizioValoriCorrezLearn = IndirizzoAssolutoInizioLearn + OffsetTInjLearn
        ' One learn value per cell. With 9 X and 11 Y breakpoints that is 99 values, indices 0 to
        ' 98, each FuelLearnValueSize bytes wide in device memory.
        Array.Resize(VALORE_apprendimento_BREAKPOINTED, NumBrkX * NumBrkY)
        For bytecount = 0 To UBound(VALORE_apprendimento_BREAKPOINTED)
            ' A failed read shows the fuel learn map error and leaves before any table is touched.
            If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, DeviceName, IndirizzoAssolutoInizioValoriCorrezLearn + bytecount * FuelLearnValueSize, FuelLearnValueSize, 0, DummyHistory, Buffer_2) = False Then
                PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_FuelLearnMap", PriteVia.StartupModule.LanguageCode, Nothing), False)
                Exit Sub
            Else
                VALORE_apprendimento_BREAKPOINTED(bytecount) = DummyHistory
            End If

        Next bytecount
        ' This device query must succeed before any table is rewritten. Its failure shows a
        ' communication message with no detail text.
        If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, DeviceName, False, True).IsOK() = False Then
            PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
            Exit Sub
        End If

        IndirizzoAssolutoInizioInizioTabella = IndirizzoAssolutoInizioTabSelezionata

        ' The same learn values are applied to every active table, and to whichever breakpoint
        ' block is chosen for each.
        For BBB = 0 To UBound(TabellaIniezioneAttiva)
            If TabellaIniezioneAttiva(BBB) = 1 Then
                Offset_Tabella_Iniezione_Attiva = OffsetTabelleIniezioneAttive(BBB)
                ' With more than one T breakpoint the user must pick one for each active table.
                ' Cancelling exits the whole method, so tables already written into DownloadBuffer
                ' in earlier passes are never saved.
                If NumBrkT > 1 Then
                    'ricerca offset del BreakPoint selezionato
                    Dim FrmSelBrkPnt As New FrmListaStringhePlain
                    Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, FrmSelBrkPnt, "frmListaStringhePlain", False)

                    FrmSelBrkPnt.My_MultiSelectFlag = False
                    FrmSelBrkPnt.My_RecordsCount = Nothing
                    FrmSelBrkPnt.My_Record = Nothing
                    FrmSelBrkPnt.My_List = New DataTable
                    FrmSelBrkPnt.My_Rowfilter = ""
                    FrmSelBrkPnt.My_List.Columns.Add(AggiungiCampo("BreakPoint", FieldType.t_Int, Nothing))
                    FrmSelBrkPnt.Text = T4.Text
                    Dim BreakPoint As Integer
                    For BreakPoint = 1 To NumBrkT
                        Dim r As DataRow
                        r = FrmSelBrkPnt.My_List.NewRow
                        r("BreakPoint") = Str(BreakPoint)
                        FrmSelBrkPnt.My_List.Rows.Add(r)
                    Next
                    ReDim FrmSelBrkPnt.My_ColumnNamesToShowInTheVariableList(0, 1)
                    FrmSelBrkPnt.My_ColumnNamesToShowInTheVariableList(0, 0) = "BreakPoint"
                    FrmSelBrkPnt.My_ColumnNamesToShowInTheVariableList(0, 1) = "Break Point"
                    FrmSelBrkPnt.CaricaValori()
                    FrmSelBrkPnt.ShowDialog(AppForms.AppContext.MainFormContainer.frmMDI)
                    'Scelta breakpoint si è verificata errore o modifica annullata
                    If FrmSelBrkPnt.My_Record Is Nothing Then
                        FrmSelBrkPnt.Dispose()
                        Exit Sub
                    End If
                    ' Val reads the leading number of the selected row, which was filled with
                    ' Str(1) to Str(NumBrkT).
                    IndiceSelezioneBreakpoint = Val(FrmSelBrkPnt.My_Record(0)("BreakPoint"))
                    'offset memoria ferma
                    'per cui per avere il dato giusto di tiniezione ocorre
                    'considerare oltre che l'offset fra le due matrici di tiniezione memo attiva e ferma corrispondenti
                    'anche l'offset di quanti dati cella occorre saltare per trovare il corretto breakpoint
                    'per cui le 99 celle la breakpoint ferma 1 sono i primi 9 elementi matrice di tiniezione
                    'per le seconde 99 celle (ferma 2) sono i secondi 9 elementi matrice di tiniezione
                    If IndiceSelezioneBreakpoint = 1 Then
                        OffsetBreakPointCorretto = 0
                    Else
                        ' Each breakpoint block spans X*Y cells plus X + Y + 1. For 9 by 11 that
                        ' is 99+9+11+1 = 120, so breakpoint 3 starts 240 past the table offset.
                        ' Breakpoint 1 gives 0 either way.
                        OffsetBreakPointCorretto = (NumBrkX * NumBrkY + NumBrkX + NumBrkY + 1) * (IndiceSelezioneBreakpoint - 1)
                    End If
                    FrmSelBrkPnt.Dispose()

                Else
                    OffsetBreakPointCorretto = 0
                End If

                ' This offset is used both as the device read position, relative to the selected
                ' table start, and as the write position in DownloadBuffer.
                Offset_Tabella_Iniezione_Attiva = Offset_Tabella_Iniezione_Attiva + OffsetBreakPointCorretto
                ' Largest value a cell can hold: 256^2-1 = 65535 for 2-byte cells, 255 for 1-byte
                ' cells.
                Dim ValoreMASK As Long = Math.Pow(256, TInjValueSize) - 1

                IndirizzoDestinazione = IndirizzoAssolutoInizioInizioTabella + Offset_Tabella_Iniezione_Attiva
                ' Resized on each active table; every element is overwritten by the reads below.
                Array.Resize(VALORE_CONTINUO_TINJ, NumBrkX * NumBrkY)

                For bytecount = 0 To UBound(VALORE_CONTINUO_TINJ)
                    ' A failed cell read shows the fuel map error and exits. DownloadBuffer
                    ' already holds any earlier tables' results.
                    If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, DeviceName, IndirizzoDestinazione + bytecount * TInjValueSize, TInjValueSize, 0, DummyHistory, Buffer_2) = False Then
                        PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(DeviceName, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_FuelMap", PriteVia.StartupModule.LanguageCode, Nothing), False)
                        Exit Sub
                    Else
                        VALORE_CONTINUO_TINJ(bytecount) = DummyHistory
                    End If
                Next bytecount

                ' The learn midpoint: 128 for 1-byte learn values, 32768 for 2-byte ones. A learn
                ' value equal to it leaves the cell unchanged.
                Dim ValoreCENTRO As Long = Math.Pow(256, FuelLearnValueSize) / 2
                For bytecount = 0 To UBound(VALORE_CONTINUO_TINJ)
                    nuovovalorevecchio = VALORE_CONTINUO_TINJ(bytecount)
                    nuovovalore = VALORE_CONTINUO_TINJ(bytecount)
                    ' Example with 1-byte learn values: cell 1000 with learn 144 gives 144/128 =
                    ' 1.125, so 1125. Learn 112 gives 0.875, so 875.
                    scostamentoCorrezione = VALORE_apprendimento_BREAKPOINTED(bytecount) / ValoreCENTRO
                    nuovovalore = nuovovalore * scostamentoCorrezione
                    ' A scaled value above the cell width is clamped to ValoreMASK, for example
                    ' 70000 becomes 65535 for 2-byte cells.
                    If nuovovalore > ValoreMASK Then
                        nuovovalore = ValoreMASK
                    End If
                    If nuovovalore < 0 Then
                        nuovovalore = 0
                    End If
                    ' The Double is implicitly converted to UInteger, which rounds to the nearest
                    ' whole number.
                    VALORE_CONTINUO_TINJ(bytecount) = nuovovalore
                    ' Only changed cells are logged, as old then new value.
                    If VALORE_CONTINUO_TINJ(bytecount) <> nuovovalorevecchio Then
                        SuperDebugPrint("diff:" & Str(nuovovalorevecchio) & Str(VALORE_CONTINUO_TINJ(bytecount)))
                    End If
                Next bytecount

                ' Cells are packed contiguously from the table's offset, so DownloadBuffer must
                ' reach at least offset + X*Y*TInjValueSize bytes.
                OffsetCella = Offset_Tabella_Iniezione_Attiva
                Dim tmp(TInjValueSize - 1) As Byte
                Dim IndiceByte As Integer
                For bytecount = 0 To NumBrkX * NumBrkY - 1
                    For CCC = 1 To TInjValueSize
                        ' Most significant byte first. For 2-byte cells, 1125 gives 1125\256 = 4,
                        ' then 1125 And 255 = 101, stored as 4, 101.
                        tmp(CCC - 1) = (VALORE_CONTINUO_TINJ(bytecount) \ (256 ^ (TInjValueSize - CCC))) And 255
                    Next CCC
                    For IndiceByte = 0 To TInjValueSize - 1
                        DownloadBuffer(OffsetCella) = tmp(IndiceByte)
                        OffsetCella += 1
                    Next IndiceByte
                Next bytecount

            End If
        Next BBB

        'SALVATAGGIO IN FILE SalvaBuffer() -> download to file!!!
        Dim ErrorMessage As String = ""
        ' DownloadBuffer index 0 corresponds to IndirizzoAssolutoInizioTabSelezionata, the same
        ' base the offsets above were measured from. A save failure shows message 225 with
        ' SalvaBuffer's error text.
        If SalvaBuffer(IndirizzoAssolutoInizioTabSelezionata, FILETAB, DownloadBuffer, sizeAddressSpace, Binary_format, NomeCompletofileDevice, DescriptorName, ErrorMessage) = False Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 225, ErrorMessage)
        End If

    End Sub

    ''' <summary>
    ''' Apply the correction from the device Boost Learn Map to the selected buffer
    ''' </summary>
    Public Sub EFFETTUARE_CORREZIONI_DI_BOOST_LEARN(ByVal FILETAB As String, ByVal Binary_Format As Boolean, sizeAddressSpace As Integer, ByVal IndirizzoAssolutoInizioTabSelezionata As ULong, devicename As String, NomeCompletofileDevice As String, descriptorname As String, ByVal IndirizzoFisicoInizioValoriCorrezioneBoost As ULong, ByVal NumBrkXBoost As Integer, ByVal NumBrkYBoost As Integer, ByVal IndirizzoFisicoInizioMappa As ULong, ByVal OffsetDaInizioMappaXdelPianoBaseValoriBoost As ULong, ByVal CpVersion As Short, ByVal UpdateNameAndDate As Boolean, ByRef DownloadBuffer() As Byte)

        Dim i As Integer
        Dim Buffer_2() As Byte = {}
        Dim Dummy_history As ULong
        Dim i2 As Integer
        Dim IndirizzoFisicoinizioMappaBoostLearn As ULong
        Dim DatiCorrezioneLearn() As Integer
        Dim valoribase() As Integer
        ' The upper bound X*Y gives X*Y+1 slots. The loop stops one short, so exactly X*Y single
        ' bytes are read.
        ReDim DatiCorrezioneLearn((NumBrkXBoost * NumBrkYBoost))
        For i = 0 To UBound(DatiCorrezioneLearn) - 1
            ' Learn bytes are read one at a time from consecutive addresses. A failure shows the
            ' boost learn error and exits with DownloadBuffer untouched.
            If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, devicename, IndirizzoFisicoInizioValoriCorrezioneBoost + i, 1, 0, Dummy_history, Buffer_2) = False Then
                PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(devicename, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_BoostLearnMap", PriteVia.StartupModule.LanguageCode, Nothing), False)
                Exit Sub
            Else
                DatiCorrezioneLearn(i) = Dummy_history
            End If
        Next i
        ' The base plane sits at the map start plus the plane offset. The same offset is reused
        ' below as the index into DownloadBuffer.
        IndirizzoFisicoinizioMappaBoostLearn = IndirizzoFisicoInizioMappa + OffsetDaInizioMappaXdelPianoBaseValoriBoost
        ReDim valoribase((NumBrkXBoost * NumBrkYBoost))
        For i = 0 To UBound(valoribase) - 1
            If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, devicename, IndirizzoFisicoinizioMappaBoostLearn + i, 1, 0, Dummy_history, Buffer_2) = False Then
                PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(devicename, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_BoostMap", PriteVia.StartupModule.LanguageCode, Nothing), False)
                Exit Sub
            Else
                valoribase(i) = Dummy_history
            End If
        Next i
        For i = 0 To UBound(valoribase) - 1
            ' A learn byte of 128 means no change. A base of 100 with learn 140 gives 112, and
            ' with learn 90 gives 62. Results are clamped to one byte, 0 to 255.
            i2 = valoribase(i) + (DatiCorrezioneLearn(i) - 128)
            If i2 > 255 Then
                i2 = 255
            End If
            If i2 < 0 Then
                i2 = 0
            End If
            valoribase(i) = i2
        Next i


        ' Writes the X*Y corrected bytes starting at the plane offset. Offset 200 with an 8 by 8
        ' map covers indices 200 to 263, so DownloadBuffer must be at least that long.
        For i = CInt(OffsetDaInizioMappaXdelPianoBaseValoriBoost) To OffsetDaInizioMappaXdelPianoBaseValoriBoost + NumBrkXBoost * NumBrkYBoost - 1
            If valoribase(i - OffsetDaInizioMappaXdelPianoBaseValoriBoost) <> DownloadBuffer(i) Then
                'riscrivere
                DownloadBuffer(i) = valoribase(i - OffsetDaInizioMappaXdelPianoBaseValoriBoost)
            End If
        Next
        'SALVATAGGIO IN FILE SalvaBuffer() -> download to file!!!
        Dim ErrorMessage As String = ""
        ' As in the fuel routine, a save failure shows message 225 with the returned error text.
        If SalvaBuffer(IndirizzoAssolutoInizioTabSelezionata, FILETAB, DownloadBuffer, sizeAddressSpace, Binary_Format, NomeCompletofileDevice, descriptorname, ErrorMessage) = False Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 225, ErrorMessage)
        End If

    End Sub

    ''' <summary>
    ''' InitializeComponent has to run first, because it creates TreeDirectoryControl and
    ''' ListaDevice, which are configured next.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CalneZa.MessageModule.MessageBoxHelper.InitializeDirectoryTree(TreeDirectoryControl)
        ListaDevice.RowTemplate.Height = PriteVia.StartupModule.WriteRetryCount
    End Sub

    ''' <summary>
    ''' Every mouse-up on the device grid, from any button, is passed to the helper with the event
    ''' args, which decides whether a context menu appears.
    ''' </summary>
    Private Sub OnDeviceListMouse(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridUtilities.DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub

    ''' <summary>
    ''' Items with empty tooltip text are ignored. Any other clicked item is handed to
    ''' ConfirmAndScanDevices.
    ''' </summary>
    Private Sub OnToolStripItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then
            JalriRia.MainFormController.ConfirmAndScanDevices(e.ClickedItem)
        End If
    End Sub

    Private Sub OnGridBeforeExpand(sender As Object, e As GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        CalneZa.MessageModule.MessageBoxHelper.HandleBeforeExpand(sender, e)
    End Sub

    ''' <summary>
    ''' Activating a tree cell navigates to the path the helper builds from the tree's current
    ''' selection.
    ''' </summary>
    Private Sub OnGridCellActivated(sender As Object, e As GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated
        NavigateToPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Disabling the tree guards against re-entry: a nested call arriving while the tree refreshes
    ''' finds it disabled and does nothing. The combo text is set first because the validation and
    ''' list refreshes that follow depend on the chosen path.
    ''' </summary>
    Private Sub NavigateToPath(percorso As String)
        If TreeDirectoryControl.Enabled Then
            TreeDirectoryControl.Enabled = False
            indirizzo.Text = percorso
            Validazione_indirizzo()
            Gestione_frmReceive_aggiorna_settaggi()
            Gestione_frmReceive_aggiorna_lista_descrittori()
            ' The tree is refreshed only after settings and descriptors are reloaded, then
            ' re-enabled so later clicks navigate again.
            CalneZa.MessageModule.MessageBoxHelper.RefreshDirectoryTree(TreeDirectoryControl)
            TreeDirectoryControl.Enabled = True
            ' A failed focus change is only logged, since navigation has already finished.
            Try
                TreeDirectoryControl.Focus()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    Private Sub OnTreeKeyDown(sender As Object, e As KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        CalneZa.MessageModule.MessageBoxHelper.HandleTreeKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' When the tree becomes visible, its selection is moved to match the path currently shown in
    ''' the combo.
    ''' </summary>
    Private Sub RefreshTreeSelection(sender As Object, e As EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If TreeDirectoryControl.Visible Then
            CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, indirizzo.Text)
        End If
    End Sub

    ''' <summary>
    ''' Changes made while the combo is disabled, such as NavigateToPath setting its text, are
    ''' ignored.
    ''' </summary>
    Private Sub OnPathComboSelectionChanged(sender As Object, e As EventArgs) Handles indirizzo.SelectedValueChanged
        If indirizzo.Enabled Then
            Dim percorso As String = CStr(CType(sender, ComboBox).SelectedItem)
            ' Navigation happens only when the folder exists and the tree can select it.
            ' Validation runs in every case, and a second time inside NavigateToPath.
            If System.IO.Directory.Exists(percorso) AndAlso CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, percorso) Then
                NavigateToPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
            End If
            Validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' Shows the full entry from _entries for the list row under the mouse. _entries must stay in
    ''' the same order as the list's items, because row i maps to _entries(i).
    ''' </summary>
    Private Sub UpdateItemToolTip(sender As Object, e As MouseEventArgs) Handles ListaSourcetab.MouseMove
        Try
            Dim lista As ListBox = CType(sender, ListBox)
            Dim indice As Integer = -1
            If _entries.Count >= 0 Then
                ' Without an item height IndexFromPoint is not called, so the index stays -1 and
                ' the tooltip is hidden.
                If lista.ItemHeight <> 0 Then
                    indice = lista.IndexFromPoint(New Point(e.X, e.Y))
                End If
                If indice >= 0 And indice < _entries.Count Then
                    ' The text is set only when it differs, so repeated mouse moves over one row
                    ' do not reset the tooltip.
                    If ToolTip1.GetToolTip(lista) <> _entries(indice) Then
                        ToolTip1.SetToolTip(lista, _entries(indice))
                    End If
                Else
                    ' Pointing past the last row, or at a row with no matching entry, hides the
                    ' tooltip. Any exception in this handler is swallowed.
                    ToolTip1.Hide(lista)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
