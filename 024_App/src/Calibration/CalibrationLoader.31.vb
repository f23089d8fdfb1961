' Writes one calibration set to an XML file built from the cdfxmodel resource template: tool
' attributes fill fixed placeholders, and a block of SW-INSTANCE elements built here replaces
' {instances}. The set is first saved through CalibrationFileExporter to a temporary compact XML
' file and read back into a DataSet. The CalibrationValues, CalibrationSharedAxes,
' CalibrationCurves and CalibrationMaps tables each drive one loop, with value arrays looked up by
' ArrayIndex in CalibrationArrayDataRow and CalibrationArrayTopRow. Row indice of
' AppContext.AppState.CalibrationParams supplies each entry's tipo and BpVirtuali flag, plus two
' extra instances for the first tipo 50 and tipo 10 entries. The module also holds tree-node
' comparers.
Imports System.IO
Imports System.Text
Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' indice selects the calibration set: it goes to the exporter and is the first index into
    ''' CalibrationParams. path is the output file. revisione and azienda only reach the tipo-50
    ''' name string, and tr_index is only written as the tipo-10 value.
    ''' </summary>
    Public Sub ExportArxml(ByVal indice As Integer, ByVal path As String, ByVal CalName As String, ByVal revisione As String, ByVal azienda As String, ByVal tr_index As Integer, ByVal set_struct_content As Byte())
        ' Only passed to GetTypeFiftyLengthAndIndex; nothing in this method reads it afterwards.
        Dim setIndice As Integer
        Dim strXml As String
        ' String.Replace swaps every occurrence of a placeholder, and a placeholder that is absent
        ' from the template is simply left unchanged.
        strXml = My.Resources.cdfxmodel
        'Attributi dependenti dal tool
        strXml = strXml.Replace("{creator_version}", MainApp.AppShell.Application.Info.Version.ToString)
        strXml = strXml.Replace("{creator}", MainApp.AppShell.Application.Info.ProductName)
        ' Only the calibration name is escaped, because it may contain markup characters; the
        ' version and product name are inserted as they are.
        strXml = strXml.Replace("{name}", System.Security.SecurityElement.Escape(CalName))
        ' The remaining placeholders always get fixed text, and the last three become empty.
        strXml = strXml.Replace("{system_short_name}", "information-not-available")
        strXml = strXml.Replace("{instance_tree_short_name}", "")
        strXml = strXml.Replace("{a2l_file_name}", "")
        strXml = strXml.Replace("{data_file_name}", "")

        'generazione sw-instances
        Dim StrXMLImpl As New StringBuilder

        '	<SW-INSTANCE>
        '		<SHORT-NAME>DEFAULT_CALIBRATION_NAME</SHORT-NAME>
        '		<CATEGORY>VALUE</CATEGORY>
        '		<SW-VALUE-CONT>
        '			<UNIT-DISPLAY-NAME xml:space=" preserve"></UNIT-DISPLAY-NAME>
        '			<SW-VALUES-PHYS>
        '				<V>0</V>
        '			</SW-VALUES-PHYS>
        '		</SW-VALUE-CONT>
        '	</SW-INSTANCE>

        Dim TmpFilename As String = System.IO.Path.GetTempFileName
        'Salvataggio della calibrazione in xml compatto
        CalibrationFileExporter.FileCalibrazione.SalvaCalibrazioneXml(indice, TmpFilename, "", True, False, False, True, True, True, True, False, Nothing, -1, Nothing, True, True)
        ' If any step below throws, building stops there. The temp file is still deleted, the
        ' error is shown, and no file is written.
        Try
            ' Ten leading spaces on every emitted line, with tabs adding nesting. It affects
            ' layout only, not which elements are written.
            Dim strPad As String = Space(10)
            ' ReadSchema makes the DataSet take its tables and column types from the schema in the
            ' temp file. A table named below that is not there comes back as Nothing, and its loop
            ' throws into the Catch.
            Dim MyDs As New DataSet
            'Caricamento del dataset compatto su file
            MyDs.ReadXml(TmpFilename, XmlReadMode.ReadSchema)


            ' This is the upper bound of the second dimension. Every parameter loop here starts at
            ' 1, so column 0 of a parameter row is never visited.
            Dim iMax As Integer = UBound(AppContext.AppState.CalibrationParams, 2)

            ' Only the first parameter with tipo 50 produces an instance, because of the Exit For
            ' below. If no parameter has tipo 50, no name instance is written.
            For i As Integer = 1 To iMax

                If AppContext.AppState.CalibrationParams(indice, i).tipo = 50 Then


                    Dim Factorynameset As String = AppContext.AppState.CalibrationParams(indice, i).FactoryName


                    Dim strname As String = CalName


                    Dim nomLen As Integer = GetTypeFiftyLengthAndIndex(indice, setIndice)

                    ' Revision and company are appended only when nomLen exceeds CalName's length
                    ' by at least 17; otherwise the bare name is written. Example: nomLen 40, a
                    ' 3-character CalName, revisione "R1" and azienda "XY". Since 23 is not below
                    ' 3, setvers is "R1 XY" (5 characters). CalName is padded to 35, giving a
                    ' 40-character string that ends in setvers.
                    If Not (nomLen - 17 < CalName.Length) Then


                        Dim setvers As String = revisione.Trim & " " & azienda.Trim

                        ' PadRight returns the name unchanged when the width does not exceed its
                        ' length, so a long setvers can push the total past nomLen. A setvers
                        ' longer than nomLen gives a negative width, which throws into the Catch.
                        strname = CalName.PadRight(nomLen - Len(setvers)) & setvers

                    End If

                    StrXMLImpl.Append(Environment.NewLine)
                    StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                    ' The short name is the parameter's FactoryName, while the value is the
                    ' composed name string.
                    StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & Factorynameset & "</SHORT-NAME>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>ASCII</CATEGORY>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve""></UNIT-DISPLAY-NAME>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)

                    Dim strCodes As String = ""

                    For j As Integer = 0 To strname.Length - 1


                        ' Every character becomes a numeric reference, so padding spaces and
                        ' markup characters reach the file literally. For example, "AB " becomes
                        ' "&#65;&#66;&#32;".
                        strCodes = strCodes & "&#" & AscW(strname.Substring(j, 1)).ToString.Trim & ";"

                    Next

                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<VT xml:space="" preserve"">" & strCodes & "</VT>" & Environment.NewLine)

                    StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)
                    Exit For

                End If

            Next


            'generazione sw-instance dalla tabella CalibrationValues
            For ir As Integer = 0 To MyDs.Tables("CalibrationValues").Rows.Count - 1

                Dim irow As DataRow
                irow = MyDs.Tables("CalibrationValues").Rows(ir)

                Dim calnome As String
                calnome = Convert.ToString(irow("FactoryName"))

                ' calvltype stays 0 when no parameter in the set has this row's FactoryName, which
                ' sends the row to Case Else.
                Dim calvltype As Integer = 0
                ' This is a linear search by FactoryName and the first match wins, so duplicate
                ' names take the earlier entry's tipo.
                For ii As Integer = 1 To UBound(AppContext.AppState.CalibrationParams, 2)
                    If AppContext.AppState.CalibrationParams(indice, ii).FactoryName = calnome Then
                        calvltype = AppContext.AppState.CalibrationParams(indice, ii).tipo
                        Exit For
                    End If

                Next


                StrXMLImpl.Append(Environment.NewLine)
                StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                ' Short name and unit are escaped in this loop, so the markup characters < > & " '
                ' become entities.
                StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & System.Security.SecurityElement.Escape(calnome) & "</SHORT-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>VALUE</CATEGORY>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & System.Security.SecurityElement.Escape(Convert.ToString(irow("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)

                ' Only tipo 6 values go into a VT element, passed through
                ' CalneZa.StringModule.PULISCI_STRINGA_PER_XML. Every other tipo, including 0,
                ' writes a V element escaped with SecurityElement.Escape.
                Select Case calvltype

                    Case 6
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<VT xml:space="" preserve"">" & CalneZa.StringModule.PULISCI_STRINGA_PER_XML(Convert.ToString(irow("Var_Value"))) & "</VT>" & Environment.NewLine)

                    Case Else
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & System.Security.SecurityElement.Escape(Convert.ToString(irow("Var_Value"))) & "</V>" & Environment.NewLine)

                End Select

                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)

            Next

            'generazione sw-intance d assi in comune
            For ir As Integer = 0 To MyDs.Tables("CalibrationSharedAxes").Rows.Count - 1

                Dim irow As DataRow
                irow = MyDs.Tables("CalibrationSharedAxes").Rows(ir)

                StrXMLImpl.Append(Environment.NewLine)
                StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                ' These instances carry the shared axis points themselves. Curve and map instances
                ' with a common axis emit only an SW-INSTANCE-REF holding a FactoryName.
                StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & Convert.ToString(irow("FactoryName")) & "</SHORT-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint1_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-ARRAYSIZE>" & Environment.NewLine)
                ' SW-ARRAYSIZE is copied from BreakPoint1_Count, trimmed; it is not computed from
                ' the values written below.
                StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Convert.ToString(irow("BreakPoint1_Count")).Trim & "</V>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-ARRAYSIZE>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)

                ' Select returns the data rows whose ArrayIndex equals this row's, and only the
                ' first is used. With no match the array is empty and rows(0) throws into the
                ' Catch. ArrayIndex is inserted unquoted into the filter expression.
                Dim rows() = MyDs.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")))
                ' Values is one ';'-separated string, and each trimmed piece becomes its own V.
                ' Example: "0; 1.5;3" gives V elements 0, 1.5 and 3. An empty string still gives
                ' one empty V.
                Dim Values() As String = Split(Convert.ToString(rows(0)("Values")), ";")
                For ii As Integer = 0 To Values.Length - 1
                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Values(ii).Trim & "</V>" & Environment.NewLine)
                Next

                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)

            Next

            'generazione sw-instances curve e mappe
            For ir As Integer = 0 To MyDs.Tables("CalibrationCurves").Rows.Count - 1

                Dim irow As DataRow
                irow = MyDs.Tables("CalibrationCurves").Rows(ir)

                Dim calnome As String
                calnome = Convert.ToString(irow("FactoryName"))

                ' The category defaults to CURVE, and a name with no matching parameter keeps it.
                ' A match with BpVirtuali set turns it into VAL_BLK, which later suppresses the
                ' axis block. The search stops at the first match whether or not the flag is set.
                Dim calcatego As String = "CURVE"
                For ii As Integer = 1 To UBound(AppContext.AppState.CalibrationParams, 2)
                    If AppContext.AppState.CalibrationParams(indice, ii).FactoryName = calnome Then
                        If AppContext.AppState.CalibrationParams(indice, ii).BpVirtuali Then calcatego = "VAL_BLK"
                        Exit For
                    End If

                Next



                StrXMLImpl.Append(Environment.NewLine)
                StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & calnome & "</SHORT-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>" & calcatego & "</CATEGORY>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("Var_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-ARRAYSIZE>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Convert.ToString(irow("BreakPoint1_Count")).Trim & "</V>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-ARRAYSIZE>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)

                'aggiunta dei valori della tabelle
                Dim rows() = MyDs.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")))
                ' This uses the same first-row lookup and ';' splitting as the shared-axis loop,
                ' with the same throw when no data row matches.
                Dim Values() As String = Split(Convert.ToString(rows(0)("Values")), ";")
                For ii As Integer = 0 To Values.Length - 1
                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Values(ii).Trim & "</V>" & Environment.NewLine)
                Next

                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)


                ' A VAL_BLK instance carries no axis, so after the value container it closes
                ' directly.
                If calcatego <> "VAL_BLK" Then

                    'aggiunta dell asse se presente
                    If Convert.ToString(irow("BreakPoint1_FactoryName")) = "" Then 'Asse intrinseco
                        ' An empty BreakPoint1_FactoryName means the axis points are stored with
                        ' the curve, in CalibrationArrayTopRow under the same ArrayIndex.
                        ' Otherwise the branch below writes a reference by name.
                        StrXMLImpl.Append(strPad & vbTab & "<SW-AXIS-CONTS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "   " & vbTab & "<SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint1_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)
                        ' This takes the first matching top row, and no match throws into the
                        ' Catch.
                        Dim Bprows() = MyDs.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")))
                        Dim Values2() As String = Split(Convert.ToString(Bprows(0)("Values")), ";")
                        For ii As Integer = 0 To Values2.Length - 1
                            StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Values2(ii).Trim & "</V>" & Environment.NewLine)
                        Next
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & "</SW-AXIS-CONTS>" & Environment.NewLine)

                    Else 'asse comune
                        ' For a common axis, only its unit and a reference to the axis instance by
                        ' FactoryName are written, not the points.
                        StrXMLImpl.Append(strPad & "  <SW-AXIS-CONTS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       <SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint1_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <SW-INSTANCE-REF>" & Convert.ToString(irow("BreakPoint1_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       </SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "  </SW-AXIS-CONTS>" & Environment.NewLine)
                    End If

                End If

                StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)


            Next

            For ir As Integer = 0 To MyDs.Tables("CalibrationMaps").Rows.Count - 1

                Dim irow As DataRow
                irow = MyDs.Tables("CalibrationMaps").Rows(ir)

                Dim calnome As String
                calnome = Convert.ToString(irow("FactoryName"))

                ' The category defaults to MAP and becomes VAL_BLK exactly as for curves.
                Dim calcatego As String = "MAP"
                For ii As Integer = 1 To UBound(AppContext.AppState.CalibrationParams, 2)
                    If AppContext.AppState.CalibrationParams(indice, ii).FactoryName = calnome Then
                        If AppContext.AppState.CalibrationParams(indice, ii).BpVirtuali Then calcatego = "VAL_BLK"
                        Exit For
                    End If

                Next


                StrXMLImpl.Append(Environment.NewLine)
                StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & calnome & "</SHORT-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>" & calcatego & "</CATEGORY>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("Var_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)
                'aggiunta dei valori della tabelle
                Dim rows() = MyDs.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")), "Index")
                ' Rows are sorted by Index, so each VG group is one map row in Index order.
                ' Example: Index 0 "1;2" and Index 1 "3;4" give VG(1,2) then VG(3,4). Unlike
                ' curves, no SW-ARRAYSIZE is written, and no matching row is not an error here:
                ' the loop just writes no VG.
                For iy As Integer = 0 To rows.Length - 1

                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<VG>" & Environment.NewLine)

                    Dim Values() As String = Split(Convert.ToString(rows(iy)("Values")), ";")
                    For ii As Integer = 0 To Values.Length - 1
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & vbTab & "<V>" & Values(ii).Trim & "</V>" & Environment.NewLine)
                    Next
                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "</VG>" & Environment.NewLine)

                Next
                StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)

                If calcatego <> "VAL_BLK" Then

                    'aggiunta degli assi della mappa

                    'aggiunta dell asse se presente
                    If Convert.ToString(irow("BreakPoint1_FactoryName")) = "" Then 'Asse intrinseco
                        ' The first axis comes from CalibrationArrayTopRow, the same way as for
                        ' curves.
                        StrXMLImpl.Append(strPad & vbTab & "<SW-AXIS-CONTS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "   " & vbTab & "<SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint1_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)
                        ' As with curves, the first matching top row is used, and no match throws
                        ' into the Catch.
                        Dim BpVrows() = MyDs.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")))
                        Dim BpValues() As String = Split(Convert.ToString(BpVrows(0)("Values")), ";")
                        For ii As Integer = 0 To BpValues.Length - 1
                            StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & BpValues(ii).Trim & "</V>" & Environment.NewLine)
                        Next
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-AXIS-CONT>" & Environment.NewLine)
                        ' The second axis is opened here and filled from the map's own data rows.
                        StrXMLImpl.Append(strPad & "   " & vbTab & "<SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<CATEGORY>STD_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint2_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)
                        ' The data rows are reselected with the same Index sort as the VG loop, so
                        ' the Nth RowHeader labels the Nth VG group.
                        Dim BpVVrow() = MyDs.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(irow("ArrayIndex")), "Index")
                        For ii As Integer = 0 To BpVVrow.Length - 1
                            StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & Convert.ToString(BpVVrow(ii)("RowHeader")).Trim & "</V>" & Environment.NewLine)
                        Next
                        StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & vbTab & "</SW-AXIS-CONTS>" & Environment.NewLine)

                    Else 'asse comune
                        ' Both axes are written as references. The branch is chosen from
                        ' BreakPoint1_FactoryName alone, so BreakPoint2_FactoryName is written as
                        ' it is, even if empty.
                        StrXMLImpl.Append(strPad & "  <SW-AXIS-CONTS>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       <SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint1_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <SW-INSTANCE-REF>" & Convert.ToString(irow("BreakPoint1_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       </SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       <SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <CATEGORY>COM_AXIS</CATEGORY>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <UNIT-DISPLAY-NAME xml:space="" preserve"">" & Convert.ToString(irow("BreakPoint2_Unit")) & "</UNIT-DISPLAY-NAME>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "           <SW-INSTANCE-REF>" & Convert.ToString(irow("BreakPoint2_FactoryName")) & "</SW-INSTANCE-REF>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "       </SW-AXIS-CONT>" & Environment.NewLine)
                        StrXMLImpl.Append(strPad & "  </SW-AXIS-CONTS>" & Environment.NewLine)
                    End If

                End If

                StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)

            Next

            ' Only the first tipo-10 parameter gets an instance, with tr_index as its value and an
            ' empty unit. If none has tipo 10, nothing is added.
            For ir As Integer = 1 To UBound(AppContext.AppState.CalibrationParams, 2)


                If AppContext.AppState.CalibrationParams(indice, ir).tipo = 10 Then



                    Dim calnome As String = AppContext.AppState.CalibrationParams(indice, ir).FactoryName


                    '<SW-INSTANCE>
                    '    <SHORT-NAME>PName_Instance_Index00</SHORT-NAME>
                    '    <CATEGORY>VALUE</CATEGORY>
                    '    <SW-VALUE-CONT>
                    '        <UNIT-DISPLAY-NAME xml:space=" preserve">__Engineering Unit X</UNIT-DISPLAY-NAME>
                    '        <SW-VALUES-PHYS>
                    '            <V>2nd Instance 0</V>
                    '        </SW-VALUES-PHYS>
                    '    </SW-VALUE-CONT>
                    '</SW-INSTANCE>

                    StrXMLImpl.Append(Environment.NewLine)
                    StrXMLImpl.Append(strPad & "<SW-INSTANCE>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "<SHORT-NAME>" & calnome & "</SHORT-NAME>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "<CATEGORY>VALUE</CATEGORY>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "<SW-VALUE-CONT>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & "<UNIT-DISPLAY-NAME xml:space="" preserve""></UNIT-DISPLAY-NAME>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & "<SW-VALUES-PHYS>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & vbTab & "<V>" & tr_index.ToString & "</V>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & vbTab & "</SW-VALUES-PHYS>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & vbTab & "</SW-VALUE-CONT>" & Environment.NewLine)
                    StrXMLImpl.Append(strPad & "</SW-INSTANCE>" & Environment.NewLine)
                    Exit For

                End If

            Next

        Catch ex As Exception
            If System.IO.File.Exists(TmpFilename) Then System.IO.File.Delete(TmpFilename)
            ' Errors while building use a plain MsgBox, whereas a write failure below goes through
            ' MessageBoxHelper.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        'Salvataggio su disco
        If System.IO.File.Exists(TmpFilename) Then System.IO.File.Delete(TmpFilename)
        ' The instances are inserted after the temp file is gone.
        strXml = strXml.Replace("{instances}", StrXMLImpl.ToString)

        Try
            ' WriteAllText creates or overwrites path, and with no encoding given it writes UTF-8
            ' without a byte-order mark.
            System.IO.File.WriteAllText(path, strXml)
        Catch ex As Exception
            ' The user sees message 224 with the path. The exception is not rethrown, so the
            ' caller cannot tell that the export failed.
            MessageModule.MessageBoxHelper.ShowMessage(MainApp.AppShell.MainWindowHolder.frmMDI, AppConstants.VectorDisplayHost.ErrorMessages, AppConstants.VectorDisplayHost.MessageCaptions, AppContext.AppState.CurrentLanguage, MsgBoxStyle.Critical, 224, path)
        End Try

    End Sub


    ''' <summary>
    ''' Orders DevComponents.AdvTree nodes for a non-generic sort. Nodes whose Tag converts to False
    ''' come first and True after, each group ordered by the text of its cname cell.
    ''' </summary>
    Public Class AscendingComparer
        Implements IComparer

        Public Sub New()
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
               Implements IComparer.Compare

            ' DirectCast throws if either item is not a Node, so this comparer only suits
            ' collections of nodes.
            Dim tx As DevComponents.AdvTree.Node = DirectCast(x, DevComponents.AdvTree.Node)
            Dim ty As DevComponents.AdvTree.Node = DirectCast(y, DevComponents.AdvTree.Node)
            Dim coparname1 As String = ""
            Dim coparname2 As String = ""

            ' The AAA_/ZZZ_ prefix folds the Tag flag into the key, so one string comparison
            ' orders by flag first, then by name. Example: a False node named Zeta gives AAA_Zeta,
            ' and a True node named Alpha gives ZZZ_Alpha. The result is -1, so Zeta sorts before
            ' Alpha.
            If Not CBool(tx.Tag) Then coparname1 = "AAA_" Else coparname1 = "ZZZ_"
            If Not CBool(ty.Tag) Then coparname2 = "AAA_" Else coparname2 = "ZZZ_"
            coparname1 &= tx.Cells("cname").Text
            coparname2 &= ty.Cells("cname").Text
            ' The string operators follow the Option Compare setting in effect, and equal keys
            ' return 0.
            If coparname1 < coparname2 Then
                Return -1
            ElseIf coparname1 > coparname2 Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

    Partial Public Class DescendingComparer
        Implements IComparer

        ''' <summary>
        ''' The comparer holds no fields, so one instance can serve any number of comparisons.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

End Module
End Namespace
