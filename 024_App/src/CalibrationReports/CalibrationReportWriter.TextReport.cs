/*
 * Builds a plain-text calibration report for one device as a list of lines in the shared
 * PrinterNames array, using options read from the print form. BuildReport writes the device and
 * calibration headers, then covers the calibration objects in one of three ways: all in order, for
 * one selected group, or group by group in tree order. For each group, EvaluateObjectFilter first
 * tests the group's objects, and the group heading and rows are written only if one of them would
 * print. AppendObjectLine builds the same label and applies the same filter test, then writes a
 * scalar value, a computed limit, or a curve or map table depending on the object type. Every line
 * is added by calling AddLine and then assigning PrinterNames[lineIndex], with lineIndex passed by
 * reference through all three methods.
 */
using System;
using System.Collections.Generic;
using DevComponents.AdvTree;
using CalneZa;
using static AppState.DeviceRegistry;

namespace CalibrationReports
{
    internal static partial class CalibrationReportWriter
    {
        /// <summary>
        /// Fills PrinterNames with the report for the calibration at deviceIndex. The caller reads
        /// that array afterwards. The failed flag starts false here and is only raised through
        /// AppendObjectLine's table output.
        /// </summary>
        public static void BuildReport(int deviceIndex, ref bool failed)
        {
            int nameLength;
            string tableFile = "";
            string calibrationName = "";
            string text = "";
            int objectIndex;
            int groupIndex;
            int charIndex;
            string rawName = "";
            string separatorText = "";
            string[] filters = new string[3];
            bool groupHasContent;
            string folder = "";
            string extension = "";
            // Resets the shared output array so lines from an earlier report are not kept. AddLine
            // enlarges it as lines are added.
            PrinterNames = new string [1];
            short[] nameBytes;
            // lineIndex starts at zero and is advanced only by AddLine, so each line's slot comes
            // from that call.
            int lineIndex = default;
            bool readResult = default;
            string valueText = "";
            string valueExtra = "";
            // Only AppendTableLines, reached through AppendObjectLine, can set this back to true.
            failed = false;
            bool readFromDevice = true;
            int objectCount;
            int rowIndex;
            int labelWidth;
            // The form's checkboxes are read once here and passed down as plain booleans, so the
            // helpers do not touch the form for these choices.
            var includeDescription = App.Session.Forms2.frmPrint.id_description.Checked;
            var includeDisplayId = App.Session.Forms2.frmPrint.id_displayid.Checked;
            var includeFactoryName = App.Session.Forms2.frmPrint.id_factoryname.Checked;
            var exportLimits = App.Session.Forms2.frmPrint.Export_Limits.CheckState == System.Windows.Forms.CheckState.Checked;
            var exportValues = App.Session.Forms2.frmPrint.Export_Values.CheckState == System.Windows.Forms.CheckState.Checked;
            var exportCurves = App.Session.Forms2.frmPrint.Export_Curves.CheckState == System.Windows.Forms.CheckState.Checked;
            var exportMaps = App.Session.Forms2.frmPrint.Export_Maps.CheckState == System.Windows.Forms.CheckState.Checked;
            var sortByVariable = App.Session.Forms2.frmPrint.DataAreSortedByVariable.CheckState == System.Windows.Forms.CheckState.Checked;
            // A space is always added after the trimmed separator, so the length test below
            // includes that space.
            separatorText = Microsoft.VisualBasic.Strings.Trim(App.Session.Forms2.frmPrint.separatore.Text) + " ";
            // The separator is capped at four characters plus a space. For example, "ABCDEF"
            // becomes "ABCDEF " (7 characters), which is cut to "ABCD" + " " = "ABCD ". "ABC"
            // becomes "ABC " (4 characters) and is left alone.
            if (Microsoft.VisualBasic.Strings.Len(separatorText) > 4)
                separatorText = Microsoft.VisualBasic.Strings.Left(separatorText, 4) + " ";
            // The three filter strings are trimmed and upper-cased here once, because the label
            // test upper-cases the label and then compares in binary mode.
            filters[0] = Microsoft.VisualBasic.Strings.UCase(Microsoft.VisualBasic.Strings.Trim(App.Session.Forms2.frmPrint._lettere_incluse_0.Text));
            filters[1] = Microsoft.VisualBasic.Strings.UCase(Microsoft.VisualBasic.Strings.Trim(App.Session.Forms2.frmPrint._lettere_incluse_1.Text));
            filters[2] = Microsoft.VisualBasic.Strings.UCase(Microsoft.VisualBasic.Strings.Trim(App.Session.Forms2.frmPrint._lettere_incluse_2.Text));
            // Value lines reserve 12 characters past the label column. For example, a LineWidth of
            // 80 gives a 68-character label. The checked short cast throws if the result falls
            // outside the short range.
            labelWidth = checked((short)(LineWidth - 12));
            string nameText;
            string dateText;
            string timeText;
            bool hasNameObject;
            // When TabelType is 0, the name comes from the file-name part of file_tabella, with
            // folder and extension split off. Otherwise the stored NomeInCalibrazione is used.
            if (Calibrations[deviceIndex].Base.TabelType == 0)
            {
                string fileName = "";
                FileModule.dividi_nome_file(Calibrations[deviceIndex].file_tabella, ref folder, ref fileName, ref extension);
                tableFile = Calibrations[deviceIndex].file_tabella;
                FileModule.dividi_nome_file(tableFile, ref folder, ref fileName, ref extension);
                calibrationName = fileName;
            }
            else
            {
                calibrationName = Calibrations[deviceIndex].NomeInCalibrazione;
            }
            nameText = "";
            dateText = "";
            timeText = "";
            // The calibration name is the default title. It is replaced below only if a type-50
            // object is found.
            nameText = calibrationName;
            // Default length used when the type-50 object reports a negative byte length.
            nameLength = 32;
            hasNameObject = false;
            var objectTotal = Calibrations[deviceIndex].num_oggetti;
            // Only the first type-50 object is used, because the break below stops the scan after
            // it.
            for (objectIndex = 1; objectIndex <= objectTotal; objectIndex++)
            {
                if (Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex].tipo == 50)
                {
                    hasNameObject = true;
                    if (Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex].lunghezza_in_bytes.QByte >= 0)
                        nameLength = Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex].lunghezza_in_bytes.QByte;
                    // The array is sized to exactly nameLength elements. A length of zero gives an
                    // empty array, and rawName then stays empty.
                    nameBytes = new short[nameLength - 1 + 1];
                    ObjectReader.ReadObjectBytes(deviceIndex, ref Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex], ref nameBytes, Calibrations[deviceIndex].Base.Devicename, Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), nameLength, readFromDevice, ref Calibrations[deviceIndex].Tabella_array_0based);
                    rawName = "";
                    var charTotal = nameLength;
                    // Each element goes through Val, rounding and a checked byte cast before Chr.
                    // An element outside 0–255 throws instead of wrapping.
                    for (charIndex = 1; charIndex <= charTotal; charIndex++)
                        rawName += Microsoft.VisualBasic.Strings.Chr(checked((byte)System.Math.Round(Microsoft.VisualBasic.Conversion.Val(nameBytes[charIndex - 1]))));
                    // Splits the raw stored name into the name, date and time texts that are shown
                    // in the header.
                    BriraLix.IsolaPartiNomeTabella(rawName, ref nameText, ref dateText, ref timeText);
                    break;
                }
            }
            // The device base name and description are looked up through the calibration's own
            // device index, not through deviceIndex.
            text = Calibrations[deviceIndex].CalibECTDevicesXMLClassObj.GetDevice_BaseName(Calibrations[deviceIndex].device_della_calibrazione_indiceDevice);
            AddLine(ref lineIndex, ref PrinterNames);
            PrinterNames[lineIndex] = "DEVICE NAME : " + text;
            text = Calibrations[deviceIndex].CalibECTDevicesXMLClassObj.GetDevice_Description(Calibrations[deviceIndex].device_della_calibrazione_indiceDevice);
            AddLine(ref lineIndex, ref PrinterNames);
            PrinterNames[lineIndex] = "DEVICE DESCRIPTION : " + text;
            AddLine(ref lineIndex, ref PrinterNames);
            PrinterNames[lineIndex] = " ";
            // Without a stored name object there is no stored date, so the current date and time
            // are printed instead, for example "05/Mar/2024" and "9:07".
            if (!hasNameObject)
            {
                dateText = Microsoft.VisualBasic.Strings.Format(Microsoft.VisualBasic.DateAndTime.Now, "dd/MMM/yyyy");
                timeText = Microsoft.VisualBasic.Strings.Format(Microsoft.VisualBasic.DateAndTime.Now, "H:mm");
            }
            // The asterisk-framed calibration name and date block is left out when
            // requested_Calibration_Type is 2. The device lines above are always written.
            if (!(Calibrations[deviceIndex].requested_Calibration_Type == 2))
            {
                AddLine(ref lineIndex, ref PrinterNames);
                PrinterNames[lineIndex] = new string('*', LineWidth);
                text = "";
                text = nameText;
                AddLine(ref lineIndex, ref PrinterNames);
                PrinterNames[lineIndex] = "CALIBRATION NAME : " + text;
                text = dateText + " " + timeText;
                AddLine(ref lineIndex, ref PrinterNames);
                PrinterNames[lineIndex] = "CALIBRATION DATE : " + text;
                AddLine(ref lineIndex, ref PrinterNames);
                PrinterNames[lineIndex] = new string('*', LineWidth);
                AddLine(ref lineIndex, ref PrinterNames);
                PrinterNames[lineIndex] = " ";
            }
            // A selection above the first entry reports a single group. The first entry, or no
            // selection at all, goes to the else branch, which covers every object.
            if (App.Session.Forms2.frmPrint.gruppi.SelectedIndex > 0)
            {
                // The group index comes from the selected combo item's ItemData, not from its
                // position in the list.
                groupIndex = ((GroupItem)App.Session.Forms2.frmPrint.gruppi.Items[App.Session.Forms2.frmPrint.gruppi.SelectedIndex]).ItemData;
                // Hidden groups produce nothing at all, not even a heading.
                if (Calibrations[deviceIndex].GRUPPI_ARRAY[groupIndex].GroupISVisible)
                {
                    // EvaluateObjectFilter only ever sets its flag to true, so the flag must be
                    // cleared before each group's scan.
                    groupHasContent = false;
                    var groupObjectTotal = Calibrations[deviceIndex].num_oggetti;
                    for (objectIndex = 1; objectIndex <= groupObjectTotal; objectIndex++)
                    {
                        // Each object is tested for membership of the group through its
                        // groupNList. The scan stops at the first member that passes the filter.
                        if (Calibrations[deviceIndex].GroupArrayINTContiene(Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex].groupNList, deviceIndex, groupIndex))
                        {
                            EvaluateObjectFilter(deviceIndex, objectIndex, filters, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, ref groupHasContent);
                            if (groupHasContent)
                            {
                                break;
                            }
                        }
                    }
                    if (groupHasContent)
                    {
                        AddLine(ref lineIndex, ref PrinterNames);
                        PrinterNames[lineIndex] = " ";
                        AddLine(ref lineIndex, ref PrinterNames);
                        PrinterNames[lineIndex] = new string('*', LineWidth);
                        AddLine(ref lineIndex, ref PrinterNames);
                        // Group names, like object texts, are indexed by LanguageIndex + 1.
                        PrinterNames[lineIndex] = Calibrations[deviceIndex].GRUPPI_ARRAY[groupIndex].nome[LanguageIndex + 1];
                        AddLine(ref lineIndex, ref PrinterNames);
                        PrinterNames[lineIndex] = new string('*', LineWidth);
                        AddLine(ref lineIndex, ref PrinterNames);
                        PrinterNames[lineIndex] = " ";
                        objectCount = 0;
                        // Fills the form's Fufu grid with the group's objects in the chosen sort
                        // order and returns how many rows it wrote. The loop below depends on that
                        // grid.
                        FillGroupObjectGrid(deviceIndex, groupIndex, null, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, sortByVariable, ref objectCount);
                        var rowTotal = objectCount;
                        for (rowIndex = 1; rowIndex <= rowTotal; rowIndex++)
                        {
                            // Rows are read from index 1 up to objectCount. Column 2 holds the
                            // object index as text, which is turned into an int through Val and
                            // rounding.
                            objectIndex = checked((int)System.Math.Round(Microsoft.VisualBasic.Conversion.Val(CalibrationForms[deviceIndex].Fufu.Rows[rowIndex].Cells[2].Value)));
                            AppendObjectLine(deviceIndex, objectIndex, filters, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, ref readResult, ref text, ref valueText, ref valueExtra, ref lineIndex, labelWidth, separatorText, ref failed, ref readFromDevice);
                        }
                    }
                }
            }
            else
            {
                // With group ordering off, every object is printed in array order, from 1 to
                // num_oggetti, with no group headings.
                if (App.Session.Forms2.frmPrint.DataAreSortedByGroup.CheckState == System.Windows.Forms.CheckState.Unchecked)
                {
                    var allObjectTotal = Calibrations[deviceIndex].num_oggetti;
                    for (objectIndex = 1; objectIndex <= allObjectTotal; objectIndex++)
                        AppendObjectLine(deviceIndex, objectIndex, filters, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, ref readResult, ref text, ref valueText, ref valueExtra, ref lineIndex, labelWidth, separatorText, ref failed, ref readFromDevice);
                }
                else
                {
                    var groupNodes = new List<Node>();
                    // Collects the group nodes under the first root of the device's group and
                    // object tree. Groups are therefore printed in tree order rather than by group
                    // index.
                    ObjectReader.CollectGroupNodes(CalibrationForms[deviceIndex].ElencoGruppiEOggettiTreeDEV.Nodes[0], ref groupNodes);
                    var lastNode = groupNodes.Count - 1;
                    for(int nodeIndex = 0; nodeIndex <= lastNode; nodeIndex++)
                    {
                        var dataKey = groupNodes[nodeIndex].DataKey;
                        // A node with no DataKey yields a default tag, so its GroupIndex is that
                        // default value.
                        var tag = dataKey == null ? default(TreeNodeTag) : (TreeNodeTag)dataKey;
                        groupIndex = tag.GroupIndex;
                        if (Calibrations[deviceIndex].GRUPPI_ARRAY[groupIndex].GroupISVisible)
                        {
                            // Same per-group sequence as the single-group branch: clear the flag,
                            // test the members, then write the heading and rows only if something
                            // matched.
                            groupHasContent = false;
                            var nodeObjectTotal = Calibrations[deviceIndex].num_oggetti;
                            for (objectIndex = 1; objectIndex <= nodeObjectTotal; objectIndex++)
                            {
                                if (Calibrations[deviceIndex].GroupArrayINTContiene(Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex].groupNList, deviceIndex, groupIndex))
                                {
                                    EvaluateObjectFilter(deviceIndex, objectIndex, filters, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, ref groupHasContent);
                                    if (groupHasContent)
                                    {
                                        break;
                                    }
                                }
                            }
                            if (groupHasContent)
                            {
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = new string('*', LineWidth);
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = Calibrations[deviceIndex].GRUPPI_ARRAY[groupIndex].nome[LanguageIndex + 1];
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = new string('*', LineWidth);
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                objectCount = 0;
                                FillGroupObjectGrid(deviceIndex, groupIndex, null, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, sortByVariable, ref objectCount);
                                var nodeRowTotal = objectCount;
                                for (rowIndex = 1; rowIndex <= nodeRowTotal; rowIndex++)
                                {
                                    objectIndex = checked((int)System.Math.Round(Microsoft.VisualBasic.Conversion.Val(CalibrationForms[deviceIndex].Fufu.Rows[rowIndex].Cells[2].Value)));
                                    AppendObjectLine(deviceIndex, objectIndex, filters, includeDescription, includeDisplayId, includeFactoryName, exportLimits, exportValues, exportCurves, exportMaps, ref readResult, ref text, ref valueText, ref valueExtra, ref lineIndex, labelWidth, separatorText, ref failed, ref readFromDevice);
                                }
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Sets matches to true when the object's label passes all three text filters and its type
        /// is one that the enabled export options would print. The method never sets matches to
        /// false, so the caller must reset it. Its type-to-option mapping mirrors the output cases
        /// in AppendObjectLine. This lets BuildReport skip empty group headings without producing
        /// output.
        /// </summary>
        public static void EvaluateObjectFilter(int deviceIndex, int objectIndex, string[] filters, bool includeDescription, bool includeDisplayId, bool includeFactoryName, bool exportLimits, bool exportValues, bool exportCurves, bool exportMaps, ref bool matches)
        {
            var item = Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex];
            string label = "";
            // The label joins the enabled parts, in order factory name, display identifier,
            // description, with Separator placed only between non-empty parts. For example, with
            // only the last two parts enabled, the label is display id + Separator + description.
            if (includeFactoryName)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.FactoryName;
            }
            if (includeDisplayId)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.DisplayIdentifierOggetto[LanguageIndex + 1];
            }
            if (includeDescription)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.DescrizioneOggetto[LanguageIndex + 1];
            }
            // Every filter must pass, and each passes if it is empty or is a substring of the
            // upper-cased label. For example, filters "RPM", "", "" accept the label "Engine rpm
            // limit". The non-short-circuit operators evaluate all three tests.
            if ((Microsoft.VisualBasic.Strings.Len(filters[0]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[0], Microsoft.VisualBasic.CompareMethod.Binary) > 0) & (Microsoft.VisualBasic.Strings.Len(filters[1]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[1], Microsoft.VisualBasic.CompareMethod.Binary) > 0) & (Microsoft.VisualBasic.Strings.Len(filters[2]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[2], Microsoft.VisualBasic.CompareMethod.Binary) > 0))
            {
                switch (item.tipo)
                {
                    // Types 1, 6 and 9 depend on the values option.
                    case 1:
                    case 6:
                    case 9:
                        {
                            if (exportValues)
                            {
                                matches = true;
                            }

                            break;
                        }

                    // This list of types depends on the limits option. Type 21 is not in the list,
                    // so it never matches.
                    case 12:
                    case 13:
                    case 14:
                    case 15:
                    case 16:
                    case 17:
                    case 18:
                    case 19:
                    case 20:
                    case 22:
                    case 23:
                    case 24:
                    case 25:
                    case 26:
                    case 27:
                    case 28:
                    case 29:
                    case 30:
                        {
                            if (exportLimits)
                            {
                                matches = true;
                            }

                            break;
                        }

                    // Both curve groups share the curves option. They are kept as separate cases
                    // here, just as in AppendObjectLine.
                    case 60:
                    case 61:
                        {
                            if (exportCurves)
                            {
                                matches = true;
                            }

                            break;
                        }

                    case 2:
                    case 4:
                    case 7:
                    case 62:
                    case 64:
                    case 67:
                    case 72:
                    case 74:
                        {
                            if (exportCurves)
                            {
                                matches = true;
                            }

                            break;
                        }

                    // These types depend on the maps option. Any type not listed, including 50 and
                    // 51, leaves matches unchanged.
                    case 3:
                    case 5:
                    case 8:
                    case 63:
                    case 65:
                    case 68:
                    case 73:
                    case 75:
                        {
                            if (exportMaps)
                            {
                                matches = true;
                            }

                            break;
                        }
                }
            }

            item = null;
        }
        /// <summary>
        /// Writes the report lines for one object, but only if its label passes the filters and its
        /// type's export option is enabled. Otherwise nothing is added. The line, valueText,
        /// valueExtra and readResult parameters are passed by reference as scratch space and are
        /// overwritten on each call.
        /// </summary>
        public static void AppendObjectLine(int deviceIndex, int objectIndex, string[] filters, bool includeDescription, bool includeDisplayId, bool includeFactoryName, bool exportLimits, bool exportValues, bool exportCurves, bool exportMaps, ref bool readResult, ref string line, ref string valueText, ref string valueExtra, ref int lineIndex, int labelWidth, string separatorText, ref bool failed, ref bool readFromDevice)
        {
            // Four-byte buffer filled by Leggi_1_valore_per_oggetto for types 1 and 9.
            byte[] rawBytes = new byte[4];
            byte lowByte;
            ulong rawValue;
            double value;
            var item = Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex];
            string label = "";
            // Builds the label exactly as EvaluateObjectFilter does, so that both methods agree on
            // which objects pass the text filters.
            if (includeFactoryName)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.FactoryName;
            }

            if (includeDisplayId)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.DisplayIdentifierOggetto[LanguageIndex + 1];
            }

            if (includeDescription)
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(label, "", false) != 0)
                    label += Separator;
                label += item.DescrizioneOggetto[LanguageIndex + 1];
            }

            if ((Microsoft.VisualBasic.Strings.Len(filters[0]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[0], Microsoft.VisualBasic.CompareMethod.Binary) > 0) & (Microsoft.VisualBasic.Strings.Len(filters[1]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[1], Microsoft.VisualBasic.CompareMethod.Binary) > 0) & (Microsoft.VisualBasic.Strings.Len(filters[2]) == 0 | Microsoft.VisualBasic.Strings.InStr(Microsoft.VisualBasic.Strings.UCase(label), filters[2], Microsoft.VisualBasic.CompareMethod.Binary) > 0))
            {
                switch (item.tipo)
                {
                    // Types 50 and 51 pass the filter but write no line. The name object is
                    // already shown in the header.
                    case 50:
                        {
                            break;
                        }
                    case 51:
                        {
                            break;
                        }

                    case 6:
                        {
                            if (exportValues)
                            {
                                // The label is padded with underscores and then cut to labelWidth,
                                // so values line up in one column. For example, "RPM" with a width
                                // of 68 becomes "RPM" followed by 65 underscores, and longer
                                // labels are truncated.
                                line = Microsoft.VisualBasic.Strings.Left(label + new string('_', labelWidth), labelWidth) + separatorText + " ";
                                // The value is read as text from the object's start byte and byte
                                // length. Only valueText is printed, while the returned flag is
                                // kept in readResult.
                                readResult = ObjectReader.ReadObjectText(deviceIndex, item.byte_inizio.QByte, item.lunghezza_in_bytes.QByte, Calibrations[deviceIndex].Base.Devicename, Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ref valueText, ref valueExtra, item.GiaLetto, readFromDevice);
                                line = line + valueText;
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = line;
                            }

                            break;
                        }

                    case 9:
                        {
                            if (exportValues)
                            {
                                line = Microsoft.VisualBasic.Strings.Left(label + new string('_', labelWidth), labelWidth) + separatorText + " ";
                                Calibrations[deviceIndex].Leggi_1_valore_per_oggetto(ReadSource.Device, deviceIndex, ref Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex], ref rawBytes, Calibrations[deviceIndex].Base.Devicename, Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), readFromDevice);
                                // Only the first buffer byte is decoded, using the object's bit
                                // length (QBit) and signedness, and then formatted with the format
                                // of row 2.
                                value = item.riga[2].Scaling.bintoing_edit_bit(rawBytes[0], item.lunghezza_in_bytes.QBit, item.Signed);
                                line = line + CalneZa.StringModule.FORMATTA_VALORE(value, item.riga[2].Format);
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = line;
                            }

                            break;
                        }

                    case 1:
                        {
                            if (exportValues)
                            {
                                line = Microsoft.VisualBasic.Strings.Left(label + new string('_', labelWidth), labelWidth) + separatorText + " ";
                                Calibrations[deviceIndex].Leggi_1_valore_per_oggetto(ReadSource.Device, deviceIndex, ref Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex], ref rawBytes, Calibrations[deviceIndex].Base.Devicename, Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), readFromDevice);
                                // The four buffer bytes are read as one unsigned 32-bit value in
                                // the platform byte order.
                                rawValue = System.BitConverter.ToUInt32(rawBytes, 0);
                                // Variables of two or more bytes pass the whole value for scaling.
                                // Single-byte variables pass only the low byte, and the checked
                                // cast throws if the value is above 255.
                                if (!(item.BytesSingolaVar < 2))
                                    value = item.riga[2].Scaling.Bintoing_X(rawValue, (int)item.BytesSingolaVar, item.Signed);
                                else
                                {
                                    lowByte = checked((byte)rawValue);
                                    value = item.riga[2].Scaling.Bintoing_X(lowByte, (int)item.BytesSingolaVar, item.Signed);
                                }

                                line = line + CalneZa.StringModule.FORMATTA_VALORE(value, item.riga[2].Format);
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = line;
                            }

                            break;
                        }

                    case 12:
                    case 13:
                    case 14:
                    case 15:
                    case 16:
                    case 17:
                    case 18:
                    case 19:
                    case 20:
                    case 22:
                    case 23:
                    case 24:
                    case 25:
                    case 26:
                    case 27:
                    case 28:
                    case 29:
                    case 30:
                        {
                            if (exportLimits)
                            {
                                line = Microsoft.VisualBasic.Strings.Left(label + new string('_', labelWidth), labelWidth) + separatorText + " ";
                                // Limits are not read from the device here. They are taken from
                                // limiticalcolati using the object's type code as the index.
                                value = Calibrations[deviceIndex].limiticalcolati[item.tipo];
                                line = line + CalneZa.StringModule.FORMATTA_VALORE(value, item.riga[2].Format);
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = line;
                            }

                            break;
                        }

                    case 60:
                    case 61:
                        {
                            if (exportCurves)
                            {
                                // A curve prints as a blank line, its label and another blank
                                // line, followed by the table rows that AppendTableLines adds and
                                // that can set failed.
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = label;
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                AppendTableLines(deviceIndex, ref objectIndex, ref separatorText, ref PrinterNames, ref lineIndex, ref failed);
                            }

                            break;
                        }

                    case 2:
                    case 4:
                    case 7:
                    case 62:
                    case 64:
                    case 67:
                    case 72:
                    case 74:
                        {
                            if (exportCurves)
                            {
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = label;
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                AppendTableLines(deviceIndex, ref objectIndex, ref separatorText, ref PrinterNames, ref lineIndex, ref failed);
                            }

                            break;
                        }

                    case 3:
                    case 5:
                    case 8:
                    case 63:
                    case 65:
                    case 68:
                    case 73:
                    case 75:
                        {
                            if (exportMaps)
                            {
                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                // For maps with ThreeD_type set, the heading also shows the row 1
                                // variable name and the Z-axis value, formatted with row 1's
                                // format.
                                if (item.ThreeD_type)
                                {
                                    AddLine(ref lineIndex, ref PrinterNames);
                                    PrinterNames[lineIndex] = label + " - " + item.riga[1].VarName + " :" + CalneZa.StringModule.FORMATTA_VALORE(ValueCalculator.GetZAxisValue(deviceIndex, objectIndex), item.riga[1].Format);
                                }
                                else
                                {
                                    AddLine(ref lineIndex, ref PrinterNames);
                                    PrinterNames[lineIndex] = label;
                                }

                                AddLine(ref lineIndex, ref PrinterNames);
                                PrinterNames[lineIndex] = " ";
                                // The table rows come after the heading, using the same separator
                                // and line counter, so the later objects continue from the line
                                // after the table.
                                AppendTableLines(deviceIndex, ref objectIndex, ref separatorText, ref PrinterNames, ref lineIndex, ref failed);
                            }

                            break;
                        }
                }
            }

            item = null;
        }
    }
}
