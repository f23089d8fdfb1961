// LOCAL ONLY - not committed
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
using System.Runtime.InteropServices;
using System.Collections;
namespace ElneTix
{
    public class MDFReaderEXEWrapperCClass
    {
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

        public bool WelneRex3LoadMDF34BalancedPart(string filename, ref double duration, 
            ref MemoryBasedChannel[] ChannelsYValues,
            ref MemoryBasedChannel[] TimeChannels,
            ref DataTable Channels, ref eventTimes[] TriggerTimes, 
            ref fileInfo partInfo, ref string partDescription, ref ElneTix.MDFReader34.MDFReadError errorCode, ref string errorString  )
        {
            bool success = false;

            MDFReader34 mdf = new MDFReader34();
            success = mdf.Read(filename);

            if( !success )
            {
                // Only a version 4 file that the in-house reader rejects as unsupported is retried
                // through the library reader; every other failure is returned as is with the
                // in-house error code and text.
                if( (mdf.Error == MDFReader34.MDFReadError.unsupportedVersion) && (mdf.VersionNumber.major == 4) ) 
                {
                    JNMDFReadError jnErrorCode = JNMDFReadError.ok;
                    success = false;
                    // The cast relies on JNMDFReadError and MDFReader34.MDFReadError sharing
                    // numeric values; the enum values here are declared to match, so reordering
                    // either enum changes the reported error.
                    errorCode = (ElneTix.MDFReader34.MDFReadError)jnErrorCode;
                    return success;
                }

                errorCode = mdf.Error;
                errorString = mdf.GetErrorString();
                return success;
            }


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
            partInfo.datev = mdf.Hdblock.DateString.Replace(":", "/"); 
            partInfo.timev = mdf.Hdblock.TimeString;
            partInfo.author = mdf.Hdblock.Author;
            partInfo.organization = mdf.Hdblock.Organization;

            partInfo.measurementObj = mdf.Hdblock.Subject;
            partInfo.project = mdf.Hdblock.Project;
            partInfo.programIdentifier = mdf.ProgramIdentifier;

            duration = mdf.Duration;

            Channels.Rows.Clear();
            // Arrays are sized for every channel in every group before the loop; indexOfChannel
            // advances only for accepted channels.
            Array.Resize<MemoryBasedChannel>(ref ChannelsYValues, mdf.NumberOfChannelsOfAllDataGroups);
            Array.Resize<MemoryBasedChannel>(ref TimeChannels, mdf.NumberOfChannelsOfAllDataGroups);

            Int32 indexOfChannel = 0;

            for( int i = 0; i < mdf.DataGroupList.Count; i++)
            {

                // Each data group overwrites TriggerTimes, so only the last group's trigger times
                // are returned.
                TriggerTimes = mdf.DataGroupList[i].TriggerBlock.TriggerTimes;
                                
                for( int j=0; j<mdf.DataGroupList[i].ChannelGroupList.Count; j++)
                {
                    // A channel group without a time axis aborts the whole load, even if earlier
                    // groups were already added to the table and arrays.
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
                        // Channel type 1 is skipped here, and the output arrays keep the size of
                        // all channels, so trailing slots stay null when any channel is skipped.
                        if (mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ChannelType != 1 )
                        {

                            DataRow dr = Channels.NewRow();

                            dr["GUID"] = "";

                            string name = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].LongSignalName;

                            if (name == "MARKER")
                                name = "MARKER@EFI";

                            dr["Name"] = theStringFilter(name);

                            dr["DisplayName"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].DisplayName);

                            dr["DeviceName"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].Extension.IdentificationOfECU);
                            
                            
                            // The channel description is encoded with the file's code page before
                            // Base64, so the IDSymbolBase64 bytes match the original file text
                            // rather than UTF-16.
                            System.Text.Encoding enc = System.Text.Encoding.GetEncoding((int)mdf.CodePageNumber);
							byte[] numArray = enc.GetBytes(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].Extension.Description.ToCharArray());
                            string idsym = Convert.ToBase64String(numArray);

                            dr["IDSymbolBase64"] = idsym;

                            dr["Unit"] = theStringFilter(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].ConversionFormula.PhysicalUnit);

							dr["Formula"] = "";

							dr["Segment"] = 0;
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
                            dr["DataRecordCount"] = mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords;
							dr["VariableSamplingRate"] = false;
							dr["IsNumeric"] = true;	// This should be always true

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


                            ChannelsYValues[indexOfChannel] = new MemoryBasedChannel((int)mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords);
                            ChannelsYValues[indexOfChannel].SetValues(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[k].DataArray);
                            TimeChannels[indexOfChannel] = new MemoryBasedChannel((int)mdf.DataGroupList[i].ChannelGroupList[j].NumberOfRecords);
                            TimeChannels[indexOfChannel].SetValues(mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[mdf.DataGroupList[i].ChannelGroupList[j].XAxisChannelIndex].DataArray);

                            double[] time = mdf.DataGroupList[i].ChannelGroupList[j].ChannelList[mdf.DataGroupList[i].ChannelGroupList[j].XAxisChannelIndex].DataArray;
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
            return success;
        
        }

        private string convertDescriptionIfCDATA(string blockDescription)
        {
            string retval = "";
            if (blockDescription.Trim().StartsWith("<"))
            {
                try
                {
                    XmlDocument xdoc = new XmlDocument();
                    xdoc.LoadXml(blockDescription);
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
        /// Computes the inverse of the smallest and largest gaps between consecutive timestamps,
        /// for example gaps of 0.01 s and 0.02 s give a maximum of 100 and a minimum of 50.
        /// </summary>
        private void calculateMinAndMaxSamplingRate(double[] time, ref double minimumSamplingRate, ref double maximumSamplingRate)
        {
            // Rates start from the caller's MaxValue and MinValue seeds, so callers must pass
            // those seeds and at least two timestamps for the result to be meaningful.
            double lastTime = 0.0;
            bool withFixedRate = false;
            for (int i = 0; i < time.Length; ++i)
            {
                double currentTime = time[i];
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
                        withFixedRate = true;
                        break;
                    }
                }
                lastTime = currentTime;
            }
            if (withFixedRate)
            {
                // Once any step of 0.0049 s or less is seen, the scan stops and a single average
                // rate replaces both extremes, for example 101 samples over 1 s give an interval
                // of 0.01 s and a rate of 100 for minimum and maximum.
                double fixedInterval = (time[time.Length - 1] - time[0]) / (time.Length - 1);
                double fixedValue = 1.0 / fixedInterval;
                minimumSamplingRate = fixedValue;
                maximumSamplingRate = fixedValue;
            }
        }

        /// <summary>
        /// Keeps characters above code 31 and stops at the first control character after visible
        /// text, so a NUL-padded fixed-length name ends at its first NUL, while control characters
        /// before any text are skipped.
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
        /// Codes without a case here, such as unsupportedSynchonizationChannel, fall through to the
        /// generic text.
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
