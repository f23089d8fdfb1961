using System;
using System.Linq;
using System.Text;
using System.Data;
using System.Runtime.InteropServices;
using System.IO;
using System.Xml.Serialization;
using System.IO.MemoryMappedFiles;
using System.Reflection;
using System.Runtime;
using System.Globalization;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace VelriNex
{
    public class MDFReaderCClass
    {
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1)]
        public struct fileDescription
        {
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 10240)]
            public string description;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1)]
        public struct channelInfo
        {
            public double physicalValueMin;
            public double physicalValueMax;

            public UInt32 numOfSamples;

            public IntPtr arrayOfSamples;
            public IntPtr arrayTimes;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
            public string channelName;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 20)]
            public string physicalUnit;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1)]
        public struct channelInfo_extended
        {
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
            public string displayID;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1, Size = 280)]
        public struct channelInfo_device
        {
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
            public string deviceName;

            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string idSymbol;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1)]
        public struct eventInfo
        {
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
            public string comment;

            public UInt16 numOfEvents;
            public IntPtr arrayEvents;
        }

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_getFileInfo")]
        static extern IntPtr mdf_getFileInfo(String name, ref int errorCode);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_getFileDescription")]
        static extern IntPtr mdf_getFileDescription(String name, ref int errorCode);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_importDataChannels")]
        static extern IntPtr mdf_importDataChannels(ref UInt32 numOfChannels, ref int errorCode);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_importDataChannels_extended")]
        static extern IntPtr mdf_importDataChannels_extended(ref UInt32 numOfChannels, ref int errorCode);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_importDataChannels_device")]
        static extern IntPtr mdf_importDataChannels_device(ref UInt32 numOfChannels, ref int errorCode);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_importEvents")]
        static extern IntPtr mdf_importEvents(ref UInt32 channelIdx);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_getErrorMsg")]
        static extern int mdf_getErrorMsg(int errorCode, String error_msg, int errorLength);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_getErrorMsg")]
        static extern int mdf_getErrorMsg(int errorCode, StringBuilder error_msg, int errorLength);

        [DllImport("lib_mdf.dll", EntryPoint = "mdf_clearLibData")]
        static extern void mdf_clearLibData();

        public bool WelneRex3LoadMDFPart(string name, DataTable Channels, String action)
        {
            Encoding enc = Encoding.GetEncoding(1252);

            DataSet xmlDataContainer = new DataSet();

            if (action == "VALUES")
            {
               
                var mmf = MemoryMappedFile.OpenExisting("_mdfxml_");
                var readAccessor = mmf.CreateViewAccessor(0, 0);

                int s = readAccessor.ReadInt32(0);
                Byte[] xmlbuffer = new Byte[s];

                readAccessor.ReadArray(4, xmlbuffer, 0, xmlbuffer.Length);

                readAccessor.Dispose();
                mmf.Dispose();

                String xmlstring = enc.GetString(xmlbuffer, 0, xmlbuffer.Length);

                StringReader sr = new StringReader(xmlstring);

                xmlDataContainer.ReadXml(sr);
            }

            bool success = false;

            ElneTix.MemoryBasedChannel[] yValues = new ElneTix.MemoryBasedChannel[0],
                         xValues = new ElneTix.MemoryBasedChannel[0];
            ElneTix.CommonStructures.eventTimes[] events = new ElneTix.CommonStructures.eventTimes[0];
            
            ElneTix.CommonStructures.fileInfo fileInfo;
            string description = "";

            int nError = 0;
            string cError = "";

            fileInfo.author = "";
            fileInfo.datev = "";
            fileInfo.timev = "";
            fileInfo.mdfFileVersion = "";
            fileInfo.measurementObj = "";
            fileInfo.organization = "";
            fileInfo.programIdentifier = "";

            double duration = 0;

            IntPtr[] arrayFileInfoPtrs = null,
                            arrayDescriptionPtrs = null,
                            arrayPtrs = null,
                            arrayPtrs_extended = null,
                            array_event_ptrs = null,
                            array_device_ptrs = null;

            int cc = 0;

            if (File.Exists(name))
            {
                try
                {
                    IntPtr ptrFileInfo = mdf_getFileInfo(name, ref cc);

                    if (cc < 0)
                    {
                        cError = "";

                        int nLength = 255;
                        StringBuilder sbError = new StringBuilder(nLength);

                        mdf_getErrorMsg(cc, sbError, nLength);

                        nError = cc;

                        cError = RemoveNulls(sbError.ToString());

                    }

                    Array.Resize(ref arrayFileInfoPtrs, Convert.ToInt32(1));
                    Marshal.Copy(ptrFileInfo, arrayFileInfoPtrs, 0, 1);
                    fileInfo = (ElneTix.CommonStructures.fileInfo)Marshal.PtrToStructure(arrayFileInfoPtrs[0], typeof(ElneTix.CommonStructures.fileInfo));

                    IntPtr ptrFileDescription = mdf_getFileDescription(name, ref cc);

                    if (cc < 0)
                    {
                        cError = "";

                        int nLength = 255;
                        StringBuilder sbError = new StringBuilder(nLength);

                        mdf_getErrorMsg(cc, sbError, nLength);

                        nError = cc;

                        cError = RemoveNulls(sbError.ToString());
                    }

                    
                    Array.Resize(ref arrayDescriptionPtrs, Convert.ToInt32(1));
                    Marshal.Copy(ptrFileDescription, arrayDescriptionPtrs, 0, 1);
                    fileDescription fileDescription = (fileDescription)Marshal.PtrToStructure(arrayDescriptionPtrs[0], typeof(fileDescription));

                    description = fileDescription.description;

                    UInt32 nELEM = 0;
                    IntPtr ptrEvent = mdf_importEvents(ref nELEM);

                    if (nELEM > 0)
                    {
                        Array.Resize(ref array_event_ptrs, Convert.ToInt32(nELEM));
                        Marshal.Copy(ptrEvent, array_event_ptrs, 0, Convert.ToInt32(nELEM));

                        eventInfo evnts = (eventInfo)Marshal.PtrToStructure(array_event_ptrs[0], typeof(eventInfo));

                        events = new ElneTix.CommonStructures.eventTimes[evnts.numOfEvents];

                        for (int i = 0; i < evnts.numOfEvents; i++)
                        {
                            IntPtr src = evnts.arrayEvents + i * sizeof(double) * 3;

                            events[i] = (ElneTix.CommonStructures.eventTimes)Marshal.PtrToStructure(src, typeof(ElneTix.CommonStructures.eventTimes));
                        }
                    }

                    UInt32 numOfExtendedChannels = 0;
                    int errorCode = 0;
                    IntPtr ptr_extended = mdf_importDataChannels_extended(ref numOfExtendedChannels, ref errorCode);

                    if (numOfExtendedChannels > 0)
                    {
                        Array.Resize(ref arrayPtrs_extended, Convert.ToInt32(numOfExtendedChannels));
                        Marshal.Copy(ptr_extended, arrayPtrs_extended, 0, Convert.ToInt32(numOfExtendedChannels));
                    }

                    UInt32 numOfDeviceChannels = 0;
                    IntPtr ptrDevice = mdf_importDataChannels_device(ref numOfDeviceChannels, ref errorCode);

                    if (numOfDeviceChannels > 0)
                    {
                        Array.Resize(ref array_device_ptrs, Convert.ToInt32(numOfDeviceChannels));
                        Marshal.Copy(ptrDevice, array_device_ptrs, 0, Convert.ToInt32(numOfDeviceChannels));
                    }

                    UInt32 numOfChannels = 0;
                    IntPtr ptr = mdf_importDataChannels(ref numOfChannels, ref errorCode);


                    if (numOfChannels > 0)
                    {
                        Array.Resize(ref arrayPtrs, Convert.ToInt32(numOfChannels));
                        Marshal.Copy(ptr, arrayPtrs, 0, Convert.ToInt32(numOfChannels));

                        yValues = new ElneTix.MemoryBasedChannel[(int)numOfChannels];
                        xValues = new ElneTix.MemoryBasedChannel[(int)numOfChannels];

                        channelInfo info;
                        channelInfo_extended info_extended;
                        channelInfo_device info_device;


                        for (int i = 0; i < Convert.ToInt32(numOfChannels); i++)
                        {
                            info = (channelInfo)Marshal.PtrToStructure(arrayPtrs[i], typeof(channelInfo));

                            if (action == "MAINDATA")
                            {
                                yValues[i] = new ElneTix.MemoryBasedChannel(System.Convert.ToInt32(info.numOfSamples));
                                xValues[i] = new ElneTix.MemoryBasedChannel(System.Convert.ToInt32(info.numOfSamples));
                            }
                            else if (action == "VALUES")
                            {
                                DataRow drc = (DataRow)xmlDataContainer.Tables["ChannelValueDataContainer"].Rows[i];

                                string valuesFile = (String)drc["fileName"];

                                yValues[i] = new ElneTix.MemoryBasedChannel(valuesFile, System.Convert.ToInt32(info.numOfSamples));

                                DataRow drt = (DataRow)xmlDataContainer.Tables["TimeValueDataContainer"].Rows[i];

                                string timeFile = (String)drt["fileName"];

                                xValues[i] = new ElneTix.MemoryBasedChannel(timeFile, System.Convert.ToInt32(info.numOfSamples));
                            }
                        }

                        for (int i = 0; i <= Convert.ToInt32(numOfChannels - 1); i++)
                        {
                            info = (channelInfo)Marshal.PtrToStructure(arrayPtrs[i], typeof(channelInfo));

                            if (numOfExtendedChannels > i)
                            {
                                info_extended = (channelInfo_extended)Marshal.PtrToStructure(arrayPtrs_extended[i], typeof(channelInfo_extended));
                            }
                            else
                            {
                                info_extended.displayID = "";
                            }

                            if (numOfDeviceChannels > i)
                            {
                                info_device = (channelInfo_device)Marshal.PtrToStructure(array_device_ptrs[i], typeof(channelInfo_device));
                            }
                            else
                            {
                                info_device.deviceName = "";
                                info_device.idSymbol = "";
                            }

                            DataRow dr = Channels.NewRow();

                            dr["GUID"] = "";
                            dr["Name"] = CheckIfMarkerIsEFI(RemoveNulls(info.channelName));
                            dr["DisplayName"] = CheckIfMarkerIsEFI(RemoveNulls(info_extended.displayID));
                            dr["DeviceName"] = RemoveNulls(info_device.deviceName);
                            String s = RemoveNulls(info_device.idSymbol);
                            String b64 = System.Convert.ToBase64String(Encoding.UTF8.GetBytes(s.ToCharArray()));
                            dr["IDSymbolBase64"] = b64;
                            dr["Unit"] = RemoveNulls(info.physicalUnit);
                            dr["Formula"] = "";
                            dr["Segment"] = 0;
                            dr["Minimum"] = info.physicalValueMin;
                            dr["Maximum"] = info.physicalValueMax;
                            dr["DataRecordCount"] = (Int32)info.numOfSamples;
                            dr["VariableSamplingRate"] = false;
                            dr["IsNumeric"] = true;
                            dr["G1"] = 1;
                            dr["O1"] = 0;
                            dr["G2"] = 0;
                            dr["O2"] = 1;
                            dr["Size"] = 8;
                            dr["Signed"] = false;
                            dr["IsFloat"] = true;
                            dr["MinimumSamplingRate"] = 1;
                            dr["MaximumSamplingRate"] = 1;
                            dr["AverageSamplingRate"] = 1;


                            double[] xvalues = new double[1];

                            if (info.numOfSamples <= 1)
                            {
                                dr["Managed"] = false;
                            }
                            else
                            {
                                if (action == "VALUES" || action == "MAINDATA")
                                {
                                    xvalues = new double[System.Convert.ToInt32(info.numOfSamples - 1) + 1 - 1 + 1];
                                    Marshal.Copy(info.arrayOfSamples, xvalues, 0, Convert.ToInt32(info.numOfSamples));

                                    yValues[i].SetValues(xvalues);

                                    if (action == "MAINDATA")
                                    {
                                        xValues[i] = new ElneTix.MemoryBasedChannel(System.Convert.ToInt32(info.numOfSamples));
                                    }
                                    else if (action == "VALUES")
                                    {
                                        string timeFile = (String)xmlDataContainer.Tables["TimeValueDataContainer"].Rows[i]["fileName"];

                                        xValues[i] = new ElneTix.MemoryBasedChannel(timeFile, System.Convert.ToInt32(info.numOfSamples));
                                    }
                                    
                                    double[] yvalues = new double[System.Convert.ToInt32(info.numOfSamples - 1) + 1 - 1 + 1];
                                    Marshal.Copy(info.arrayTimes, yvalues, 0, Convert.ToInt32(info.numOfSamples));
                                    xValues[i].SetValues(yvalues);

                                    if (info.numOfSamples > 1)
                                    {
                                        double minMin = double.MaxValue, maxMax = double.MinValue;
                                        GetMinMaxSampligRates(yvalues, ref minMin, ref maxMax);
                                        dr["MinimumSamplingRate"] = minMin;
                                        dr["MaximumSamplingRate"] = maxMax;
                                    }



                                    dr["AverageSamplingRate"] = 1;
                                    if (info.numOfSamples > 1)
                                    {
                                        double d = yvalues[(int)info.numOfSamples - 1] - yvalues[0];
                                        if (d > duration)
                                        {
                                            duration = d;
                                        }

                                        if (d > 0)
                                        {
                                            dr["AverageSamplingRate"] = (info.numOfSamples - 1) / d;
                                        }

                                    }
                                }

                                dr["Managed"] = true;
                            }

                            //Fix minimum and maximum values

                            if(action == "VALUES" && info.numOfSamples != 0 && Math.Abs(info.physicalValueMin) < 0.0001 && Math.Abs(info.physicalValueMax) < 0.0001)
                            {
                                double minval = double.MaxValue, maxval = double.MinValue;
                                for (int j = 0; j < (int)info.numOfSamples; j++)
                                {
                                    if (xvalues[j] < minval)
                                    {
                                        minval = xvalues[j];
                                    }
                                    if (xvalues[j] > maxval)
                                    {
                                        maxval = xvalues[j];
                                    }
                                }
                                dr["Minimum"] = minval;
                                dr["Maximum"] = maxval;
                            }

                            Channels.Rows.Add(dr);
                        }

                        success = true;
                    }
                }
                catch (Exception ex)
                {
                    nError = Marshal.GetHRForException(ex);
                    cError = ex.Message;
                }

                try
                {
                    mdf_clearLibData();
                }
                catch(Exception ex)
                {
                    
                } // end try
            }

            DataSet ds = new DataSet();
            ds.DataSetName = "Mdf";

            DataTable fileInfoTable = new DataTable();
            fileInfoTable.TableName = "Main";

            DataColumn cd = new DataColumn("fileName", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("description", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("mdfFileVersion", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("datev", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("timev", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("author", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("organization", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("measurementObj", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("programIdentifier", System.Type.GetType("System.String"));
            fileInfoTable.Columns.Add(cd);
            cd = new DataColumn("duration", Type.GetType("System.Double"));
            fileInfoTable.Columns.Add(cd);

            DataRow dr1 = fileInfoTable.NewRow();
            dr1["fileName"] = RemoveInvalidChars(ECTSCLibrary2.XML.RemoveInvalidXmlChars(name));
            dr1["description"] =  ECTSCLibrary2.XML.RemoveInvalidXmlChars(description);
            dr1["mdfFileVersion"] = fileInfo.mdfFileVersion;
            dr1["datev"] = fileInfo.datev;
            dr1["timev"] = fileInfo.timev;
            dr1["author"] = ECTSCLibrary2.XML.RemoveInvalidXmlChars(fileInfo.author);
            dr1["organization"] = ECTSCLibrary2.XML.RemoveInvalidXmlChars(fileInfo.organization);
            dr1["measurementObj"] = ECTSCLibrary2.XML.RemoveInvalidXmlChars(fileInfo.measurementObj);
            dr1["programIdentifier"] = ECTSCLibrary2.XML.RemoveInvalidXmlChars(fileInfo.programIdentifier);
            dr1["duration"] = duration;

            fileInfoTable.Rows.Add(dr1);

            ds.Tables.Add(fileInfoTable);

            Channels.TableName = "Channel";

            ds.Tables.Add(Channels.Copy());

            DataTable xmlChannelsTable = new DataTable();
            xmlChannelsTable.TableName = "ChannelValueDataContainer";

            cd = new DataColumn("fileName", System.Type.GetType("System.String"));
            xmlChannelsTable.Columns.Add(cd);

            cd = new DataColumn("itemCount", Type.GetType("System.Int32"));
            xmlChannelsTable.Columns.Add(cd);

            cd = new DataColumn("enabled", Type.GetType("System.Boolean"));
            xmlChannelsTable.Columns.Add(cd);

            for (int i = 0; i < yValues.Length; i++)
            {
                if (yValues[i] == null) continue;
                DataRow drc = xmlChannelsTable.NewRow();

                drc["fileName"] = RemoveInvalidChars(ECTSCLibrary2.XML.RemoveInvalidXmlChars(yValues[i].GetFileName()));
                drc["itemCount"] = yValues[i].GetArrayLength();
                drc["enabled"] = yValues[i].GetEnabled();

                xmlChannelsTable.Rows.Add(drc);
            }

            ds.Tables.Add(xmlChannelsTable);

            DataTable xmlValuesTable = new DataTable();
            xmlValuesTable.TableName = "TimeValueDataContainer";

            cd = new DataColumn("fileName", System.Type.GetType("System.String"));
            xmlValuesTable.Columns.Add(cd);

            cd = new DataColumn("itemCount", Type.GetType("System.Int32"));
            xmlValuesTable.Columns.Add(cd);

            cd = new DataColumn("enabled", Type.GetType("System.Boolean"));
            xmlValuesTable.Columns.Add(cd);

            for (int i = 0; i < xValues.Length; i++)
            {
                if (xValues[i] == null) continue;
                DataRow drv = xmlValuesTable.NewRow();

                drv["fileName"] = RemoveInvalidChars(ECTSCLibrary2.XML.RemoveInvalidXmlChars(xValues[i].GetFileName()));

                drv["itemCount"] = xValues[i].GetArrayLength();
                drv["enabled"] = xValues[i].GetEnabled();

                xmlValuesTable.Rows.Add(drv);
            }

            ds.Tables.Add(xmlValuesTable);


            DataTable xmlTriggerTable = new DataTable();
            xmlTriggerTable.TableName = "Trigger";

            cd = new DataColumn("triggerTime", Type.GetType("System.Double"));
            xmlTriggerTable.Columns.Add(cd);

            cd = new DataColumn("preTriggerTime", Type.GetType("System.Double"));
            xmlTriggerTable.Columns.Add(cd);

            cd = new DataColumn("postTriggerTime", Type.GetType("System.Double"));
            xmlTriggerTable.Columns.Add(cd);

            for (int i = 0; i < events.Length; i++)
            {
                DataRow xmltrg = xmlTriggerTable.NewRow();

                xmltrg["triggerTime"] = events[i].triggerTime;
                xmltrg["preTriggerTime"] = events[i].preTriggerTime;
                xmltrg["postTriggerTime"] = events[i].postTriggerTime;

                xmlTriggerTable.Rows.Add(xmltrg);
            }

            ds.Tables.Add(xmlTriggerTable);

            DataTable xmlLogTable = new DataTable();
            xmlLogTable.TableName = "Error";

            cd = new DataColumn("errorCode", System.Type.GetType("System.Int32"));
            xmlLogTable.Columns.Add(cd);

            cd = new DataColumn("errorString", System.Type.GetType("System.String"));
            xmlLogTable.Columns.Add(cd);

            dr1 = fileInfoTable.NewRow();

            dr1 = xmlLogTable.NewRow();
            dr1["errorCode"] = nError;
            dr1["errorString"] = ECTSCLibrary2.XML.RemoveInvalidXmlChars(cError);

            xmlLogTable.Rows.Add(dr1);

            ds.Tables.Add(xmlLogTable);

            StringWriter swQuestionsXML = new StringWriter();
            ds.WriteXml(swQuestionsXML,XmlWriteMode.WriteSchema);
            string strQuestions = swQuestionsXML.ToString();

            byte[] buffer = enc.GetBytes(strQuestions);

            MemoryMappedFile mmf__ = MemoryMappedFile.OpenExisting("_mdfxml_");
            MemoryMappedViewAccessor accessor = mmf__.CreateViewAccessor(0, 0);

            accessor.Write(0, buffer.Length);
            accessor.WriteArray(4, buffer, 0, buffer.Length);

            accessor.Dispose();
            mmf__.Dispose();

            return success;
        }

        public void GetMinMaxSampligRates(double[] xvalues, ref double MinimumSamplingRate, ref double MaximumSamplingRate)
        {
            double old = 0.0;
            bool zaxis = false;

            for (int i = 0; i < xvalues.Length; i++)
            {

                double aset = xvalues[i];
                if (i > 0)
                {

                    if (aset - old > 0.0049)
                    {
                        double dist1 = aset;

                        double aver = 1 / (dist1 - old);
                        if (MinimumSamplingRate > aver)
                        {
                            MinimumSamplingRate = aver;
                        }
                        if (MaximumSamplingRate < aver)
                        {
                            MaximumSamplingRate = aver;
                        }
                    }
                    else
                    {
                        zaxis = true;
                        break;
                    }
                }
                old = aset;
            }


            if(zaxis)
            {

                double deltat = (xvalues[xvalues.Length - 1] - xvalues[0]) / (xvalues.Length-1);
                double averagesamplingrate = 1 / deltat;
                MinimumSamplingRate = averagesamplingrate;
                MaximumSamplingRate = averagesamplingrate;
            }
        }

        String RemoveNulls(String o)
        {
            // Removes characters below 32 from start of string, remainder will will be bad charactes

            String r = "";

            foreach (Char c in o)
            {
                if (c > 31)
                {
                    r += c.ToString();
                }
                else if (r.Length > 0)
                {
                    break;
                }
            }

            return r;
        }

        String CheckIfMarkerIsEFI(String o)
        {
            if(o == "MARKER")
                o = "MARKER@EFI";

            return o;
        }

        string RemoveInvalidChars(string filename)
        {
            string res = filename;

            string regexSearch = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            System.Text.RegularExpressions.Regex deli = new System.Text.RegularExpressions.Regex(string.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(regexSearch)));
            return deli.Replace(res, "");
        }
    }
}

namespace ChannelExport
{
    static class ChannelExportProgram
    {
        /// <summary>
        /// Main entry point 
        /// </summary>
        [STAThread]
        static void Main()
        {
            String[] args = Environment.GetCommandLineArgs();

            if (args.Length != 4) // first element is the executable name
            {
                // No file name specified
                Environment.ExitCode = 1;
                System.Windows.Forms.Application.Exit();
                return;
            }

            try
            {
                Convert.ToInt32(args[1]);

                String fname = args[2];
                String action = args[3];

                #region Get channels

                System.Data.DataTable channels = new System.Data.DataTable();

                try
                {

                    DataSet xmlChannelsDataContainer = new DataSet();

                    var mmf = MemoryMappedFile.OpenExisting("_channelsxml_");
                    var accessor = mmf.CreateViewAccessor(0, 0);

                    int s = accessor.ReadInt32(0);
                    Byte[] xmlbuffer = new Byte[s];

                    accessor.ReadArray(4, xmlbuffer, 0, xmlbuffer.Length);

                    System.Text.Encoding enc = System.Text.Encoding.GetEncoding(1252);

                    String xmlstring = enc.GetString(xmlbuffer, 0, xmlbuffer.Length);

                    accessor.Dispose();
                    mmf.Dispose();

                    System.IO.StringReader sr = new System.IO.StringReader(xmlstring);

                    xmlChannelsDataContainer.ReadXml(sr);

                    channels = xmlChannelsDataContainer.Tables["Channel"];
                }
                catch
                {
                    Environment.ExitCode = 1;
                    System.Windows.Forms.Application.Exit();
                    return;
                }
                #endregion

                VelriNex.MDFReaderCClass reader = new VelriNex.MDFReaderCClass();

                bool res = reader.WelneRex3LoadMDFPart(fname, channels, action);

                if (res)
                {
                    Environment.ExitCode = 0;
                }
                else
                {
                    Environment.ExitCode = 1;
                }
            }
            catch
            {
                Environment.ExitCode = 1;
            }
        }
    }
}

namespace VelriNex.Properties
{
    [CompilerGenerated()]
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [DebuggerNonUserCode()]
    internal class Resources
    {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("VelriNex.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }
    }
}

namespace VelriNex.Properties
{

    [CompilerGenerated()]
    [GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.6.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
    {

        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }
    }
}
