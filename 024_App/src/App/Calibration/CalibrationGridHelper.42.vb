' Builds a calibration data XML file from a text template resource and the objects of one loaded
' calibration module, then writes it to disk. ExportCalibrationXml first has
' XdfExport.XdfExporter.WriteXdf write the module to a temporary file and reads that file back
' into a DataSet. It then walks the value, shared-axis, curve and map tables, plus the global
' object array for a type 50 text entry and a type 10 firmware entry, appending one SW-INSTANCE
' block per item to a StringBuilder. A single indentation counter rises and falls around every
' nested element and must return to its start value after each block. Instance names come from the
' field chosen by AppState.CalibrationGlobals.PrimaryKeyField; any empty name cancels the write,
' and every failure is reported through MessageDisplay.MessageService.
Imports TalvaLor.Calibration
Imports CalneZa.StringModule

Namespace App.Calibration
Partial Module CalibrationGridHelper


    ''' <summary>
    ''' Returns True only when the temporary export succeeded, every section was read without an
    ''' exception, no instance ended up with an empty name and the output file was written; on False
    ''' a critical message has already been shown. indice_modulo selects the entry of
    ''' AppState.CalibrationGlobals.Calibrations. breaking is passed to WriteXdf and also turns on
    ''' the leading type 50 instance. LIST_OF_XDF_DATA_TO_BE_INCLUDED is passed to WriteXdf
    ''' unchanged. SystemShortName and instance_tree_short_name are used only in the type 50 text,
    ''' not in the template header.
    ''' </summary>
    Function ExportCalibrationXml(ByVal indice_modulo As Integer,
                             ByVal nome_file As String,
                             ByVal Name As String,
                             ByVal SystemShortName As String,
                             ByVal instance_tree_short_name As String,
                             ByVal FirmwareVersion As Integer,
                             ByVal hashArray() As Byte,
                             ByVal breaking As Boolean,
                             Optional ByVal LIST_OF_XDF_DATA_TO_BE_INCLUDED As List(Of Integer) = Nothing) As Boolean


        ' ok collects the outcome of every stage. It is only ever set to False, never back to
        ' True, so each later stage just tests it.
        Dim ok As Boolean = True
        ' errore keeps the message of the last caught exception for message 230. It stays empty
        ' when WriteXdf itself returns False.
        Dim errore As String = ""
        ' Letto counts instances whose selected name is empty. Each section raises it and carries
        ' on rather than stopping, so the full count can be reported. Any value above zero cancels
        ' the file write and selects message 231 instead of 230.
        Dim Letto As Integer = 0

        ' The template is the cdfxmodel resource. It must contain the placeholders replaced below,
        ' and its {instances} placeholder receives all generated blocks at the very end.
        Dim fileText As String = My.Resources.cdfxmodel


        ' Space runs are replaced from the longest down. If the two-space replacement ran first, a
        ' twelve-space run would already be six tabbi(1) pieces before the longer patterns could
        ' match it. Each two spaces count as one level, so twelve spaces become tabbi(6). A run of
        ' odd length, such as three spaces, is handled by these same patterns piece by piece,
        ' leaving the last single space in place.
        fileText = fileText.Replace("            ", tabbi(6))
        fileText = fileText.Replace("          ", tabbi(5))
        fileText = fileText.Replace("        ", tabbi(4))
        fileText = fileText.Replace("      ", tabbi(3))
        fileText = fileText.Replace("    ", tabbi(2))
        fileText = fileText.Replace("  ", tabbi(1))


        ' The version and product name come from the running assembly's information, the name
        ' passes through PULISCI_STRINGA_PER_XML, and the system short name is a fixed text. The
        ' instance tree, A2L and data file fields are emptied, so the parameters with similar
        ' names never reach the header.
        fileText = fileText.Replace("{creator_version}", My.Application.Info.Version.ToString)
        fileText = fileText.Replace("{creator}", My.Application.Info.ProductName)
        fileText = fileText.Replace("{name}", PULISCI_STRINGA_PER_XML(Name))
        fileText = fileText.Replace("{system_short_name}", "information-not-available")
        fileText = fileText.Replace("{instance_tree_short_name}", "")
        fileText = fileText.Replace("{a2l_file_name}", "")
        fileText = fileText.Replace("{data_file_name}", "")


        ' Each SW-INSTANCE opening tag is written at level 5. Every block below raises the level
        ' for its children and lowers it again before closing, so the counter is back at 5 when
        ' the next block starts. Any edit that adds an increment must add the matching decrement.
        Dim LIVELLO_INDENTATURA As Integer = 5


        ' Collects all instance blocks in output order: the type 50 text entry, then values,
        ' shared axes, curves, maps and finally the firmware entry. Shared axes therefore come
        ' before the curves and maps that may refer to them through SW-INSTANCE-REF.
        Dim Strings_sb As New System.Text.StringBuilder



        ' GetTempFileName creates an empty file with a unique name. The file is deleted further
        ' down whether or not WriteXdf succeeds.
        Dim dove_scrivere_xdf As String = System.IO.Path.GetTempFileName

        ' WriteXdf fills the temporary file with the module's data; the literal flags and the -1
        ' are passed through as they stand. A False result skips all parsing and leaves ok False
        ' with an empty error text.
        If XdfExport.XdfExporter.WriteXdf(indice_modulo, dove_scrivere_xdf, "", True, False, False, True, True, True, True, False, Nothing, -1, LIST_OF_XDF_DATA_TO_BE_INCLUDED, True, breaking) Then

            Try


                ' ReadSchema makes ReadXml take the tables and columns from the schema written in
                ' the file. The code below needs CalibrationValues, CalibrationSharedAxes,
                ' CalibrationCurves, CalibrationMaps, CalibrationArrayDataRow and
                ' CalibrationArrayTopRow. An absent table or column raises an exception, and the
                ' Catch below turns it into ok = False.
                Dim ds As New System.Data.DataSet
                ds.ReadXml(dove_scrivere_xdf, System.Data.XmlReadMode.ReadSchema)

                If breaking Then
                    ' Only the first object of type 50 in the object array gets a block. The loop
                    ' starts at index 1, so entry 0 is never examined, and Exit For ends the
                    ' search after the first match.
                    For Kq = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(Kq).tipo = 50 Then

                            Dim nome_file_factory As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(Kq).FactoryName
                            ' The display name comes from DisplayIdentifierOggetto at index
                            ' LanguageId + 1. The factory name is used as stored, while the
                            ' display name and the ASAP name are trimmed.
                            Dim nome_file_var As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(Kq).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1).Trim
                            Dim nome_file_ASAP As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(Kq).ASAPName.Trim

                            Dim nome_usato As String = ""
                            ' The same three-way choice of instance name appears in every section.
                            ' If PrimaryKeyField holds none of the three values, nome_usato stays
                            ' empty and the instance is counted in Letto.
                            Select Case AppState.CalibrationGlobals.PrimaryKeyField
                                Case KeyFieldEnum.FactoryName
                                    nome_usato = nome_file_factory
                                Case KeyFieldEnum.Name
                                    nome_usato = nome_file_var
                                Case KeyFieldEnum.ASAPName
                                    nome_usato = nome_file_ASAP
                            End Select

                            If nome_usato = "" Then
                                Letto += 1
                            End If

                            ' Name_registro starts as Name and is replaced only when the size
                            ' check below passes.
                            Dim Name_registro As String = Name
                            ' n is the type 50 size returned by GetType50ObjectSize; the suffix is
                            ' added only when n exceeds Name's length by at least 17. Example: n =
                            ' 40, Name "ABC" and suffix "SYS TREE" (8 characters). Since 40 - 17 =
                            ' 23 is not below 3, Name is padded to 40 - 8 = 32 characters and the
                            ' suffix brings the text to 40. PadRight never shortens a string, so a
                            ' long suffix can push the total past n.
                            Dim n As Integer = GetType50ObjectSize(indice_modulo, 0)
                            If Not (n - 17 < Name.Length) Then

                                Dim xxx As String = SystemShortName.Trim & " " & instance_tree_short_name.Trim
                                Name_registro = Name.PadRight(n - Len(xxx)) & xxx
                            End If


                            ' The text instance has ASCII category and an empty unit. Its value is
                            ' the padded name built above, not a row of the DataSet.
                            Strings_sb.Append(Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            ' Every SHORT-NAME in this method passes through
                            ' PULISCI_STRINGA_PER_XML before being placed between the tags.
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>ASCII</CATEGORY>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve""></UNIT-DISPLAY-NAME>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                            Dim stringa_finale As String = ""
                            ' Every character, padding spaces included, is written as a numeric
                            ' character reference, so nothing in Name needs escaping. For example,
                            ' "Ab " becomes "&#65;&#98;&#32;", each reference the Unicode code point.
                            For i = 0 To Name_registro.Length - 1
                                stringa_finale += "&#" & AscW(Name_registro.Substring(i, 1)).ToString.Trim & ";"
                            Next
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<VT xml:space="" preserve"">" & stringa_finale & "</VT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)

                            ' History is taken from historys at the same index as the object in
                            ' OGGETTI_ARRAY; when historys is shorter, the block is written
                            ' without history. GetXMLString receives the current indentation
                            ' string.
                            If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > Kq Then
                                Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(Kq).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                            End If

                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)

                            Exit For
                        End If
                    Next
                End If

                ' One SW-INSTANCE is written per row of CalibrationValues. FactoryName is kept
                ' untrimmed and must match an object's FactoryName exactly below. VarName and
                ' ASAPName are trimmed before they can serve as names.
                For var = 0 To ds.Tables("CalibrationValues").Rows.Count - 1

                    Dim dr As System.Data.DataRow = ds.Tables("CalibrationValues").Rows(var)

                    Dim nome_file_factory As String = Convert.ToString(dr("FactoryName"))
                    Dim nome_file_var As String = Convert.ToString(dr("VarName")).Trim
                    Dim nome_file_ASAP As String = Convert.ToString(dr("ASAPName")).Trim

                    Dim nome_usato As String = ""
                    Select Case AppState.CalibrationGlobals.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            nome_usato = nome_file_factory
                        Case KeyFieldEnum.Name
                            nome_usato = nome_file_var
                        Case KeyFieldEnum.ASAPName
                            nome_usato = nome_file_ASAP
                    End Select
                    ' An empty name does not skip the row: the block is still built with an empty
                    ' SHORT-NAME, and only the count decides the outcome later.
                    If nome_usato = "" Then
                        Letto += 1
                    End If

                    ' tipo_variabile and the index keep 0 and -1 when no object from index 1 on
                    ' has the same FactoryName. The row is still written, as a VALUE with no
                    ' history.
                    Dim tipo_variabile As Integer = 0
                    Dim indice_all_interno_matrice_generale As Integer = -1

                    For kq = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).FactoryName = nome_file_factory Then


                            tipo_variabile = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).tipo
                            indice_all_interno_matrice_generale = kq

                            Exit For
                        End If
                    Next


                    Strings_sb.Append(Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)
                    ' Type 6 rows become ASCII instances whose text goes into VT through
                    ' PULISCI_STRINGA_PER_XML. Any other type, or no matching object, yields a
                    ' VALUE whose Var_Value text is copied into V as it stands.
                    If tipo_variabile = 6 Then
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>ASCII</CATEGORY>" & Environment.NewLine)
                    Else
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>VALUE</CATEGORY>" & Environment.NewLine)
                    End If


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    ' The unit comes from Var_Unit and is cleaned with PULISCI_STRINGA_PER_XML,
                    ' like every unit written in this method.
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    If tipo_variabile = 6 Then
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<VT xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("Var_Value"))) & "</VT>" & Environment.NewLine)
                    Else
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & Convert.ToString(dr("Var_Value")) & "</V>" & Environment.NewLine)
                    End If
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)

                    ' The history lookup needs both a matching object and a historys array long
                    ' enough to hold its index. If either condition fails, the history is left
                    ' out.
                    If indice_all_interno_matrice_generale > -1 Then
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > indice_all_interno_matrice_generale Then
                            Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(indice_all_interno_matrice_generale).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                        End If
                    End If

                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)

                Next

                'ora le assi condivise
                For asse = 0 To ds.Tables("CalibrationSharedAxes").Rows.Count - 1

                    ' Shared axes become COM_AXIS instances. Their unit comes from
                    ' BreakPoint1_Unit and SW-ARRAYSIZE from BreakPoint1_Count, trimmed. The axis
                    ' points are not stored on this row; they are looked up in
                    ' CalibrationArrayDataRow.
                    Dim dr As System.Data.DataRow = ds.Tables("CalibrationSharedAxes").Rows(asse)

                    Dim nome_file_factory As String = Convert.ToString(dr("FactoryName"))
                    Dim nome_file_var As String = Convert.ToString(dr("VarName")).Trim
                    Dim nome_file_ASAP As String = Convert.ToString(dr("ASAPName")).Trim

                    Dim nome_usato As String = ""
                    Select Case AppState.CalibrationGlobals.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            nome_usato = nome_file_factory
                        Case KeyFieldEnum.Name
                            nome_usato = nome_file_var
                        Case KeyFieldEnum.ASAPName
                            nome_usato = nome_file_ASAP
                    End Select
                    If nome_usato = "" Then
                        Letto += 1
                    End If

                    ' Only the object index is needed here, for the history. The category is
                    ' fixed, so the object's type is not read.
                    Dim indice_all_interno_matrice_generale As Integer = -1

                    For kq = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).FactoryName = nome_file_factory Then


                            indice_all_interno_matrice_generale = kq

                            Exit For
                        End If
                    Next


                    ' Shared axis instances use the same nesting as values, with an extra
                    ' SW-ARRAYSIZE element between the unit and the values.
                    Strings_sb.Append(Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-ARRAYSIZE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & Convert.ToString(dr("BreakPoint1_Count")).Trim & "</V>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-ARRAYSIZE>" & Environment.NewLine)


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)

                    ' Select finds the array rows with this ArrayIndex, and only the first one is
                    ' used. With no match, drArray(0) throws and the whole export ends in the
                    ' Catch. The Values text is split on ";" and each piece is trimmed into its
                    ' own V. For example, "1.0; 2.5;3" yields three V elements (1.0, 2.5 and 3), a
                    ' trailing ";" adds an empty V, and an empty text yields a single empty V.
                    Dim drArray() As System.Data.DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")))
                    Dim colonne() As String = Split(Convert.ToString(drArray(0)("Values")), ";")

                    LIVELLO_INDENTATURA += 1
                    For c = 0 To colonne.Length - 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & colonne(c).Trim & "</V>" & Environment.NewLine)
                    Next
                    LIVELLO_INDENTATURA -= 1


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)

                    If indice_all_interno_matrice_generale > -1 Then
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > indice_all_interno_matrice_generale Then
                            Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(indice_all_interno_matrice_generale).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                        End If
                    End If

                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)

                Next


                ' One instance is written per curve row. Its category is CURVE unless the matching
                ' object sets BpVirtuali.
                For curva = 0 To ds.Tables("CalibrationCurves").Rows.Count - 1

                    Dim dr As System.Data.DataRow = ds.Tables("CalibrationCurves").Rows(curva)

                    Dim nome_file_factory As String = Convert.ToString(dr("FactoryName"))
                    Dim nome_file_var As String = Convert.ToString(dr("VarName")).Trim
                    Dim nome_file_ASAP As String = Convert.ToString(dr("ASAPName")).Trim

                    Dim nome_usato As String = ""
                    Select Case AppState.CalibrationGlobals.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            nome_usato = nome_file_factory
                        Case KeyFieldEnum.Name
                            nome_usato = nome_file_var
                        Case KeyFieldEnum.ASAPName
                            nome_usato = nome_file_ASAP
                    End Select
                    If nome_usato = "" Then
                        Letto += 1
                    End If

                    ' Unlike the values section, tipo_variabile here holds the category text
                    ' itself. It stays CURVE when no object matches.
                    Dim tipo_variabile As String = "CURVE"
                    Dim indice_all_interno_matrice_generale As Integer = -1

                    For kq = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).FactoryName = nome_file_factory Then


                            ' When the matching object has BpVirtuali set, the curve is written as
                            ' VAL_BLK and the axis section below is skipped entirely.
                            If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).BpVirtuali Then
                                tipo_variabile = "VAL_BLK"
                            End If
                            indice_all_interno_matrice_generale = kq

                            Exit For
                        End If
                    Next


                    Strings_sb.Append(Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>" & tipo_variabile & "</CATEGORY>" & Environment.NewLine)

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)

                    ' The size is the BreakPoint1_Count text from the row, trimmed. It is not
                    ' counted from the values written below.
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-ARRAYSIZE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & Convert.ToString(dr("BreakPoint1_Count")).Trim & "</V>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-ARRAYSIZE>" & Environment.NewLine)


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)

                    ' As for shared axes, only the first array row with this ArrayIndex supplies
                    ' the curve values, split on ";" and trimmed one by one.
                    Dim drArray() As System.Data.DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")))
                    Dim colonne() As String = Split(Convert.ToString(drArray(0)("Values")), ";")

                    LIVELLO_INDENTATURA += 1
                    For c = 0 To colonne.Length - 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & colonne(c).Trim & "</V>" & Environment.NewLine)
                    Next
                    LIVELLO_INDENTATURA -= 1


                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)

                    ' VAL_BLK gets no axis. An empty BreakPoint1_FactoryName means the curve has
                    ' its own axis, written as STD_AXIS with points from CalibrationArrayTopRow.
                    ' Otherwise a COM_AXIS refers to the shared axis by that factory name.
                    If Not tipo_variabile = "VAL_BLK" Then
                        If Convert.ToString(dr("BreakPoint1_FactoryName")) = "" Then

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONTS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                            ' The top row with the same ArrayIndex holds the axis points, split
                            ' and trimmed like the values. A missing row throws into the Catch.
                            Dim drArray2() As System.Data.DataRow = ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")))
                            Dim valori() As String = Split(Convert.ToString(drArray2(0)("Values")), ";")

                            LIVELLO_INDENTATURA += 1
                            For c = 0 To valori.Length - 1
                                Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & valori(c).Trim & "</V>" & Environment.NewLine)
                            Next
                            LIVELLO_INDENTATURA -= 1


                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)

                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONTS>" & Environment.NewLine)

                        Else


                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONTS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)

                            ' The reference text is the BreakPoint1_FactoryName value as stored.
                            ' It is not passed through PULISCI_STRINGA_PER_XML and not chosen by
                            ' PrimaryKeyField, unlike the SHORT-NAME written for the shared axis
                            ' instance.
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE-REF>" & Convert.ToString(dr("BreakPoint1_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONTS>" & Environment.NewLine)

                        End If
                    End If

                    ' History follows the same rule as in the other sections: a matching object
                    ' and an index inside historys.
                    If indice_all_interno_matrice_generale > -1 Then
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > indice_all_interno_matrice_generale Then
                            Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(indice_all_interno_matrice_generale).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                        End If
                    End If

                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)


                Next

                ' Maps follow the curve pattern in two dimensions. The category is MAP, or VAL_BLK
                ' when the matching object sets BpVirtuali, and two axis blocks are written
                ' instead of one.
                For mappa = 0 To ds.Tables("CalibrationMaps").Rows.Count - 1

                    Dim dr As System.Data.DataRow = ds.Tables("CalibrationMaps").Rows(mappa)

                    Dim nome_file_factory As String = Convert.ToString(dr("FactoryName"))
                    Dim nome_file_var As String = Convert.ToString(dr("VarName")).Trim
                    Dim nome_file_ASAP As String = Convert.ToString(dr("ASAPName")).Trim

                    Dim nome_usato As String = ""
                    Select Case AppState.CalibrationGlobals.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            nome_usato = nome_file_factory
                        Case KeyFieldEnum.Name
                            nome_usato = nome_file_var
                        Case KeyFieldEnum.ASAPName
                            nome_usato = nome_file_ASAP
                    End Select
                    If nome_usato = "" Then
                        Letto += 1
                    End If

                    Dim tipo_variabile As String = "MAP"
                    Dim indice_all_interno_matrice_generale As Integer = -1

                    For kq = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).FactoryName = nome_file_factory Then


                            If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(kq).BpVirtuali Then
                                tipo_variabile = "VAL_BLK"
                            End If


                            indice_all_interno_matrice_generale = kq

                            Exit For
                        End If
                    Next


                    Strings_sb.Append(Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>" & tipo_variabile & "</CATEGORY>" & Environment.NewLine)
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                    LIVELLO_INDENTATURA += 1

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)

                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)


                    LIVELLO_INDENTATURA += 1
                    ' Here Select returns every array row with this ArrayIndex, sorted by the
                    ' Index column, and each row becomes one VG group. Example: rows with Values
                    ' "1;2;3" and "4;5;6" give one VG holding 1, 2, 3 and a second holding 4, 5,
                    ' 6. With no matching row the value block is left empty instead of throwing,
                    ' and no SW-ARRAYSIZE is written for maps.
                    Dim drArray() As System.Data.DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")), "Index")

                    For riga = 0 To drArray.Length - 1

                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<VG>" & Environment.NewLine)

                        Dim colonne() As String = Split(Convert.ToString(drArray(riga)("Values")), ";")

                        LIVELLO_INDENTATURA += 1
                        For c = 0 To colonne.Length - 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & colonne(c).Trim & "</V>" & Environment.NewLine)
                        Next
                        LIVELLO_INDENTATURA -= 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</VG>" & Environment.NewLine)
                    Next

                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)


                    If Not tipo_variabile = "VAL_BLK" Then
                        ' Only BreakPoint1_FactoryName decides between the branches. When it is
                        ' empty, both axes are written as STD_AXIS. When it is set, both are
                        ' written as COM_AXIS references, the second one to
                        ' BreakPoint2_FactoryName.
                        If Convert.ToString(dr("BreakPoint1_FactoryName")) = "" Then

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONTS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                            ' The first axis takes its points from the CalibrationArrayTopRow
                            ' entry, exactly as for curves.
                            Dim drArray2() As System.Data.DataRow = ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")))
                            Dim valori() As String = Split(Convert.ToString(drArray2(0)("Values")), ";")

                            LIVELLO_INDENTATURA += 1
                            For c = 0 To valori.Length - 1
                                Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & valori(c).Trim & "</V>" & Environment.NewLine)
                            Next
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)


                            ' The first axis container is closed at this level, so the second one
                            ' opens as its sibling inside the same SW-AXIS-CONTS.
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint2_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1

                            ' The second axis has no row of its own. Its points are the RowHeader
                            ' values of the same data rows, again sorted by Index, so the n-th
                            ' point belongs to the n-th VG above. Example: headers 10, 20 and 30
                            ' give axis points 10, 20 and 30 in that order.
                            Dim drArray3() As System.Data.DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(dr("ArrayIndex")), "Index")
                            For riga = 0 To drArray3.Length - 1
                                Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & Convert.ToString(drArray3(riga)("RowHeader")).Trim & "</V>" & Environment.NewLine)
                            Next
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONTS>" & Environment.NewLine)

                        Else


                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONTS>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)

                            ' Both references use the factory names as stored.
                            ' BreakPoint2_FactoryName is written even when empty, since only the
                            ' first one was tested.
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE-REF>" & Convert.ToString(dr("BreakPoint1_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)


                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA += 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & PULISCI_STRINGA_PER_XML(Convert.ToString(dr("BreakPoint2_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)

                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE-REF>" & Convert.ToString(dr("BreakPoint2_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONT>" & Environment.NewLine)
                            LIVELLO_INDENTATURA -= 1
                            Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-AXIS-CONTS>" & Environment.NewLine)

                        End If
                    End If

                    If indice_all_interno_matrice_generale > -1 Then
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > indice_all_interno_matrice_generale Then
                            Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(indice_all_interno_matrice_generale).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                        End If
                    End If

                    LIVELLO_INDENTATURA -= 1
                    Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)

                Next


                'ora la parte Firmware version
                For fw = 1 To UBound(AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY)
                    ' Only the first object of type 10 produces a firmware instance. Its value is
                    ' the FirmwareVersion argument rather than a DataSet value, and its unit is
                    ' left empty.
                    If AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(fw).tipo = 10 Then

                        Dim nome_file_factory As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(fw).FactoryName
                        Dim nome_file_var As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(fw).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1).Trim
                        Dim nome_file_ASAP As String = AppState.CalibrationGlobals.Calibrations(indice_modulo).OGGETTI_ARRAY(fw).ASAPName.Trim

                        Dim nome_usato As String = ""
                        Select Case AppState.CalibrationGlobals.PrimaryKeyField
                            Case KeyFieldEnum.FactoryName
                                nome_usato = nome_file_factory
                            Case KeyFieldEnum.Name
                                nome_usato = nome_file_var
                            Case KeyFieldEnum.ASAPName
                                nome_usato = nome_file_ASAP
                        End Select
                        If nome_usato = "" Then
                            Letto += 1
                        End If


                        Strings_sb.Append(Environment.NewLine)
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-INSTANCE>" & Environment.NewLine)
                        LIVELLO_INDENTATURA += 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SHORT-NAME>" & PULISCI_STRINGA_PER_XML(nome_usato) & "</SHORT-NAME>" & Environment.NewLine)

                        ' The firmware instance is always a VALUE, whatever type-specific category
                        ' rules apply elsewhere.
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<CATEGORY>VALUE</CATEGORY>" & Environment.NewLine)

                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUE-CONT>" & Environment.NewLine)
                        LIVELLO_INDENTATURA += 1

                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<UNIT-DISPLAY-NAME xml:space="" preserve""></UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<SW-VALUES-PHYS>" & Environment.NewLine)
                        LIVELLO_INDENTATURA += 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "<V>" & FirmwareVersion.ToString & "</V>" & Environment.NewLine)
                        LIVELLO_INDENTATURA -= 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUES-PHYS>" & Environment.NewLine)
                        LIVELLO_INDENTATURA -= 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-VALUE-CONT>" & Environment.NewLine)

                        ' As for the text instance, history is looked up at the object's own index
                        ' fw.
                        If AppState.CalibrationGlobals.Calibrations(indice_modulo).historys.Length > fw Then
                            Strings_sb.Append(AppState.CalibrationGlobals.Calibrations(indice_modulo).historys(fw).GetXMLString(tabbi(LIVELLO_INDENTATURA)))
                        End If

                        LIVELLO_INDENTATURA -= 1
                        Strings_sb.Append(CalneZa.StringModule.tabbi(LIVELLO_INDENTATURA) & "</SW-INSTANCE>" & Environment.NewLine)

                        Exit For
                    End If
                Next

            Catch ex As Exception
                ' Any exception while reading the DataSet or building blocks lands here. The
                ' partly built StringBuilder is then never used, because ok is False and the
                ' template is not filled.
                errore = ex.Message
                ok = False
            End Try

        Else
            ok = False
        End If


        ' Deleting the temporary file outside the Try means it is removed both after a parse
        ' failure and after WriteXdf returned False.
        If IO.File.Exists(dove_scrivere_xdf) Then
            IO.File.Delete(dove_scrivere_xdf)
        End If


        If ok Then
            ' An empty instance name fails the export even though all blocks were built, and
            ' nothing is written to nome_file.
            If Letto > 0 Then ok = False
        End If


        If ok Then


            ' The finished instance text replaces {instances} in one step, after the header
            ' placeholders and space runs were handled. Text inside instance data that looks like
            ' a placeholder or contains spaces is therefore left as it is.
            fileText = fileText.Replace("{instances}", Strings_sb.ToString)

            Try
                ' WriteAllText creates or overwrites nome_file. A failure sets errore and ok,
                ' which leads to message 230.
                IO.File.WriteAllText(nome_file, fileText)

            Catch ex As Exception
                errore = ex.Message
                ok = False
            End Try

        End If

        ' Message 230 receives the file name and the error text, which is empty when WriteXdf
        ' failed. Message 231 receives the file name and the number of empty names. If an
        ' exception occurs after some empty names were counted, 231 is still chosen and the
        ' exception text is not shown.
        If Not ok Then

            If Letto = 0 Then
                Dim aiuto() As String = {nome_file, errore}
                MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 230, aiuto)

            Else

                Dim aiuto() As String = {nome_file, Convert.ToString(Letto)}
                MessageDisplay.MessageService.ShowMessage(My.Forms.MainWindow, CalibrationEditor.ApplicationModule.SettingsDataSet, CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, MsgBoxStyle.Critical, 231, aiuto)

            End If
        End If

        Return ok

    End Function

End Module
End Namespace
