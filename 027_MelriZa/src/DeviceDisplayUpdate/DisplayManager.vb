' Compares display-editor controls against a device channel database and keeps their fonts and
' sizes in step with their text. LoadChannelFromDatabase makes the active window's database
' current and looks up the control's channel row, by factory name or by static table index. It
' copies that row into the control's Dtb* fields and sets CondizioneRispettoADatabase to 0, 1 or 2
' by comparing the row with the control's Custom* values. ApplyControlFont and UpdateControlTexts
' find the concrete display element from the control's tipo and collection key, then apply the
' control's font or widen the element to fit its cleaned text. UpdateAddressTitle rebuilds the hex
' address title of tipo 11 and 13 controls and lays the control out again when that title changes.
Imports TalvaLor
Imports GallaNor
Imports CalneZa
Imports MelriZa
Imports MelriZaCommon
Imports AppContext

Namespace DisplayEditor
Partial Friend Class DisplayController
    ''' <summary>
    ''' Index into FormStates that chooses the window state whose device database
    ''' LoadChannelFromDatabase reads and filters.
    ''' </summary>
    Public ActiveWindowIndex As Short


    'Aggiorna_Da_DB :
    ' è sottinteso che DbMisCompleto<>"" e non inizia con *
    ' imposta SOLO condizione_rispetto_database, NON imposta ScalePerAssi e AssiDaNonUsare, in quanto la presenza di asse singolo
    ' non implica necessariamente che non sia secondo, semplicemente è quello attivo in quel momento
    Public Sub LoadChannelFromDatabase(ByRef ctrl As CtrlWinClass)

        ' The reset comes first, so every early exit below leaves the result at 0 and never keeps
        ' a value from an earlier call.
        ctrl.CondizioneRispettoADatabase = 0

        'non controllo di appartenenza direttamente: se vuoto controllo avvenuto
        If (Trim(ctrl.DbMisCompleto_get()) = "" Or Trim(ctrl.DbMisCompleto_get()) = "*") Then Exit Sub

        ' Only the listed simple tipos return early with the result still 0; every other tipo goes
        ' on to the database lookup.
        Select Case ctrl.tipo
            Case 1, 103, 104, 105, 110  'texbox, tastoNumerico, 3state, CheckBox, tastone
                Exit Sub

            Case Else
                'include anche memorydump e potenziometro,led

        End Select

        ' This runs before the Channels and CalibrationScalings tables are read below, and it is
        ' given this control's measure name.
        ' A device that cannot be read (e.g. deleted) has no row for the channel: result 2.
        If Not FormStates(ActiveWindowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrl.DbMisCompleto_get(), DeviceCatalog) Then
            ctrl.CondizioneRispettoADatabase = 2
            ' This early exit skips the AlignToDB rule at the end of the method, so the flag is
            ' cleared here as well.
            ctrl.AlignToDB = False
            Exit Sub
        End If


        ' nel caso sia misto esterno/interno in database metto condizione canceilabile se trovo corrispondenza
        Dim ControlloFiltroELF As Boolean
        ' Only Devices(0) is asked whether the control's base measure is ELF-oriented, and that
        ' answer chooses the lookup key: factory name if true, static table index if false.
        ControlloFiltroELF = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented
        ' VB's And binds tighter than Or, so this reads (ELF and factory-name address) Or (not ELF
        ' and static-table address). Any other pairing skips the lookup and leaves the result at
        ' 0.
        If ControlloFiltroELF And ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FloatingIndirizzoFactoryName _
            Or Not ControlloFiltroELF And ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.StaticIndirizzoTabelleStatiche Then

            Dim FILTROROWV As DataView = Nothing
            Dim ControlloEsistenzaField As Boolean
            Dim ControlloEsistenzaFieldOpen As Boolean
            Dim ControlloEsistenzaFieldELFVarType As Boolean

            Dim L() As DataRowView
            Dim FILTROVIEWV As String
            ' ReDim L(-1) yields an empty array, so if the Channels table is missing L.Length is 0
            ' and the control ends with result 2.
            ReDim L(-1)
            'almeno per i campi scalati interrogo la tabella dei canali
            If FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels") IsNot Nothing Then
                ' The column flags are read only here and when rows were found, so they are set
                ' only when the Channels table exists.
                'colonna elfvartype
                ControlloEsistenzaFieldELFVarType = FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels").Columns.Contains("ELFVarType")

                ControlloEsistenzaField = FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels").Columns.Contains("Validated")
                'Valorizzo l'Open con la visibilità dei parametri protetti
                ControlloEsistenzaFieldOpen = FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels").Columns.Contains("Open")

                ' The view comes from the control's own window state, while the tables and the
                ' encryption flag come from the state at ActiveWindowIndex.
                FILTROROWV = FormStates(ctrl.windowindex).CurrentChannelBaseView(ControlloFiltroELF)
                If ControlloFiltroELF Then
                    FILTROVIEWV = ""
                    ' Tipo 6 accepts only rows whose Type is odd, and every other tipo only rows
                    ' whose Type is even. For example, a row with Type 3 can match a tipo 6
                    ' control but never a measure control.
                    If ctrl.tipo = 6 Then
                        ' Single quotes are doubled so the name stays one literal in the filter
                        ' expression. For example, A'B becomes 'A''B'.
                        FILTROVIEWV = "(FactoryName = '" & ctrl.VarAddressAndSize.VarSource.FactoryName.Replace("'", "''") & "') AND (Type % 2 = 1)"
                    Else
                        FILTROVIEWV = "(FactoryName = '" & ctrl.VarAddressAndSize.VarSource.FactoryName.Replace("'", "''") & "') AND ((Type % 2 = 0))"
                    End If

                    ' Each optional column adds its condition only when it exists, so older
                    ' Channels tables without Validated or Open are still filtered by name and
                    ' type alone.
                    If ControlloEsistenzaField Then
                        FILTROVIEWV = FILTROVIEWV & " AND (Validated=true)"
                    End If
                    If ControlloEsistenzaFieldOpen Then
                        If FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            FILTROVIEWV = FILTROVIEWV & " AND (Open = True)"
                        End If
                    End If
                    ' RowFilter narrows the view, and Sort must name the key column before
                    ' FindRows is called, because FindRows searches on the sort key.
                    FILTROROWV.RowFilter = FILTROVIEWV
                    FILTROROWV.Sort = "FactoryName"
                    L = FILTROROWV.FindRows(New Object() {ctrl.VarAddressAndSize.VarSource.FactoryName})
                    ' The ElfOriented flag is read again from Devices(0) here and passed in
                    ' together with the matched rows and the factory name.
                    RiduciRigheInBaseACase2(L, "FactoryName", ctrl.VarAddressAndSize.VarSource.FactoryName, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented)
                Else
                    ' Str puts a leading space before non-negative numbers, so index 5 gives the
                    ' filter text "TabAdr =  5", which the expression parser still reads as a
                    ' number.
                    FILTROVIEWV = "TabAdr = " & Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)
                    '
                    If ControlloEsistenzaFieldOpen Then
                        If FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                            FILTROVIEWV = FILTROVIEWV & " AND (Open = True)"
                        End If
                    End If
                    FILTROROWV.RowFilter = FILTROVIEWV
                    FILTROROWV.Sort = "TabAdr"
                    L = FILTROROWV.FindRows(New Object() {Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)})
                End If
            End If



            ' The row count picks the outcome. One row copies its fields and compares them with
            ' the Custom* values, giving 0 or 1. No rows gives 2. Several rows copy the first row
            ' but always give 2.
            Select Case L.Length
                Case 1
                    'variabile trovata. Copio le caratteristiche.
                    ctrl.VarAddressAndSize.VarSource.FactoryName = L(0).Item("FactoryName")

                    ' The column names are built from the language index: "VarNameL" +
                    ' Trim$(Str(0)) is "VarNameL0", and index 1 gives "VarNameL1" and "DescL1".
                    ctrl.DtbTitle(0) = L(0).Item("VarNameL" + Trim$(Str(0)))
                    ctrl.DtbDescription(0) = L(0).Item("DescL" + Trim$(Str(0)))
                    ctrl.DtbTitle(1) = L(0).Item("VarNameL" + Trim$(Str(1)))
                    ctrl.DtbDescription(1) = L(0).Item("DescL" + Trim$(Str(1)))

                    'Default nel caso niente sia specificato
                    Dim mia_newconv As New ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
                    ' The converter is handed to GetScalingParameters with the CalibrationScalings
                    ' table and the Channel_ScalingID column name. Whatever it holds afterwards is
                    ' cloned into DtbScaling.
                    Call GetScalingParameters(L(0), FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", mia_newconv)

                    ' newconv non puo essere qui altrimenti rischio problemi di refresh in aggiorna_dba
                    ctrl.DtbScaling = DirectCast(mia_newconv.Clone, ScaleConverter)

                    ' MinGraph and MaxGraph are assigned only when they are not DBNull, so a null
                    ' cell leaves the limit the control already had.
                    If Not IsDBNull(L(0).Item("MinGraph")) Then
                        ctrl.DtbLimMinimum_ING_scaled = Val(L(0).Item("MinGraph"))
                    End If
                    If Not IsDBNull(L(0).Item("MaxGraph")) Then
                        ctrl.DtbLimMaximum_ING_scaled = Val(L(0).Item("MaxGraph"))
                    End If


                    ctrl.DtbAuxiliaryText = Trim(L(0).Item("Unit"))
                    ' A database Type of 1 is stored as 0. For example, Type 1 becomes 0 while
                    ' Type 3 stays 3, and that changes what IsSigned compares below.
                    ctrl.DtbConversionANDType = L(0).Item("Type")

                    'colonna elfvartype
                    If ctrl.DtbConversionANDType = 1 Then ctrl.DtbConversionANDType = 0

                    ' Channels tables without an ELFVarType column give 0 instead of failing on a
                    ' missing column.
                    If ControlloEsistenzaFieldELFVarType Then
                        ctrl.DtbELFVarType = L(0).Item("ELFVarType")
                    Else
                        ctrl.DtbELFVarType = 0
                    End If

                    ctrl.DtbFormat = L(0).Item("Format")

                    ctrl.DtbChannelIndex = L(0).Item("TabAdr")
                    ctrl.DtbNByte = L(0).Item("NByte")

                    ' For ELF-oriented measures the row's NByte becomes the designed size. The
                    ' tipo switch below also sets the custom size for every tipo except 11 and 13.
                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible) = ctrl.DtbNByte

                    ' se sono in DB esterno, ConvType è messo a BIN (indipendentemente da quanto indicato in DB) e il valore default deve essere convertito con questa
                    ' conversione altrimenti durante la scrittura spedisco il valore sbagliato

                    ctrl.DtbDatoDefaultInBinario_positivo = L(0).Item("Default")
                    ' The row's WriteDefaultValueIfDisabled field is read with False as the
                    ' fallback and turned into 0 or 1, so it can be compared as an integer with
                    ' CustomPotSpedDefaultSeDisab.
                    ctrl.DtbPotSpedDefaultSeDisab = MathModule.BoolToInt01(DataSetUtilitiesModule.BoolFieldIfExists(L(0), "WriteDefaultValueIfDisabled", False))

                    Select Case ctrl.tipo
                        ' Tipos 11 and 13 get no size update and no comparison, so a single
                        ' matching row leaves them at 0.
                        Case 11, 13
                        Case 6   ' POTENZIOMETRO
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then ctrl.VarAddressAndSize.VarSource.CustomSize(IsGridVisible) = ctrl.DtbNByte

                            ' The potentiometer counts as differing if any of five things differ:
                            ' the scaling, the unit text (compared trimmed and case-insensitively,
                            ' so " v" equals "V"), the signedness, the default value, or the
                            ' write-default-if-disabled flag.
                            If Not (ctrl.DtbScaling.IsEqual(ctrl.CustomScaling)) Or _
                               Trim(UCase(ctrl.DtbAuxiliaryText)) <> Trim(UCase(ctrl.CustomAuxiliaryText)) Or _
                               IsSigned(ctrl.DtbConversionANDType) <> IsSigned(ctrl.CustomConversionANDType) Or _
                               ctrl.DtbDatoDefaultInBinario_positivo <> ctrl.CustomDatoDefaultInBinario_positivo Or _
                               ctrl.DtbPotSpedDefaultSeDisab <> ctrl.CustomPotSpedDefaultSeDisab Then
                                '   Questo If controlla se ho modificato qualcosa. In particolare, controlla che le variabili DtbScaling
                                '   e CustomScaling siano uguali.
                                ctrl.CondizioneRispettoADatabase = 1
                            End If
                        ' Other tipos compare only the scaling, the unit text and the signedness.
                        ' Differences in the default value or the write flag do not set 1.
                        Case Else
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then ctrl.VarAddressAndSize.VarSource.CustomSize(IsGridVisible) = ctrl.DtbNByte
                            If Not (ctrl.DtbScaling.IsEqual(ctrl.CustomScaling)) Or _
                               Trim(UCase(ctrl.DtbAuxiliaryText)) <> Trim(UCase(ctrl.CustomAuxiliaryText)) Or _
                               IsSigned(ctrl.DtbConversionANDType) <> IsSigned(ctrl.CustomConversionANDType) Then
                                ctrl.CondizioneRispettoADatabase = 1
                            End If
                    End Select




                Case 0

                    ctrl.CondizioneRispettoADatabase = 2

                ' With several rows, the first row's fields are still copied so the control shows
                ' usable data, but the match counts as ambiguous.
                Case Else
                    'variabile trovata. Copio le caratteristiche.
                    ctrl.VarAddressAndSize.VarSource.FactoryName = L(0).Item("FactoryName")

                    ctrl.DtbTitle(0) = L(0).Item("VarNameL" + Trim$(Str(0)))
                    ctrl.DtbDescription(0) = L(0).Item("DescL" + Trim$(Str(0)))
                    ctrl.DtbTitle(1) = L(0).Item("VarNameL" + Trim$(Str(1)))
                    ctrl.DtbDescription(1) = L(0).Item("DescL" + Trim$(Str(1)))

                    'Default nel caso niente sia specificato
                    Dim mia_newconv As New ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
                    Call GetScalingParameters(L(0), FormStates(ActiveWindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", mia_newconv)

                    ctrl.DtbScaling = DirectCast(mia_newconv.Clone, ScaleConverter)



                    If Not IsDBNull(L(0).Item("MinGraph")) Then
                        ctrl.DtbLimMinimum_ING_scaled = Val(L(0).Item("MinGraph"))
                    End If
                    If Not IsDBNull(L(0).Item("MaxGraph")) Then
                        ctrl.DtbLimMaximum_ING_scaled = Val(L(0).Item("MaxGraph"))
                    End If


                    ctrl.DtbAuxiliaryText = Trim(L(0).Item("Unit"))
                    ctrl.DtbConversionANDType = L(0).Item("Type")
                    'colonna elfvartype
                    If ctrl.DtbConversionANDType = 1 Then ctrl.DtbConversionANDType = 0
                    If ControlloEsistenzaFieldELFVarType Then
                        ctrl.DtbELFVarType = L(0).Item("ELFVarType")
                    Else
                        ctrl.DtbELFVarType = 0
                    End If


                    ctrl.DtbFormat = L(0).Item("Format")

                    ctrl.DtbChannelIndex = L(0).Item("TabAdr")
                    ctrl.DtbNByte = L(0).Item("NByte")
                    ' Only in this branch is the address type forced to factory-name addressing
                    ' for ELF-oriented measures.
                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then
                        ctrl.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FloatingIndirizzoFactoryName
                        ctrl.VarAddressAndSize.VarSource.VariableDesignedSize(IsGridVisible) = ctrl.DtbNByte

                    End If
                    ' se sono in DB esterno, ConvType è messo a BIN (indipendentemente da quanto indicato in DB) e il valore default deve essere convertito con questa
                    ' conversione altrimenti durante la scrittura spedisco il valore sbagliato
                    ctrl.DtbDatoDefaultInBinario_positivo = L(0).Item("Default")
                    ctrl.DtbPotSpedDefaultSeDisab = MathModule.BoolToInt01(DataSetUtilitiesModule.BoolFieldIfExists(L(0), "WriteDefaultValueIfDisabled", False))


                    Select Case ctrl.tipo
                        Case 11, 13 'MEMDUMP
                        Case Else
                            ' Here tipo 6 falls into Case Else, so potentiometers also get their
                            ' custom size set from NByte.
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented Then ctrl.VarAddressAndSize.VarSource.CustomSize(IsGridVisible) = ctrl.DtbNByte
                    End Select

                    ' No Custom* comparison runs in this case; several matching rows always give
                    ' 2.
                    ctrl.CondizioneRispettoADatabase = 2

            End Select
        End If

        ' in stato init, se ho trovato un allineamento rispetto del db OK. Metto condizione_rispetto a database a non allineato
        ' Il database non può infatti ristrutturarsi senza contestualmente aggiornare Package+Operator. Di conseguenza
        ' dopo il ristrutturamento della genHC invalido l'allineamento del DB (operazione collaterale alla ristrutturazione genHC)
        If ctrl.AlignToDB And ctrl.CondizioneRispettoADatabase = 2 Then ctrl.AlignToDB = False
    End Sub

    ' per ora setproprietes viene chiamato SOLO ALLA FINE DELLA SETUP DEL SISTEMA ( evento modonavigazione cambiato)
    ' Mi mette nel controllo tutte le proprietà del vettore in cui ho la dll (it) recuperate dalla dll ( qualunque esse siano)
    Public Sub ApplyControlFont(ByVal ctrl As CtrlWinClass)
        ' Set by each Get/Find helper. An element that is not found gets no font change.
        Dim trovato As Boolean
        ' se sonoun controllo principale
        Select Case ctrl.tipo
            ' For measure-style tipos the font goes through the element's own title, value and
            ' auxiliary-text methods rather than direct Font assignment.
            Case 1, 2, 11, 103, 110
                Dim mis As Controllo_tipo_misura = GetMeasureControl(ctrl.MyKeyInCollection, trovato)
                If trovato Then

                    mis.MyTitleFont(ctrl.Fonte)

                    mis.MyValueFont(ctrl.Fonte)

                    mis.MyAuxiliaryTextFont(ctrl.Fonte)
                End If
            Case 13 ' memorydump
                Dim dump As Controllo_tipo_memorydump = GetMemoryDump(ctrl.MyKeyInCollection, trovato)
                If trovato Then
                    ' The font is replaced with a FontCopy only when it is not already equal, so
                    ' repeated calls with the same font do not assign again.
                    If Not dump.MyMemoryDumpTitle.Font.Equals(ctrl.Fonte) Then
                        dump.MyMemoryDumpTitle.Font = FontCopy(ctrl.Fonte)
                    End If

                End If
            Case 6 ' potenziometro
                Dim pot As Controllo_tipo_potenziometro = FindPotentiometer(ctrl.MyKeyInCollection, trovato)
                If trovato Then
                    If Not pot.MyPotTitle.Font.Equals(ctrl.Fonte) Then
                        pot.MyPotTitle.Font = FontCopy(ctrl.Fonte)
                    End If
                    If Not pot.MyPotValue.Font.Equals(ctrl.Fonte) Then
                        pot.MyPotValue.Font = FontCopy(ctrl.Fonte)
                    End If
                    If Not pot.MySideGrid.Font.Equals(ctrl.Fonte) Then
                        pot.MySideGrid.Font = FontCopy(ctrl.Fonte)
                    End If


                End If

            Case 4 ' led
                Dim led As Controllo_tipo_led = GetLedControl(ctrl.MyKeyInCollection, trovato)
                If trovato Then
                    If Not led.MyTitle.Font.Equals(ctrl.Fonte) Then
                        led.MyTitle.Font = FontCopy(ctrl.Fonte)
                    End If
                End If
            ' These tipos, like any tipo that is not listed, get no font change.
            Case 5
            Case 3
            Case 7
            Case 8
            Case 9
            Case 10

            Case 12
        End Select


    End Sub

    ''' <summary>
    ''' Resizes the title and value parts of the control's display element from their current text.
    ''' The found flag from each lookup is not consulted before the element is used.
    ''' </summary>
    Public Sub UpdateControlTexts(ByVal ctrl As CtrlWinClass)
        Dim trovato As Boolean
        Select Case ctrl.tipo
            Case 4, 5
            Case 6 ' potenziometro
                Dim pot As Controllo_tipo_potenziometro = FindPotentiometer(ctrl.MyKeyInCollection, trovato)
                'vedo se controllo trovato una volta sola, nel caso cerco le eventuali misure
                With pot

                    Call ResizeTitleLabel(ctrl, .MyPotTitle)
                End With
                Call ResizePotentiometerValue(ctrl, pot)

            ' Measure tipos resize the title, then the value, and the auxiliary text only when
            ' UMisEn is set.
            Case 2, 11, 103
                Dim mis As Controllo_tipo_misura = GetMeasureControl(ctrl.MyKeyInCollection, trovato)
                'vedo se controllo trovato una volta sola, nel caso cerco le eventuali misure
                With mis

                    Call ResizeTextBox(ctrl, .MyTitle)
                End With
                Call ResizeMeasureValue(ctrl, mis)
                If ctrl.UMisEn Then
                    With mis
                        Call ResizeTextBox(ctrl, .MyAuxiliaryText)
                    End With
                End If
            ' Tipos 1 and 110 resize only their title box.
            Case 1, 110
                Dim mis As Controllo_tipo_misura = GetMeasureControl(ctrl.MyKeyInCollection, trovato)
                'vedo se controllo trovato una volta sola, nel caso cerco le eventuali misure
                With mis
                    Call ResizeTextBox(ctrl, .MyTitle)
                End With

            Case 13 ' memorydump
                Dim dump As Controllo_tipo_memorydump = GetMemoryDump(ctrl.MyKeyInCollection, trovato)
                'vedo se controllo trovato una volta sola, nel caso cerco le eventuali misure
                With dump
                    Call ResizeTitleLabel(ctrl, .MyMemoryDumpTitle)
                End With
            Case 3
            Case 7
            Case 8
            Case 9
            Case 10

            Case 12
        End Select
    End Sub

    ' nuvo codice che tiene cont del rendener per la gestione corretta delle dimensioni
    Private Sub MeasureCleanedText(ByVal ctrl As CtrlWinClass, ByVal testo As String, ByRef larghezza As Integer, ByRef altezza As Integer)

        ' prima  faccio una copia così è  ne posso modificare l'originale
        Dim TestoCandidato As String

        ' The text is cleaned first, so the measured size matches the cleaned string rather than
        ' the raw one; the size comes back through the ByRef arguments.
        TestoCandidato = testo

        TestoCandidato = CalneZa.StringModule.PULISCI_STRINGA(TestoCandidato, False)

        MeasureText(ctrl.Fonte, TestoCandidato, larghezza, altezza)

    End Sub

    ''' <summary>
    ''' Width only grows: a label 80 wide measured at 120 becomes 120, and measured at 60 it stays
    ''' 80. Height is set to the measured value whenever it differs, so it can also shrink.
    ''' </summary>
    Private Sub ResizeTitleLabel(ByVal ctrl As CtrlWinClass, ByRef etichetta As DevComponents.DotNetBar.LabelX)
        Dim testo As String = etichetta.Text

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)

        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)
        If circa > etichetta.Width Then
            etichetta.Width = circa
        End If
        If exact <> etichetta.Height Then etichetta.Height = exact

    End Sub

    Private Sub ResizeLabel(ByVal ctrl As CtrlWinClass, ByRef etichetta As System.Windows.Forms.Label)
        Dim testo As String = etichetta.Text

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)
        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)
        If circa > etichetta.Width Then
            etichetta.Width = circa
        End If
        If exact <> etichetta.Height Then etichetta.Height = exact

    End Sub

    ''' <summary>
    ''' Unlike the label versions, both width and height only grow, so a text box never shrinks when
    ''' its text gets shorter.
    ''' </summary>
    Private Sub ResizeTextBox(ByVal ctrl As CtrlWinClass, ByRef casella As System.Windows.Forms.TextBox)
        Dim testo As String = casella.Text

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)
        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)
        If circa > casella.Width Then
            casella.Width = circa
        End If
        If exact > casella.Height Then
            casella.Height = exact
        End If
    End Sub

    Private Sub ResizeTextBoxX(ByVal ctrl As CtrlWinClass, ByRef casella As DevComponents.DotNetBar.Controls.TextBoxX)
        Dim testo As String = casella.Text

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)
        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)
        If circa > casella.Width Then
            casella.Width = circa
        End If
        If exact > casella.Height Then
            casella.Height = exact
        End If
    End Sub

    ''' <summary>
    ''' The whole measure element, not just its value box, is widened or heightened to fit the value
    ''' text, and it is never shrunk.
    ''' </summary>
    Private Sub ResizeMeasureValue(ByVal ctrl As CtrlWinClass, ByRef misura As Controllo_tipo_misura)
        ' metto spazi per ottenere margine a destra...
        Dim testo As String = misura.MyValueText() + " "

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)


        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)


        If circa > misura.Width Then
            misura.Width = circa
        End If
        If exact > misura.Height Then
            misura.Height = exact
        End If
    End Sub

    ''' <summary>
    ''' Same grow-only rule as ResizeMeasureValue, applied to the potentiometer element from its
    ''' value text.
    ''' </summary>
    Private Sub ResizePotentiometerValue(ByVal ctrl As CtrlWinClass, ByRef potenziometro As Controllo_tipo_potenziometro)
        ' metto spazi per ottenere margine a destra...
        Dim testo As String = potenziometro.MyValueText() + " "

        testo = CalneZa.StringModule.PULISCI_STRINGA(testo, False)

        Dim circa, exact As Integer
        MeasureText(ctrl.Fonte, testo, circa, exact)


        If circa > potenziometro.Width Then
            potenziometro.Width = circa
        End If
        If exact > potenziometro.Height Then
            potenziometro.Height = exact
        End If

    End Sub


    '•••Gestione Parametri Vari in base alla window attivata e modalita'
    Private Sub HandleEmptyControl(ByVal ctrl As CtrlWinClass)
    End Sub

    Private Sub HandleGaugeControl(ByVal ctrl As CtrlWinClass, ByRef gauge As Controllo_tipo_Gauge)
    End Sub
    Private Sub HandleThreeStateControl(ByVal ctrl As CtrlWinClass, ByRef treStati As ECT3StateControl.ThreeState)

    End Sub
    Private Sub HandleMemoryDumpControl(ByVal ctrl As CtrlWinClass, ByRef dump As Controllo_tipo_memorydump)
    End Sub
    Private Sub HandlePotentiometerControl(ByVal ctrl As CtrlWinClass, ByRef potenziometro As Controllo_tipo_potenziometro)
    End Sub
    Private Sub HandleMeasureControl(ByVal ctrl As CtrlWinClass, ByRef misura As Controllo_tipo_misura)
    End Sub

    ''' <summary>
    ''' richiedeAggiornamento is only ever set to True, never reset, so the caller must set it to
    ''' False beforehand.
    ''' </summary>
    Public Sub UpdateAddressTitle(ByRef ctrl As CtrlWinClass, ByVal verificaIndirizzo As Boolean, ByRef richiedeAggiornamento As Boolean)
        ' Only an empty measure name stops here; "*" goes on, unlike in LoadChannelFromDatabase.
        If Trim(ctrl.DbMisCompleto_get()) = "" Then Exit Sub
        Select Case ctrl.tipo
            Case 11, 13
                ' Read as (Not verificaIndirizzo) Or (address not OK And source readable). With
                ' verification off the address is always recalculated; with it on, only an invalid
                ' but readable address is recalculated.
                If Not verificaIndirizzo Or Not ctrl.VarAddressAndSize.AddressIsOk(IsGridVisible) And Not ctrl.VarAddressAndSize.VarSource.Illeggibile() Then
                    ctrl.VarAddressAndSize.RicalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, ctrl.DbMisBasePuro_get(), IsGridVisible)
                    Dim titolo As String
                    ' Each address type gets its own title format, and the control is laid out
                    ' again only when the new title differs from CustomTitle. Address types not
                    ' listed keep their title.
                    Select Case ctrl.VarAddressAndSize.VarSource.Type
                        Case ECTConst.AddressType.StaticIndirizzoTabelleStatiche
                            ' For example, address 4096 with static index 5 gives "0x1000(*5)". An
                            ' absolute address gives "0x1000", and a factory-name address gives
                            ' "0x1000(NAME)".
                            titolo = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue()) & "(*" & Trim(Str(ctrl.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
                            If ctrl.CustomTitle <> titolo Then
                                ctrl.CustomTitle = titolo
                                ' The three text widths are zeroed before LayoutDisplayControl is
                                ' called with the new title.
                                ctrl.LarghezzaTesto1 = 0
                                ctrl.LarghezzaTesto2 = 0
                                ctrl.LarghezzaTestoV = 0
                                Call LayoutDisplayControl(False, ctrl, -1, False, True, True)
                                ' The caller is told a refresh is needed only when the changed
                                ' control is selected.
                                If ctrl.Selected Then richiedeAggiornamento = True
                            End If
                        Case ECTConst.AddressType.FixedIndirizzoAssoluto
                            Dim titoloAssoluto As String = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue())
                            If ctrl.CustomTitle <> titoloAssoluto Then
                                ctrl.CustomTitle = titoloAssoluto
                                ctrl.LarghezzaTesto1 = 0
                                ctrl.LarghezzaTesto2 = 0
                                ctrl.LarghezzaTestoV = 0
                                Call LayoutDisplayControl(False, ctrl, -1, False, True, True)
                                If ctrl.Selected Then richiedeAggiornamento = True
                            End If
                        Case ECTConst.AddressType.FloatingIndirizzoFactoryName
                            Dim titoloFactory As String = "0x" & Hex(ctrl.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible).ReadOnlyAddressValue()) & "(" & Trim(ctrl.VarAddressAndSize.VarSource.FactoryName) & ")"
                            If ctrl.CustomTitle <> titoloFactory Then
                                ctrl.CustomTitle = titoloFactory
                                ctrl.LarghezzaTesto1 = 0
                                ctrl.LarghezzaTesto2 = 0
                                ctrl.LarghezzaTestoV = 0
                                Call LayoutDisplayControl(False, ctrl, -1, False, True, True)
                                If ctrl.Selected Then richiedeAggiornamento = True
                            End If
                    End Select
                End If
        End Select
    End Sub

End Class
End Namespace
