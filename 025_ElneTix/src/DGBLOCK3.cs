/*
 * Parses one data group from a BinaryReader. It reads the group header and any trigger block, then
 * walks the chain of channel groups, then reads the shared data block and hands each record to the
 * channel group it belongs to. Read seeks to the given pointer and restores the position
 * afterwards, so MDFReader34 can call it for each link in its data group chain. Errors travel
 * through the MDFReadError passed by reference.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace ElneTix
{
    public class DGBLOCK3
    {
        public DGBLOCK3()
        {
            LinkToNextDataGroup = 0;
            LinkToTriggerBlock = 0;
            LinkToDataBlock = 0;
            NumberOfChannelGroups = 0;
            NumberOfRecordIDs = 0;
            _ChannelGroupList = new List<CGBLOCK3>();
            Duration = 0.0;
            _NumberOfChannelsOfAllChannelGroups = 0;
            _triggerBlock = new TRBLOCK3();
        }

        public uint LinkToNextDataGroup { get; private set; }
        public uint LinkToTriggerBlock { get; private set; }
        public uint LinkToDataBlock { get; private set; }
        public ushort NumberOfChannelGroups { get; private set; }
        public ushort NumberOfRecordIDs { get; private set; }
        public double Duration { get; private set; }

        public List<CGBLOCK3> ChannelGroupList
        { get { return this._ChannelGroupList; } }

        public int NumberOfChannelsOfAllChannelGroups
        { get { return this._NumberOfChannelsOfAllChannelGroups; } }

        public TRBLOCK3 TriggerBlock
        { get { return this._triggerBlock; } }

        /// <summary>
        /// Returns true only if error is still ok at the end, so an error set before this call also
        /// makes it return false. The pointer is an absolute stream offset.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, ushort defaultByteOrder, ulong StartTimeInNanoSeconds, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {
                long startLoc = br.BaseStream.Position;

                br.BaseStream.Position = pointer;

                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bsiBytes = br.ReadUInt16();

                uint firstChannelGroupLink;
                LinkToNextDataGroup = br.ReadUInt32();
                firstChannelGroupLink = br.ReadUInt32();
                LinkToTriggerBlock = br.ReadUInt32();
                // The next field is read straight after this, so TRBLOCK3.Read must leave the
                // stream where it found it for LinkToDataBlock to come from the right bytes.
                if (LinkToTriggerBlock > 0)
                { _triggerBlock = new TRBLOCK3(); _triggerBlock.Read(br, version, codePageNumber, LinkToTriggerBlock, ref error); }
                LinkToDataBlock = br.ReadUInt32();
                NumberOfChannelGroups = br.ReadUInt16();
                NumberOfRecordIDs = br.ReadUInt16();
                uint reserved = br.ReadUInt32();
                uint nextLink = firstChannelGroupLink;
                // Recording each visited offset ends the walk when a link points back to a group
                // already read, so a cyclic chain cannot loop forever. A group that fails to read
                // also ends it.
                HashSet<uint> visitedChannelGroupLinks = new HashSet<uint>();

                do
                {
                    if (!visitedChannelGroupLinks.Add(nextLink))
                        break;

                    CGBLOCK3 cg = new CGBLOCK3();
                    if (!cg.Read(br, version, codePageNumber, defaultByteOrder, nextLink, ref error))
                        break;

                    _NumberOfChannelsOfAllChannelGroups += (cg.NumberOfChannels - 1); //subtract time channel
                    ChannelGroupList.Add(cg);
                    nextLink = cg.LinkToNextChannelGroup;
                }
                while (nextLink > 0);

                // Every record in the data block belongs to one of the groups, so the loop below
                // runs once per record of all groups together; e.g. groups with 10 and 5 records
                // give 15 iterations.
                int totalRecords = 0;
                foreach (CGBLOCK3 cg in ChannelGroupList)
                {
                    totalRecords += (int)cg.NumberOfRecords;
                }

                long dataPointer = LinkToDataBlock;

                if (dataPointer > 0)
                {
                    br.BaseStream.Position = dataPointer;
                    for (int i = 0; i < totalRecords; i++)
                    {
                        // With record IDs, each record begins with a one-byte ID that picks its
                        // channel group, so records of different groups may come interleaved.
                        if (NumberOfRecordIDs > 0)
                        {
                            int recordID = br.ReadByte();

                            CGBLOCK3 cg3 = FindChannelGroupWithRecordID(recordID);

                            cg3.ReadChannelValuesRecord(br, defaultByteOrder, StartTimeInNanoSeconds, ref error);
                            if (error != MDFReader34.MDFReadError.ok)
                                break;
                            // With two IDs the byte is repeated after the record, so it is read
                            // and dropped to reach the next record's leading ID.
                            if (NumberOfRecordIDs == 2)
                                br.ReadByte();
                        }
                        else if (ChannelGroupList.Count == 1)
                        {
                            // Without IDs, records are assigned only when there is a single
                            // channel group. With several groups and no IDs, no record is read.
                            ChannelGroupList[0].ReadChannelValuesRecord(br, defaultByteOrder, StartTimeInNanoSeconds, ref error);
                            if (error != MDFReader34.MDFReadError.ok)
                                break;
                        }
                    }
                }

                if (error == MDFReader34.MDFReadError.ok)
                {
                    foreach (CGBLOCK3 cgblock in ChannelGroupList)
                    {
                        // The span is last minus first X-axis value; e.g. times from 0.5 to 12.5
                        // give 12.0. The largest span over the groups becomes Duration.
                        if (cgblock.XAxisChannelIndex >= 0)
                        {
                            double cgDuration = 0.0;
                            if (cgblock.NumberOfRecords > 0)
                                cgDuration = cgblock.ChannelList[cgblock.XAxisChannelIndex].DataArray[(int)cgblock.NumberOfRecords - 1] -
                                             cgblock.ChannelList[cgblock.XAxisChannelIndex].DataArray[(int)0];
                            if (cgDuration > Duration)
                                Duration = cgDuration;
                        }
                    }
                }

                // Skipped when an exception is thrown, so the position is then left wherever
                // reading stopped.
                br.BaseStream.Position = startLoc;
            }
            catch (Exception ex)
            {
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return (error == MDFReader34.MDFReadError.ok);
        }

        /// <summary>
        /// Scans every group and returns the last one whose RecordID matches, or null when none
        /// does.
        /// </summary>
        private CGBLOCK3 FindChannelGroupWithRecordID(int recordID)
        {
            CGBLOCK3 cg = null;
            foreach (CGBLOCK3 cg3 in ChannelGroupList)
            {
                if (cg3.RecordID == recordID)
                {
                    cg = cg3;
                }
            }
            return cg;
        }

        private readonly List<CGBLOCK3> _ChannelGroupList;
        private int _NumberOfChannelsOfAllChannelGroups;
        private TRBLOCK3 _triggerBlock;
    }
}
