' Writes the layout and control configuration of one workspace window back into its configuration
' database file. The routine opens the file and updates the single-record WinCfgInfo table with
' the window geometry and with settings that depend on the window mode. It then empties the
' per-control table for that mode and rebuilds it with one record per updatable control in
' ApplicationState.CtrlWinList whose windowindex equals Index. Display and strip-chart windows
' write to WinCfg, and calibration windows write to CalibrationItems. Columns that an older file
' lacks are added before any record is written, so older files can still be saved.
Imports Microsoft.VisualBasic.ApplicationServices
Imports DevComponents.DotNetBar

Imports CalneZa
Imports CalneZa.BriraLix
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports TalvaLor, DorroLio
Imports DorroLio.EFIDbModule
Imports MelriZa
Imports AppData
Imports AppConfig
Imports System.IO


Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader

    '-----------------------------------------------
    ' SUB SI OCCUPA DI :
    ' Aggiorna il DB con le info di blocco e dimensione della finestra e con la configurazione dei suoi controlli
    '-----------------------------------------------
    Private Sub SaveWindowDatabase(ByVal Index As Integer, ByVal DBCfg As String, ByVal Default_STD As Boolean, ByRef res As Boolean)

        ' Database handle shared by every step below. It works on one active table at a time, and
        ' it is saved and disposed only inside the branch where the open succeeded.
        Dim Dbt_CONF_BASE As DorroLio.EFITBaseNET

        ' Holds the string derived from the byte table when Default_STD is set, and stays empty
        ' otherwise.
        Dim Nome_file_ini As String = ""

        ' Control type of the record being written. It chooses which columns are filled and how
        ' they are encoded in the Select blocks of the control loop.
        Dim tipocontrollo As Short
        Dim Stocondizione As Boolean = False
        Dim screatablearray As Boolean = False
        ' Relative database path written to the DBName column, or empty for type 1 controls.
        Dim argomento As String
        ' One-based position of "\DEVICE\" inside argomento, where 0 means the text was not found.
        Dim Idx As Integer

        ' A missing file ends the routine at once, with no database touched and res left as the
        ' caller passed it.
        If System.IO.File.Exists(DBCfg) = False Then Exit Sub

        ' For a standard default save, the first 100 bytes returned by BriraLix.cooler are turned
        ' into ASCII text and cleaned by PULISCI_STRINGA. The result goes to ResetDatabasePassword
        ' before the file is opened.
        If Default_STD = True Then
            Dim cooler() As Byte = BriraLix.cooler()
            Nome_file_ini = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(cooler, 0, 100))
            ResetDatabasePassword(DBCfg, Nome_file_ini)
        Else
            Nome_file_ini = ""
        End If

        'Apro il database winconf.tb
        Dbt_CONF_BASE = New EFITBaseNET
        ' Stocondizione and screatablearray are both False when passed to EFIDbOpen. If the open
        ' fails, the whole body is skipped and nothing is saved.
        Stocondizione = False
        If EFIDbOpen(Dbt_CONF_BASE, DBCfg, Stocondizione, "", screatablearray, False) Then

            '************************************* AGGIORNAMENTO FINESTRE

            'Vado al record1
            Dbt_CONF_BASE.EFIDtbSetActiveTable("WinCfgInfo", 0, False)
            ' WinCfgInfo holds one record of window-level settings, so the pointer is placed on
            ' the first record before any field is assigned.
            Dbt_CONF_BASE.EFIDtbTableRecordsMoveFirst()

            'Aggiorno i campi della configurazione della finestra
            If ApplicationState.WindowList(Index).Borders() Then
                ' Geometry is stored only when the window has borders. Each value is scaled by a
                ' MainForm conversion factor before it is written.
                Dbt_CONF_BASE.EFIDtbTableRecordSet("Top") = ApplicationState.WindowList(Index).Top() * MainForm.conversionFactorX
                Dbt_CONF_BASE.EFIDtbTableRecordSet("Left") = ApplicationState.WindowList(Index).Left() * MainForm.conversionFactorY
                Dbt_CONF_BASE.EFIDtbTableRecordSet("Width") = ApplicationState.WindowList(Index).Width() * MainForm.conversionFactorY
                Dbt_CONF_BASE.EFIDtbTableRecordSet("Height") = ApplicationState.WindowList(Index).Height() * MainForm.conversionFactorX
            End If

            ' WinState is reset to "0" and EctDtbVersion is set to "2" on every save, whatever
            ' values the file held before.
            Dbt_CONF_BASE.EFIDtbTableRecordSet("WinState") = CStr(0)
            Dbt_CONF_BASE.EFIDtbTableRecordSet("EctDtbVersion") = CStr(2)

            ' The mode-specific window columns are written only when the column already exists in
            ' the file. They are also written only when the stored value differs from the current
            ' one, and numeric columns are compared through Val.
            Select Case ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MIN, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("StripChartVisible", 0) Then
                        ' StripChartVisible stores the mode value itself, so a MIN window and a
                        ' STRIPCHART window leave different numbers in it.
                        If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartVisible")) <> ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione Then Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartVisible") = CStr(ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione)
                    End If
                    ' Track count, time interval, legend dock mode and smoothing level are kept
                    ' only for strip-chart windows. A MIN window leaves these columns as they
                    ' were.
                    If ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then


                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("StripChartTracks", 0) Then
                            If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartTracks")) <> ApplicationState.DisplayForm(Index).Multiple_Track_Count Then Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartTracks") = CStr(ApplicationState.DisplayForm(Index).Multiple_Track_Count)
                        End If

                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("StripChartInterval", 0) Then
                            If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartInterval")) <> ApplicationState.DisplayForm(Index).ChartSecondInterval Then Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartInterval") = CStr(ApplicationState.DisplayForm(Index).ChartSecondInterval)
                        End If

                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("StripChartLegendDockMode", 0) Then
                            If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartLegendDockMode")) <> ApplicationState.DisplayForm(Index).ChartLegendDockMode Then Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartLegendDockMode") = CStr(ApplicationState.DisplayForm(Index).ChartLegendDockMode)
                        End If

                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("StripChartSmoothingLevel", 0) Then
                            If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartSmoothingLevel")) <> ApplicationState.DisplayForm(Index).SmoothingLevel Then Dbt_CONF_BASE.EFIDtbTableRecordSet("StripChartSmoothingLevel") = CStr(ApplicationState.DisplayForm(Index).SmoothingLevel)
                        End If

                    End If


                ' A calibration window records its device short name, descriptor, list type,
                ' calibration number and category. Device and Descriptor are compared as strings
                ' and the rest as numbers.
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Device", 0) Then
                        If Dbt_CONF_BASE.EFIDtbTableRecordSet("Device") <> ApplicationState.DisplayForm(Index).Base.DeviceShortName_base Then Dbt_CONF_BASE.EFIDtbTableRecordSet("Device") = ApplicationState.DisplayForm(Index).Base.DeviceShortName_base
                    End If

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Descriptor", 0) Then
                        If Dbt_CONF_BASE.EFIDtbTableRecordSet("Descriptor") <> ApplicationState.DisplayForm(Index).Base.Descriptor Then Dbt_CONF_BASE.EFIDtbTableRecordSet("Descriptor") = ApplicationState.DisplayForm(Index).Base.Descriptor
                    End If

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("List", 0) Then
                        If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("List")) <> ApplicationState.DisplayForm(Index).CalibrationListType Then Dbt_CONF_BASE.EFIDtbTableRecordSet("List") = CStr(ApplicationState.DisplayForm(Index).CalibrationListType)
                    End If

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CalibrationNumber", 0) Then
                        ' The calibration number is stored zero-based. For example, a
                        ' Calibration1BasedIndex of 3 compares against Val of the stored value and
                        ' writes "2" when they differ.
                        If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("CalibrationNumber")) <> ApplicationState.DisplayForm(Index).Base.Calibration1BasedIndex - 1 Then Dbt_CONF_BASE.EFIDtbTableRecordSet("CalibrationNumber") = CStr(ApplicationState.DisplayForm(Index).Base.Calibration1BasedIndex - 1)
                    End If

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Category", 0) Then
                        If Val(Dbt_CONF_BASE.EFIDtbTableRecordSet("Category")) <> ApplicationState.DisplayForm(Index).Base.DescriptorCategory Then Dbt_CONF_BASE.EFIDtbTableRecordSet("Category") = CStr(ApplicationState.DisplayForm(Index).Base.DescriptorCategory)
                    End If


                ' Other modes change no mode-specific column in WinCfgInfo.
                Case Else

            End Select

            'Registrazione della modalità "Loggabile" della finestra
            If Dbt_CONF_BASE.EFIDtbTableFieldExists("Loggable", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("Loggable", 1, 0)
            ' VB converts True to -1 through CInt, and Trim removes the leading space that Str
            ' adds. So LogEnable is stored as "-1" or "0", and the same encoding is used for every
            ' boolean column written below.
            If Dbt_CONF_BASE.EFIDtbTableRecordSet("Loggable") <> Trim(Str(CInt(ApplicationState.DisplayForm(Index).LogEnable))) Then
                Dbt_CONF_BASE.EFIDtbTableRecordSet("Loggable") = Trim(Str(CInt(ApplicationState.DisplayForm(Index).LogEnable)))
                ' res is set to False only when the stored Loggable value had to change. Otherwise
                ' res keeps whatever value the caller passed in.
                res = False
            End If

            ' Switches the active table to the per-control table of this window mode. All record
            ' removal, counting and writing below acts on that table.
            Select Case ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione

                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MIN, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    'Apro la tabella delle directory
                    Dbt_CONF_BASE.EFIDtbSetActiveTable("WinCfg", 0, False)

                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    'Apro la tabella delle calibrazioni
                    Dbt_CONF_BASE.EFIDtbSetActiveTable("CalibrationItems", 0, False)

                Case Else


            End Select

            'Svuoto la tabella delle directory
            If Dbt_CONF_BASE.EFIDtbTableRecordsCount > 0 Then Dbt_CONF_BASE.EFIDtbTableRemoveRecord(1, Dbt_CONF_BASE.EFIDtbTableRecordsCount)

            'Prendo il numero di controlli per finestra
            Dim Numero_controlli_per_finestra As Integer = 0
            ' Counts the controls of this window that are flagged CtrlAggiornabile. Both writing
            ' loops below use exactly this filter, so the count equals the number of records they
            ' address.
            For Each Ctrl_win As CtrlWinClass In ApplicationState.CtrlWinList
                ' Example: with three controls on this window and only two flagged
                ' CtrlAggiornabile, the count is 2, and records 1 and 2 are added and filled.
                If Ctrl_win.windowindex = Index Then If Ctrl_win.CtrlAggiornabile Then Numero_controlli_per_finestra = Numero_controlli_per_finestra + 1
            Next

            'Aggiorno il numero di record
            If Numero_controlli_per_finestra > 0 Then Dbt_CONF_BASE.EFIDtbTableAddRecord(Numero_controlli_per_finestra)

            Select Case ApplicationState.DisplayForm(Index).Sottomodalita_comunicazione

                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MIN, DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART


                    'Modifica introdotta il 6 Ottobre 2016
                    'Prevedo che la tabella possa essere vecchia e che sia mancante il campo "SourceVarType"
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("SourceVarType", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("SourceVarType", 2, 0)

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandEnable", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandEnable", 1, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandValue_ON", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandValue_ON", 10, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandValue_OFF", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandValue_OFF", 10, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandImage_Type", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandImage_Type", 2, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandShortCut", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandShortCut", 4, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("CommandSize", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("CommandSize", 4, 0)

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("MinimumSamplingInterval", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("SamplingType", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("SamplingType", 4, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("LedSize", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("LedSize", 4, 0)
                    ' Gauge is added with the same field size code as the command value columns,
                    ' because it receives the string built by SerializeGaugeProperties.
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Gauge", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("Gauge", 10, 0)

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("AlignToDB", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("AlignToDB", 1, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("GraphRightAxisIsVisible", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("GraphRightAxisIsVisible", 1, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("GraphLeftAxisIsVisible", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("GraphLeftAxisIsVisible", 1, 0)

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("GraphAutomaticMinimum", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("GraphAutomaticMinimum", 1, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("GraphAutomaticMaximum", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("GraphAutomaticMaximum", 1, 0)


                    'Scrittura della tabella delle directory
                    Dim Indice_record As Integer = 0
                    ' Writes one record per qualifying control, in the same list order used for
                    ' counting. The record number also drives the progress bar.
                    For Each Ctrl_win As CtrlWinClass In ApplicationState.CtrlWinList
                        If Ctrl_win.windowindex = Index Then
                            If Ctrl_win.CtrlAggiornabile Then

                                ' Indice_record is 1-based and matches the numbering used by
                                ' RemoveRecord and AddRecord.
                                Indice_record = Indice_record + 1
                                MainForm.ProgressWindow.pazienza.Value = Indice_record

                                tipocontrollo = Ctrl_win.tipo

                                ' Moves the output pointer to this control's record before any
                                ' RecordSet assignment, because every following field lands on the
                                ' record the pointer selects.
                                Dbt_CONF_BASE.EFIDtbTableRecordsPointerOut = Indice_record
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("ID") = CStr(Indice_record)

                                ' Type 1 controls have no database source. DbMis_set gets the same
                                ' empty string for all three arguments, DBName is left empty and
                                ' CanAdr is written as "0".
                                If tipocontrollo = 1 Then
                                    Dim DBMIS_get_NODO_str As String = ""
                                    Ctrl_win.DbMis_set(DBMIS_get_NODO_str, DBMIS_get_NODO_str, DBMIS_get_NODO_str)
                                    argomento = ""

                                Else

                                    Dim DBMIS_get As String = Ctrl_win.DbMisBase_get()
                                    ' The path is trimmed and upper-cased before the search, so
                                    ' "\DEVICE\" matches whatever the original casing was.
                                    argomento = ddbforce(UCase(Trim(DBMIS_get)))
                                    Idx = InStr(argomento, "\DEVICE\")
                                    ' The stored path keeps only the part from "\DEVICE\" onward,
                                    ' prefixed with ".". For example, "C:\DATA\DEVICE\X.DB" gives
                                    ' Idx 8, Right keeps 19-8+1 = 12 characters, and the result is
                                    ' ".\DEVICE\X.DB". Paths without "\DEVICE\" are kept whole.
                                    If Idx > 0 Then argomento = "." & Right(argomento, Len(argomento) - Idx + 1)

                                End If
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("DBName") = argomento


                                If tipocontrollo = 1 Then
                                    Dbt_CONF_BASE.EFIDtbTableRecordSet("CanAdr") = CStr(0)
                                Else
                                    ' For controls that have a source, the CAN id is read from the
                                    ' communication object of MainForm.MillH(0). That object is
                                    ' indexed by the control's plain database name.
                                    Dbt_CONF_BASE.EFIDtbTableRecordSet("CanAdr") = CStr(MainForm.MillH(0).ECTCommObj.DevIDVAR(Ctrl_win.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI)
                                End If


                                ' Types 1 and 13 store no alarm ranges. Every other type writes
                                ' each non-empty range string to its column, and adds the column
                                ' first when the file lacks it.
                                Select Case tipocontrollo

                                    Case 1, 13

                                    Case Else
                                        Dim R_A As String = ""
                                        Dim A_V As String = ""
                                        Dim V_V As String = ""
                                        ' GetRangeValuesStrings fills three strings that go to
                                        ' RedAlertRanges, YellowAlertRanges and OkRanges, in that
                                        ' order.
                                        Ctrl_win.GetRangeValuesStrings(R_A, A_V, V_V)

                                        If R_A <> "" Then
                                            If Dbt_CONF_BASE.EFIDtbTableFieldExists("RedAlertRanges", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("RedAlertRanges", 10, 0)
                                            Dbt_CONF_BASE.EFIDtbTableRecordSet("RedAlertRanges") = R_A
                                        End If

                                        If A_V <> "" Then
                                            If Dbt_CONF_BASE.EFIDtbTableFieldExists("YellowAlertRanges", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("YellowAlertRanges", 10, 0)
                                            Dbt_CONF_BASE.EFIDtbTableRecordSet("YellowAlertRanges") = A_V
                                        End If

                                        If V_V <> "" Then
                                            If Dbt_CONF_BASE.EFIDtbTableFieldExists("OkRanges", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("OkRanges", 10, 0)
                                            Dbt_CONF_BASE.EFIDtbTableRecordSet("OkRanges") = V_V
                                        End If


                                End Select

                                ' Types 2, 4, 5, 6, 11 and 13 store the static table index of
                                ' their source variable. All other types store "-1".
                                Select Case tipocontrollo
                                    Case 2, 4, 5, 6, 11, 13
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("TabAdr") = CStr(Ctrl_win.VarAddressAndSize.VarSource.StaticTableIndex)
                                    Case Else
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("TabAdr") = "-1"
                                End Select


                                ' The two GoTo labels form an if/else. Only types 2, 4, 5 and 6
                                ' store the control's own AlignToDB flag, and every other type
                                ' stores "0".
                                Select Case tipocontrollo
                                    Case 2, 4, 5, 6
                                    Case Else
                                        GoTo AANonSiFaCazzi
                                End Select

                                Dbt_CONF_BASE.EFIDtbTableRecordSet("AlignToDB") = Trim(Str(CInt(Ctrl_win.AlignToDB)))

                                GoTo ANCora
AANonSiFaCazzi:
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("AlignToDB") = Trim(Str(0))
ANCora:

                                ' The remaining fields are written only for types 1, 2, 4, 5, 6,
                                ' 11 and 13. A record of any other type keeps just ID, DBName,
                                ' CanAdr, the range columns, TabAdr and AlignToDB.
                                Select Case tipocontrollo

                                    Case 1, 2, 4, 5, 6, 11, 13

                                        Select Case tipocontrollo
                                            Case 1
                                                ' Type 1 writes only an empty DBName here. It then
                                                ' falls through to the common layout fields below,
                                                ' like the other listed types.
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("DBName") = ""
                                            Case 2, 4, 5, 6, 11, 13
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Name") = Ctrl_win.VarAddressAndSize.VarSource.FactoryName
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Desc") = Ctrl_win.CustomDescription
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Unit") = Ctrl_win.DtbAuxiliaryText
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("UnitEn") = CStr(Ctrl_win.UMisEn)
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("BitSequence") = Ctrl_win.BitSequence
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("BitIndex") = Trim(Str(Ctrl_win.BitIndex))
                                                ' The two gain and offset pairs are formatted with
                                                ' "R" through NUM_to_STRINGA_formato, like the other
                                                ' floating values in this block.
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("G1") = NUM_to_STRINGA_formato(Ctrl_win.CustomG1, "R")
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("O1") = NUM_to_STRINGA_formato(Ctrl_win.CustomO1, "R")
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("G2") = NUM_to_STRINGA_formato(Ctrl_win.CustomG2, "R")
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("O2") = NUM_to_STRINGA_formato(Ctrl_win.CustomO2, "R")

                                                ' An empty custom format is stored as "#", so the
                                                ' column is never left blank for these types.
                                                If Ctrl_win.CustomFormat <> "" Then
                                                    Dbt_CONF_BASE.EFIDtbTableRecordSet("Format") = Ctrl_win.CustomFormat
                                                Else
                                                    Dbt_CONF_BASE.EFIDtbTableRecordSet("Format") = "#"
                                                End If

                                                ' LimMax, LimMin, Led and LedSize are filled by
                                                ' type. Type 5 stores engineering limits plus its
                                                ' gauge settings, type 6 stores positive binary
                                                ' limits with SliderID in Led, type 4 stores LED
                                                ' limits with its colour id, and the other types
                                                ' store the custom limits with Led and LedSize set
                                                ' to "0".
                                                Select Case Ctrl_win.tipo

                                                    Case 5
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(Ctrl_win.CustomLimMaximumIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(Ctrl_win.CustomLimMinimumIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("Led") = CStr(0)
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LedSize") = Trim(Str(Ctrl_win.LedOrGaugeSize))
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("Gauge") = SerializeGaugeProperties(Ctrl_win)

                                                        ' These gauge columns are written only when the file
                                                        ' already has them, because no step above adds them.
                                                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("GaugeDivider", 0) Then Dbt_CONF_BASE.EFIDtbTableRecordSet("GaugeDivider") = Trim(Str(Ctrl_win.GaugeRequestedDivider))
                                                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("GaugeDelay", 0) Then Dbt_CONF_BASE.EFIDtbTableRecordSet("GaugeDelay") = NUM_to_STRINGA_formato(Ctrl_win.GaugeDelay, "R")
                                                        If Dbt_CONF_BASE.EFIDtbTableFieldExists("GaugeMajor", 0) Then Dbt_CONF_BASE.EFIDtbTableRecordSet("GaugeMajor") = NUM_to_STRINGA_formato(Ctrl_win.GaugeMajor, "R")

                                                    Case 6
                                                        ' Slider limits are kept as positive binary values
                                                        ' and converted to Double before formatting.
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(CDbl(Ctrl_win.PotLimMaxBinario_positivo), "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(CDbl(Ctrl_win.PotLimMinBinario_positivo), "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("Led") = CStr(Ctrl_win.SliderID)
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LedSize") = Trim(Str(0))

                                                    Case 4
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(Ctrl_win.LedLimMaxIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(Ctrl_win.LedLimMinIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("Led") = CStr(Ctrl_win.LedColorID)
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LedSize") = Trim(Str(Ctrl_win.LedOrGaugeSize))

                                                    Case Else
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(Ctrl_win.CustomLimMaximumIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(Ctrl_win.CustomLimMinimumIng, "R")
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("Led") = CStr(0)
                                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("LedSize") = Trim(Str(0))

                                                End Select

                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("LowerBound") = Trim(Str(CInt(Ctrl_win.LowerBound)))
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("UpperBound") = Trim(Str(CInt(Ctrl_win.UpperBound)))

                                                ' The default value is saved in its positive binary
                                                ' form, converted to Double before the "R"
                                                ' formatting.
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Default") = NUM_to_STRINGA_formato(CDbl(Ctrl_win.CustomDatoDefaultInBinario_positivo), "R")
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("DataType") = CStr(Ctrl_win.CustomConversionANDType)
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("SendDefaultIfDis") = CStr(Ctrl_win.CustomSpedDefaultSeDisab)

                                                'Modifica introdotta il 6 Ottobre 2016
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("SourceVarType") = CStr(Ctrl_win.DtbELFVarType)
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandEnable") = Trim(Str(CInt(Ctrl_win.CommandEnabled)))
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandValue_ON") = Ctrl_win.CommandValue_ON
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandValue_OFF") = Ctrl_win.CommandValue_OFF
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandImage_Type") = CStr(Ctrl_win.CommandImage_Type)
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandShortCut") = CStr(Ctrl_win.CommandShortCutIndex)
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("CommandSize") = Trim(Str(Ctrl_win.CommandSize))

                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_formato(Ctrl_win.MinimumSamplingIntervalInSeconds, "R")
                                                ' SamplingType is written with up to 8 significant
                                                ' decimals and "." as the separator, the same
                                                ' encoding used for it in the calibration table.
                                                Dbt_CONF_BASE.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(Ctrl_win.SamplingType, 8, ".")

                                        End Select

                                        ' Type, tag, position, texts, colours and font are written
                                        ' for every listed type, including type 1.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlType") = CStr(Ctrl_win.tipo)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlTag") = CStr(Ctrl_win.OrdineScritturaPerLogStoreEChart)


                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlPosX") = CStr(Ctrl_win.posx)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlPosY") = CStr(Ctrl_win.posy)


                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlText1") = Ctrl_win.CustomTitle
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlText2") = Ctrl_win.CustomAuxiliaryText
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlBackColor") = CStr(Ctrl_win.CustomValueBackcolor)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlForeColor") = CStr(Ctrl_win.CustomValueForecolor)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontName") = Ctrl_win.Fonte.Name
                                        ' The font size keeps up to 3 significant decimals with
                                        ' "." as the separator. Each font style flag uses the
                                        ' "-1"/"0" boolean encoding.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontSize") = NUM_to_STRINGA_decimali_significativi(Ctrl_win.Fonte.Size, 3, ".")
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontBold") = Trim(Str(CInt(Ctrl_win.Fonte.Bold)))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontItalic") = Trim(Str(CInt(Ctrl_win.Fonte.Italic)))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontStrike") = Trim(Str(CInt(Ctrl_win.Fonte.Strikeout)))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlFontUnderline") = Trim(Str(CInt(Ctrl_win.Fonte.Underline)))

                                        ' The ControlMax column holds the read-only address of the
                                        ' source variable in the active memory area.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlMax") = CStr(Ctrl_win.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.ActiveMemoryArea).ReadOnlyAddressValue())

                                        Dim IDX_cifre As Integer

                                        ' ControlStep is derived from the control type. Types 2,
                                        ' 4, 5 and 6 store 0. Types 11 and 13 store 2 when the
                                        ' conversion type is signed, and otherwise map 0, 512,
                                        ' 768, 1024 and 1280 to 0, 4, 8, 16 and 32. For example,
                                        ' an unsigned 768 stores "8".
                                        Select Case tipocontrollo

                                            Case 2, 4, 5, 6
                                                IDX_cifre = 0
                                            Case 11, 13
                                                If IsSigned(Ctrl_win.CustomConversionANDType) Then
                                                    IDX_cifre = 2
                                                Else
                                                    Select Case Ctrl_win.CustomConversionANDType
                                                        Case 0
                                                            IDX_cifre = 0
                                                        Case 512
                                                            IDX_cifre = 4
                                                        Case 1280
                                                            IDX_cifre = 32
                                                        Case 768
                                                            IDX_cifre = 8
                                                        Case 1024
                                                            IDX_cifre = 16
                                                    End Select
                                                End If
                                        End Select
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlStep") = CStr(IDX_cifre)

                                        ' The ControlWarning column holds
                                        ' EsponenteBase2NByteMemDumpRiga, written with up to 8
                                        ' significant decimals.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlWarning") = NUM_to_STRINGA_decimali_significativi(Ctrl_win.EsponenteBase2NByteMemDumpRiga, 8, ".")
                                        ' ControlMin and ControlAlarm both receive the source
                                        ' variable's custom size in the active memory area.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlMin") = CStr(Ctrl_win.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveMemoryArea))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlAlarm") = CStr(Ctrl_win.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveMemoryArea))

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlGaugeType") = CStr(Ctrl_win.SliderOrientation)

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlPosTxt1") = CStr(Ctrl_win.CustomTitlePosition)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlPosTxt2") = CStr(Ctrl_win.CustomAuxiliaryTextPosition)

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlWidthTxt1") = CStr(Ctrl_win.LarghezzaTesto1)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlWidthTxt2") = CStr(Ctrl_win.LarghezzaTesto2)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlWidthTxtV") = CStr(Ctrl_win.LarghezzaTestoV)

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlNameForeColor") = CStr(Ctrl_win.CustomTitleForeColor)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlNameBackColor") = CStr(Ctrl_win.CustomTitleBackColor)

                                        ' A standard default save also clears the store settings
                                        ' on the in-memory control, not only in the file. The
                                        ' record then shows map number "0", an empty descriptor
                                        ' name and visibility "0".
                                        If Default_STD Then
                                            Ctrl_win.StoreToCalibration1Enable = False
                                            Ctrl_win.StoreDescriptorName = ""
                                            Ctrl_win.StoreMapVisibility = False
                                        End If

                                        ' The store flag is saved as "1" or "0", not in the
                                        ' "-1"/"0" form used by the other boolean columns.
                                        If Ctrl_win.StoreToCalibration1Enable Then
                                            Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlStoreMapNumber") = "1"
                                        Else
                                            Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlStoreMapNumber") = "0"
                                        End If
                                        ' The descriptor name goes through PULISCI_STRINGA before
                                        ' it is stored, the same routine that cleans the string
                                        ' derived from the byte table above.
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlStoreDescriptorName") = PULISCI_STRINGA(Ctrl_win.StoreDescriptorName)
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlStoreMapVisibility") = Trim(Str(CInt(Ctrl_win.StoreMapVisibility)))


                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("ControlGraphColor") = CStr(Ctrl_win.GraphColor)

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("GraphRightAxisIsVisible") = Trim(Str(CInt(Ctrl_win.RightAxisIsVisible)))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("GraphLeftAxisIsVisible") = Trim(Str(CInt(Ctrl_win.LeftAxisIsVisible)))

                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("GraphAutomaticMinimum") = Trim(Str(CInt(Ctrl_win.GraphAutomaticMinimum)))
                                        Dbt_CONF_BASE.EFIDtbTableRecordSet("GraphAutomaticMaximum") = Trim(Str(CInt(Ctrl_win.GraphAutomaticMaximum)))

                                End Select

                            End If
                        End If
                    Next


                ' For calibration windows, Offset, Size and the sampling columns are added when
                ' missing. One CalibrationItems record is then written per qualifying control,
                ' using the same filter and record numbering as the counting pass.
                Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE


                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Offset", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("Offset", 4, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("Size", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("Size", 4, 0)

                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("MinimumSamplingInterval", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("MinimumSamplingInterval", 7, 0)
                    If Dbt_CONF_BASE.EFIDtbTableFieldExists("SamplingType", 0) = False Then Dbt_CONF_BASE.EFIDtbTableAddField("SamplingType", 4, 0)

                    'Scrittura della tabella delle directory
                    Dim Indice_record As Integer = 0
                    For Each i_CtrlWinClass As CtrlWinClass In ApplicationState.CtrlWinList
                        If i_CtrlWinClass.windowindex = Index Then
                            If i_CtrlWinClass.CtrlAggiornabile Then

                                Indice_record = Indice_record + 1
                                MainForm.ProgressWindow.pazienza.Value = Indice_record

                                ' No ID column is written here. Each record is identified by its
                                ' position and by the factory name of the source variable.
                                Dbt_CONF_BASE.EFIDtbTableRecordsPointerOut = Indice_record

                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Name") = i_CtrlWinClass.VarAddressAndSize.VarSource.FactoryName
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Offset") = NUM_to_STRINGA_decimali_significativi(i_CtrlWinClass.VarAddressAndSize.VarSource.CalibrationOffset, 8, ".")
                                ' Size is the designed size of the variable in the active memory
                                ' area, with up to 8 significant decimals.
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("Size") = NUM_to_STRINGA_decimali_significativi(i_CtrlWinClass.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationState.ActiveMemoryArea), 8, ".")

                                Dbt_CONF_BASE.EFIDtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(i_CtrlWinClass.MinimumSamplingIntervalInSeconds, 8, ".")
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(i_CtrlWinClass.SamplingType, 8, ".")

                                Dbt_CONF_BASE.EFIDtbTableRecordSet("GridIsVisible") = Trim(Str(CInt(i_CtrlWinClass.GridIsVisible)))
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("ThreeDChartIsVisible") = Trim(Str(CInt(i_CtrlWinClass.ThreeDChartIsVisible)))
                                ' The 3D view angles are converted to Double and formatted with
                                ' "R". The grid and 3D visibility flags use the "-1"/"0" encoding.
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("ThreeDChartElevation") = NUM_to_STRINGA_formato(CDbl(i_CtrlWinClass.ThreeDChartElevation), "R")
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("ThreeDChartRotation") = NUM_to_STRINGA_formato(CDbl(i_CtrlWinClass.ThreeDChartRotation), "R")

                                ' TwoDChartType is stored as its trimmed number, and the
                                ' single-curve flag as "-1" or "0".
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("TwoDChartType") = Trim(Str(i_CtrlWinClass.TwoDChartType))
                                Dbt_CONF_BASE.EFIDtbTableRecordSet("TwoDChartSingleCurve") = Trim(Str(CInt(i_CtrlWinClass.TwoDChartSingleCurve)))

                            End If
                        End If
                    Next

                ' Other modes write no per-control records, but the save below still runs.
                Case Else


            End Select

            ' Every change above is written to the file only here, and the handle is then
            ' released. Both calls happen only when the open at the top succeeded.
            Dbt_CONF_BASE.EFIDtbSave()
            Dbt_CONF_BASE.Dispose()

        End If

    End Sub

End Module
End Namespace
