using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using System.ComponentModel.Design;
using GallaNor;
using CalneZa;
using ElneTix;
using Microsoft.VisualBasic;
using static Microsoft.VisualBasic.Strings;
using static CalneZa.CommonModuleAC;
using static CalneZa.StringModule;

namespace ElneTix
{
    /// <summary>
    /// Instances are mutable, and each loader assigns new objects to Channels, CanaleTempi and
    /// CoordinatePuntiCanale, so Clone is the way to keep an independent snapshot of a part.
    /// </summary>
    public class PartClass : ICloneable
    {
        /// <summary>
        /// One row per channel, with the columns defined in InitPart. Every loader indexes these
        /// rows and the two MemoryBasedChannel arrays with the same number, so row i describes
        /// CoordinatePuntiCanale[i] and CanaleTempi[i].
        /// </summary>
        public System.Data.DataTable Channels;

        //Verifica se la colonna contenente il tempo assoluto è valida
        public bool timeFlag;

        //Array dei canali che fungono da riferimento temporale per gli altri canali 
        public MemoryBasedChannel[] CanaleTempi;

        //Array dei valori di ciascun canale
        public MemoryBasedChannel[] CoordinatePuntiCanale;

        //Inizio di questa parte
        public DateTime DataInizioParte;

        //Fine di questa parte
        public DateTime DataFineParte;

        //Durata di questa parte
        public double Duration;

        //Frequenza media di campionamento di questa parte
        public double AverageSamplingRate;

        //Intestazione di questa parte
        public string IntestazioneMiaSessione;

        //Tempi dei trigger, se presenti.
        public double[] TriggerTime;

        //Informazioni su questa Part provenienti dal file MDF
        public ElneTix.CommonStructures.fileInfo MDFInfoParte;

        //è vero se le informazioni MDFInfoParte sono state valorizzate
        public bool MDFInfoParteIsFilled = false;

        /// <summary>
        /// Writes the part in this order. First an Int32 byte count and the BinaryFormatter image
        /// of Channels, then an Int32 channel count. For each channel: a Boolean enabled flag, an
        /// Int32 sample count, and a Boolean time flag followed either by an Int32 byte count plus
        /// the time doubles or by an Int32 reference index; then an Int32 data byte count and the
        /// samples in raw form. Last come start and end as DateTime.ToBinary Int64 values and
        /// Duration as a double. LoadFromBinary reads the same sequence, so both must change
        /// together. Returns false after message 63 if a channel's values cannot be fetched, with
        /// the writer already partly written.
        /// </summary>
        internal bool SaveToBinary(Form ownerform, BinaryWriter writer)
        {
            // Passed by ref to every ScaleConverter conversion in the sample loop below.
            bool conversionError = false;
            MemoryStream tableStream = null;
            byte[] tableBytes = null;
            //Scarico la data grid nel file binario
            tableStream = new MemoryStream();
            // The DataTable is serialized with its schema, so columns added by InitPart or
            // FixChannelFields travel with the stream and come back on load.
            BinaryFormatter formatter = new BinaryFormatter();
            formatter.Serialize(tableStream, Channels);
            // Length - 1 + 1 is the stream length, so the buffer holds the whole table image;
            // Convert.ToInt32 throws OverflowException for an image larger than Int32.MaxValue
            // bytes.
            tableBytes = new byte[Convert.ToInt32(tableStream.Length) - 1 + 1];
            // Serialize leaves the position at the end, and reading from there would copy nothing
            // into the buffer, so the stream is rewound first.
            tableStream.Seek(0, SeekOrigin.Begin);
            tableStream.Read(tableBytes, 0, Convert.ToInt32(tableStream.Length));
            tableStream.Close();
            // The length prefix lets LoadFromBinary take exactly this many bytes with ReadBytes
            // before deserializing.
            writer.Write(tableBytes.Length);
            writer.Write(tableBytes);

            //Scarico il numero di canali nel file
            writer.Write((int)CoordinatePuntiCanale.Length);
            int channelIndex = 0;
            channelIndex = 0;
            // The channel count comes from CoordinatePuntiCanale, while the lengths come from
            // CanaleTempi and the scale settings from Channels rows. All three are indexed by
            // channelIndex, so each needs at least as many entries as CoordinatePuntiCanale.
            for (; channelIndex <= CoordinatePuntiCanale.Length - 1; channelIndex++)
            {
                //Per ogni canale scarico se è abilitato
                writer.Write(CoordinatePuntiCanale[channelIndex].GetEnabled());
                //Scarico la lunghezza del canale
                int length = CanaleTempi[channelIndex].GetArrayLength();
                // The sample count is taken from the time channel, and the value loop below reads
                // exactly this many entries from the values array as well.
                writer.Write(length);
                bool isTimeChannel = false;
                // Only channel 0 writes its time samples. Every other channel writes reference
                // index 0, which LoadFromBinary resolves by cloning the time channel already
                // stored at that index. Example: with three channels the stream holds one time
                // block followed by two references to it.
                if (channelIndex == 0)
                {
                    isTimeChannel = true;
                    writer.Write(isTimeChannel);
                    //Scarico i dati temporali 
                    double[] timeValues = new double[0]; if (!CanaleTempi[channelIndex].GetValues(ref timeValues))
                    {
                        //Errore in gestione memoria imprevisto
                        string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                        return false;
                    }
                    int timeBytes = 0;
                    // Eight bytes per double, so 1000 samples give 8000. LoadFromBinary reads this
                    // number but bounds its loop with the sample count.
                    timeBytes = 8 * (int)CanaleTempi[channelIndex].GetArrayLength();
                    writer.Write(timeBytes);
                    for (int sample = 0; sample <= (int)CanaleTempi[channelIndex].GetArrayLength() - 1; sample++)
                    {
                        double timeValue = timeValues[sample];
                        writer.Write(timeValue);
                    }
                }
                else
                {
                    isTimeChannel = false;
                    writer.Write(isTimeChannel);
                    int referenceIndex = 0;
                    writer.Write(referenceIndex);
                }

                // The three gain/offset pairs of the row build the ScaleConverter that turns
                // stored engineering values back into raw form; the remaining constructor
                // arguments are 1, 0, 0, 0, 0 here and in LoadFromBinary. G3 and O3 are read
                // without a column check, so the table must already carry them, as InitPart and
                // FixChannelFields provide.
                double g1 = System.Convert.ToDouble(Channels.Rows[channelIndex]["G1"]);
                double o1 = System.Convert.ToDouble(Channels.Rows[channelIndex]["O1"]);
                double g2 = System.Convert.ToDouble(Channels.Rows[channelIndex]["G2"]);
                double o2 = System.Convert.ToDouble(Channels.Rows[channelIndex]["O2"]);
                double g3 = System.Convert.ToDouble(Channels.Rows[channelIndex]["G3"]);
                double o3 = System.Convert.ToDouble(Channels.Rows[channelIndex]["O3"]);
                ScaleConverter scaler = new ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0);
                // Size is the raw sample width in bytes and picks the write path below: 4 or 8 for
                // float channels, 1, 2 or 4 for integer ones.
                int size = System.Convert.ToInt32(Channels.Rows[channelIndex]["Size"]);
                bool signed = System.Convert.ToBoolean(Channels.Rows[channelIndex]["Signed"]);
                bool isFloat = false;
                // A table without an IsFloat column is treated as integer storage for every
                // channel.
                if (Channels.Columns.Contains("IsFloat"))
                {
                    isFloat = System.Convert.ToBoolean(Channels.Rows[channelIndex]["IsFloat"]);
                }

                // Byte count of the raw block, e.g. size 2 and 1000 samples give 2000. It is
                // written as a header only; LoadFromBinary reads samples by size and count.
                int dataBytes = size * length;
                writer.Write(dataBytes);

                // The engineering values of the channel, one per sample, indexed up to length - 1
                // from the time channel's length.
                double[] values = new double[0]; if (!CoordinatePuntiCanale[channelIndex].GetValues(ref values))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                    return false;
                }

                for (int sample = 0; sample <= length - 1; sample++)
                {
                    double value = values[sample];

                    // Float channels are converted with the X_Single or X_Double method and
                    // written as 4 or 8 bytes. Any other size writes nothing for the sample, and
                    // continue skips the integer path in every case.
                    if (isFloat)
                    {
                        switch (size)
                        {
                            case 4:
                                // An exception from conversion or writing is caught and the loop
                                // goes on with the next sample, which then has no bytes in the
                                // stream.
                                try
                                {
                                    value = scaler.IngToIng_Scaled_to_Orig_X_Single(System.Convert.ToSingle(value), ref conversionError);
                                    writer.Write(Convert.ToSingle(value));
                                }
                                catch { }
                                break;
                            case 8:
                                try
                                {
                                    value = scaler.IngToIng_Scaled_to_Orig_X_Double(System.Convert.ToDouble(value), ref conversionError);
                                    writer.Write(Convert.ToDouble(value));
                                }
                                catch { }
                                break;
                            default:
                                //Dimensione non gestita: ignora
                                break;
                        }
                        continue;
                    }

                    // Integer channels: Ingtobin_X receives the value with size and signed and
                    // returns the raw pattern as a ulong, which is narrowed to 1, 2 or 4 bytes.
                    // Convert.ToByte, ToUInt16 and ToUInt32 throw OverflowException when the ulong
                    // exceeds the target type, and such a sample is not written. Sizes other than
                    // 1, 2 and 4 write nothing.
                    ulong rawValue = scaler.Ingtobin_X(value, size, signed, ref conversionError);

                    switch (size)
                    {
                        case 1:
                            try
                            {
                                writer.Write(Convert.ToByte(rawValue));
                            }
                            catch { }
                            break;
                        case 2:
                            try
                            {
                                writer.Write(Convert.ToUInt16(rawValue));
                            }
                            catch { }
                            break;
                        case 4:
                            try
                            {
                                writer.Write(Convert.ToUInt32(rawValue));
                            }
                            catch { }
                            break;
                    }
                }
            }

            //Scarico la data e l'ora di inizio zero di questa part nel file.
            writer.Write(DataInizioParte.ToBinary());
            //Scarico la data e l'ora di fine zero di questa part nel file.
            writer.Write(DataFineParte.ToBinary());

            //Scarico la Durata 
            writer.Write(Duration);

