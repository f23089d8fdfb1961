/*
 * Loads a measurement file into per-channel value and time arrays, a channel DataTable, header
 * fields and trigger times, all passed back through ref parameters. WelneRex3LoadMDF34BalancedPart
 * reads with MDFReader34 first. When that reader rejects a major-version-4 file as unsupported, it
 * hands the same ref arguments to WelneRex3LoadMDF34JNPart, which reads through
 * bravelia.MDF.MDFReader instead. Both loaders add one DataTable row per kept channel, in the same
 * order as the ChannelsYValues and TimeChannels slots, so row n, value array n and time array n
 * describe one signal. The private helpers clean names, unwrap XML descriptions and derive
 * sampling rates from a time array.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Text;
using static ElneTix.CommonStructures;
using CalneZa;
using System.IO;
using System.Xml;
using bravelia.MDF;
using bravelia.MDF.V4;
using bravelia.MDF.V3;
using bravelia.Helpers;
using System.Runtime.InteropServices;
using System.Collections;
namespace ElneTix
{
    /// <summary>
    /// Has no fields, so calls share no state; each load opens its own reader and writes only into
    /// the caller's ref arguments.
    /// </summary>
    public class MDFReaderEXEWrapperCClass
    {
        /// <summary>
        /// Result codes of WelneRex3LoadMDF34JNPart; GetErrorString turns them into text, and the
        /// balanced loader casts them by numeric value into MDFReader34.MDFReadError.
        /// </summary>
        public enum JNMDFReadError
        {
            ok = 0,						
            fileDoesNotExist = 1,		
            fileReadError = 2,			
            generalReadError = 3,		
            unsupportedVersion = 4,		
            mdfIsUnfinalized = 5,		
            unsupportedConversionFormula = 6,		
            dataReading = 7,			
            noDataGroupBlock = 8,		
            noTimeChannel = 9,			
            unsupportedSynchonizationChannel = 10,		
        }

        /// <summary>
        /// Returns true only if the file was read and every channel group has a time channel; on
        /// false, errorCode and errorString say why, and ref outputs may already be partly filled.
        /// </summary>
        public bool WelneRex3LoadMDF34BalancedPart(string filename, ref double duration, 
            ref MemoryBasedChannel[] ChannelsYValues,
            ref MemoryBasedChannel[] TimeChannels,
            ref DataTable Channels, ref eventTimes[] TriggerTimes, 
            ref fileInfo partInfo, ref string partDescription, ref ElneTix.MDFReader34.MDFReadError errorCode, ref string errorString  )
        {
            bool success = false;

            MDFReader34 mdf = new MDFReader34();
            // Read decides the whole path: a failure either diverts to the fallback loader or ends
            // the call with the reader's own error.
            success = mdf.Read(filename);

            if( !success )
            {
                // Only an unsupported-version failure on a major-version-4 file is retried with
                // the other reader; every other failure is reported as is.
                if( (mdf.Error == MDFReader34.MDFReadError.unsupportedVersion) && (mdf.VersionNumber.major == 4) ) 
                {
                    JNMDFReadError jnErrorCode = JNMDFReadError.ok;
                    success = WelneRex3LoadMDF34JNPart(filename, ref duration, ref ChannelsYValues, ref TimeChannels, ref Channels, ref TriggerTimes, ref partInfo, ref partDescription, ref jnErrorCode, ref errorString);
                    // The fallback's code is converted by its integer value, so e.g. dataReading
                    // (7) arrives as whatever MDFReader34.MDFReadError defines for 7.
                    errorCode = (ElneTix.MDFReader34.MDFReadError)jnErrorCode;
                    return success;
                }

                errorCode = mdf.Error;
                errorString = mdf.GetErrorString();
                return success;
            }


            // A file without data groups counts as a failure even though Read succeeded; mdf.Error
            // is set first so GetErrorString describes this case.
            if( mdf.DataGroupList.Count == 0)
            {
                success = false;
                errorCode = MDFReader34.MDFReadError.noDataGroupBlock;
                mdf.Error = errorCode;
                errorString = mdf.GetErrorString();
                return success;
            }


            partDescription = mdf.Comment;
            partInfo.mdfFileVersion = mdf.VersionNumber.ToString();
            // Colons in the header date string are turned into slashes, e.g. "12:05:2020" becomes
            // "12/05/2020".
            partInfo.datev = mdf.Hdblock.DateString.Replace(":", "/"); 
            partInfo.timev = mdf.Hdblock.TimeString;
            partInfo.author = mdf.Hdblock.Author;
            partInfo.organization = mdf.Hdblock.Organization;

            partInfo.measurementObj = mdf.Hdblock.Subject;
            partInfo.project = mdf.Hdblock.Project;
            partInfo.programIdentifier = mdf.ProgramIdentifier;

            // This is a starting value only; the channel loop below raises it when a channel's own
            // time span is longer.
            duration = mdf.Duration;

            Channels.Rows.Clear();
            // Both arrays are sized to the reader's total channel count, while slots are filled
            // only for kept channels through indexOfChannel.
            Array.Resize<MemoryBasedChannel>(ref ChannelsYValues, mdf.NumberOfChannelsOfAllDataGroups);
            Array.Resize<MemoryBasedChannel>(ref TimeChannels, mdf.NumberOfChannelsOfAllDataGroups);

            Int32 indexOfChannel = 0;

            for( int i = 0; i < mdf.DataGroupList.Count; i++)
            {

                TriggerTimes = mdf.DataGroupList[i].TriggerBlock.TriggerTimes;
                                
                for( int j=0; j<mdf.DataGroupList[i].ChannelGroupList.Count; j++)
                {
                    // A channel group with no time channel aborts the whole load; rows already
                    // added to Channels and arrays already filled stay as they are.
                    if( mdf.DataGroupList[i].ChannelGroupList[j].XAxisChannelIndex == -1)
                    {
                        success = false;
                        errorCode = MDFReader34.MDFReadError.noTimeChannel;
                        mdf.Error = errorCode;
                        errorString = mdf.GetErrorString();
                        return success;    
                    }

                    for( int k = 0; k < mdf.DataGroupList[i].ChannelGroupList[j].ChannelList.Count; k++ )
                    {
                        // Channels with ChannelType 1 get no row and no array slot and do not
                        // advance indexOfChannel.
                        if (mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ChannelType != 1 )
                        {

                            DataRow dr = Channels.NewRow();

                            dr["GUID"] = "";

                            string name = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].LongSignalName;

                            // A channel named exactly MARKER is stored as MARKER@EFI; the same
                            // rename is done in the fallback loader.
                            if (name == "MARKER")
                                name = "MARKER@EFI";

                            dr["Name"] = theStringFilter(name);

                            dr["DisplayName"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].DisplayName);

                            dr["DeviceName"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].Extension.IdentificationOfECU);
                            
                            
                            // The description is encoded with the file's own code page and stored
                            // as Base64, so the original bytes survive the DataTable.
                            System.Text.Encoding enc = System.Text.Encoding.GetEncoding((int)mdf.CodePageNumber);
							byte[] numArray = enc.GetBytes(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].Extension.Description.ToCharArray());
                            string idsym = Convert.ToBase64String(numArray);

                            dr["IDSymbolBase64"] = idsym;

                            dr["Unit"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ConversionFormula.PhysicalUnit);

							dr["Formula"] = "";

							dr["Segment"] = 0;
                            // When the conversion block gives no valid physical range, both limits
                            // are written as 0.
                            if (mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ConversionFormula.PhysicalValueRangeValid)
                            {
                                dr["Minimum"] = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ConversionFormula.MinimumPhysicalSignalValue;
                                dr["Maximum"] = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ConversionFormula.MaximumPhysicalSignalValue;
                            }
                            else
                            {
                                dr["Minimum"] = 0;
                                dr["Maximum"] = 0;

                            }
                            // The Managed flag below follows the same count: true only for more
                            // than one record.
                            dr["DataRecordCount"] = mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords;
							dr["VariableSamplingRate"] = false;
							dr["IsNumeric"] = true;	// This should be always true

							// These scaling, size and type columns get the same fixed values for
							// every row, here and in the fallback loader.
							dr["G1"] = 1;
							dr["O1"] = 0;
							dr["G2"] = 0;
							dr["O2"] = 1;
							dr["G3"] = 1;
							dr["O3"] = 0;
							dr["Size"] = 8;
							dr["Signed"] = false;
							dr["IsFloat"] = true;
                            dr["MinimumSamplingRate"] = 1;
                            dr["MaximumSamplingRate"] = 1;
                            dr["AverageSamplingRate"] = 1;

							// If count is >1 Managed should be Yes, otherwise No
							if (mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords <= 1)
                                    dr["Managed"] = false; // not managed
                            else
								dr["Managed"] = true; // managed


                            // Value and time arrays share this slot index; the time values come
                            // from the group's x-axis channel, so all channels of one group carry
                            // copies of the same time data.
                            ChannelsYValues[indexOfChannel] = new MemoryBasedChannel((int)mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords);
                            ChannelsYValues[indexOfChannel].SetValues(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].DataArray);
                            TimeChannels[indexOfChannel] = new MemoryBasedChannel((int)mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords);
                            TimeChannels[indexOfChannel].SetValues(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[mdf.DataGroupList[i].ChannelGroupList[j].XAxisChannelIndex].DataArray);

                            double[] time = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[mdf.DataGroupList[i].ChannelGroupList[j].XAxisChannelIndex].DataArray;
                            // Rates from time gaps need at least two samples; with one record the
                            // columns keep the placeholder 1.
                            if (mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords > 1)
                            {
                                double minimumSamplingRate = Double.MaxValue;
                                double maximumSamplingRate = Double.MinValue;
                                calculateMinAndMaxSamplingRate(time, ref minimumSamplingRate, ref maximumSamplingRate);
                                dr["MinimumSamplingRate"] = minimumSamplingRate;
                                dr["MaximumSamplingRate"] = maximumSamplingRate;
                            }
                            
                            dr["AverageSamplingRate"] = 1;
                            if (mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords > 1)
                            {
                                // The span is last time minus first time, e.g. 101 records from 0
                                // s to 2 s give measTime 2 and an average rate of 100/2 = 50.
                                double measTime = time[Convert.ToInt32(mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords - 1)]- time[0];
                                if(measTime > duration)
                                {
                                    duration = measTime;
                                }

                                if ( measTime > 0.0)
                                    dr["AverageSamplingRate"] = (mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords-1) / (measTime);
                            }

                            Channels.Rows.Add(dr);

                            indexOfChannel++;
                        }
                    }
                }
            }
            // Reaching this point means Read succeeded, so success is still true here.
            return success;
        
        }

        /// <summary>
        /// Reads the file with bravelia.MDF.MDFReader, handles version 3.x and 4.x header layouts,
        /// and fills the same outputs as the balanced loader; returns true only after the DataTable
        /// is built.
        /// </summary>
        public bool WelneRex3LoadMDF34JNPart(string filename, ref double duration,
           ref MemoryBasedChannel[] ChannelsYValues,
           ref MemoryBasedChannel[] TimeChannels,
           ref DataTable ChannelsDataTable, ref eventTimes[] TriggerTimes,
           ref fileInfo partInfo, ref string partDescription, ref ElneTix.MDFReaderEXEWrapperCClass.JNMDFReadError errorCode, ref string errorString)
        {
            bool returnVal = false;
            try
            {
                // The using block disposes the reader on every exit, including the early
                // data-reading returns.
                using (bravelia.MDF.MDFReader mdf = bravelia.MDF.MDFReader.open(filename, null))
                {
                    if (mdf != null)
                    {
                        partInfo.mdfFileVersion = mdf.ID.Version.ToString();
                        // Date and time come from one RecordingTime value, split into two strings
                        // with fixed formats.
                        partInfo.datev = mdf.Header.RecordingTime.ToString("dd/MM/yyyy");
                        partInfo.timev = mdf.Header.RecordingTime.ToString("HH:mm:ss.fff");

                        int codePage = 0;
                        // Version numbers are compared as integers, e.g. 330 falls in the 3.x
                        // branch and 410 in the 4.x branch; only the 3.x branch sets codePage.
                        if (mdf.ID.Version >= 300 && mdf.ID.Version < 400)
                        {
                            partDescription = ((IMDFComment)mdf.Header).Comment;
                            partInfo.author = ((bravelia.MDF.V3.HDBLOCK)mdf.Header).Author;
                            partInfo.organization = ((bravelia.MDF.V3.HDBLOCK)mdf.Header).Organization;

                            partInfo.measurementObj = ((bravelia.MDF.V3.HDBLOCK)mdf.Header).Subject;
                            partInfo.project = ((bravelia.MDF.V3.HDBLOCK)mdf.Header).Project;
                            partInfo.programIdentifier = ((bravelia.MDF.V3.IDBLOCK)mdf.ID).ProgramId;
                            codePage = ((bravelia.MDF.V3.IDBLOCK)mdf.ID).CodePage;
                        }
                        else if (mdf.ID.Version >= 400 && mdf.ID.Version < 500)
                        {
                            // In 4.x files the header comment is parsed as XML only when it starts
                            // with "<"; other comments are ignored and partDescription keeps its
                            // incoming value.
                            string commentStr = ((bravelia.MDF.V4.HDBLOCKV4)mdf.Header).Comment;
                            if ((commentStr != "") && (commentStr.StartsWith("<")))
                            {
                                try
                                {
                                    XmlDocument xdoc = new XmlDocument();
                                    xdoc.LoadXml(commentStr);
                                    foreach (XmlNode node in xdoc.FirstChild.ChildNodes)
                                    {
                                        if (node.Name == "TX")
                                            partDescription = node.InnerText;
                                        else if (node.Name == "common_properties")
                                        {
                                            foreach (XmlNode child in node.ChildNodes)
                                            {
                                                if (child.Name == "e")
                                                {
                                                    foreach (XmlAttribute attr in child.Attributes)
                                                    {
                                                        // The match is on the value of any attribute of an e
                                                        // element, not on a particular attribute name.
                                                        if (attr.Value == "subject")
                                                            partInfo.measurementObj = child.InnerText;
                                                        if (attr.Value == "author")
                                                            partInfo.author = child.InnerText;
                                                        if (attr.Value == "project")
                                                            partInfo.project = child.InnerText;
                                                        if (attr.Value == "department")
                                                            partInfo.organization = child.InnerText;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                catch (Exception e)
                                {
                                    // A malformed XML comment is only logged; fields set before
                                    // the exception keep their values and loading continues.
                                    CommonModuleAC.SuperDebugPrint(e.Message);
                                }
                            }
                            partInfo.programIdentifier = ((bravelia.MDF.V4.IDBLOCKV4)mdf.ID).ProgramId;
                        }


                        // A NaN length is replaced by Double.MaxValue so the reads below ask for
                        // the whole time range starting at 0.
                        duration = mdf.getLength();
                        if (Double.IsNaN(duration))
                            duration = Double.MaxValue;

                        // channels, values and numrecords are parallel arrays indexed by
                        // open-channel position; map later links a position to its output slot.
                        List<ICNBLOCK> channels = new List<ICNBLOCK>(mdf.OpenChannels);
                        IntPtr[] values = new IntPtr[mdf.OpenChannels.Count];
                        uint[] numrecords = new uint[mdf.OpenChannels.Count];
                        Dictionary<int, int> map = new Dictionary<int, int>();
                        try
                        {
                        for (int i = 0; i < numrecords.Length; ++i)
                        {
                            // The early returns here and after getData still release any buffers
                            // already allocated, since the free loop further down runs in a
                            // finally block.
                            if (!mdf.getRawData(0, duration, channels[i], out IList<RawDataRecord> data, out DataLimits rawLimits))
                            {
                                errorCode = MDFReaderEXEWrapperCClass.JNMDFReadError.dataReading;
                                return false;
                            }
                            // Each buffer holds DataPoint.Size bytes per raw record, so getData
                            // can write that many points for the channel.
                            values[i] = Marshal.AllocHGlobal(DataPoint.Size * data.Count);
                            numrecords[i] = (uint)data.Count;
                        }

                        // getData fills the unmanaged buffers for all channels in one call, using
                        // the record counts found by getRawData as capacities.
                        if (!mdf.getData(ValueObjectFormat.PhyValues, 0, duration, channels.ToArray(), numrecords, values, out DataLimits[] limits, out DataLimits[] valueLimits))
                        {
                            errorCode = MDFReaderEXEWrapperCClass.JNMDFReadError.dataReading;
                            return false;
                        }
                        // MaxValue only signals "whole file" for the reads; from here the duration
                        // is grown again from each channel's time span.
                        if (duration == Double.MaxValue)
                            duration = 0.0;


                        // Counting starts at -1 so the first kept channel maps to slot 0, e.g.
                        // kept positions 2 and 5 map to 0 and 1, and the arrays get count + 1
                        // slots.
                        int numberOfValidChannels = -1;
                        for (int i = 0; i < channels.Count; ++i)
                        {
                            ChannelType channelType = channels[i].ChannelType;
                            if (channelType == ChannelType.Data || channelType == ChannelType.VLSD || channelType == ChannelType.MaxLengthData || channelType == ChannelType.VirtualData)
                            {
                                if (numrecords[i] > 1)
                                {
                                    ++numberOfValidChannels;
                                    map.Add(i, numberOfValidChannels);
                                }
                            }
                        }

                        // Only data-type channels with more than one record got a map entry, so
                        // each slot is filled below.
                        Array.Resize<MemoryBasedChannel>(ref ChannelsYValues, numberOfValidChannels + 1);
                        Array.Resize<MemoryBasedChannel>(ref TimeChannels, numberOfValidChannels + 1);

                        for (int i = 0; i < values.Length; ++i)
                        {
                            if (map.ContainsKey(i))
                            {
                                map.TryGetValue(i, out int mappedValue);
                                ChannelsYValues[mappedValue] = new MemoryBasedChannel((int)numrecords[i]);
                                TimeChannels[mappedValue] = new MemoryBasedChannel((int)numrecords[i]);
                                double[] timeValues = new double[numrecords[i]];
                                double[] yValues = new double[numrecords[i]];
                                for (uint j = 0; j < numrecords[i]; ++j)
                                {
                                    ChannelType channelType = channels[i].ChannelType;
                                    if (channelType == ChannelType.Data || channelType == ChannelType.VLSD || channelType == ChannelType.MaxLengthData || channelType == ChannelType.VirtualData)
                                    {
                                        // Each unmanaged point carries X as time and Y as physical
                                        // value, read by record index.
                                        timeValues[j] = bravelia.MDF.MDFReader.getDatafromMemory(values[i], (int)j).X;
                                        yValues[j] = bravelia.MDF.MDFReader.getDatafromMemory(values[i], (int)j).Y;
                                    }
                                }
                                TimeChannels[mappedValue].SetValues(timeValues);
                                ChannelsYValues[mappedValue].SetValues(yValues);
                            }
                        }

                        }
                        finally
                        {
                        // Freeing happens before the DataTable is built, so the loop below may use
                        // only the managed MemoryBasedChannel copies.
                        foreach (var ptr in values)
                        {
                            Marshal.FreeHGlobal(ptr);
                        }
                        }

                        // Rows are added in channel-position order, which matches the ascending
                        // slot numbers in map.
                        ChannelsDataTable.Rows.Clear();

                        for (int i = 0; i < channels.Count; ++i)
                        {
                            ICNBLOCK channel = channels[i];
                            if (map.ContainsKey(i))
                            {
                                map.TryGetValue(i, out int index);
                                DataRow dr = ChannelsDataTable.NewRow();
                                dr["GUID"] = "";
                                string name = "";
                                // In 3.x files the long name is preferred, with the short name
                                // used when the long one is empty; 4.x files have a single name.
                                if (mdf.ID.Version >= 300 && mdf.ID.Version < 400)
                                {
                                    if (((bravelia.MDF.V3.CNBLOCK)channel).LongName != "")
                                        name = ((bravelia.MDF.V3.CNBLOCK)channel).LongName;
                                    else
                                        name = ((bravelia.MDF.V3.CNBLOCK)channel).Name;
                                }
                                else
                                    name = ((bravelia.MDF.V4.CNBLOCKV4)channel).Name;
                                if (name == "MARKER")
                                    name = "MARKER@EFI";

                                dr["Name"] = theStringFilter(name);

                                if (mdf.ID.Version >= 300 && mdf.ID.Version < 400)
                                {
                                    // The 3.x display name is stored without theStringFilter,
                                    // unlike Name and DeviceName.
                                    dr["DisplayName"] = ((bravelia.MDF.V3.CNBLOCK)channel).DisplayName;
                                    bravelia.MDF.V3.CEBLOCK ceBlock = channel.CEBlock as bravelia.MDF.V3.CEBLOCK;
                                    if (ceBlock != null)
                                    {
                                        if (ceBlock.DIM != null)
                                        {
                                            dr["DeviceName"] = theStringFilter(ceBlock.DIM.ECUId);
                                            // The ECU description is cleaned, encoded with the
                                            // header code page and stored as Base64, as in the
                                            // balanced loader.
                                            string idsym = Convert.ToBase64String(Encoding.GetEncoding(codePage).GetBytes(theStringFilter(ceBlock.DIM.Description).ToCharArray()));
                                            dr["IDSymbolBase64"] = idsym;
                                        }
                                    }
                                }
                                else
                                {
                                    // These blank values are set before the XML comment parse, so
                                    // a description found there replaces the empty IDSymbolBase64.
                                    dr["DeviceName"] = "";
                                    dr["IDSymbolBase64"] = "";

                                    // The 4.x channel comment is parsed as XML only when it starts
                                    // with "<"; display and description values found there
                                    // override the defaults.
                                    string mdfComment = ((bravelia.MDF.V4.CNBLOCKV4)channel).Comment.Trim();
                                    if ((mdfComment != "") && (mdfComment.StartsWith("<")))
                                    {
                                        try
                                        {
                                            XmlDocument xdoc = new XmlDocument();
                                            xdoc.LoadXml(mdfComment);

                                            foreach (XmlNode node in xdoc.FirstChild.ChildNodes)
                                            {
                                                // The TX text is read but not stored anywhere.
                                                if (node.Name == "TX")
                                                    _ = node.InnerText;
                                                else if (node.Name == "names")
                                                {
                                                    foreach (XmlNode names in node.ChildNodes)
                                                    {
                                                        if (names.Name == "display")
                                                            dr["DisplayName"] = names.InnerText;
                                                        else if (names.Name == "description")
                                                        {
                                                            // A description that is itself XML is reduced to its
                                                            // TX text before encoding; a parse failure there
                                                            // gives an empty string, whose Base64 is empty.
                                                            string idsym = Convert.ToBase64String(Encoding.GetEncoding(codePage).GetBytes(convertDescriptionIfCDATA(names.InnerText).ToCharArray()));
                                                            dr["IDSymbolBase64"] = idsym;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        catch (Exception e)
                                        {
                                            CommonModuleAC.SuperDebugPrint(e.Message);
                                        }
                                    }

                                }
                                // Unlike the balanced loader, the unit is stored without
                                // theStringFilter.
                                dr["Unit"] = channel.Unit;
                                dr["Formula"] = "";
                                dr["Segment"] = 0;

                                double min = 0.0;
                                double max = 0.0;
                                bool ok = true;
                                // Each limit is read in its own try, so a failure on one leaves
                                // the other's value; any failure sets ok to false and keeps 0 for
                                // the failed limit.
                                try
                                {
                                    if (!Double.IsNaN(channel.CCBlock.Min))
                                        min = channel.CCBlock.Min;
                                }
                                catch
                                {
                                    min = 0;
                                    ok = false;
                                }
                                try
                                {
                                    if (!Double.IsNaN(channel.CCBlock.Max))
                                        max = channel.CCBlock.Max;
                                }
                                catch
                                {
                                    max = 0;
                                    ok = false;
                                }
                                // When both limits are 0, either read as 0 or NaN, they are
                                // recomputed from the stored values, e.g. values 2, 5 and 3 give 2
                                // and 5.
                                if (ok && (min == 0) && (max == 0))
                                {
                                    //Calculate limits
                                    min = Double.MaxValue;
                                    max = Double.MinValue;
                                    double[] ff = new double[0];
                                    ChannelsYValues[index].GetValues(ref ff);
                                    for (int j = 0; j < ff.Length; j++)
                                    {
                                        if (ff[j] < min)
                                            min = ff[j];
                                        if (ff[j] > max)
                                            max = ff[j];
                                    }
                                }
                                dr["Minimum"] = min;
                                dr["Maximum"] = max;

                                // Only channels with more than one record reach this point, so
                                // Managed is always true and the rate branches below always run.
                                dr["DataRecordCount"] = numrecords[i];
                                dr["VariableSamplingRate"] = false;
                                dr["IsNumeric"] = true;

                                dr["G1"] = 1;
                                dr["O1"] = 0;
                                dr["G2"] = 0;
                                dr["O2"] = 1;
                                dr["G3"] = 1;
                                dr["O3"] = 0;
                                dr["Size"] = 8;
                                dr["Signed"] = false;
                                dr["IsFloat"] = true;

                                dr["MinimumSamplingRate"] = 1;
                                dr["MaximumSamplingRate"] = 1;
                                dr["AverageSamplingRate"] = 1;

                                if (numrecords[i] > 1)
                                    dr["Managed"] = true; // managed
                                else
                                    dr["Managed"] = false; // not managed

                                // The time values are read back from the MemoryBasedChannel copy,
                                // because the unmanaged buffers are already freed.
                                double[] time = new double[0];
                                TimeChannels[index].GetValues(ref time);
                                if (numrecords[i] > 1)
                                {
                                    double minimumSamplingRate = Double.MaxValue;
                                    double maximumSamplingRate = Double.MinValue;
                                    calculateMinAndMaxSamplingRate(time, ref minimumSamplingRate, ref maximumSamplingRate);
                                    dr["MinimumSamplingRate"] = minimumSamplingRate;
                                    dr["MaximumSamplingRate"] = maximumSamplingRate;
                                }

                                dr["AverageSamplingRate"] = 1;
                                if (numrecords[i] > 1)
                                {
                                    // The channel's time span can exceed the duration left after
                                    // the reads, e.g. 0 after the MaxValue reset, so the longest
                                    // span becomes the duration.
                                    double measTime = time[Convert.ToInt32(numrecords[i] - 1)] - time[0];
                                    if (measTime > duration)
                                        duration = measTime;
                                    if (measTime > 0.0)
                                        dr["AverageSamplingRate"] = (numrecords[i] - 1) / (measTime);
                                }
                                ChannelsDataTable.Rows.Add(dr);
                            }
                        }
                        // Success is set before the trigger step, so an exception while reading
                        // trigger events is caught below and turns the result back to false.
                        returnVal = true;

                        // Trigger times are read only for 3.x files; for other types TriggerTimes
                        // keeps the caller's value.
                        if (mdf.ID.Type == MDFType.MDF3)
                        {
                            List<eventTimes> evList = new List<eventTimes>();
                            // Distinct on the data-group blocks keeps a data group shared by
                            // several open channel groups from adding its trigger events more than
                            // once.
                            var dataGroups = mdf.OpenChannelGroups.Select(x => (bravelia.MDF.V3.DGBLOCK)x.DGBlock).Distinct();
                            foreach (var datagroupBlock in dataGroups)
                            {
                                bravelia.MDF.V3.TRBLOCK trigger = datagroupBlock.TRBlock;
                                if (trigger != null)
                                {
                                    foreach (bravelia.MDF.V3.TRBLOCK.TriggerEvent triggerEvent in trigger.TriggerEvents)
                                    {
                                        eventTimes eventTime;
                                        eventTime.preTriggerTime = triggerEvent.PreTime;
                                        eventTime.postTriggerTime = triggerEvent.PostTime;
                                        eventTime.triggerTime = triggerEvent.Time;
                                        evList.Add(eventTime);
                                    }
                                }
                            }
                            TriggerTimes = evList.ToArray();
                        }
                    }
                    else
                    {
                        // A null reader gives fileReadError and leaves returnVal false.
                        errorCode = MDFReaderEXEWrapperCClass.JNMDFReadError.fileReadError;
                        errorString = GetErrorString(errorCode);

                    }
                }
            }
            catch(Exception e)
            {
                CommonModuleAC.SuperDebugPrint(e.Message);
                // Any exception in the load, including in the DataTable or trigger steps, ends
                // with generalReadError and false.
                errorCode = MDFReaderEXEWrapperCClass.JNMDFReadError.generalReadError;
                errorString = GetErrorString(errorCode);
                returnVal = false;
            }
            return returnVal;
        }

        /// <summary>
        /// Returns the TX text of an XML description, the input unchanged when it does not start
        /// with "&lt;" after trimming, or "" when the XML cannot be parsed.
        /// </summary>
        private string convertDescriptionIfCDATA(string blockDescription)
        {
            string retval = "";
            if (blockDescription.Trim().StartsWith("<"))
            {
                try
                {
                    XmlDocument xdoc = new XmlDocument();
                    xdoc.LoadXml(blockDescription);
                    // Only children of the first node are checked; when several are named TX, the
                    // last one wins.
                    foreach (XmlNode node in xdoc.FirstChild.ChildNodes)
                    {
                        if (node.Name == "TX")
                            retval = node.InnerText;
                    }
                }
                catch (Exception err)
                {
                    CommonModuleAC.SuperDebugPrint(err.Message);
                    retval = "";
                }
            }
            else
            {
                retval = blockDescription;
            }

            return retval;
        }

        /// <summary>
        /// Writes the lowest and highest rate, taken as 1 over the gap between successive time
        /// values, into the two ref arguments; callers pass MaxValue and MinValue so the first gap
        /// sets both.
        /// </summary>
        private void calculateMinAndMaxSamplingRate(double[] time, ref double minimumSamplingRate, ref double maximumSamplingRate)
        {
            double lastTime = 0.0;
            bool withFixedRate = false;
            for (int i = 0; i < time.Length; ++i)
            {
                double currentTime = time[i];
                // Time [0, 0.01, 0.03] gives gaps 0.01 and 0.02, so rates 100 and 50; maximum 100
                // and minimum 50.
                if (i > 0)
                {
                    //Ignore time values that are close to each other
                    if (currentTime - lastTime > 0.0049)
                    {
                        double samplingInterval = 1.0 / (currentTime - lastTime);
                        if (minimumSamplingRate > samplingInterval)
                            minimumSamplingRate = samplingInterval;
                        if (maximumSamplingRate < samplingInterval)
                            maximumSamplingRate = samplingInterval;
                    }
                    else
                    {
                        // A gap of 0.0049 or less, including a repeated or falling time, stops the
                        // scan, and any rates gathered so far are replaced below.
                        withFixedRate = true;
                        break;
                    }
                }
                lastTime = currentTime;
            }
            if (withFixedRate)
            {
                // The rate then comes from the mean gap over the whole array, e.g. time [0, 0.001,
                // 0.002] gives (0.002 - 0) / 2 = 0.001 and a rate of 1000.
                double fixedInterval = (time[time.Length - 1] - time[0]) / (time.Length - 1);
                double fixedValue = 1.0 / fixedInterval;
                minimumSamplingRate = fixedValue;
                maximumSamplingRate = fixedValue;
            }
        }

        /// <summary>
        /// Keeps characters above code 31, skips control characters before the first kept one, and
        /// stops at the first control character after that, e.g. "\0AB\0C" becomes "AB".
        /// </summary>
        private string theStringFilter(string text)
        {
            string retval = "";
            string txt = text;
            for (int ii = 0; ii < txt.Length; ii++)
            {
                char cc = (char)txt[ii];
                if (cc > 31)
                    retval = retval + cc.ToString();
                else if (retval.Length > 0)
                    break;
            }
            return retval;
        }

        /// <summary>
        /// Gives the text for each JNMDFReadError; a value outside the enum gives "Unhandled
        /// error".
        /// </summary>
        public string GetErrorString(JNMDFReadError error)
        {
            switch (error)
            {
                case JNMDFReadError.ok:
                    return "Ok!";
                case JNMDFReadError.fileDoesNotExist:
                    return "File does not exist";
                case JNMDFReadError.fileReadError:
                    return "File reading error";
                case JNMDFReadError.generalReadError:
                    return "General reading error";
                case JNMDFReadError.unsupportedVersion:
                    return "Unsupported MDF version";
                case JNMDFReadError.mdfIsUnfinalized:
                    return "MDF is unfinalized";
                case JNMDFReadError.unsupportedConversionFormula:
                    return "Unsupported conversion formula";
                case JNMDFReadError.dataReading:
                    return "Error while trying to extract and convert data";
                case JNMDFReadError.noDataGroupBlock:
                    return "No data group block";
                case JNMDFReadError.noTimeChannel:
                    return "No time channel";
                default:
                    return "Unhandled error";
            }
        }

    }
}
