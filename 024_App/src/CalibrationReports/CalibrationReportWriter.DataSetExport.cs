/*
 * Builds rows of the "CalibrationValues" table in a DataSet from calibration object descriptors
 * held in the shared device registry, and adds two small helpers for shared arrays.
 * AddCalibrationRow looks up one descriptor by device and object index and tests it against up to
 * three text filters. By the descriptor's type it then either adds one row of metadata plus a
 * value read from the device, passes the object on to gmjpxe3sek, or adds nothing. ResolveFormat
 * chooses the number format used when values are formatted. ExpandArray grows a string array by
 * one slot, and ComputeMaxLineLength scans the shared PrinterNames array to set the shared
 * LineWidth.
 */
using CalibrationReports;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using static CalibrationReports.CalibrationReportWriter;

namespace CalibrationReports
{
    internal sealed partial class CalibrationReportWriter
    {
        /// <summary>
        /// Returns the literal "MAX" when useMaxFormat is set, so every call that formats through
        /// it switches together; otherwise the descriptor's own format passes through unchanged,
        /// even when it is null or empty.
        /// </summary>
        public static string ResolveFormat(bool useMaxFormat, string format)
        {
            if (useMaxFormat)
                return "MAX";
            else
            {
                return format;
            }
        }
        /// <summary>
        /// Reads the descriptor at OGGETTI_ARRAY[objectIndex] of the device's calibration and adds
        /// at most one row for single-value types, so the DataSet must already hold a
        /// "CalibrationValues" table with the columns named below. readOk is written only in the
        /// text case and otherwise keeps the caller's value; forceRead is only passed on to the
        /// reads.
        /// </summary>
        public static void AddCalibrationRow(DataSet dataSet, int deviceIndex, int objectIndex, string groupId, string[] filters, bool filterOnDescription, bool filterOnName, bool filterOnFactoryName, bool includeOther, bool includeSingleValues, bool includeOpenArrays, bool includeClosedArrays, ref bool readOk, ref bool forceRead, bool useMaxFormat)
        {
            // The read fills these four bytes; the numeric case decodes all four as one UInt32,
            // while the bit case uses only the first byte.
            byte[] rawBytes = new byte[4];
            byte byteValue;
            ulong rawValue;
            double scaledValue;
            string textValue = "";
            string binaryText = "";
            CalneZa.OggettoDescrittoreClass descriptor = AppState.DeviceRegistry.Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex];
            ///======== I FILTRI
            string filterText = "";
            // Factory name, name and description are joined with Separator between them, so a
            // filter term could also match across the boundary of two joined fields.
            if (filterOnFactoryName)
            {
                // Separator is added only once some text exists, so with only the description
                // enabled the filter text is the bare description; with factory name and
                // description enabled it is FactoryName + Separator + description.
                if (Operators.CompareString(filterText, "", false) != 0)
                    filterText = filterText + Separator;
                filterText = filterText + ((CalneZa.OggettoDescrittoreClass)descriptor).FactoryName;
            }
            if (filterOnName)
            {
                if (Operators.CompareString(filterText, "", false) != 0)
                    filterText = filterText + Separator;
                // Names and descriptions are indexed by LanguageId + 1; the checked addition
                // throws rather than wrapping on overflow.
                filterText = filterText + ((CalneZa.OggettoDescrittoreClass)descriptor).DisplayIdentifierOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)];
            }
            if (filterOnDescription)
            {
                if (Operators.CompareString(filterText, "", false) != 0)
                    filterText = filterText + Separator;
                filterText = filterText + ((CalneZa.OggettoDescrittoreClass)descriptor).DescrizioneOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)];
            }
            // Each of the three terms passes when it is empty (Len of null is also 0) or is found
            // in the upper-cased filter text by a case-sensitive binary search, so a term matches
            // only as written in upper case. All three must pass, so filters needs at least three
            // elements. With no field enabled the text is empty and any non-empty term rejects the
            // object. Example: term "TEMP" against "Max temp" searches "MAX TEMP" and passes.
            bool variabile_valida = ((Strings.Len(filters[0]) == 0 | Strings.InStr(Strings.UCase(filterText), filters[0], CompareMethod.Binary) > 0) & (Strings.Len(filters[1]) == 0 | Strings.InStr(Strings.UCase(filterText), filters[1], CompareMethod.Binary) > 0) & (Strings.Len(filters[2]) == 0 | Strings.InStr(Strings.UCase(filterText), filters[2], CompareMethod.Binary) > 0));
            if (variabile_valida)
            {
                switch (((CalneZa.OggettoDescrittoreClass)descriptor).tipo)
                {
                    case (short)CalneZa.eTipoVar.daText:
                        if (includeSingleValues)
                        {
                            // Adding the value 1 fills only the first column and leaves the others
                            // at their defaults. The row is in the table before the device is
                            // read, so if the read throws, the row stays with the blank values set
                            // below.
                            DataRow r = dataSet.Tables["CalibrationValues"].Rows.Add(new object[]
                            {
                            1
                            });
                            // Text columns go through PULISCI_STRINGA_PER_XML; the boolean and
                            // numeric columns are stored as they are.
                            r["GroupID"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(groupId);
                            r["FactoryName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).FactoryName);
                            r["VarName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DisplayIdentifierOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            r["Desc"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DescrizioneOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            // Text objects have no limits, unit or scaling, so these columns are
                            // blank, Var_Signed is false and Var_ItemSize is not set.
                            r["Var_MinEdit"] = "";
                            r["Var_Value"] = "";
                            r["Var_BinValue"] = "";
                            r["Var_MaxEdit"] = "";
                            r["Var_Unit"] = "";
                            r["Var_Scaling"] = "";
                            r["Var_Signed"] = false;
                            r["Exportable"] = ((CalneZa.OggettoDescrittoreClass)descriptor).Exportable;
                            r["Notes"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).Notes);
                            textValue = "";
                            // Reads lunghezza_in_bytes.QByte characters starting at
                            // byte_inizio.QByte into textValue and binaryText; the call's result
                            // becomes readOk.
                            readOk = ObjectReader.ReadCharString(deviceIndex, ((CalneZa.OggettoDescrittoreClass)descriptor).byte_inizio.QByte, ((CalneZa.OggettoDescrittoreClass)descriptor).lunghezza_in_bytes.QByte, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.Devicename, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), ref textValue, ref binaryText, ((CalneZa.OggettoDescrittoreClass)descriptor).GiaLetto, forceRead);
                            r["Var_Value"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(textValue);
                            r["Var_BinValue"] = binaryText;
                        }
                        break;
                    /// =============MULTIVALORI (solo una parte dei vari array)
                    case (short)CalneZa.eTipoVar.daTextVetApertoUnicaRiga:
                    // These single-row array types, like the row-2 vector and UNION types below,
                    // fall through to break and add no row.
                    case (short)CalneZa.eTipoVar.daTextVetChiusoUnicaRiga:
                        break;
                    /// =================================== VARIABILE BIT
                    case (short)CalneZa.eTipoVar.BitVar:
                        if (includeSingleValues)
                        {
                            DataRow r = dataSet.Tables["CalibrationValues"].Rows.Add(new object[]
                            {
                            1
                            });
                            r["GroupID"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(groupId);
                            r["FactoryName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).FactoryName);
                            r["VarName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DisplayIdentifierOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            r["Desc"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DescrizioneOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            // Bit limits use riga[2].Format directly and not ResolveFormat, so
                            // useMaxFormat changes only Var_Value for bit variables.
                            r["Var_MinEdit"] = Strings.Trim(CalneZa.StringModule.FORMATTA_VALORE(((CalneZa.RigaClass)descriptor.riga[2]).MinEdit, ((CalneZa.RigaClass)descriptor.riga[2]).Format));
                            r["Var_Value"] = "";
                            r["Var_BinValue"] = "";
                            r["Var_MaxEdit"] = Strings.Trim(CalneZa.StringModule.FORMATTA_VALORE(((CalneZa.RigaClass)descriptor.riga[2]).MaxEdit, ((CalneZa.RigaClass)descriptor.riga[2]).Format));
                            r["Var_Unit"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.RigaClass)descriptor.riga[2]).Unita);
                            r["Var_Scaling"] = descriptor.riga[2].Scaling.Show("", "; ");
                            r["Var_Signed"] = ((CalneZa.OggettoDescrittoreClass)descriptor).Signed;
                            r["Var_ItemSize"] = ((CalneZa.OggettoDescrittoreClass)descriptor).BytesSingolaVar;
                            r["Exportable"] = ((CalneZa.OggettoDescrittoreClass)descriptor).Exportable;
                            r["Notes"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).Notes);
                            // The descriptor slot is passed by reference, so the read can update
                            // the stored descriptor as well as fill rawBytes.
                            AppState.DeviceRegistry.Calibrations[deviceIndex].Leggi_1_valore_per_oggetto(ReadSource.IsOnline, deviceIndex, ref AppState.DeviceRegistry.Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex], ref rawBytes, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.Devicename, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), forceRead);
                            // Only the first byte is converted, using the QBit length and the
                            // Signed flag, into the scaled value.
                            scaledValue = descriptor.riga[2].Scaling.bintoing_edit_bit((uint)rawBytes[0], ((CalneZa.OggettoDescrittoreClass)descriptor).lunghezza_in_bytes.QBit, ((CalneZa.OggettoDescrittoreClass)descriptor).Signed);
                            r["Var_Value"] = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, ResolveFormat(useMaxFormat, ((CalneZa.RigaClass)descriptor.riga[2]).Format));
                            // The raw byte is stored as a number here, whereas the numeric case
                            // stores a string.
                            r["Var_BinValue"] = rawBytes[0];
                        }
                        break;
                    /// =================================== VARIABILE NUMERICA
                    case (short)CalneZa.eTipoVar.NumericVar:
                        if (includeSingleValues)
                        {
                            DataRow r = dataSet.Tables["CalibrationValues"].Rows.Add(new object[]
                            {
                            1
                            });
                            r["GroupID"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(groupId);
                            r["FactoryName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).FactoryName);
                            r["VarName"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DisplayIdentifierOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            r["Desc"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).DescrizioneOggetto[checked(AppState.DeviceRegistry.LanguageId + 1)]);
                            // Numeric limits go through ResolveFormat, so with useMaxFormat all
                            // three value columns use "MAX".
                            r["Var_MinEdit"] = Strings.Trim(CalneZa.StringModule.FORMATTA_VALORE(((CalneZa.RigaClass)descriptor.riga[2]).MinEdit, ResolveFormat(useMaxFormat, ((CalneZa.RigaClass)descriptor.riga[2]).Format)));
                            r["Var_Value"] = "";
                            r["Var_BinValue"] = "";
                            r["Var_MaxEdit"] = Strings.Trim(CalneZa.StringModule.FORMATTA_VALORE(((CalneZa.RigaClass)descriptor.riga[2]).MaxEdit, ResolveFormat(useMaxFormat, ((CalneZa.RigaClass)descriptor.riga[2]).Format)));
                            r["Var_Unit"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.RigaClass)descriptor.riga[2]).Unita);
                            r["Var_Scaling"] = descriptor.riga[2].Scaling.Show("", "; ");
                            r["Var_Signed"] = ((CalneZa.OggettoDescrittoreClass)descriptor).Signed;
                            r["Var_ItemSize"] = ((CalneZa.OggettoDescrittoreClass)descriptor).BytesSingolaVar;
                            r["Exportable"] = ((CalneZa.OggettoDescrittoreClass)descriptor).Exportable;
                            r["Notes"] = CalneZa.StringModule.PULISCI_STRINGA_PER_XML(((CalneZa.OggettoDescrittoreClass)descriptor).Notes);
                            AppState.DeviceRegistry.Calibrations[deviceIndex].Leggi_1_valore_per_oggetto(ReadSource.IsOnline, deviceIndex, ref AppState.DeviceRegistry.Calibrations[deviceIndex].OGGETTI_ARRAY[objectIndex], ref rawBytes, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.Devicename, AppState.DeviceRegistry.Calibrations[deviceIndex].Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), forceRead);
                            // BitConverter decodes in the machine's byte order; on little-endian
                            // hardware the bytes {0x34, 0x12, 0, 0} give 0x1234, that is 4660.
                            rawValue = System.BitConverter.ToUInt32(rawBytes, 0);
                            // Items of two or more bytes hand the whole 32-bit value to Bintoing_X
                            // together with the item size.
                            if (((CalneZa.OggettoDescrittoreClass)descriptor).BytesSingolaVar >= 2)
                                scaledValue = descriptor.riga[2].Scaling.Bintoing_X(rawValue, (int)((CalneZa.OggettoDescrittoreClass)descriptor).BytesSingolaVar, ((CalneZa.OggettoDescrittoreClass)descriptor).Signed);
                            else
                            {
                                // For a one-byte or zero-size item, the checked cast throws
                                // OverflowException when rawValue exceeds 255, for example 256
                                // from the bytes {0, 1, 0, 0}.
                                byteValue = checked((byte)rawValue);
                                scaledValue = descriptor.riga[2].Scaling.Bintoing_X((ulong)byteValue, (int)((CalneZa.OggettoDescrittoreClass)descriptor).BytesSingolaVar, ((CalneZa.OggettoDescrittoreClass)descriptor).Signed);
                            }
                            r["Var_Value"] = CalneZa.StringModule.FORMATTA_VALORE(scaledValue, ResolveFormat(useMaxFormat, ((CalneZa.RigaClass)descriptor.riga[2]).Format));
                            // Var_BinValue keeps the unscaled value as a decimal string.
                            r["Var_BinValue"] = rawValue.ToString();
                        }
                        break;
                    /// =========================================== VETTORI BIT (apertura o chiusura di varie righe)
                    case (short)CalneZa.eTipoVar.databitVetAperto:
                    case (short)CalneZa.eTipoVar.databitVetChiuso:
                        // Bit vectors of both the open and the closed type are gated by
                        // includeOpenArrays.
                        if (includeOpenArrays)
                            gmjpxe3sek(dataSet, deviceIndex, objectIndex, groupId, useMaxFormat);
                        break;
                    /// ======VETTORI (apertura o chiusura di varie righe)
                    case (short)CalneZa.eTipoVar.dataVetAperto:
                    case (short)CalneZa.eTipoVar.dataMatrice:
                    case (short)CalneZa.eTipoVar.databyteVet4ValoriFissiChiuso:
                    case (short)CalneZa.eTipoVar.databit4ValoriFissiChiuso:
                    case (short)CalneZa.eTipoVar.BitVetChiuso_4_valori_fissi:
                    case (short)CalneZa.eTipoVar.NumVetChiuso_4_valori_fissi:
                    case (short)CalneZa.eTipoVar.Numeric2DArray:
                    case (short)CalneZa.eTipoVar.databitMatrice:
                        // This group is also gated by includeOpenArrays; only the next group
                        // depends on includeClosedArrays.
                        if (includeOpenArrays)
                            gmjpxe3sek(dataSet, deviceIndex, objectIndex, groupId, useMaxFormat);
                        break;
                    case (short)CalneZa.eTipoVar.dataVetChiuso:
                    case (short)CalneZa.eTipoVar.dataMatriceChiusa:
                    case (short)CalneZa.eTipoVar.databyteVet4ValoriFissiAperto:
                    case (short)CalneZa.eTipoVar.databit4ValoriFissiAperto:
                    case (short)CalneZa.eTipoVar.BitVetAperto_4_valori_fissi:
                    case (short)CalneZa.eTipoVar.NumVetAperto_4_valori_fissi:
                    case (short)CalneZa.eTipoVar.Numeric2DArrayChiuso:
                    case (short)CalneZa.eTipoVar.databitMatriceChiusa:
                        // Every array-like type that is included is handed to gmjpxe3sek with the
                        // same DataSet, indexes, group and format flag; this method adds no row
                        // for it.
                        if (includeClosedArrays)
                            gmjpxe3sek(dataSet, deviceIndex, objectIndex, groupId, useMaxFormat);
                        break;
                    ///  ====VETTORIALI della RIGA 2 (quando sono APERTI)
                    case (short)CalneZa.eTipoVar.databytevetApertoRiga2per_ETICHETTE_LISTA_VET_APERTO:
                    case (short)CalneZa.eTipoVar.databitvetApertoRiga2da_ETICHETTE_LISTA_VET_APERTO:
                    case (short)CalneZa.eTipoVar.databyteApertoNo_ETICHETTE_LISTA_VET_APERTO:
                    case (short)CalneZa.eTipoVar.databitApertoNo_ETICHETTE_LISTA_VET_APERTO:
                        break;
                    case (short)CalneZa.eTipoVar.UNION_2x8bits:
                    case (short)CalneZa.eTipoVar.UNION_4x8bits:
                    case (short)CalneZa.eTipoVar.UNION_2x8bits2valfissiunvet:
                    case (short)CalneZa.eTipoVar.UNION_4x8bits4valfissiunvet:
                    case (short)CalneZa.eTipoVar.UNION_2x8bits2valfissiunvet_nobit:
                    case (short)CalneZa.eTipoVar.UNION_4x8bits4valfissiunvet_nobit:
                    case (short)CalneZa.eTipoVar.UNION_Floatx4Int16x8:
                    case (short)CalneZa.eTipoVar.UNION_Floatx4Int16x8Float:
                        break;
                }
            }
            descriptor = null;
        }
        /// <summary>
        /// Grows items by one slot and keeps the existing elements, then returns in lastIndex the
        /// index of the new empty slot. Example: length 3 (UBound 2) gives lastIndex 3 and a new
        /// array of length 4 with items[3] null; a zero-length array (UBound -1) gives lastIndex 0
        /// and length 1.
        /// </summary>
        public static void ExpandArray(ref int lastIndex, ref string[] items)
        {
            lastIndex = checked(Information.UBound((Array)items, 1) + 1);
            items = (string[])Utils.CopyArray((Array)items, (Array)new string[checked(lastIndex + 1)]);
        }
        /// <summary>
        /// Sets the shared LineWidth to the longest trimmed entry of PrinterNames from index 1
        /// upward, skipping entries that begin with ten asterisks; index 0 is never read.
        /// </summary>
        public static void ComputeMaxLineLength()
        {
            // Reset first, so a list shorter than on an earlier call gives a smaller width.
            LineWidth = 0;
            int i;
            int length;

                int upper = Information.UBound((Array)PrinterNames, 1);
                for (i = 1; i <= upper; i = checked(i + 1))
                {
                    // Empty entries, and null ones, since CompareString treats null as empty, are
                    // replaced in the shared array by a single space, which trims to length 0 and
                    // leaves the width unchanged.
                    if (Operators.CompareString(PrinterNames[i], "", false) == 0)
                        PrinterNames[i] = " ";
                    // Left returns the whole string when it is shorter than ten characters, so
                    // only entries at least ten long that start with ten asterisks are skipped.
                    // Example: " ", "  ABC ", "**********X" give 0, 3 and skipped, so LineWidth is
                    // 3.
                    if (Operators.CompareString(Strings.Left(PrinterNames[i], 10), new string('*', 10), false) != 0)
                    {
                        length = Strings.Len(Strings.Trim(PrinterNames[i]));
                        if (length > LineWidth)
                            LineWidth = length;
                    }
                }

        }
    }
}