            // Nothing follows Duration for this part; LoadFromBinary reads its optional trigger
            // block only for sessionVersion 3 or later and only when the stream still has bytes
            // left.
            return true;
        }

        /// <summary>
        /// Builds a part from an existing channel table without samples. The table is copied,
        /// missing columns get defaults, MARKER names are rewritten, and each row gets a two-point
        /// value channel (0, 0) with a two-point time channel (0, 1). The part then spans one
        /// second from the current time and has no triggers. Returns false after message 63 if a
        /// channel array cannot be sized.
        /// </summary>
        internal bool LoadFromChannelTable(Form ownerform, System.Data.DataTable channelTable, int sessionVersion)
        {
            bool result = true;
            // Copy duplicates schema and rows, so the column additions and renames below never
            // touch the caller's table.
            Channels = channelTable.Copy();
            //Forza Default se non presenti


            if (!Channels.Columns.Contains("GUID"))
            {
                // Each column added here gives every existing row its default value: empty GUID,
                // pen width 1, line type 0, empty formula, segment 0 and empty display name,
                // device name and symbol.
                DataColumn guidColumn = new DataColumn();
                guidColumn.ColumnName = "GUID";
                guidColumn.DataType = typeof(string);
                guidColumn.DefaultValue = "";
                Channels.Columns.Add(guidColumn);
            }

            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn penWidthColumn = new DataColumn();
                penWidthColumn.ColumnName = "LinePenWidth";
                penWidthColumn.DataType = typeof(int);
                penWidthColumn.DefaultValue = 1;
                Channels.Columns.Add(penWidthColumn);
            }

            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn lineTypeColumn = new DataColumn();
                lineTypeColumn.ColumnName = "LineType";
                lineTypeColumn.DataType = typeof(int);
                lineTypeColumn.DefaultValue = 0;
                Channels.Columns.Add(lineTypeColumn);
            }

            if (!Channels.Columns.Contains("Formula"))
            {
                DataColumn formulaColumn = new DataColumn();
                formulaColumn.ColumnName = "Formula";
                formulaColumn.DataType = typeof(string);
                formulaColumn.AllowDBNull = true;
                formulaColumn.DefaultValue = "";
                Channels.Columns.Add(formulaColumn);
            }

            if (!Channels.Columns.Contains("Segment"))
            {
                DataColumn segmentColumn = new DataColumn();
                segmentColumn.ColumnName = "Segment";
                segmentColumn.DataType = typeof(int);
                segmentColumn.DefaultValue = 0;
                Channels.Columns.Add(segmentColumn);
            }

            if (!Channels.Columns.Contains("DisplayName"))
            {
                DataColumn displayNameColumn = new DataColumn();
                displayNameColumn.ColumnName = "DisplayName";
                displayNameColumn.DataType = typeof(string);
                displayNameColumn.AllowDBNull = true;
                displayNameColumn.DefaultValue = "";
                Channels.Columns.Add(displayNameColumn);
            }

            if (!Channels.Columns.Contains("DeviceName"))
            {
                DataColumn deviceNameColumn = new DataColumn();
                deviceNameColumn.ColumnName = "DeviceName";
                deviceNameColumn.DataType = typeof(string);
                deviceNameColumn.AllowDBNull = true;
                deviceNameColumn.DefaultValue = "";
                Channels.Columns.Add(deviceNameColumn);
            }

            if (!Channels.Columns.Contains("IDSymbolBase64"))
            {
                DataColumn symbolColumn = new DataColumn();
                symbolColumn.ColumnName = "IDSymbolBase64";
                symbolColumn.DataType = typeof(string);
                symbolColumn.AllowDBNull = true;
                symbolColumn.DefaultValue = "";
                Channels.Columns.Add(symbolColumn);
            }

            // Both DisplayName and Name pass through disambiguazioneMarker, so a channel named
            // exactly MARKER becomes MARKER@EFI while other names stay unchanged.
            for (int rowIndex = 0; rowIndex <= Channels.Rows.Count - 1; rowIndex++)
            {
                string displayName = System.Convert.ToString(Channels.Rows[rowIndex]["DisplayName"]);
                Channels.Rows[rowIndex]["DisplayName"] = disambiguazioneMarker(displayName, rowIndex);
                string name = System.Convert.ToString(Channels.Rows[rowIndex]["Name"]);
                Channels.Rows[rowIndex]["Name"] = disambiguazioneMarker(name, rowIndex);
            }


            //Imposta la dimensione degli array
            int channelCount = Channels.Rows.Count;
            // Both arrays are sized from the table rows, which keeps row i, values i and times i
            // aligned.
            CoordinatePuntiCanale = new MemoryBasedChannel[channelCount];
            CanaleTempi = new MemoryBasedChannel[channelCount];

            List<string> loadErrors = new List<string>();

            //Per ogni canale: crea il canale Punti
            for (int channel = 0; channel <= channelCount - 1; channel++)
            {
                bool enabled = true;

                // Two points give every channel a drawable segment: values 0 and 0 at times 0 and
                // 1, matching the one-second Duration set at the end.
                int initialLength = 2;
                CoordinatePuntiCanale[channel] = new MemoryBasedChannel(initialLength);
                //Lo ridimensiona
                double[] values = new double[0]; if (!CoordinatePuntiCanale[channel].ResizeArray(ref values))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                    return false;
                }
                // Indexes 0 and 1 are written straight after ResizeArray, so this relies on it
                // returning an array of the length 2 given to the constructor.
                values[0] = 0;
                values[1] = 0;
                CoordinatePuntiCanale[channel].SetValues(values);
                CoordinatePuntiCanale[channel].SetEnabled(enabled);


                //Crea il canale tempi
                CanaleTempi[channel] = new MemoryBasedChannel(initialLength);
                //Lo ridimensiona
                double[] timeValues = new double[0]; if (!CanaleTempi[channel].ResizeArray(ref timeValues))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                    return false;
                }
                timeValues[0] = 0;
                timeValues[1] = 1;
                CanaleTempi[channel].SetValues(timeValues);
                CanaleTempi[channel].SetEnabled(enabled);
            }


            if (loadErrors.Count > 0)
            {
                //Emette messaggio di errore, se sono stati verificati problemi nel caricamente
                string[] names = loadErrors.ToArray();
                string message = string.Join("\n", names);
                string[] msgArgs = new string[] { message };
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 65, msgArgs);
            }

            // Start is the moment of loading and end one second later. TriggerTime is resized to
            // empty so that triggers from an earlier load do not remain.
            DataInizioParte = DateTime.Now;
            DataFineParte = DataInizioParte.AddSeconds(1);
            Duration = 1;

            Array.Resize(ref TriggerTime, 0);

            return result;
        }

        /// <summary>
        /// Reads one part in the layout written by SaveToBinary, advancing the reader through it.
        /// The table is deserialized through ChannelTableBinder and then completed with the same
        /// default columns as LoadFromChannelTable. Returns false after message 63 when an array
        /// cannot be sized, and after message 64 when a reference entry comes before any time
        /// block. Channels of size 0 are listed in message 65 and marked unmanaged.
        /// </summary>
        internal bool LoadFromBinary(Form ownerform, BinaryReader reader, int sessionVersion, int partIndex)
        {
            bool result = true;
            MemoryStream tableStream = null;
            BinaryFormatter formatter = null;
            int byteCount = 0;
            // The Int32 prefix gives the exact length of the table image. ReadBytes returns fewer
            // bytes if the stream ends first, and the formatter is then given a truncated image.
            byteCount = reader.ReadInt32();
            tableStream = new MemoryStream(reader.ReadBytes(byteCount));
            formatter = new BinaryFormatter();
            // The binder limits which types the stream may instantiate; a refused type raises
            // SerializationException, which this method does not catch.
            formatter.Binder = new ChannelTableBinder();
            tableStream.Seek(0, SeekOrigin.Begin);
            Channels = (DataTable)formatter.Deserialize(tableStream);
            tableStream.Close();


            // Tables saved before one of these columns existed load with its default value, so
            // later code can read every column by name.
            if (!Channels.Columns.Contains("GUID"))
            {
                DataColumn guidColumn = new DataColumn();
                guidColumn.ColumnName = "GUID";
                guidColumn.DataType = typeof(string);
                guidColumn.DefaultValue = "";
                Channels.Columns.Add(guidColumn);
            }

            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn penWidthColumn = new DataColumn();
                penWidthColumn.ColumnName = "LinePenWidth";
                penWidthColumn.DataType = typeof(int);
                penWidthColumn.DefaultValue = 1;
                Channels.Columns.Add(penWidthColumn);
            }

            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn lineTypeColumn = new DataColumn();
                lineTypeColumn.ColumnName = "LineType";
                lineTypeColumn.DataType = typeof(int);
                lineTypeColumn.DefaultValue = 0;
                Channels.Columns.Add(lineTypeColumn);
            }

            if (!Channels.Columns.Contains("Formula"))
            {
                DataColumn formulaColumn = new DataColumn();
                formulaColumn.ColumnName = "Formula";
                formulaColumn.DataType = typeof(string);
                formulaColumn.AllowDBNull = true;
                formulaColumn.DefaultValue = "";
                Channels.Columns.Add(formulaColumn);
            }

            if (!Channels.Columns.Contains("Segment"))
            {
                DataColumn segmentColumn = new DataColumn();
                segmentColumn.ColumnName = "Segment";
                segmentColumn.DataType = typeof(int);
                segmentColumn.DefaultValue = 0;
                Channels.Columns.Add(segmentColumn);
            }

            if (!Channels.Columns.Contains("DisplayName"))
            {
                DataColumn displayNameColumn = new DataColumn();
                displayNameColumn.ColumnName = "DisplayName";
                displayNameColumn.DataType = typeof(string);
                displayNameColumn.AllowDBNull = true;
                displayNameColumn.DefaultValue = "";
                Channels.Columns.Add(displayNameColumn);
            }

            if (!Channels.Columns.Contains("DeviceName"))
            {
                DataColumn deviceNameColumn = new DataColumn();
                deviceNameColumn.ColumnName = "DeviceName";
                deviceNameColumn.DataType = typeof(string);
                deviceNameColumn.AllowDBNull = true;
                deviceNameColumn.DefaultValue = "";
                Channels.Columns.Add(deviceNameColumn);
            }

            if (!Channels.Columns.Contains("IDSymbolBase64"))
            {
                DataColumn symbolColumn = new DataColumn();
                symbolColumn.ColumnName = "IDSymbolBase64";
                symbolColumn.DataType = typeof(string);
                symbolColumn.AllowDBNull = true;
                symbolColumn.DefaultValue = "";
                Channels.Columns.Add(symbolColumn);
            }

            for (int rowIndex = 0; rowIndex <= Channels.Rows.Count - 1; rowIndex++)
            {
                string displayName = System.Convert.ToString(Channels.Rows[rowIndex]["DisplayName"]);
                Channels.Rows[rowIndex]["DisplayName"] = disambiguazioneMarker(displayName, rowIndex);
                string name = System.Convert.ToString(Channels.Rows[rowIndex]["Name"]);
                Channels.Rows[rowIndex]["Name"] = disambiguazioneMarker(name, rowIndex);
            }



            //Imposta la dimensione degli array
            int channelCount = reader.ReadInt32();
            // The channel count comes from the stream, not from the table rows. The loop reads
            // Channels.Rows[channel] for each channel, so the table needs at least this many rows.
            CoordinatePuntiCanale = new MemoryBasedChannel[channelCount];
            CanaleTempi = new MemoryBasedChannel[channelCount];

            // Remembers that a time block has been seen in this part; a reference entry found
            // while it is still null is treated as malformed.
            MemoryBasedChannel timeChannel = null;
            List<string> loadErrors = new List<string>();

            //Per ogni canale
            for (int channel = 0; channel <= channelCount - 1; channel++)
            {
                //Legge se è abilitato
                bool enabled = reader.ReadBoolean();

                //Legge la lunghezza del canale
                int length = reader.ReadInt32();
                // Value channel sized to the stored sample count. The array that ResizeArray
                // returns is filled sample by sample below and handed back with SetValues at the
                // end of the iteration.
                CoordinatePuntiCanale[channel] = new MemoryBasedChannel(length);
                //Lo ridimensiona
                double[] values = new double[0]; if (!CoordinatePuntiCanale[channel].ResizeArray(ref values))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                    return false;
                }
                CoordinatePuntiCanale[channel].SetEnabled(enabled);

                //Crea il canale tempi
                CanaleTempi[channel] = new MemoryBasedChannel(length);

                //Legge se è un canale tempo
                if (reader.ReadBoolean())
                {
                    //Legge la dimensione del canale temporale
                    byteCount = reader.ReadInt32();

                    //E lo legge
                    timeChannel = new MemoryBasedChannel(length);
                    //Lo ridimensiona
                    double[] timeValues = new double[0]; if (!timeChannel.ResizeArray(ref timeValues))
                    {
                        //Errore in gestione memoria imprevisto
                        string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);
                        return false;
                    }
                    // The loop is bounded by the sample count; the byte count just read, 8 per
                    // sample when SaveToBinary wrote it, only advances the reader.
                    for (int sample = 0; sample <= length - 1; sample++)
                    {
                        //Legge il valore
                        double timeValue = reader.ReadDouble();
                        timeValues[sample] = timeValue;
                    }
                    timeChannel.SetValues(timeValues);

                    //Imposta il canale tempi
                    if (timeChannel != null)
                    {
                        CanaleTempi[channel] = (MemoryBasedChannel)timeChannel.Clone();
                    }
                    else
                    {
                        //Malfunzionamento inaspettato:
                        string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 64, msgArgs);
                        result = false;
                        return result;
                    }
                }
                else
                {
                    //Il canale tempi va letto in base al riferimento
                    int referenceIndex = reader.ReadInt32();
                    // A reference entry takes a Clone of the time channel already stored at
                    // referenceIndex, and SaveToBinary writes 0, so every non-time channel gets
                    // the times of channel 0. The guard only requires that some time block was
                    // read earlier in this part.
                    if (timeChannel != null)
                    {
                        CanaleTempi[channel] = (MemoryBasedChannel)(CanaleTempi[referenceIndex]).Clone();
                    }
                    else
                    {
                        //Malfunzionamento inaspettato:
                        string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 64, msgArgs);
                        result = false;
                        return result;
                    }
                }



                //Legge la dimensione del canale
                byteCount = reader.ReadInt32();

                //E lo legge
                double g1 = System.Convert.ToDouble(Channels.Rows[channel]["G1"]);
                double o1 = System.Convert.ToDouble(Channels.Rows[channel]["O1"]);
                double g2 = System.Convert.ToDouble(Channels.Rows[channel]["G2"]);
                double o2 = System.Convert.ToDouble(Channels.Rows[channel]["O2"]);

                //La scala è stata aggiunta per ultima
                double g3 = 1;
                double o3 = 0;
                // Without G3 and O3 columns the scaler gets gain 1 and offset 0, the same defaults
                // InitPart and FixChannelFields give those columns.
                if (Channels.Columns.Contains("G3"))
                {
                    g3 = System.Convert.ToDouble(Channels.Rows[channel]["G3"]);
                }
                if (Channels.Columns.Contains("O3"))
                {
                    o3 = System.Convert.ToDouble(Channels.Rows[channel]["O3"]);
                }

                ScaleConverter scaler = new ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0);
                int size = System.Convert.ToInt32(Channels.Rows[channel]["Size"]);
                bool signed = System.Convert.ToBoolean(Channels.Rows[channel]["Signed"]);
                // A size of 0 has no read path in either switch below, so the channel is reported
                // in message 65 and marked Managed false; its samples are then computed from a raw
                // value of 0.
                if (size == 0)
                {
                    loadErrors.Add((string)Channels.Rows[channel]["Name"]);
                    Channels.Rows[channel]["Managed"] = false;
                }
                bool isFloat = false;
                if (Channels.Columns.Contains("IsFloat"))
                {
                    isFloat = System.Convert.ToBoolean(Channels.Rows[channel]["IsFloat"]);
                }

                // Float channels hold 4- or 8-byte IEEE values that IngOrigToScaledIng_X_Double
                // scales. Integer channels hold 1, 2 or 4 unsigned bytes that Bintoing_X turns
                // into engineering values using size and signed.
                if (isFloat)
                {
                    // floatValue and rawValue are declared outside the sample loop. When size
                    // matches no case, nothing is read and the previous sample's value (0 at the
                    // start) is reused, which matches SaveToBinary writing nothing for such sizes.
                    double floatValue = 0;
                    for (int sample = 0; sample <= length - 1; sample++)
                    {
                        switch (size)
                        {
                            case 4:
                                try
                                {
                                    // A read exception, such as EndOfStreamException on a
                                    // truncated stream, is caught, and the sample keeps the
                                    // previous value.
                                    floatValue = reader.ReadSingle();
                                }
                                catch { }
                                break;
                            case 8:
                                try
                                {
                                    floatValue = reader.ReadDouble();
                                }
                                catch { }
                                break;
                        }

                        values[sample] = scaler.IngOrigToScaledIng_X_Double(floatValue);
                    }
                }
                else
                {
                    ulong rawValue = 0UL;
                    for (int sample = 0; sample <= length - 1; sample++)
                    {
                        switch (size)
                        {
                            case 1:
                                try
                                {
                                    rawValue = reader.ReadByte();
                                }
                                catch { }
                                break;
                            case 2:
                                try
                                {
                                    rawValue = reader.ReadUInt16();
                                }
                                catch { }
                                break;
                            case 4:
                                try
                                {
                                    rawValue = reader.ReadUInt32();
                                }
                                catch { }
                                break;
                        }

                        values[sample] = scaler.Bintoing_X(rawValue, size, signed);
                    }
                }

                CoordinatePuntiCanale[channel].SetValues(values);
            }

            // Names of the size-0 channels are joined one per line into the single argument of
            // message 65.
            if (loadErrors.Count > 0)
            {
                //Emette messaggio di errore, se sono stati verificati problemi nel caricamente
                string[] names = loadErrors.ToArray();
                string message = string.Join("\n", names);
                string[] msgArgs = new string[] { message };
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 65, msgArgs);
            }

            //Legge la data e l'ora di inizio zero di questa part
            DataInizioParte = DateTime.FromBinary(reader.ReadInt64());

            //Legge la data e l'ora di fine zero di questa part
            DataFineParte = DateTime.FromBinary(reader.ReadInt64());

            //Legge la Durata di questa part
            Duration = reader.ReadDouble();

            //In caso di lettura da un sessione più recente, legge i dati aggiuntivi
            if (sessionVersion >= 3 && reader.BaseStream.Position < reader.BaseStream.Length)
            {
                // The trigger block is an Int32 count followed by that many doubles. It is read
                // only for session version 3 or later and only when bytes remain after Duration;
                // otherwise TriggerTime keeps whatever it held before this call.
                int triggerCount = reader.ReadInt32();
                // A negative count leaves TriggerTime untouched, and 0 resizes it to an empty
                // array.
                if (triggerCount >= 0)
                {
                    Array.Resize(ref TriggerTime, triggerCount);
                    if (triggerCount > 0)
                    {
                        for (int trigger = 0; trigger <= triggerCount - 1; trigger++)
                        {
                            TriggerTime[trigger] = reader.ReadDouble();
                        }
                    }
                }
            }

            return result;


        }

        /// <summary>
        /// MemberwiseClone copies every field; then the table and both channel arrays are replaced
        /// by copies. TriggerTime is not replaced, so the copy shares that array with the original
        /// until either side assigns a new one, as Array.Resize does.
        /// </summary>
        public object Clone()
        {
            PartClass copy = null;
            //Clona le classi derivate
            copy = (PartClass)MemberwiseClone();
            copy.DataInizioParte = DataInizioParte;
            copy.DataFineParte = DataFineParte;
            copy.Duration = Duration;
            copy.IntestazioneMiaSessione = IntestazioneMiaSessione;
            copy.MDFInfoParte = MDFInfoParte;

            //Clona la tabella dei canali
            copy.Channels = new System.Data.DataTable();
            // Copy already gives schema and rows. copyTables then clears the copy's rows and adds
            // the source rows again through ItemArray, so the copy ends with the same values in
            // newly added rows.
            copy.Channels = Channels.Copy();
            copyTables(Channels, copy.Channels);


            //E i MemoryBasedArray lo stesso
            copy.CoordinatePuntiCanale = Array.ConvertAll(CoordinatePuntiCanale, c => c == null ? null : (MemoryBasedChannel)c.Clone());
            copy.CanaleTempi = Array.ConvertAll(CanaleTempi, c => c == null ? null : (MemoryBasedChannel)c.Clone());

            return copy;
        }


        //Questa deve chiudere lo stream e cancellare i file temporanei
        private void CloseAndDeleteTempFiles(List<string> tempFiles, List<BinaryWriter> writers)
        {
            //Chiude gli stream
            foreach (var writer in writers)
            {
                try
                {
                    // The type test skips null entries. Closing a BinaryWriter also closes its
                    // FileStream, which is why all writers are closed before any file is deleted.
                    // Exceptions are swallowed, so one failing writer does not stop the others.
                    if (writer is BinaryWriter)
                    {
                        writer.Close();
                    }
                }
                catch { }
            }

            //Cancella i file temporanei
            foreach (var tempFile in tempFiles)
            {
                try
                {
                    // The loaders create these files with Path.GetTempFileName, so they stay on
                    // disk until this loop removes them; a failed delete is ignored.
                    File.Delete(tempFile);
                }
                catch { }
            }
        }

        /// <summary>
        /// Reads one part of an ETL text file between two stream positions. The part holds a
        /// 'Scaling:' line and one scale line per channel up to 'End scaling:'. Then come an
        /// optional row of integer EFI ids, a row that only triggers channel allocation, a row of
        /// units, and ';'-separated data rows whose first field is the time when the scale table
        /// lists 'Time'. The first part that finds a time sets the ref session start if its flag is
        /// false; on success the session end receives this part's end. Returns false on a reversed
        /// pointer range or an exception while handling a row's columns, after deleting the
        /// temporary files.
        /// </summary>
        public bool LoadFromETL(
            Form ownerform, 
            StreamReader sr, 
            long puntatoreInizioParte, 
            long puntatoreFineParte, 
            int partRowCount, 
            string intestazioneSessione, 
            ref bool dataInizioSessioneINOUT_flag, 
            ref DateTime dataInizioSessioneINOUT, 
            ref DateTime dataFineSessioneINOUT, 
            ProgressBar progressoParte)
        {
            bool result = false;

            // One temporary file and one BinaryWriter per channel, appended in step, so
            // writers[channel] belongs to Channels.Rows[channel]; each data value is appended to
            // it as a double.
            List<string> tempFiles = new List<string>();
            List<BinaryWriter> writers = new List<BinaryWriter>();

            // times is allocated with the channels and holds one time per accepted record.
            // timeOffset is the seconds between session start and part start, subtracted from
            // every stored time. Example: session start 10:00:00 and part start 10:05:00 give 300,
            // so a sample at 10:05:02 is stored as 2.
            double[] times = new double[0];
            double timeOffset = 0;

            IntestazioneMiaSessione = intestazioneSessione;

            result = false;

            //Errore nel rilevamento della posizione del puntatore al file: esce
            if (puntatoreFineParte < puntatoreInizioParte)
            {
                //Chiude e cancella gli stream
                CloseAndDeleteTempFiles(tempFiles, writers);
                // Both lists are still empty here, so the cleanup call has nothing to close or
                // delete.
                return result;
            }

            // A tenth of the expected rows, by integer division: 5000 rows give 500, and fewer
            // than 10 rows give 0, which turns off the progress updates in the loop.
            int progressStep = Convert.ToInt32(partRowCount / 10);

            // Stage flags of the line scanner, which only move forward. scalingStarted is set
            // after 'Scaling:' and scalingEnded after 'End scaling:'; efiRead, channelsCreated and
            // unitsRead cover the rows that follow the scale table.
            bool scalingStarted = false;
            bool scalingEnded = false;
            bool efiRead = false;
            bool channelsCreated = false;
            bool unitsRead = false;
            // Per-channel parse state for data values. numericFlags turns false for good at the
            // first value that is neither a number nor accepted as binary; binaryFlags turns true
            // for good when a channel's text is first read as binary.
            bool[] numericFlags = new bool[0];
            bool[] binaryFlags = new bool[0];
            // Either 0 or 1. It becomes 1 when the scale table lists a one-part 'Time' entry; then
            // field 0 of each data row is the time and field k + 1 belongs to channel k.
            int timeColumns = 0;
            double firstTime = 0;
            double currentTime = 0;
            bool firstTimeSet = false;
            // Index of the last accepted data row. -1 means none, so recordIndex + 1 is the record
            // count used at the end.
            int recordIndex = -1;
            string[] fields = null;
            fields = new string[1];
            int scalingPartsCount = 0;
            int dataPartsCount = 0;
            // Start at the extremes so the first measured rate sets both. If no interval is ever
            // measured they keep these values, and those are what get stored.
            double minRate = double.MaxValue;
            double maxRate = double.MinValue;

            bool startDateSet = false;

            // The part start is seeded with the session start; the time-only and numeric time
            // formats take their date from it.
            DataInizioParte = dataInizioSessioneINOUT;

            //Finchè non terminano le righe
            int capacity = partRowCount;
            int rowsRead = 0;
            bool parseError = false;

            double previousTime = 0;

            long bytesRead = 0;
            // The reader is placed at the part's start pointer, and lines are read while its
            // reported position stays below the end pointer.
            sr.SetPosition(puntatoreInizioParte);
            while (sr.GetPosition() < puntatoreFineParte)
            {
                string row = StreamStaticClass.superReadLine(sr, ref bytesRead);

                // The three post-scaling stages are tested in reverse order (data, units,
                // allocation), so a row that completes one stage is not also taken by the next one
                // in the same pass. This block also runs before the scaling block, so the 'End
                // scaling:' line itself never reaches it.
                if (scalingEnded)
                {
                    if (unitsRead && !string.IsNullOrEmpty(row))
                    {
                        rowsRead++;
                        // The column count is fixed by the first row after the scale table and
                        // reused for every later row. RicavaArrayDaSeparatore fills missing fields
                        // with empty strings and drops extra ones.
                        if (dataPartsCount == 0)
                        {
                            //Calcola le parti in base al separatore corrente
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(row, Convert.ToChar(";"));

                            //Dimensiona l'array
                            fields = new string[dataPartsCount];
                        }
                        //Estrae i dati  separatore corrente
                        RicavaArrayDaSeparatore(row, Convert.ToChar(";"), dataPartsCount, ref fields);

                        //Ricava il tempo 
                        recordIndex = recordIndex + 1;
                        // The default time is the record index 0, 1, 2 …; a time column, if
                        // present, overrides it below.
                        currentTime = recordIndex;

                        //Il valore è il numero di record, a meno che non sia stata fornita una colonna tempo
                        if (timeColumns == 0)
                        {
                            // Without a time column, previousTime follows the record index. Rates
                            // are measured only in the time-column branch, so none are measured in
                            // that case.
                            previousTime = currentTime;
                        }


                        // Fields beyond either the row's length or the channel count plus the time
                        // column are skipped. Example: 5 fields, 3 channels and a time column give
                        // columns 0 to 3.
                        for (int column = 0; column <= MathModule.MinOfInt(fields.Length - 1, Channels.Rows.Count + timeColumns - 1); column++)
                        {
                            try
                            {
                                // Column 0 is the time when timeColumns is 1; every other column
                                // is a channel value.
                                if (timeColumns == 1 & column == 0)
                                {
                                    string timeText = fields[0];
                                    double milliseconds = 0;
                                    DateTime sampleDate;
                                    DateTime endDate;

                                    // A value with ':' is a clock or date-time text; anything else
                                    // is taken as a number of seconds. Either way currentTime
                                    // becomes seconds since the session start and DataFineParte
                                    // the sample's date, so the last accepted row sets the part
                                    // end.
                                    if (fields[0].Contains(":"))
                                    {
                                        timeText = fields[0];
                                        milliseconds = 0;
                                        //Separo la parte di millisecondi
                                        if (timeText.Contains("."))
                                        {
                                            // Digits after the first dot become milliseconds,
                                            // padded or split at three places: '.5' gives '500',
                                            // that is 500 ms, and '.123456' gives '123.456', that
                                            // is 123.456 ms. Only the text before the dot is then
                                            // parsed as the date or time.
                                            int dotIndex = timeText.IndexOf(".");
                                            int decimalsLength = timeText.Length - dotIndex - 1;
                                            if (decimalsLength > 0)
                                            {
                                                string decimals = timeText.Substring(dotIndex + 1, decimalsLength);
                                                if (decimals.Length < 3)
                                                {
                                                    decimals = decimals.PadRight(3, '0');
                                                }
                                                else if (decimals.Length > 3)
                                                {
                                                    decimals = decimals.Insert(3, ".");
                                                }
                                                milliseconds = ValVirgole(decimals, ref parseError);
                                            }
                                            timeText = timeText.Substring(0, dotIndex);
                                        }
                                        // A '/' or '-' marks a full date-time, parsed by
                                        // Convert.ToDateTime under the current culture. The first
                                        // such sample becomes the part start, milliseconds
                                        // included.
                                        if (timeText.Contains("/") | timeText.Contains("-"))
                                        {
                                            //Si tratta di una data con l'ora
                                            sampleDate = System.Convert.ToDateTime(timeText);
                                            sampleDate = sampleDate.AddMilliseconds(milliseconds);

                                            if (!startDateSet)
                                            {
                                                //Usa questa data come inizio
                                                DataInizioParte = sampleDate;

                                                //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                                //della sessione
                                                if (!dataInizioSessioneINOUT_flag)
                                                {
                                                    dataInizioSessioneINOUT = DataInizioParte;
                                                    //Segna che è stata esplicitata da un valore calcolato diversamente
                                                    dataInizioSessioneINOUT_flag = true;
                                                }

                                                //Calcola il tempo tra l'inizio della sessione e questo punto
                                                //e ne salva il valore come valore di ricalcolo
                                                timeOffset = (DataInizioParte - dataInizioSessioneINOUT).TotalSeconds;

                                                startDateSet = true;
                                            }
                                        }
                                        else
                                        {
                                            //Si tratta di un tempo sicuramente;
                                            sampleDate = System.Convert.ToDateTime(timeText);

                                            // A time-only value is placed on the date of
                                            // DataInizioParte, which starts as the session start.
                                            // The part start takes the sample's hours, minutes and
                                            // whole seconds but not its milliseconds, which are
                                            // added only to the sample.
                                            if (!startDateSet)
                                            {
                                                //Usa questa data come inizio
                                                DateTime startDate = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                                startDate = startDate.AddHours(sampleDate.Hour);

                                                startDate = startDate.AddMinutes(sampleDate.Minute);

                                                startDate = startDate.AddSeconds(sampleDate.Second);
                                                DataInizioParte = startDate;

                                                //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                                //della sessione
                                                if (!dataInizioSessioneINOUT_flag)
                                                {
                                                    dataInizioSessioneINOUT = DataInizioParte;
                                                    //Segna che è stata esplicitata da un valore calcolato diversamente
                                                    dataInizioSessioneINOUT_flag = true;
                                                }


                                                //Calcola il relativo e ne salva il valore come valore di ricalcolo
                                                timeOffset = (DataInizioParte - dataInizioSessioneINOUT).TotalSeconds;

                                                startDateSet = true;
                                            }

                                            //Aggiunge la parte di millisecondi
                                            sampleDate = sampleDate.AddMilliseconds(milliseconds);
                                        }

                                        //Ricava il valore
                                        currentTime = (sampleDate - dataInizioSessioneINOUT).TotalSeconds;

                                        //Ricava la data attuale completa di millisecondi
                                        endDate = sampleDate;

                                        //Usa la data corrente come data di inizio, se la data di inizio
                                        //non è stata utilizzata in precedenza
                                        if (!startDateSet)
                                        {
                                            DataInizioParte = endDate;

                                            //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                            //della sessione
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                //Segna che è stata esplicitata da un valore calcolato diversamente
                                                dataInizioSessioneINOUT_flag = true;
                                            }


                                            //Calcola il relativo e ne salva il valore come valore di ricalcolo
                                            timeOffset = (DataInizioParte - dataInizioSessioneINOUT).TotalSeconds;
                                            startDateSet = true;
                                        }

                                        //Usa la fine della parte corrente come fine della sessione
                                        DataFineParte = endDate;
                                    }
                                    else
                                    {
                                        //Un valore numerico in secondi è fornito per la stima del tempo
                                        string secondsText = fields[0];
                                        double numericMilliseconds = 0;

                                        //Separo la parte di millisecondi
                                        if (secondsText.Contains("."))
                                        {
                                            // The same three-digit millisecond split as above;
                                            // secondsText keeps only the whole seconds for the
                                            // start date, while currentTime parses the full field.
                                            int dotIndex = secondsText.IndexOf(".");
                                            int decimalsLength = secondsText.Length - dotIndex - 1;
                                            if (decimalsLength > 0)
                                            {
                                                string decimals = secondsText.Substring(dotIndex + 1, decimalsLength);
                                                //Porta a 3 decimali
                                                if (decimals.Length < 3)
                                                {
                                                    decimals = decimals.PadRight(3, '0');
                                                }
                                                else if (decimals.Length > 3)
                                                {
                                                    decimals = decimals.Insert(3, ".");
                                                }
                                                numericMilliseconds = ValVirgole(decimals, ref parseError);
                                            }
                                            secondsText = secondsText.Substring(0, dotIndex);
                                        }

                                        //Il valore relativo all'interno della sessione
                                        currentTime = ValVirgole(fields[0], ref parseError);

                                        //per il calcolo della data occorre aggiungere sia i secondi sia i millesimi
                                        if (!startDateSet)
                                        {
                                            //Usa questa data come inizio
                                            DateTime startDate = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                            // On the first numeric sample the part start is
                                            // DataInizioParte cut to whole seconds, plus the
                                            // sample's seconds and milliseconds. Example: session
                                            // start 08:00:00 and first time 1.25 give a part start
                                            // of 08:00:01.250 and a timeOffset of 1.25, so that
                                            // row is stored at time 0.
                                            startDate = startDate.AddHours(DataInizioParte.Hour);

                                            startDate = startDate.AddMinutes(DataInizioParte.Minute);

                                            startDate = startDate.AddSeconds(DataInizioParte.Second);

                                            //Aggiunge i secondi
                                            startDate = startDate.AddSeconds(ValVirgole(secondsText, ref parseError));
                                            //Aggiunge i millisecondi
                                            startDate = startDate.AddMilliseconds(numericMilliseconds);

                                            DataInizioParte = startDate;

                                            //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                            //della sessione
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                //Segna che è stata esplicitata da un valore calcolato diversamente
                                                dataInizioSessioneINOUT_flag = true;
                                            }



                                            //Calcola il relativo e ne salva il valore come valore di ricalcolo
                                            timeOffset = (DataInizioParte - dataInizioSessioneINOUT).TotalSeconds;
                                            startDateSet = true;
                                        }

                                        //Usa la fine della parte corrente come fine della sessione
                                        DateTime numericEnd = new DateTime(System.Convert.ToInt64(currentTime * 10000 * 1000 + dataInizioSessioneINOUT.Ticks));
                                        // The end is the session start plus currentTime in ticks,
                                        // 10,000,000 per second, so 2.5 s adds 25,000,000 ticks.
                                        DataFineParte = numericEnd;
                                    }



                                    //Ricava la frequenza media di campionamento:
                                    if (recordIndex > 0)
                                    {
                                        // The interval to the previous accepted sample gives the
                                        // rate, e.g. 0.01 s is 100 Hz. An interval below the time
                                        // tolerance, including zero or negative ones, takes back
                                        // the record and leaves the column loop before any channel
                                        // column is written. The row is therefore dropped, the
                                        // next row reuses its index, and previousTime stays at the
                                        // last accepted time.
                                        double interval = currentTime - previousTime;

                                        //Uno sbalzo così veloce di frequenza di campionamento è sintomatico di
                                        //un errore, elimina il punto corrente
                                        if (interval < TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                                        {
                                            recordIndex = recordIndex - 1;
                                            break;
                                        }

                                        double rate = 1 / interval;
                                        if (minRate > rate)
                                        {
                                            minRate = rate;
                                        }
                                        if (maxRate < rate)
                                        {
                                            maxRate = rate;
                                        }
                                    }
                                    // Updated only for rows that passed the interval check, so the
                                    // next interval is measured from the last accepted sample.
                                    previousTime = currentTime;
                                }
                                else
                                {
                                    // Maps field positions to table rows: with a time column,
                                    // field 1 is channel 0 and field 2 is channel 1.
                                    int channel = column - timeColumns;
                                    string text = fields[column];
                                    double value = 0;
                                    bool invalid = false;
                                    // A numeric channel in decimal mode tries
                                    // ValTollerante_EsaDecSeparatori first. Text it rejects but
                                    // ValidBinary accepts switches the channel to binary mode,
                                    // where BIN_TO_ESA turns the text into hex that is parsed with
                                    // a 0x prefix. A value that fails its mode sets numericFlags
                                    // false, and from then on that channel writes 0 for every row.
                                    if (numericFlags[channel])
                                    {
                                        if (binaryFlags[channel])
                                        {
                                            if (ValidBinary(text))
                                            {
                                                binaryFlags[channel] = true;
                                                string hex = BIN_TO_ESA(text);
                                                value = ValTollerante_EsaDecSeparatori("0x" + hex, ref invalid);
                                                if (invalid)
                                                {
                                                    numericFlags[channel] = false;
                                                    value = 0;
                                                }
                                            }
                                            else
                                            {
                                                numericFlags[channel] = false;
                                                value = 0;
                                            }
                                        }
                                        else
                                        {
                                            value = ValTollerante_EsaDecSeparatori(text, ref invalid);
                                            if (invalid)
                                            {
                                                if (ValidBinary(text))
                                                {
                                                    binaryFlags[channel] = true;
                                                    string hex = BIN_TO_ESA(text);
                                                    value = ValTollerante_EsaDecSeparatori("0x" + hex, ref invalid);
                                                    if (invalid)
                                                    {
                                                        numericFlags[channel] = false;
                                                        value = 0;
                                                    }
                                                }
                                                else
                                                {
                                                    numericFlags[channel] = false;
                                                    value = 0;
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Non-numeric channels still write one 0 per row, which
                                        // keeps each channel's temporary file at one double per
                                        // accepted record.
                                        value = 0;
                                    }


                                    //Scrive il dato binario
                                    writers[channel].Write(value);

                                    //E salva il tempo  
                                    times[recordIndex] = currentTime - timeOffset;
                                }
                            }
                            catch
                            {
                                //Chiude e cancella gli stream
                                CloseAndDeleteTempFiles(tempFiles, writers);
                                return result;
                            }
                        }
                        // The first row's time, used at the end for Duration as last time minus
                        // first time. It is relative to the session start and is not reduced by
                        // timeOffset.
                        if (!firstTimeSet)
                        {
                            firstTime = currentTime;
                            firstTimeSet = true;
                        }
                    }

                    // The row right after allocation holds each channel's unit text. It goes to
                    // the Unit column with the same column-to-channel mapping as data rows.
                    if (channelsCreated & !unitsRead && !string.IsNullOrEmpty(row))
                    {
                        if (dataPartsCount == 0)
                        {
                            //Calcola le parti in base al separatore corrente
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(row, Convert.ToChar(";"));

                            //Dimensiona l'array
                            fields = new string[dataPartsCount];
                        }
                        //Estrae i dati  separatore corrente
                        RicavaArrayDaSeparatore(row, Convert.ToChar(";"), dataPartsCount, ref fields);
                        for (int column = timeColumns; column <= MathModule.MinOfInt(fields.Length - 1, Channels.Rows.Count + timeColumns - 1); column++)
                        {
                            int channel = column - timeColumns;
                            try
                            {
                                //Popola il canale
                                Channels.Rows[channel]["Unit"] = fields[column];
                            }
                            catch
                            {
                                //Chiude e cancella gli stream
                                CloseAndDeleteTempFiles(tempFiles, writers);
                                return result;
                            }
                        }

                        unitsRead = true;
                    }

                    // Before allocation, a non-blank row is either the EFI id row or the row that
                    // triggers allocation; its text is otherwise not stored.
                    if (!channelsCreated && !string.IsNullOrEmpty(row.Trim()))
                    {
                        if (dataPartsCount == 0)
                        {
                            //Calcola le parti in base al separatore corrente
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(row, Convert.ToChar(";"));

                            //Dimensiona l'array
                            fields = new string[dataPartsCount];
                        }

                        //Estrae i dati  separatore corrente
                        RicavaArrayDaSeparatore(row, Convert.ToChar(";"), dataPartsCount, ref fields);

                        bool isEfiRow = false;

                        //Riconosco il riferimento ai valori EFI perché i suoi valori sono tutti interi
                        if (!efiRead)
                        {
                            // A row whose channel fields are all integers or empty is taken as the
                            // EFI id row, and a single non-integer field makes it the allocation
                            // row instead. Only the first such row can qualify, because efiRead
                            // then stays true.
                            isEfiRow = true;
                            for (int column = timeColumns; column <= fields.Length - 1; column++)
                            {
                                if (!(IsInt(fields[column]) | string.IsNullOrEmpty(fields[column])))
                                {
                                    //Basta un valore non intero per interrompere
                                    isEfiRow = false;
                                    break;
                                }
                            }
                        }

                        if (isEfiRow)
                        {
                            for (int column = timeColumns; column <= MathModule.MinOfInt(fields.Length - 1, Channels.Rows.Count + timeColumns - 1); column++)
                            {
                                int channel = column - timeColumns;
                                try
                                {
                                    //Carica l'identificativo EFI del canale
                                    Channels.Rows[channel]["EFIID"] = ValTollerante_EsaDecSeparatori(fields[column], ref parseError);
                                }
                                catch
                                {
                                    //Chiude e cancella gli stream
                                    CloseAndDeleteTempFiles(tempFiles, writers);
                                    return result;
                                }
                            }

                            efiRead = true;
                        }
                        else
                        {
                            //crea un oggetto memory based channel per ogni canale per i canali temporanei
                            //e anche per i canali finali
                            CoordinatePuntiCanale = new MemoryBasedChannel[Channels.Rows.Count];
                            CanaleTempi = new MemoryBasedChannel[Channels.Rows.Count];


                            //Dimensiona l'array e crea un flusso di dati diverso per ogni canale
                            try
                            {
                                // The channels are known once the scale table is closed, so one
                                // temporary file per table row is created here and opened for
                                // writing with FileMode.Create. Any failure shows message 63,
                                // removes what was already created and returns false.
                                for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                                {
                                    tempFiles.Add(Path.GetTempFileName());

                                    writers.Add(new BinaryWriter(new FileStream(tempFiles[channel], System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)));
                                }

                                //Dimensiona l'array temporaneo che mantiene il tempo calcolato mediante la colonna tempi
                                times = new double[capacity];
                            }
                            catch
                            {
                                //Errore in gestione memoria imprevisto
                                string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                                //Chiude e cancella gli stream
                                CloseAndDeleteTempFiles(tempFiles, writers);
                                return false;
                            }

                            for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                            {
                                // Value and time channels are created with the expected row count;
                                // their real length is set after the loop, once recordIndex is
                                // known.
                                MemoryBasedChannel points = new MemoryBasedChannel(capacity);
                                CoordinatePuntiCanale[channel] = points;
                                CanaleTempi[channel] = new MemoryBasedChannel(capacity);
                            }
                            //Crea l'array che mantiene il flag della ricorrenza e lo inizializza a vero
                            numericFlags = new bool[Channels.Rows.Count];
                            for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                            {
                                numericFlags[channel] = true;
                            }
                            //Crea l'array che mantiene il flag della validità binaria e lo inizializza a falso
                            binaryFlags = new bool[Channels.Rows.Count];
                            for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                            {
                                binaryFlags[channel] = false;
                            }
                            channelsCreated = true;
                        }
                    }
                }

                //------Interpreta la tabella delle scale------
                if (scalingStarted & !scalingEnded && !string.IsNullOrEmpty(row))
                {
                    // The check is on the start of the line, so 'End scaling:' may carry trailing
                    // text.
                    if (row.StartsWith("End scaling:"))
                    {
                        scalingEnded = true;
                    }
                    else
                    {
                        // The scale table's column count is taken from its first row and reused
                        // for all of its rows.
                        if (scalingPartsCount == 0)
                        {
                            //Calcola le parti in base al separatore corrente
                            scalingPartsCount = RicavaNumeroPartiArrayDaSeparatore(row, Convert.ToChar(";"));

                            //Dimensiona l'array
                            fields = new string[scalingPartsCount];
                        }
                        RicavaArrayDaSeparatore(row, Convert.ToChar(";"), scalingPartsCount, ref fields);

                        // Rows with fewer than two fields carry no scale list and are skipped.
                        if (fields.Length > 1)
                        {
                            // The name passes through disambiguazioneMarker, so MARKER becomes
                            // MARKER@EFI before the 'Time' test below.
                            string channelName = disambiguazioneMarker(fields[0], Channels.Rows.Count);

                            // Field 1 is a comma list, trimmed part by part: '2, 0, 0, 1, C2, 2'
                            // gives G1 2, O1 0, G2 0, O2 1, type code C2 and size 2.
                            string[] scaleParts = fields[1].Split(',');
                            for (int part = 0; part <= scaleParts.Length - 1; part++)
                            {
                                scaleParts[part] = scaleParts[part].Trim();
                            }

                            //Se il canale è di riferimento temporale assoluto, c'è una sola parte
                            bool isTimeChannel = false;
                            // A 'Time' entry with one part is the time column: it gets a fixed
                            // scale and size 8, sets timeColumns to 1 and is not added as a
                            // channel. A 'Time' entry with four or more parts is an ordinary
                            // channel.
                            if (scaleParts.Length == 1 && channelName == "Time")
                            {
                                scaleParts = new string[6];
                                scaleParts[0] = "1";
                                scaleParts[1] = "0";
                                scaleParts[2] = "0";
                                scaleParts[3] = "1";
                                scaleParts[4] = "N";
                                scaleParts[5] = "8";
                                timeColumns = 1;
                                isTimeChannel = true;
                            }
                            else
                            {
                                isTimeChannel = false;
                            }

                            //carica i valori anche se non ci sono le ultime scale (file di versioni precedenti)
                            if (scaleParts.Length >= 4)
                            {
                                if (string.IsNullOrEmpty(channelName))
                                {
                                    channelName = "";
                                }
                                // G1, O1, G2 and O2 are required, and entries with fewer than four
                                // parts are dropped. Later positions are optional: 4 is the type
                                // code, 5 the size, 6 and 7 minimum and maximum, 8 the format, 9
                                // to 11 device name, symbol and display name, 12 and 13 G3 and O3.
                                DataRow newRow = Channels.NewRow();
                                newRow["GUID"] = "";
                                newRow["Name"] = channelName;
                                newRow["DisplayName"] = "";
                                newRow["Formula"] = "";
                                newRow["Segment"] = 0;
                                newRow["G1"] = ValVirgole(scaleParts[0], ref parseError);
                                newRow["O1"] = ValVirgole(scaleParts[1], ref parseError);
                                newRow["G2"] = ValVirgole(scaleParts[2], ref parseError);
                                newRow["O2"] = ValVirgole(scaleParts[3], ref parseError);
                                newRow["G3"] = 1;
                                newRow["O3"] = 0;


                                if (scaleParts.Length > 4)
                                {
                                    // Type code C2 marks a signed channel and F a float one; any
                                    // other code, or none, leaves both false.
                                    newRow["Signed"] = scaleParts[4] == "C2";
                                }
                                else
                                {
                                    newRow["Signed"] = false;
                                }
                                if (scaleParts.Length > 4)
                                {
                                    newRow["Isfloat"] = scaleParts[4] == "F";
                                }
                                else
                                {
                                    newRow["Isfloat"] = false;
                                }

                                // Without position 5 the size is 1 byte, and a size parsed as 0 is
                                // replaced by 2.
                                if (scaleParts.Length > 5)
                                {
                                    newRow["Size"] = ValVirgole(scaleParts[5], ref parseError);
                                }
                                else
                                {
                                    newRow["Size"] = 1;
                                }
                                //Se la dimensione è stata impostata a 0, imposta 2
                                if (System.Convert.ToInt32(newRow["Size"]) == 0)
                                {
                                    newRow["Size"] = 2;
                                }



                                //Verifica la presenza di ulteriori scale per 
                                //Minimo e Massimo della scala Y primaria
                                //Minimo è in posizione 6 e massimo è in posizione 7
                                if (scaleParts.Length >= 8)
                                {
                                    //Altre informazioni sono valide
                                    try
                                    {
                                        newRow["Minimum"] = ValVirgole(scaleParts[6], ref parseError);
                                        newRow["Maximum"] = ValVirgole(scaleParts[7], ref parseError);
                                    }
                                    catch
                                    {
                                        newRow["Minimum"] = 0;
                                        newRow["Maximum"] = 0;
                                    }
                                }
                                //Per formattazione datagridview
                                //Il formato è in posizione 8
                                if (scaleParts.Length >= 9)
                                {
                                    //Altre informazioni sono valide
                                    try
                                    {
                                        newRow["Format"] = scaleParts[8];
                                    }
                                    catch
                                    {
                                        newRow["Format"] = "";
                                    }
                                }
                                //Nome del device
                                //Simbolo del canale in base 64
                                //Nuovo nome del canale per visualizzazione chiara in legenda e dei dati in tabella dati
                                if (scaleParts.Length >= 12)
                                {
                                    //Altre informazioni sono valide
                                    try
                                    {
                                        // Positions 9 to 11 are used only when at least 12 parts
                                        // exist, so a list of 10 or 11 parts keeps empty values
                                        // for all three.
                                        newRow["DeviceName"] = scaleParts[9];
                                        newRow["IDSymbolBase64"] = scaleParts[10];
                                        newRow["DisplayName"] = scaleParts[11];

                                    }
                                    catch
                                    {
                                        newRow["DeviceName"] = "";
                                        newRow["IDSymbolBase64"] = "";
                                        newRow["DisplayName"] = "";
                                    }
                                }


                                //Fattore di riduzione della scala y
                                //Offset del fattore di riduzione della scala y
                                if (scaleParts.Length >= 14)
                                {
                                    //Altre informazioni sono valide
                                    try
                                    {

                                        // The third scale pair is used only when at least 14 parts
                                        // exist; otherwise G3 and O3 stay at 1 and 0 as set above.
                                        newRow["G3"] = ValVirgole(scaleParts[12], ref parseError);
                                        newRow["O3"] = ValVirgole(scaleParts[13], ref parseError);
                                    }
                                    catch
                                    {
                                        newRow["G3"] = 1;
                                        newRow["O3"] = 0;
                                    }
                                }


                                if (!isTimeChannel)
                                {
                                    //Vanno inseriti solo quelli significativi
                                    Channels.Rows.Add(newRow);
                                }
                            }
                        }
                    }
                }


                if (!scalingStarted)
                {
                    // This test runs after the scaling block, so the 'Scaling:' line itself is not
                    // parsed as a scale row.
                    if (row.StartsWith("Scaling:"))
                    {
                        scalingStarted = true;
                    }
                }
                // Example with progressStep 500: at rowsRead 1500 the bar is set to 30. The value
                // is capped at 100 and applied only while it is below Maximum; rowsRead counts
                // data rows only.
                if (progressoParte.Visible && progressStep > 0 && rowsRead % progressStep == 0)
                {
                    int tenths = Convert.ToInt32(Conversion.Fix(rowsRead / progressStep));
                    if (tenths > 10)
                    {
                        tenths = 10;
                    }
                    int progressValue = tenths * 10;
                    if (progressValue < progressoParte.Maximum)
                    {
                        progressoParte.Value = progressValue;
                    }
                }
            }



            //Imposta il caricamento al massimo dopo la fase di lettura
            if (progressoParte.Visible)
            {
                progressoParte.Value = progressoParte.Maximum;
            }

            //Calcola la frequenza media di campionamento
            double averageRate = 0;
            // With a time column, Duration is last time minus first time and the average rate is
            // intervals over duration: 101 records over 10 s give recordIndex 100 and 10 Hz.
            // Without one, times become 0, 1, 2 … over the whole array, Duration is 0 and timeFlag
            // is cleared.
            if (timeColumns == 1)
            {
                Duration = currentTime - firstTime;
                if (Duration > 0)
                {
                    averageRate = recordIndex / Duration;
                }
            }
            else
            {
                for (int sample = 0; sample < times.Length; sample++)
                {
                    times[sample] = sample;
                }
                Duration = 0;
                timeFlag = false;
            }


            //Poiché ci potrebbero essere overshoot, fa un ridimensionamento
            Array.Resize(ref times, recordIndex + 1);

            //Crea un oggetto memory based channel per ogni segmento in cui ci può essere variazione di sample rate
            for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
            {
                // The sampling statistics are part-wide, so every channel gets the same average,
                // minimum and maximum rate, and the same record count recordIndex + 1.
                Channels.Rows[channel]["IsNumeric"] = numericFlags[channel];
                Channels.Rows[channel]["DataRecordCount"] = recordIndex + 1;
                CoordinatePuntiCanale[channel].SetArrayLength(recordIndex + 1);
                double[] values = new double[0];
                if (!CoordinatePuntiCanale[channel].ResizeArray(ref values))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                    //Chiude e cancella gli stream
                    CloseAndDeleteTempFiles(tempFiles, writers);

                    return false;
                }
                // SetValues receives the channel's BinaryWriter itself. The temporary files are
                // closed and deleted only after this loop, so the data has to be taken from them
                // within this call.
                CoordinatePuntiCanale[channel].SetValues(writers[channel]);
                CanaleTempi[channel].SetArrayLength(recordIndex + 1);
                if (!CanaleTempi[channel].ResizeArray(ref times))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                    //Chiude e cancella gli stream
                    CloseAndDeleteTempFiles(tempFiles, writers);

                    return false;
                }
                // Every channel is given the same times array, trimmed to recordIndex + 1 entries.
                CanaleTempi[channel].SetValues(times);
                //Calcola le statiche del campionamento: per ora ci si fermi a questi dati
                //si è deciso di non memorizzare in un array tutti i valori, ma di basarsi sui max e sui min 
                Channels.Rows[channel]["VariableSamplingRate"] = true;
                Channels.Rows[channel]["AverageSamplingRate"] = averageRate;
                Channels.Rows[channel]["MinimumSamplingRate"] = minRate;
                Channels.Rows[channel]["MaximumSamplingRate"] = maxRate;
                Channels.Rows[channel]["Managed"] = true;
            }

            //Chiude e cancella gli stream
            CloseAndDeleteTempFiles(tempFiles, writers);

            //Copia la data di fine della parte nella data di fine della sessione
            dataFineSessioneINOUT = DataFineParte;

            return true;
        }


        /// <summary>
        /// Only the exact, case-sensitive name MARKER is changed, to MARKER@EFI; every other value,
        /// null included, is returned as given.
        /// </summary>
        public string disambiguazioneMarker(string nomecanale, int ChannelIndex)
        {
            if (nomecanale == "MARKER")
            {
                nomecanale = "MARKER@EFI";
            }
            return nomecanale;
        }
        //Inizializza una istanza con i dati di default
        public PartClass()
        {
            // All fields are reset and the schema is built before any loader runs; the text
            // loaders write these columns by name without adding them.
            InitPart();
        }
        /// <summary>
        /// DataFileType is assigned after the default constructor has run InitPart.
        /// </summary>
        public PartClass(CommonEnums.dataFileTypeEnum fileType) : this()
        {
            DataFileType = fileType;
        }
        public CommonEnums.dataFileTypeEnum DataFileType;
        public int UTCTimeOffsetInMinutes;
        //Reimposta i valori correnti
        public void InitPart()
        {

            // Read on every InitPart. bool.TryParse yields false when the setting text is not a
            // boolean, so unreadable text turns the option off instead of applying the default
            // passed here.
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutomaticallyDeleteDuplicateChannels", bool.TrueString).settingValue, out autoDeleteDuplicateChannels);
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", bool.FalseString).settingValue, out askShowDuplicateChannels);
            

            AverageSamplingRate = 0;
            IntestazioneMiaSessione = "";

            MDFInfoParteIsFilled = false;

            Duration = 0;
            // Starts true; the text loaders clear it when the part has no time column.
            timeFlag = true;
            // Array.Resize on a null array creates an empty one, so TriggerTime is not null after
            // InitPart.
            Array.Resize(ref TriggerTime, 0);

            //Reimposta le strutture dati con i valori di default

            CanaleTempi = new MemoryBasedChannel[0];
            CoordinatePuntiCanale = new MemoryBasedChannel[0];
            // Schema of the channel rows. LoadFromETL, LoadFromCSV and FixChannelFields write
            // these column names directly, so a rename here has to be repeated there.
            Channels = new DataTable();

            DataColumn c = null;
            c = new DataColumn();
            c.ColumnName = "GUID";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Name";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "DisplayName";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "DeviceName";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "IDSymbolBase64";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Unit";
            c.DataType = typeof(string);
            c.AllowDBNull = true;
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "G1";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "O1";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "G2";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "O2";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "G3";
            c.DataType = typeof(double);
            c.DefaultValue = 1;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "O3";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Signed";
            c.DataType = typeof(bool);
            c.DefaultValue = false;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Size";
            c.DataType = typeof(int);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Minimum";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Maximum";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "EFIID";
            c.DataType = typeof(int);
            c.DefaultValue = "0";
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "IsNumeric";
            c.DataType = typeof(bool);
            c.DefaultValue = false;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Isfloat";
            c.DataType = typeof(bool);
            c.DefaultValue = false;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "DataRecordCount";
            c.DataType = typeof(int);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "VariableSamplingRate";
            c.DataType = typeof(bool);
            c.DefaultValue = true;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "AverageSamplingRate";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "MinimumSamplingRate";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "MaximumSamplingRate";
            c.DataType = typeof(double);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Managed";
            c.DataType = typeof(bool);
            c.DefaultValue = false;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "LinePenWidth";
            c.DataType = typeof(int);
            c.DefaultValue = 1;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "LineType";
            c.DataType = typeof(int);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Segment";
            c.DataType = typeof(int);
            c.DefaultValue = 0;
            Channels.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Formula";
            c.DataType = typeof(string);
            c.AllowDBNull = true;
            c.DefaultValue = "";
            Channels.Columns.Add(c);

            //Parameters for Numeric Up Down format
            c = new DataColumn();
            c.ColumnName = "Format";
            c.DataType = typeof(string);
            c.AllowDBNull = true;
            c.DefaultValue = "";
            Channels.Columns.Add(c);
        }

        /// <summary>
        /// Loads an MDF file through MDFReaderEXEWrapperCClass, passing Duration, both channel
        /// arrays, the table, MDFInfoParte and IntestazioneMiaSessione by ref for it to fill. On
        /// failure with interactionflag set, message 66 shows the returned description and error
        /// code. Returns what the wrapper returned.
        /// </summary>
        public bool LoadFromMDF(Form ownerform, bool interactionflag, string name)
        {

            //Utilizza l'EXE del mdf manager per effettuare il caricamento
            MDFReaderEXEWrapperCClass ob = new MDFReaderEXEWrapperCClass();

            MDFReader34.MDFReadError gs = 0;
            string des = "";
            CommonStructures.eventTimes[] triggers = new CommonStructures.eventTimes[0];

            //Sfrutta l'exe per valutare le tempistiche di caricamento
            Stopwatch sw = new Stopwatch();
            sw.Restart();

            bool caricato = ob.WelneRex3LoadMDF34BalancedPart(
                name, ref Duration,
                ref CoordinatePuntiCanale,
                ref CanaleTempi,
                ref Channels,
                ref triggers,
                ref MDFInfoParte,
                ref IntestazioneMiaSessione,
                ref gs, ref des);
            sw.Stop();

            if (!caricato && interactionflag)
            {
                string[] dd = new string[] { des, gs.ToString() };
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 66, dd);
            }



            //Registra il tempo dei Triggers
            int trgTimeLen = triggers.Length;
            // Trigger times are copied from the returned events whether or not the load succeeded,
            // replacing any earlier TriggerTime contents.
            if (trgTimeLen >= 0)
            {
                Array.Resize(ref TriggerTime, trgTimeLen);
                if (trgTimeLen > 0)
                {
                    for (int i = 0; i <= trgTimeLen - 1; i++)
                    {
                        TriggerTime[i] = triggers[i].triggerTime;
                    }
                }
            }


            return caricato;

        }


        /// <summary>
        /// Loads a separated text file as one part. The first line is offered in a list dialog so
        /// the user picks the time column; closing it without a choice returns false before any
        /// data is read. The file is then read again from the start: the first non-blank line names
        /// the channels, leaving out the chosen time column. Each later line is a data row whose
        /// values go to per-channel temporary files as in LoadFromETL. On success the ref session
        /// end receives this part's end.
        /// </summary>
        public bool LoadFromCSV(Form ownerform, StreamReader CVSStreamReader, char separator, int averageLineLength, ref bool dataInizioSessioneINOUT_flag, ref DateTime dataInizioSessioneINOUT, ref DateTime dataFineSessioneINOUT, ProgressBar progressoParte)
        {
            bool result = false;

            List<string> tempFiles = new List<string>();
            List<BinaryWriter> writers = new List<BinaryWriter>();
            //Serve come array per il tempo
            double[] times = new double[0];

            IntestazioneMiaSessione = "";
            //Indica se la riga di intestazione è stata letta
            bool headerRead = false;
            //Crea l'array che mantiene il flag della ricorrenza
            bool[] numericFlags = new bool[0];
            //Crea l'array che mantiene il flag della validità binaria
            bool[] binaryFlags = new bool[0];

            //Variabili resistenti al ciclo di scansione delle colonne
            int timeColumnIndex = -1;
            double firstTime = 0;
            double currentTime = 0;
            //Indica se il primo tempo è stato memorizzato
            bool firstTimeSet = false;

            //Riga del tempo
            int recordIndex = -1;

            string[] fields = null;
            fields = new string[1];

            //Indica se la data di inizio della parte è stata calcolata
            bool startDateSet = false;

            //Variabili di elaborazione e per la separazione del file in gestione
            int partsCount = 0;  //Numero di parti divise

            double minRate = double.MaxValue;
            double maxRate = double.MinValue;

            // The part start and the caller's session start are both set to now, so time-only and
            // numeric time values are placed on today's date. When the flag is already true, the
            // session start keeps this value.
            DataInizioParte = DateTime.Now;
            dataInizioSessioneINOUT = DataInizioParte;

            //Stima il numero di righe del file
            int capacity = (int)(CVSStreamReader.BaseStream.Length / averageLineLength);
            // Expected rows are the stream length over the average line length plus 5%. For
            // example, 1,000,000 bytes at 50 per line give 20,000 and then 21,000. This sizes the
            // channels and the times array, which grows by 1000 when exceeded.
            capacity = (int)(capacity * 1.05);

            // Integer tenth of the estimate, used for the progress bar as in LoadFromETL; under 10
            // expected rows it is 0 and no updates are made.
            int progressStep = Convert.ToInt32(capacity / 10);

            int rowsRead = 0;
            bool parseError = false;
            double previousTime = 0;

            //Numero di byte in memoria
            long bytesRead = 0;

            //Individua la colonna contenente il tempo
            string timeColumnName = "Time";
            CVSStreamReader.SetPosition(0);
            // Runs at most once: the first line is read to offer its column names. The loop breaks
            // once a name is chosen and returns false when the dialog ends without a record; an
            // empty stream skips it and keeps the default name Time.
            while (CVSStreamReader.Peek() >= 0)
            {
                string headerRow = StreamStaticClass.superReadLine(CVSStreamReader, ref bytesRead);
                // Separators at either end are trimmed so that empty edge columns are not offered.
                headerRow = headerRow.Trim(separator);
                int headerParts = RicavaNumeroPartiArrayDaSeparatore(headerRow, separator);
                fields = new string[headerParts];
                RicavaArrayDaSeparatore(headerRow, separator, headerParts, ref fields);


                // A single-selection dialog over a one-column list holding the header names.
                FrmListaStringhePlain selector = new FrmListaStringhePlain();

                //Carica la lingua
                LanguageAndUIStaticClass.MacroCaricaLinguaForm(selector, "frmListaStringhePlain", false);

                selector.SearchVisible = true;
                selector.My_MultiSelectFlag = false;
                selector.My_MultiSelectSelectAll = false;
                selector.My_RecordsCount = 0;
                selector.My_Record = null;
                selector.My_List = new DataTable();
                selector.My_Rowfilter = "";

                selector.My_List.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("TimeColumnName", 10));

                selector.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "TimeColumnSelector_Title");

                for (int column = 0; column <= fields.Length - 1; column++)
                {
                    DataRow listRow = selector.My_List.NewRow();
                    listRow["TimeColumnName"] = fields[column];
                    selector.My_List.Rows.Add(listRow);

                }


                selector.My_ColumnNamesToShowInTheVariableList = new string[1, 2];

                selector.My_ColumnNamesToShowInTheVariableList[0, 0] = "TimeColumnName";
                selector.My_ColumnNamesToShowInTheVariableList[0, 1] = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "TimeColumnSelector_columnName");
                selector.CaricaValori();

                selector.ShowDialog(ownerform);

                if (selector.My_Record != null)
                {

                    // Only the first selected record is used.
                    for (int recordIdx = 0; recordIdx <= selector.My_Record.Length - 1; recordIdx++)
                    {
                        timeColumnName = System.Convert.ToString(selector.My_Record[recordIdx]["TimeColumnName"]);
                        break;
                    }
                    selector.Dispose();
                    //Esce al primo record
                    break;
                }

                selector.Dispose();
                return result; //L'utente ha cliccato su annulla, uscire

            }


            //Rimette il puntatore al file poiché alcune volte accade l'occorrenza di righe che non vengono lette, in
            //alcun modo
            CVSStreamReader.SetPosition(0);

            // Second pass from the start. The header block below runs after the data block, so the
            // header line is not treated as data in the iteration that reads it.
            while (CVSStreamReader.Peek() >= 0)
            {
                string row = StreamStaticClass.superReadLine(CVSStreamReader, ref bytesRead);
                //Legge i dati
                if (headerRead && !string.IsNullOrEmpty(row))
                {
                    rowsRead++;
                    // partsCount was set from the header line, so every data row is split into the
                    // header's column count.
                    if (partsCount == 0)
                    {
                        //Calcola le parti in base al separatore corrente
                        partsCount = RicavaNumeroPartiArrayDaSeparatore(row, separator);

                        //Dimensiona l'array
                        fields = new string[partsCount];
                    }
                    //Estrae i dati  separatore corrente
                    RicavaArrayDaSeparatore(row, separator, partsCount, ref fields);
                    //Incrementa il contatore

                    recordIndex = recordIndex + 1;
                    currentTime = recordIndex;

                    //Senza colonna tempo il valore è il numero di record
                    string timeText = "";
                    // Without a time column, the record index becomes the time text and goes
                    // through the numeric branch.
                    if (timeColumnIndex == -1)
                    {
                        previousTime = currentTime;
                        timeText = System.Convert.ToString(recordIndex);
                    }
                    else
                    {
                        timeText = fields[timeColumnIndex];
                    }

                    bool validSample = false;
                    try
                    {
                        validSample = true;
                        // The same formats as in LoadFromETL are accepted, but times here stay
                        // relative to the session start, with no per-part offset subtracted.
                        if (timeText.Contains(":"))
                        {
                            string dateText = timeText;
                            double milliseconds = 0;
                            DateTime sampleDate;
                            DateTime endDate;

                            //Separo la parte di millisecondi
                            if (dateText.Contains("."))
                            {
                                int dotIndex = dateText.IndexOf(".");
                                int decimalsLength = dateText.Length - dotIndex - 1;
                                if (decimalsLength > 0)
                                {
                                    string decimals = dateText.Substring(dotIndex + 1, decimalsLength);
                                    if (decimals.Length < 3)
                                    {
                                        decimals = decimals.PadRight(3, '0');
                                    }
                                    else if (decimals.Length > 3)
                                    {
                                        decimals = decimals.Insert(3, ".");
                                    }
                                    milliseconds = ValVirgole(decimals, ref parseError);
                                }
                                dateText = dateText.Substring(0, dotIndex);
                            }

                            if (dateText.Contains("/") | dateText.Contains("-"))
                            {
                                //Si tratta di una data con l'ora
                                sampleDate = System.Convert.ToDateTime(dateText);
                                sampleDate = sampleDate.AddMilliseconds(milliseconds);
                                if (!startDateSet)
                                {
                                    //Usa questa data come inizio
                                    DataInizioParte = sampleDate;

                                    //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                    //della sessione
                                    if (!dataInizioSessioneINOUT_flag)
                                    {
                                        dataInizioSessioneINOUT = DataInizioParte;
                                        //Segna che è stata esplicitata da un valore calcolato diversamente
                                        dataInizioSessioneINOUT_flag = true;
                                    }

                                    startDateSet = true;
                                }
                            }
                            else
                            {
                                //Si tratta di un tempo sicuramente
                                sampleDate = System.Convert.ToDateTime(dateText);


                                //il percorso è al contrario, il valore in millisecondi deve essere 
                                //calcolato prima
                                if (!startDateSet)
                                {
                                    //Usa questa data come inizio
                                    //Questa è una data con l'ora, ma priva di data
                                    DateTime startDate = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                    startDate = startDate.AddHours(sampleDate.Hour);

                                    startDate = startDate.AddMinutes(sampleDate.Minute);

                                    startDate = startDate.AddSeconds(sampleDate.Second);
                                    DataInizioParte = startDate;

                                    //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                    //della sessione
                                    if (!dataInizioSessioneINOUT_flag)
                                    {
                                        dataInizioSessioneINOUT = DataInizioParte;
                                        //Segna che è stata esplicitata da un valore calcolato diversamente
                                        dataInizioSessioneINOUT_flag = true;
                                    }

                                    startDateSet = true;
                                }

                                //Aggiunge la parte di millisecondi
                                sampleDate = sampleDate.AddMilliseconds(milliseconds);
                            }


                            //Ricava il valore
                            currentTime = (sampleDate - dataInizioSessioneINOUT).TotalSeconds;

                            //Ricava la data attuale completa di millisecondi
                            endDate = sampleDate;
                            //Usa la data corrente come data di inizio, se la data di inizio
                            //non è stata utilizzata in precedenza
                            if (!startDateSet)
                            {
                                DataInizioParte = endDate;

                                //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                //della sessione
                                if (!dataInizioSessioneINOUT_flag)
                                {
                                    dataInizioSessioneINOUT = DataInizioParte;
                                    //Segna che è stata esplicitata da un valore calcolato diversamente
                                    dataInizioSessioneINOUT_flag = true;
                                }

                                startDateSet = true;
                            }

                            //Usa la fine della parte corrente come fine della sessione
                            DataFineParte = endDate;
                        }

                        else
                        {
                            //Un valore numerico in secondi è fornito per la stima del tempo
                            string secondsText = timeText;
                            double numericMilliseconds = 0;

                            if (secondsText.Contains("."))
                            {
                                int dotIndex = secondsText.IndexOf(".");
                                int decimalsLength = secondsText.Length - dotIndex - 1;
                                if (decimalsLength > 0)
                                {
                                    string decimals = secondsText.Substring(dotIndex + 1, decimalsLength);
                                    //Porta a 3 decimali
                                    if (decimals.Length < 3)
                                    {
                                        decimals = decimals.PadRight(3, '0');
                                    }
                                    else if (decimals.Length > 3)
                                    {
                                        decimals = decimals.Insert(3, ".");
                                    }
                                    numericMilliseconds = ValVirgole(decimals, ref parseError);
                                }
                                secondsText = secondsText.Substring(0, dotIndex);
                            }

                            currentTime = ValVirgole(timeText, ref parseError);

                            //per il calcolo della data occorre aggiungere sia i secondi sia i millesimi
                            if (!startDateSet)
                            {
                                //Usa questa data come inizio
                                DateTime startDate = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                startDate = startDate.AddHours(DataInizioParte.Hour);

                                startDate = startDate.AddMinutes(DataInizioParte.Minute);

                                startDate = startDate.AddSeconds(DataInizioParte.Second);

                                startDate = startDate.AddSeconds(ValVirgole(secondsText, ref parseError));
                                startDate = startDate.AddMilliseconds(numericMilliseconds);

                                DataInizioParte = startDate;

                                //Se non è stata specificata, usa l'inizio della parte corrente come inizio
                                //della sessione
                                if (!dataInizioSessioneINOUT_flag)
                                {
                                    dataInizioSessioneINOUT = DataInizioParte;
                                    //Segna che è stata esplicitata da un valore calcolato diversamente
                                    dataInizioSessioneINOUT_flag = true;
                                }

                                startDateSet = true;
                            }

                            //Usa la fine della parte corrente come fine della sessione
                            DateTime numericEnd = new DateTime(System.Convert.ToInt64(currentTime * 10000 * 1000 + dataInizioSessioneINOUT.Ticks));
                            DataFineParte = numericEnd;
                        }

                        //Ricava la frequenza media di campionamento:
                        if (recordIndex > 0)
                        {
                            // A too-short interval here marks the sample invalid instead of
                            // breaking out; the data loop below is skipped for it, so the row is
                            // likewise dropped and its index reused.
                            double interval = currentTime - previousTime;

                            //Uno sbalzo così veloce di frequenza di campionamento è sintomatico di
                            //un errore, elimina il punto corrente
                            if (interval < TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                            {
                                recordIndex = recordIndex - 1;
                                validSample = false;
                            }
                            else
                            {
                                double rate = 1 / interval;
                                if (minRate > rate)
                                {
                                    minRate = rate;
                                }
                                if (maxRate < rate)
                                {
                                    maxRate = rate;
                                }
                            }
                        }

                        if (validSample)
                        {
                            previousTime = currentTime;
                            // The times array grows by 1000 slots whenever recordIndex reaches its
                            // length, and the final Array.Resize trims it to recordIndex + 1.
                            if (recordIndex >= times.Length)
                            {
                                Array.Resize(ref times, times.Length + 1000);
                            }
                            times[recordIndex] = currentTime;
                            if (!firstTimeSet)
                            {
                                firstTime = currentTime;
                                firstTimeSet = true;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // The message goes to the debug output; then the temporary files are
                        // removed and false is returned.
                        SuperDebugPrint(ex.Message);
                        //Chiude e cancella gli stream
                        CloseAndDeleteTempFiles(tempFiles, writers);
                        return result;
                    }



                    if (validSample)
                    {
                        for (int column = 0; column <= fields.Length - 1; column++)
                        {
                            try
                            {
                                if (column != timeColumnIndex)
                                {
                                    int channel = column;
                                    // Columns after the time column shift down by one. Example:
                                    // time at column 2 makes column 3 channel 2, while columns 0
                                    // and 1 stay channels 0 and 1.
                                    if (timeColumnIndex != -1 && column > timeColumnIndex)
                                    {
                                        channel = channel - 1;
                                    }

                                    string text = fields[column];

                                    //Pulisce il testo da caratteri malignità
                                    text = PULISCI_STRINGA(text);
                                    text = PULISCI_STRINGA_DA_CARATTERE(text, 63);

                                    double value = 0;
                                    bool invalid = false;
                                    // The same decimal-then-binary state machine as in
                                    // LoadFromETL; a channel marked non-numeric writes 0 for every
                                    // later row.
                                    if (numericFlags[channel])
                                    {
                                        if (binaryFlags[channel])
                                        {
                                            if (ValidBinary(text))
                                            {
                                                binaryFlags[channel] = true;
                                                string hex = BIN_TO_ESA(text);
                                                value = ValTollerante_EsaDecSeparatori("0x" + hex, ref invalid);
                                                if (invalid)
                                                {
                                                    numericFlags[channel] = false;
                                                    value = 0;
                                                }
                                            }
                                            else
                                            {
                                                numericFlags[channel] = false;
                                                value = 0;
                                            }
                                        }
                                        else
                                        {
                                            value = ValTollerante_EsaDecSeparatori(text, ref invalid);
                                            if (invalid)
                                            {
                                                if (ValidBinary(text))
                                                {
                                                    binaryFlags[channel] = true;
                                                    string hex = BIN_TO_ESA(text);
                                                    value = ValTollerante_EsaDecSeparatori("0x" + hex, ref invalid);
                                                    if (invalid)
                                                    {
                                                        numericFlags[channel] = false;
                                                        value = 0;
                                                    }
                                                }
                                                else
                                                {
                                                    numericFlags[channel] = false;
                                                    value = 0;
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        value = 0;
                                    }


                                    //Scrive il dato binario
                                    writers[channel].Write(value);
                                }
                            }
                            catch (Exception)
                            {
                                //Chiude e cancella gli stream
                                CloseAndDeleteTempFiles(tempFiles, writers);
                                return result;
                            }
                        }
                    }
                }


                //Legge la riga di intestazione con i nomi dei canali
                if (!headerRead && !string.IsNullOrEmpty(row.Trim()))
                {
                    // Blank lines before the header are skipped; the first non-blank line fixes
                    // the column count for the whole stream.
                    if (partsCount == 0)
                    {
                        //Calcola le parti in base al separatore corrente
                        partsCount = RicavaNumeroPartiArrayDaSeparatore(row, separator);

                        //Dimensiona l'array
                        fields = new string[partsCount];
                    }

                    if (partsCount == 0)
                    {
                        CVSStreamReader.Close();
                        return false;
                    }

                    RicavaArrayDaSeparatore(row, separator, partsCount, ref fields);

                    for (int column = 0; column <= partsCount - 1; column++)
                    {
                        string name = fields[column];
                        //Pulisce il testo da caratteri malignità
                        name = PULISCI_STRINGA(name);
                        name = PULISCI_STRINGA_DA_CARATTERE(name, 63);
                        bool isTimeColumn = false;

                        if (string.IsNullOrEmpty(name))
                        {
                            name = "";
                        }



                        DataRow newRow = Channels.NewRow();

                        newRow["GUID"] = "";
                        newRow["Name"] = name;
                        newRow["DisplayName"] = "";
                        newRow["Formula"] = "";
                        newRow["Segment"] = 0;

                        //Il tempo ha una scala ipotetica da 0 a 1
                        if (name == timeColumnName)
                        {
                            // The time column's row is built with size 8 but not added. Every
                            // other column becomes a float channel of size 4 with G1 1, O1 0, G2
                            // 0, O2 1, G3 1 and O3 0.
                            newRow["G1"] = 1;
                            newRow["O1"] = 0;
                            newRow["G2"] = 0;
                            newRow["O2"] = 1;
                            newRow["G3"] = 1;
                            newRow["O3"] = 0;
                            newRow["Size"] = 8;
                            // If several header names equal the chosen name, the last of them
                            // becomes the time column.
                            timeColumnIndex = column;
                            isTimeColumn = true;

                        }
                        else
                        {
                            newRow["G1"] = 1;
                            newRow["O1"] = 0;
                            newRow["G2"] = 0;
                            newRow["O2"] = 1;
                            newRow["G3"] = 1;
                            newRow["O3"] = 0;
                            newRow["Size"] = 4;
                            isTimeColumn = false;

                        }

                        newRow["Signed"] = false;
                        newRow["Isfloat"] = true;
                        newRow["Minimum"] = 0;
                        newRow["Maximum"] = 0;
                        newRow["Format"] = "";

                        //Inizializza le proprietà del device name, id symbol in base 64 e l'alias della variabile
                        newRow["DeviceName"] = "";
                        newRow["IDSymbolBase64"] = "";
                        newRow["DisplayName"] = "";

                        //Se è un canale di tempo, non inserirlo
                        if (!isTimeColumn)
                        {
                            Channels.Rows.Add(newRow);
                        }
                    }

                    RicavaArrayDaSeparatore(row, separator, partsCount, ref fields);


                    //crea un oggetto memory based channel per ogni canale per i canali temporanei
                    //e anche per i canali finali
                    CoordinatePuntiCanale = new MemoryBasedChannel[Channels.Rows.Count];
                    CanaleTempi = new MemoryBasedChannel[Channels.Rows.Count];


                    //Dimensiona l'array e crea un flusso di dati diverso per ogni canale
                    try
                    {

                        for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                        {
                            tempFiles.Add(Path.GetTempFileName());
                            writers.Add(new BinaryWriter(new FileStream(tempFiles[channel], System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)));
                        }

                        //Dimensiona l'array temporaneo che mantiene il tempo calcolato mediante la colonna tempi
                        times = new double[capacity];
                    }
                    catch
                    {
                        //Errore in gestione memoria imprevisto
                        string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                        //Chiude e cancella gli stream
                        CloseAndDeleteTempFiles(tempFiles, writers);
                        return false;
                    }

                    for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                    {
                        MemoryBasedChannel points = new MemoryBasedChannel(capacity);
                        CoordinatePuntiCanale[channel] = points;
                        CanaleTempi[channel] = new MemoryBasedChannel(capacity);
                    }
                    //Crea l'array che mantiene il flag della ricorrenza e lo inizializza a vero
                    numericFlags = new bool[Channels.Rows.Count];
                    for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                    {
                        numericFlags[channel] = true;
                    }
                    //Crea l'array che mantiene il flag della validità binaria e lo inizializza a falso
                    binaryFlags = new bool[Channels.Rows.Count];
                    for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
                    {
                        binaryFlags[channel] = false;
                    }
                    headerRead = true;
                }

                if (progressoParte.Visible && progressStep > 0 && rowsRead % progressStep == 0)
                {
                    int tenths = Convert.ToInt32(Conversion.Fix(rowsRead / progressStep));
                    if (tenths > 10)
                    {
                        tenths = 10;
                    }
                    int progressValue = tenths * 10;
                    if (progressValue < progressoParte.Maximum)
                    {
                        progressoParte.Value = progressValue;
                    }
                }
            }

            //Imposta il caricamento al massimo dopo la fase di lettura
            if (progressoParte.Visible)
            {
                progressoParte.Value = progressoParte.Maximum;
            }



            //Calcola la frequenza media di campionamento
            double averageRate = 0;
            // Duration and average rate follow the same rule as in LoadFromETL: 101 records over
            // 10 s give 10 Hz.
            if (timeColumnIndex != -1)
            {
                //Calcola la frequenza di campionamento in base alla variazione del tempo di acquisizione
                Duration = currentTime - firstTime;
                if (Duration > 0)
                {
                    averageRate = recordIndex / Duration;
                }
            }
            else
            {
                for (int sample = 0; sample <= times.Length - 1; sample++)
                {
                    times[sample] = sample;
                }
                Duration = 0;
                timeFlag = false;
            }


            //Poiché ci potrebbero essere overshoot, fa un ridimensionamento
            Array.Resize(ref times, recordIndex + 1);



            //Crea un oggetto memory based channel per ogni segmento in cui ci può essere variazione di sample rate
            for (int channel = 0; channel <= Channels.Rows.Count - 1; channel++)
            {
                Channels.Rows[channel]["IsNumeric"] = numericFlags[channel];
                Channels.Rows[channel]["DataRecordCount"] = recordIndex + 1;
                CoordinatePuntiCanale[channel].SetArrayLength(recordIndex + 1);
                double[] values = new double[0];
                if (!CoordinatePuntiCanale[channel].ResizeArray(ref values))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                    //Chiude e cancella gli stream
                    CloseAndDeleteTempFiles(tempFiles, writers);

                    return false;
                }
                // SetValues takes the channel's BinaryWriter, and the temporary files are closed
                // and deleted after this loop.
                CoordinatePuntiCanale[channel].SetValues(writers[channel]);
                CanaleTempi[channel].SetArrayLength(recordIndex + 1);
                if (!CanaleTempi[channel].ResizeArray(ref times))
                {
                    //Errore in gestione memoria imprevisto
                    string[] msgArgs = new string[] { }; LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, msgArgs);

                    //Chiude e cancella gli stream
                    CloseAndDeleteTempFiles(tempFiles, writers);

                    return false;
                }
                CanaleTempi[channel].SetValues(times);


                //Calcola le statiche del campionamento: per ora ci si fermi a questi dati
                //si è deciso di non memorizzare in un array tutti i valori, ma di basarsi sui max e sui min 
                Channels.Rows[channel]["VariableSamplingRate"] = true;
                Channels.Rows[channel]["AverageSamplingRate"] = averageRate;
                Channels.Rows[channel]["MinimumSamplingRate"] = minRate;
                Channels.Rows[channel]["MaximumSamplingRate"] = maxRate;
                Channels.Rows[channel]["Managed"] = true;

            }

            //Chiude e cancella gli stream
            CloseAndDeleteTempFiles(tempFiles, writers);

            //Copia la data di fine della parte nella data di fine della sessione
            dataFineSessioneINOUT = DataFineParte;

            return true;
        }

        /// <summary>
        /// Returns a numeric format string. '0' is returned when the channel is not float, O1 and
        /// G2 are 0, and G1 is at least O2 and a multiple of it (e.g. G1 10, O2 2). Otherwise fewer
        /// decimals are kept the wider the range: a range of 0.5 gives '0.####', 50 gives '0.##',
        /// 5000 gives '0'. With O2 0, G1 % O2 is NaN, so the range rule applies.
        /// </summary>
        public string DefaultFormat(bool IsFloat, double minimum, double maximum, double g1, double o1, double g2, double o2)
        {
            if (IsFloat == false && o1 == 0 && g2 == 0 && g1 >= o2 && g1 % o2 == 0)
            {
                return "0";
            }
            else
            {
                //Nel caso di numeri float il punto è il separatore decimale del codice
                //Invariant
                double gap = maximum - minimum;
                if (gap <= 1)
                {
                    return "0.####";
                }
                else if (gap <= 10)
                {
                    return "0.###";
                }
                else if (gap <= 100)
                {
                    return "0.##";
                }
                else if (gap <= 1000)
                {
                    return "0.#";
                }
                else
                {
                    return "0";
                }
            }
        }

        /// <summary>
        /// Completes a loaded part for display. It adds columns that stored tables lack, fills
        /// MinimumValue and MaximumValue from the samples, sets Minimum, Maximum and Format where
        /// unset, and then resolves duplicate names. Same-named channels with equal scales can be
        /// excluded (Managed false); the others are renamed with _001, _002 suffixes, depending on
        /// a setting or a yes/no message that shows partindex when showpartindex is true. Channels
        /// rows and CoordinatePuntiCanale must have the same count and order.
        /// </summary>
        public void FixChannelFields(Form ownerform, int partindex, bool showpartindex)
        {
            //Poichè potrebbe esserci la necessità di concatenare più parti di sessione in un'unica entità
            //il cui nominativo corrisponda a quello della prima, è necessario l'utente capisca quali campioni
            //hanno nomi duplicati con record differenti e quali hanno nomi duplicati con record identici (o in 
            //situazioni simili)

            bool dups;



            if (!Channels.Columns.Contains("IsFloat"))
            {
                DataColumn isFloatColumn = new DataColumn();
                isFloatColumn.ColumnName = "IsFloat";
                isFloatColumn.DataType = typeof(bool);
                isFloatColumn.DefaultValue = false;
                Channels.Columns.Add(isFloatColumn);
            }


            if (!Channels.Columns.Contains("InterfaceName"))
            {
                DataColumn interfaceNameColumn = new DataColumn();
                interfaceNameColumn.ColumnName = "InterfaceName";
                interfaceNameColumn.DataType = typeof(string);
                interfaceNameColumn.DefaultValue = "";
                Channels.Columns.Add(interfaceNameColumn);
            }

            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn penWidthColumn = new DataColumn();
                penWidthColumn.ColumnName = "LinePenWidth";
                penWidthColumn.DataType = typeof(int);
                penWidthColumn.DefaultValue = 1;
                Channels.Columns.Add(penWidthColumn);
            }

            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn lineTypeColumn = new DataColumn();
                lineTypeColumn.ColumnName = "LineType";
                lineTypeColumn.DataType = typeof(int);
                lineTypeColumn.DefaultValue = 0;
                Channels.Columns.Add(lineTypeColumn);
            }

            //Parameters for Numeric Up Down format
            if (!Channels.Columns.Contains("Format"))
            {
                DataColumn formatColumn = new DataColumn();
                formatColumn.ColumnName = "Format";
                formatColumn.DataType = typeof(string);
                formatColumn.AllowDBNull = true;
                formatColumn.DefaultValue = "";
                Channels.Columns.Add(formatColumn);
            }

            //Terza coppia di scala
            if (!Channels.Columns.Contains("G3"))
            {
                DataColumn g3Column = new DataColumn();
                g3Column.ColumnName = "G3";
                g3Column.DataType = typeof(double);
                g3Column.DefaultValue = 1;
                Channels.Columns.Add(g3Column);
            }
            if (!Channels.Columns.Contains("O3"))
            {
                DataColumn o3Column = new DataColumn();
                o3Column.ColumnName = "O3";
                o3Column.DataType = typeof(double);
                o3Column.DefaultValue = 0;
                Channels.Columns.Add(o3Column);
            }


            //Aggiunge le colonne dei valori minimo e massimo
            if (!Channels.Columns.Contains("MinimumValue"))
            {
                // Sample limits are computed only when the MinimumValue column is first added; a
                // table that already has it keeps its stored values. MaximumValue is added in the
                // same step, so it is expected whenever MinimumValue exists.
                DataColumn valueColumn = new DataColumn();
                valueColumn.ColumnName = "MinimumValue";
                valueColumn.DataType = typeof(double);
                valueColumn.DefaultValue = 0;
                Channels.Columns.Add(valueColumn);
                valueColumn = new DataColumn();
                valueColumn.ColumnName = "MaximumValue";
                valueColumn.DataType = typeof(double);
                valueColumn.DefaultValue = 0;
                Channels.Columns.Add(valueColumn);

                //Calcola minimo e massimo dai dati di ogni canale
                for (int vcnt = 0; vcnt <= CoordinatePuntiCanale.Length - 1; vcnt++)
                {
                    // A channel with no samples keeps double.MaxValue as its minimum and
                    // double.MinValue as its maximum.
                    double mnv = double.MaxValue;
                    double mxv = double.MinValue;

                    double[] v = new double[0];
                    CoordinatePuntiCanale[vcnt].GetValues(ref v);
                    int limitr = 0;
                    for (int recrr = limitr; recrr <= CoordinatePuntiCanale[vcnt].GetArrayLength() - 1; recrr++)
                    {
                        //Individua minimo e massimo di Y
                        if (mxv < v[recrr])
                        {
                            mxv = v[recrr];
                        }
                        if (mnv > v[recrr])
                        {
                            mnv = v[recrr];
                        }
                    }

                    Channels.Rows[vcnt]["MinimumValue"] = mnv;
                    Channels.Rows[vcnt]["MaximumValue"] = mxv;

                }
            }
            //Set it properly
            for (int vcnt = 0; vcnt <= CoordinatePuntiCanale.Length - 1; vcnt++)
            {
                // Both limits at 0 count as unset, and they then take the sample range: samples
                // from -3 to 7 give Minimum -3 and Maximum 7.
                if (Convert.ToDouble(Channels.Rows[vcnt]["Minimum"]) == 0 && Convert.ToDouble(Channels.Rows[vcnt]["Maximum"]) == 0)
                {
                    Channels.Rows[vcnt]["Minimum"] = Channels.Rows[vcnt]["MinimumValue"];
                    Channels.Rows[vcnt]["Maximum"] = Channels.Rows[vcnt]["MaximumValue"];
                }

                // A null, DBNull or empty format is replaced by DefaultFormat computed from the
                // sample range and the first two scale pairs.
                if (Channels.Rows[vcnt]["Format"] is DBNull || Channels.Rows[vcnt]["Format"] == null || (string)Channels.Rows[vcnt]["Format"] == "")
                {
                    Channels.Rows[vcnt]["Format"] = DefaultFormat((bool)Channels.Rows[vcnt]["IsFloat"],
                        (double)Channels.Rows[vcnt]["MinimumValue"],
                        (double)Channels.Rows[vcnt]["MaximumValue"],
                        (double)Channels.Rows[vcnt]["G1"],
                        (double)Channels.Rows[vcnt]["O1"],
                        (double)Channels.Rows[vcnt]["G2"],
                        (double)Channels.Rows[vcnt]["O2"]);
                }

                //Se minimo e massimo sono uguali all'interno di un canale, può verificarsi un problema nel calcolo delle scale
                //Quindi allarga minimo e massimo attorno al valore
                if (Math.Abs(Convert.ToDouble(Channels.Rows[vcnt]["Minimum"]) - Convert.ToDouble(Channels.Rows[vcnt]["Maximum"])) < 0.0001)
                {
                    // Example: a channel constant at 5 ends with Minimum 4 and Maximum 6.
                    Channels.Rows[vcnt]["Minimum"] = Convert.ToDouble(Channels.Rows[vcnt]["MinimumValue"]) - 1.0;
                    Channels.Rows[vcnt]["Maximum"] = Convert.ToDouble(Channels.Rows[vcnt]["MaximumValue"]) + 1.0;

                }
            }


            dups = false;


            //Verifica se esistono canali con stesso nome
            for (int u = 0; u <= CoordinatePuntiCanale.Length - 1; u++)
            {
                // The pairwise scan stops at the first equal pair. Names are compared with ==, so
                // case and spaces matter.
                for (int j = u + 1; j <= CoordinatePuntiCanale.Length - 1; j++)
                {
                    if (Channels.Rows[u]["Name"].ToString() == Channels.Rows[j]["Name"].ToString())
                    {
                        dups = true;
                        break;
                    }
                }
                if (dups)
                {
                    break;
                }
            }


            //Vediamo se almeno ci sta un nome duplicato tra i canali
            if (dups)
            {
                //Decide se escludere i duplicati identici
                bool showoptions = true;
                // showoptions true means identical duplicates are excluded instead of renamed. It
                // is true when the automatic setting is on, otherwise when the user answers Yes to
                // message 68 (with the part index) or 61.
                if (autoDeleteDuplicateChannels)
                {
                    showoptions = true;
                }
                else
                {
                    string[] str = null;
                    MsgBoxResult rsp;
                    if (showpartindex)
                    {
                        Array.Resize(ref str, 1);
                        str[0] = partindex.ToString();
                        rsp = LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 68, str);
                    }
                    else
                    {
                        rsp = LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 61, str);
                    }

                    showoptions = (rsp == MsgBoxResult.Yes);
                }

                List<string> dups_names = new List<string>();
                List<int> dups_index = new List<int>();

                // An empty entry marks a channel not yet visited; each entry ends up holding that
                // channel's final name.
                string[] newnames = new string[0];
                Array.Resize(ref newnames, CoordinatePuntiCanale.Length);
                for (int u = 0; u <= CoordinatePuntiCanale.Length - 1; u++)
                {
                    newnames[u] = "";
                }


                //Individua le coppie di duplicati
                for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
                {
                    // Each unvisited channel i claims its name and scans later unvisited channels.
                    // Example with showoptions true and three channels named T with scales A, A,
                    // B: channel 1 is identical and gets Managed false; channel 2 differs, so
                    // channel 0 becomes T_001 and channel 2 T_002. Channel 1 stays unvisited and
                    // later takes plain T. With showoptions false, every same-named channel is
                    // renamed.
                    if (newnames[i] == "")
                    {
                        int cnt = 1;
                        newnames[i] = Channels.Rows[i]["Name"].ToString();
                        for (int j = i + 1; j <= CoordinatePuntiCanale.Length - 1; j++)
                        {
                            if (newnames[j] == "")
                            {
                                bool identical = true;
                                //Paragona il nome
                                if (Channels.Rows[i]["Name"].ToString() != Channels.Rows[j]["Name"].ToString())
                                {
                                    identical = false;
                                }
                                else
                                {
                                    //Duplicato individuato
                                    dups_names.Add((string)Channels.Rows[j]["Name"]);
                                    dups_index.Add(i);
                                    dups_index.Add(j);

                                    // Only the six scale columns are compared, as strings, and the
                                    // first difference ends the comparison.
                                    foreach (DataColumn r in Channels.Columns)
                                    {
                                        switch (r.ColumnName)
                                        {
                                            case "G1":
                                            case "O1":
                                            case "G2":
                                            case "O2":
                                            case "G3":
                                            case "O3":
                                                {
                                                    //Paragona i valori delle scale
                                                    if (Channels.Rows[i][r.ColumnName].ToString() != Channels.Rows[j][r.ColumnName].ToString())
                                                    {
                                                        identical = false;
                                                    }

                                                    break;
                                                }
                                        }

                                        if (!identical)
                                        {
                                            //Il confronto è su più campi
                                            break;
                                        }
                                    }

                                    //Se non sono identici, o se i duplicati non vanno esclusi, rinomina entrambi
                                    if (!identical || !showoptions)
                                    {
                                        // Channel i always takes suffix _001, and each further
                                        // renamed duplicate takes the next count padded to three
                                        // digits, so the fourth one gets _004.
                                        newnames[i] = Channels.Rows[i]["Name"] + "_" + Convert.ToString(1).PadLeft(3, Convert.ToChar("0"));
                                        cnt += 1;
                                        newnames[j] = Channels.Rows[i]["Name"] + "_" + Convert.ToString(cnt).PadLeft(3, Convert.ToChar("0"));
                                    }
                                }
                                // Only pairs with equal names and equal scales reach this with
                                // identical still true; excluded rows stay in the table with
                                // Managed false.
                                if (identical & showoptions)
                                {
                                    //I duplicati identici vengono esclusi
                                    Channels.Rows[j]["Managed"] = false;
                                }

                            }
                        }
                    }
                }

                if (dups_names.Count > 0)
                {
                    // The index list received each index once per pair, so it is reduced to
                    // distinct values before the report.
                    dups_index = System.Linq.Enumerable.ToList(System.Linq.Enumerable.Distinct(dups_index));

                    //Mostra l'elenco dei duplicati
                    ShowDuplicateChannelsReport(ownerform, dups_index, newnames);

                    //Applica i nuovi nomi
                    for (int u = 0; u <= CoordinatePuntiCanale.Length - 1; u++)
                    {
                        // All rows take newnames, which is the unchanged name for channels without
                        // duplicates; this runs whether or not the report was shown.
                        Channels.Rows[u]["Name"] = newnames[u];
                    }
                }
            }
        }

        /// <summary>
        /// Shows a text report of the duplicates that FixChannelFields handled, when the setting
        /// allows it and the user answers Yes to message 67. Names are not changed here; the caller
        /// applies them after this returns, whatever the answer.
        /// </summary>
        private void ShowDuplicateChannelsReport(Form ownerform, List<int> duplicateIndexes, string[] newNames)
        {
            // Set from application settings in InitPart; when it is false, nothing is asked or
            // shown.
            if (!askShowDuplicateChannels)
            {
                return;
            }

            string[] tmp = null;
            if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 67, tmp) == MsgBoxResult.No)
            {
                //Lascia i nomi duplicati
                return;
            }

            //Crea un oggetto table temporaneo, da ordinare per vedere la 
            //posizione di partenza
            DataTable t = new DataTable();
            DataColumn c = null;
            c = new DataColumn();
            c.ColumnName = "Index";
            c.DataType = typeof(int);
            c.DefaultValue = 0;
            t.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "OldName";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            t.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "NewName";
            c.DataType = typeof(string);
            c.DefaultValue = "";
            t.Columns.Add(c);

            c = new DataColumn();
            c.ColumnName = "Managed";
            c.DataType = typeof(bool);
            c.DefaultValue = true;
            t.Columns.Add(c);


            for (int r = 0; r <= CoordinatePuntiCanale.Length - 1; r++)
            {
                if (duplicateIndexes.Contains(r))
                {
                    DataRow rw = t.NewRow();
                    rw["Index"] = r;
                    rw["OldName"] = Channels.Rows[r]["Name"].ToString();
                    rw["NewName"] = newNames[r];
                    rw["Managed"] = (bool)Channels.Rows[r]["Managed"];
                    t.Rows.Add(rw);
                }
            }

            // Sorting by old name and then index groups each set of duplicates together, in
            // channel order.
            DataView dv = t.DefaultView;
            dv.Sort = "OldName ASC, Index ASC";
            DataTable st = dv.ToTable();


            //Crea l'esito della stringa
            string mystr = "";

            string[] str = new string[] { };
            mystr = mystr + LanguageAndUIStaticClass.VoceDiDatabaseMenu("MsgBox", "MSG62", str);
            mystr = mystr + "\n";
            string oldname = "";
            // Each entry reads '(index) name (G1,O1,G2,O2) ' followed by '-> new name' for kept
            // channels or 'X' for excluded ones. G3 and O3 are appended only when they are not 1
            // and 0, and a blank line separates groups of names. Example: '(2) T (1,0,0,1)  ->
            // T_002'.
            for (int r = 0; r <= st.Rows.Count - 1; r++)
            {
                int targetindex = (int)st.Rows[r]["Index"];
                string tn = (string)st.Rows[r]["OldName"];
                string nn = (string)st.Rows[r]["NewName"];
                bool ic = (bool)st.Rows[r]["Managed"];
                if (tn != oldname)
                {
                    mystr = mystr + "\n";
                }
                string mm = "";
                if (ic)
                {
                    mm = " -> " + nn;
                }
                else
                {
                    mm = " X";
                }
                string scals = " (" + Channels.Rows[targetindex]["G1"].ToString() + "," + Channels.Rows[targetindex]["O1"].ToString() + "," + Channels.Rows[targetindex]["G2"].ToString() + "," + Channels.Rows[targetindex]["O2"].ToString();
                if ((Channels.Rows[targetindex]["G3"].ToString() != "1") || (Channels.Rows[targetindex]["O3"].ToString() != "0"))
                {
                    scals = scals + "  " + Channels.Rows[targetindex]["G3"].ToString() + "," + Channels.Rows[targetindex]["O3"].ToString();
                }
                scals = scals + ") ";
                mystr = mystr + "(" + targetindex.ToString() + ") " + tn + scals + mm + "\n";
                oldname = tn;
            }
            LanguageAndUIStaticClass.MostraStringaInApplicazioneTxtDiDefault(mystr);
        }

        //Conta le parti di una stringa divise dal separatore
        public int RicavaNumeroPartiArrayDaSeparatore(string contenuto, char separatore)
        {
            // Separators plus one: 'a;b;;c' gives 4, and a string without separators, even an
            // empty one, gives 1, so the result is never 0.
            int parti = 1;
            int posizione = contenuto.IndexOf(separatore);
            while (posizione != -1)
            {
                parti++;
                posizione = contenuto.IndexOf(separatore, posizione + 1);
            }
            return parti;
        }

        //Divide la stringa in base al separatore, fino al numero di parti indicato
        public void RicavaArrayDaSeparatore(string contenuto, char separatore, int NumeroParti, ref string[] Stringarray)
        {
            //Aggiunge un separatore finale per chiudere l'ultima parte
            contenuto += separatore.ToString();
            // Every slot is cleared first, so parts missing from a short line read as empty
            // strings: 'a;b' into four slots gives 'a', 'b', '', ''.
            for (int k = 0; k < Stringarray.Length; k++) { Stringarray[k] = ""; }
            int parte = -1;
            int inizio = 0;
            // Each separator closes one trimmed part, and the separator appended above closes the
            // last one. After NumeroParti parts the scan stops, so any further text is dropped;
            // Stringarray needs at least NumeroParti slots.
            for (int i = 0; i < contenuto.Length; i++)
            {
                if (contenuto[i] != separatore)
                {
                    continue;
                }
                parte++;
                Stringarray[parte] = contenuto.Substring(inizio, i - inizio).Trim();
                inizio = i + 1;
                if (parte == NumeroParti - 1)
                {
                    break;
                }
            }
        }

        //Copia nella tabella di destinazione le righe della tabella di origine che soddisfano il filtro
        public void copyTables(DataTable sourceTable, DataTable targetTable, string filter = "")
        {
            // Target rows are removed first. Each source row matching filter (empty selects all)
            // is added as a new row through ItemArray, which assigns values by position, so both
            // tables need the same column order.
            targetTable.Rows.Clear();
            foreach (DataRow sourceRow in sourceTable.Select(filter))
            {
                DataRow targetRow = targetTable.NewRow();
                targetRow.ItemArray = sourceRow.ItemArray;
                targetTable.Rows.Add(targetRow);
            }
        }

        //Libera le risorse dei canali
        public void Clean()
        {
            // Resets the shared time tolerance that the loaders' interval checks read, then calls
            // Clean on every time and value channel.
            TimeAndFrequencyStaticClass.ResetTolleranzaTempi();
            foreach (MemoryBasedChannel canale in CanaleTempi)
            {
                canale.Clean();
            }
            foreach (MemoryBasedChannel canale in CoordinatePuntiCanale)
            {
                canale.Clean();
            }
        }

        /// <summary>
        /// The channel table of a session file is a DataTable (its rows kept as XML inside it, with the
        /// serialization's Version): the file may name no other type, and one that names another is refused.
        /// </summary>
        private sealed class ChannelTableBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// Only the type name is compared, and assemblyName is ignored. Any other name throws
            /// with that name as the message, which ends Deserialize in LoadFromBinary.
            /// </summary>
            public override Type BindToType(string assemblyName, string typeName)
            {
                if (typeName == typeof(DataTable).FullName)
                {
                    return typeof(DataTable);
                }
                if (typeName == typeof(Version).FullName)
                {
                    return typeof(Version);
                }
                throw new System.Runtime.Serialization.SerializationException(typeName);
            }
        }

        /// <summary>
        /// Set from application settings in InitPart. The first makes FixChannelFields exclude
        /// identical duplicates without asking; the second lets ShowDuplicateChannelsReport offer
        /// its report.
        /// </summary>
        private bool autoDeleteDuplicateChannels;
        private bool askShowDuplicateChannels;

        /// <summary>
        /// TDMS (LabVIEW) logs: no reader for them is part of the suite, so loading one fails with
        /// error 1 and says so.
        /// </summary>
        public bool LoadFromTDMS(Form ownerform, bool interactionflag, string fileName, int maxSegmentCount, out DateTime dataStart, out int errorCode, out string errorString)
        {
            // Every out value is set before returning false: dataStart is the current time,
            // errorCode is 1 and errorString is 'TDMS: ' followed by fileName.
            dataStart = DateTime.Now;
            errorCode = 1;
            errorString = "TDMS: " + fileName;
            return false;
        }
    }
}
