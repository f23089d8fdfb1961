' Adds ELF symbols picked by the user in a multi-select list dialog as new records of the form's
' current table. CaricaMulti reads four list options from the stored user settings, builds the
' dialog's dataset columns and header captions, shows the dialog modally and writes the options
' back once it closes. Each returned record is then given an object type from the table name, its
' byte sizes and its ELF variable type, and is passed to CaricaRecord. Afterwards the table is
' committed and re-read, the row colour arrays are resized, and the grid is redrawn. The grid
' stays disabled and hidden for the whole insert loop.
Option Strict Off
Option Explicit On
Imports DorroLio.Ottimizzazioni
Imports CalneZa
Imports DorroLio
Imports GallaNor.FileFolderModule

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    ''' <summary>
    ''' Receives CaricaRecord's return value for each inserted symbol. Every call overwrites it, so
    ''' after CaricaMulti it holds only the last call's value.
    ''' </summary>
    Dim nrOfRowsToReset As Integer
    ''' <summary>
    ''' Tx and CBR: the rows' colour states (PreviousErrorArrayRowColored, …PrevState), re-sized to the table's row count after each bulk insert.
    ''' </summary>
    Dim Tx() As Byte
    Dim CBR() As Byte

    ''' <summary>
    ''' Lets the user pick several ELF symbols and adds one record per symbol to CurrentTable.
    ''' Each record's type and size are derived from the table name and the symbol.
    ''' </summary>
    Public Sub CaricaMulti()
        Dim erroreCritico As Integer
        Dim stringaSelezioneRecord = ""
        ' The selection dialog. It is disposed on both branches at the end, and only after its
        ' records have been read.
        Dim lista As New FrmListaOggettiELF
        Dim completearrays As Boolean
        Dim showstaticvariables As Boolean
        Dim ShowAllExistingItems As Boolean
        Dim ShowStructuredVariablesasArrays As Boolean


        ' Only a stored value that Val reads as 1 turns an option on. Anything else leaves it off,
        ' including non-numeric text, which Val reads as 0.
        completearrays = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                                          "ELFObjectList", "CompleteArrays", 0)) = 1)
        ShowAllExistingItems = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                           "ELFObjectList", "ShowAllExistingItems", 0)) = 1)
        showstaticvariables = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                          "ELFObjectList", "StaticVariables", 0)) = 1)
        ShowStructuredVariablesasArrays = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                           "ELFObjectList", "StructuredVariables", 0)) = 1)

        ' Structured variables are offered only when CheckDev succeeds. Otherwise the option is
        ' forced off whatever was stored, and the dialog starts with that forced value.
        If Not CheckDev() Then ShowStructuredVariablesasArrays = False

        ' Captions are loaded into the dialog first, so the title set next replaces whatever the
        ' language load put there.
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, lista, "frmListaOggettiELF", True)
        lista.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SYMBOLS_COLLECTION", Nothing)
        lista.My_ShowAllExistingItems = ShowAllExistingItems
        lista.My_CompleteArrays = completearrays
        lista.My_ShowStaticVariables = showstaticvariables
        lista.My_ShowStructuredVariablesAsArrays = ShowStructuredVariablesasArrays

        lista.My_MultiSelectFlag = True
        lista.ELFSC2File = CurrentTable
        lista.MinVarAddress = SelectedTableStartAddress
        lista.MaxVarAddress = SelectedTableEndAddress
        ' RecordsCount and Record start empty. After the dialog closes, a non-Nothing Record is
        ' what tells CaricaMulti that symbols were chosen.
        lista.My_RecordsCount = 0
        lista.My_Record = Nothing
        ' The columns below are all added to table 0, so one is created when the dataset has none.
        If lista.My_Dataset.Tables.Count = 0 Then lista.My_Dataset.Tables.Add("Tabella" & "0")
        lista.My_Rowfilter = ""

        ' These fourteen columns include every field the insert loop reads back from each chosen
        ' record: Size, NByteSingleValue, ELFVarType, FullName and Address.
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("_isUsed", TyDataColumn.BooleanType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Index", TyDataColumn.IntType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Livello", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Static", TyDataColumn.BooleanType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Module", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Function", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Name", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Address", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Size", TyDataColumn.IntType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("NByteSingleValue", TyDataColumn.IntType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("ELFVarType", TyDataColumn.ByteType, 0)) 'può essere none unknown char int
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("First", TyDataColumn.BooleanType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("FullName", TyDataColumn.StringType))
        lista.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("StructuredVariables", TyDataColumn.BooleanType))

        lista.My_ColumnNameToSort = "Address"
        ' ReDim (8, 1) gives nine rows of two entries each. Index 0 holds the dataset column name
        ' and index 1 its header text. Index, NByteSingleValue, First and FullName have no entry
        ' here.
        ReDim lista.My_ElfColumnsToShow(8, 1)
        lista.My_ElfColumnsToShow(0, 0) = "_isUsed"
        lista.My_ElfColumnsToShow(0, 1) = GetLangItem("frmELFSymbolsCheck", "TXT112", Nothing)

        lista.My_ElfColumnsToShow(1, 0) = "Livello"
        ' Livello gets a literal dash as its header rather than a language item.
        lista.My_ElfColumnsToShow(1, 1) = "-"

        lista.My_ElfColumnsToShow(2, 0) = "Static"
        lista.My_ElfColumnsToShow(2, 1) = GetLangItem("frmELFSymbolsCheck", "TXT107", Nothing)

        lista.My_ElfColumnsToShow(3, 0) = "Module"
        lista.My_ElfColumnsToShow(3, 1) = GetLangItem("frmELFSymbolsCheck", "TXT110", Nothing)

        lista.My_ElfColumnsToShow(4, 0) = "Function"
        lista.My_ElfColumnsToShow(4, 1) = GetLangItem("frmELFSymbolsCheck", "TXT111", Nothing)

        lista.My_ElfColumnsToShow(5, 0) = "Name"
        lista.My_ElfColumnsToShow(5, 1) = GetLangItem("frmELFSymbolsCheck", "TXT100", Nothing)

        lista.My_ElfColumnsToShow(6, 0) = "Address"
        lista.My_ElfColumnsToShow(6, 1) = GetLangItem("frmELFSymbolsCheck", "TXT101", Nothing)

        lista.My_ElfColumnsToShow(7, 0) = "Size"
        lista.My_ElfColumnsToShow(7, 1) = GetLangItem("frmELFSymbolsCheck", "TXT102", Nothing)

        lista.My_ElfColumnsToShow(8, 0) = "StructuredVariables"
        lista.My_ElfColumnsToShow(8, 1) = GetLangItem("frmELFSymbolsCheck", "TXT113", Nothing)

        ' The wait cursor covers only loading the ELF values and applying the four option setters.
        ' It is reset before the dialog opens.
        Cursor.Current = Cursors.WaitCursor

        lista.CaricaValoriElfici()

        lista.SetAllValues()
        lista.SetShowAllExistingItems()
        lista.SetStaticVariables()
        lista.SetStructuredVariablesAsArrays()

        Cursor.Current = Cursors.Default

        ' Message display is switched with SharedVars.extern_DialogIsActive only while the modal list is open. The
        ' previous value is restored afterwards.
        Dim b1 As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True

        ' The form is hidden while the modal list is open and becomes visible again once
        ' ShowDialog returns.
        Me.Visible = False

        lista.ShowDialog(SharedVars.CurrentForm)

        Me.Visible = True

        SharedVars.extern_DialogIsActive = b1

        ' The four options are saved from the dialog's properties as 1 or 0 via BoolToInt01, so
        ' changes the user made inside the dialog persist for the next call.
        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                                          "ELFObjectList", "ShowAllExistingItems", CStr(BoolToInt01(lista.My_ShowAllExistingItems)), 0, False)

        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                          "ELFObjectList", "CompleteArrays", CStr(BoolToInt01(lista.My_CompleteArrays)), 0, False)

        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                          "ELFObjectList", "StaticVariables", CStr(BoolToInt01(lista.My_ShowStaticVariables)), 0, False)

        SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
       SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                  "ELFObjectList", "StructuredVariables", CStr(BoolToInt01(lista.My_ShowStructuredVariablesAsArrays)), 0, False)

        ' Reading the options back means completearrays, which the loop below uses, now holds the
        ' value saved from the dialog rather than the one loaded before it opened.
        completearrays = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                                          "ELFObjectList", "CompleteArrays", 0)) = 1)
        ShowAllExistingItems = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                           "ELFObjectList", "ShowAllExistingItems", 0)) = 1)
        showstaticvariables = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
               SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                                          "ELFObjectList", "StaticVariables", 0)) = 1)
        ShowStructuredVariablesasArrays = (Val(SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
SharedVars.MyAlterParameter, SharedVars.extern_UserName,
                           "ELFObjectList", "StructuredVariables", 0)) = 1)

        Dim Risposta As Boolean

        ' A Nothing Record means no symbols came back from the dialog. In that case the else
        ' branch only disposes the dialog.
        If lista.My_Record IsNot Nothing Then
            CalneZa.MessageModule.WriteLog("aggiunta N - inizio", True)


            Cursor.Current = Cursors.WaitCursor

            ' The grid is disabled and hidden while rows are added. It is re-enabled only after
            ' the table is re-read and the colour arrays are resized.
            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False

            ' Records are walked from the last index down to 0, so CaricaRecord receives them in
            ' the reverse of the dialog's order.
            For i = lista.My_RecordsCount - 1 To 0 Step -1
                Dim StructureTypeSize As Integer
                ' Size is the symbol's total byte size. It picks the char or int variant for axes,
                ' curves and maps, and may later be replaced by the element size.
                StructureTypeSize = lista.My_Record(i)("Size")

                Dim nome As String = lista.My_Record(i)("FullName")

                Dim objectType As Integer
                Dim NomeFValore_dettaglio As String

                Dim StructuredVariables As Boolean

                ' For Channels, a total size that differs from the single-value size while each
                ' value is one byte means a string channel. For example, Size 8 with
                ' NByteSingleValue 1 gives a string, while Size 1 with NByteSingleValue 1 falls to
                ' the ELF type check. VB's And evaluates both comparisons.
                If CurrentTable.TableName = "Channels" Then

                    ' SE PER CASO LA VARIABILE HA UNA DIMENSIONE DI PIU' DI 1 BYTE


                    If CInt(lista.My_Record(i)("Size")) <> CInt(lista.My_Record(i)("NByteSingleValue")) And CInt(lista.My_Record(i)("NByteSingleValue")) = 1 Then
                        objectType = DirectCast(PURTypes.Channel_String_variable, Integer)
                    Else

                        ' FLOAT alone maps to the big-endian float type. UNDEFINED, UNSIGNED and
                        ' every other ELF type get the continuous type.
                        Select Case CByte(lista.My_Record(i)("ELFVarType"))

                            Case TALDARIO.ELF.Sections.Dwarf_analyzer.ELFVarTypeS.UNDEFINED, TALDARIO.ELF.Sections.Dwarf_analyzer.ELFVarTypeS.UNSIGNED
                                objectType = DirectCast(PURTypes.unknownContinuousPUR, Integer)

                            Case TALDARIO.ELF.Sections.Dwarf_analyzer.ELFVarTypeS.FLOAT
                                objectType = DirectCast(PURTypes.FloatBigEndian_integerSingleValue, Integer)

                            Case Else
                                objectType = DirectCast(PURTypes.unknownContinuousPUR, Integer)
                        End Select

                    End If

                Else

                    ' For calibration tables the table name decides. For axes, curves and maps,
                    ' Size also matters: exactly 2 bytes picks the char or single-byte variant and
                    ' any other size the int variant. For example, Size 4 in CalibrationCurves
                    ' gives EctSingleByte2DTableCurveInt.
                    Select Case CurrentTable.TableName
                        Case "CalibrationValues"
                            objectType = DirectCast(PURTypes.unknown_STATIC_STRUCTURE_PUR, Integer)

                        Case "CalibrationSharedAxes"
                            If StructureTypeSize = 2 Then
                                objectType = DirectCast(PURTypes.SharedAxisTypeChar, Integer)
                            Else
                                objectType = DirectCast(PURTypes.SharedAxisTypeInt, Integer)
                            End If
                        Case "CalibrationCurves"
                            If StructureTypeSize = 2 Then
                                objectType = DirectCast(PURTypes.EctSingleByte2DTableCurve, Integer)
                            Else
                                objectType = DirectCast(PURTypes.EctSingleByte2DTableCurveInt, Integer)
                            End If
                        Case "CalibrationMaps"
                            If StructureTypeSize = 2 Then
                                objectType = DirectCast(PURTypes.EctSingleByte3DTableMap, Integer)
                            Else
                                objectType = DirectCast(PURTypes.EctSingleByte3DTableMapInt, Integer)
                            End If
                        ' Cuboids and any unlisted table name fall back to the form's
                        ' myObjectType.
                        Case "CalibrationCuboids"
                            objectType = myObjectType
                        Case Else
                            objectType = myObjectType
                    End Select
                End If
                ' A full name that ends in a closing bracket after trimming, such as buf[3], marks
                ' the symbol as structured.
                StructuredVariables = (CStr(lista.My_Record(i)("FullName")).Trim.EndsWith("]"))
                Dim originalelementsize As Integer
                ' originalelementsize starts as the record's Size and changes only when Naviga2
                ' resolves a structured symbol.
                originalelementsize = StructureTypeSize

                Dim IsStructureVariable As Boolean
                If StructuredVariables Then
                    Dim nirvsvsear As Integer = -1

                    Dim IsSingleConstant = False
                    Dim pippo = False

                    Dim altraStringa = ""
                    Dim astring = ""
                    Dim nrv As New ElfClass.ELFChildType
                    nrv.NewName = ""
                    Dim includepuntatore = True
                    ' Naviga2's level limit and pointer option depend on the table. Channels use 8
                    ' levels and CalibrationValues 4, both without pointers; every other table
                    ' uses 2 levels with pointers included.
                    Dim MaxListLevel As Integer = 2

                    Select Case CurrentTable.TableName
                        Case "Channels"
                            MaxListLevel = 8
                            includepuntatore = False
                        Case "CalibrationValues"
                            MaxListLevel = 4
                            includepuntatore = False
                        Case Else
                    End Select

                    ' Naviga2 fills nrv for the symbol's full name, using the level limit and
                    ' pointer option chosen above.
                    ElfClassObject.Naviga2(nome, includepuntatore, MaxListLevel, nirvsvsear, astring, nrv)

                    If nrv.NewName <> "" Then
                        ' The element size becomes byteSize times ArrayElementsCount; for example,
                        ' 2-byte elements with a count of 10 give 20. If NewName is still blank
                        ' after Naviga2, the record's Size is kept.
                        originalelementsize = nrv.Originale.DaDll.byteSize * nrv.ArrayElementsCount
                    End If

                End If

                ' The element size replaces Size only for structured symbols while completearrays
                ' is off, and only in the axis, curve, map, cuboid or types tables. Only those
                ' records are flagged IsStructureVariable. CalibrationValues, Channels and any
                ' other table keep Size and leave the flag off.
                If StructuredVariables And (Not completearrays) Then
                    Select Case CurrentTable.TableName

                        Case "CalibrationValues", "Channels"
                            IsStructureVariable = False
                        Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationTypes"
                            StructureTypeSize = originalelementsize
                            IsStructureVariable = True
                        Case Else
                            IsStructureVariable = False
                    End Select
                Else
                    IsStructureVariable = False
                End If


                ' CaricaRecord gets the full name for several name arguments, along with the
                ' record's address, NByteSingleValue, the chosen size and object type, the ELF
                ' type, and both structure flags computed above. Its result is kept in
                ' nrOfRowsToReset.
                nrOfRowsToReset = CaricaRecord(CurrentTable,
                                               lista.My_Record(i)("FullName"),
                                                                            lista.My_Record(i)("Address"),
                                                                            lista.My_Record(i)("FullName"),
                                                                            lista.My_Record(i)("FullName"), "",
                                                                            lista.My_Record(i)("NByteSingleValue"),
                                                                            StructureTypeSize, "", "", objectType,
                                                                            0,
                                        CStr(lista.My_Record(i)("FullName")), 0, 1, False, CByte(lista.My_Record(i)("ELFVarType")), True,
                                                                             "", StructuredVariables, IsStructureVariable, False, False)


            Next i


            ' AcceptChanges commits the inserted rows in the DataTable. SetChangedflag(True) then
            ' flags the edit for the form.
            CurrentTable.AcceptChanges()
            SetChangedflag(True)

            ' The table is re-read after the insert and before the colour arrays are sized to its
            ' new row count.
            Leggo_Dati_DaTabella(True)

            ' ReDim without Preserve discards any earlier colour state. Both arrays get one
            ' default-valued entry per row, indexed 0 to Rows.Count - 1.
            ReDim PreviousErrorArrayRowColored(CurrentTable.Rows.Count - 1)
            ReDim PreviousErrorArrayRowColoredPrevState(CurrentTable.Rows.Count - 1)

            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True

            ' The vertical scroll bar is corrected after the grid is shown again, because its row
            ' count changed while it was hidden.
            CalneZa.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)

            ' Row colours are applied only now, once the colour arrays match the new row count.
            AggiornaColoriRighe()

            ' Selection moves to the last grid row, in the leftmost column currently scrolled into
            ' view.
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            Cursor.Current = Cursors.Default

            ModificaInterfacciaInBaseAPresenzaErrori(erroreCritico)

            ' The dialog is disposed only after every chosen record has been passed to
            ' CaricaRecord.
            lista.Dispose()

            ' The user interface is refreshed from the database as the last step, after the grid
            ' and error state are updated.
            AggiornaUIDaDatabase(False)
            CalneZa.MessageModule.WriteLog("aggiunta N - fine", False)
        Else
            lista.Dispose()

        End If


    End Sub
End Class
End Namespace
