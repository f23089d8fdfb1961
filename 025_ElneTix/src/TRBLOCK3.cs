using System;
using CalneZa;

namespace ElneTix
{
    /// <summary>
    /// MDF 3 trigger block (TR): the trigger events of a data group, each a trigger time with its
    /// pre- and post-trigger times in seconds.
    /// </summary>
    public class TRBLOCK3
    {
        public CommonStructures.eventTimes[] TriggerTimes { get; private set; } = new CommonStructures.eventTimes[0];

        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;
                br.ReadBytes(4);   // "TR" and the block size
                br.ReadUInt32();   // link to the trigger comment
                ushort count = br.ReadUInt16();
                TriggerTimes = new CommonStructures.eventTimes[count];
                for (int i = 0; i < count; i++)
                {
                    TriggerTimes[i].triggerTime = br.ReadDouble();
                    TriggerTimes[i].preTriggerTime = br.ReadDouble();
                    TriggerTimes[i].postTriggerTime = br.ReadDouble();
                }
                br.BaseStream.Position = startposition;
            }
            catch (Exception e)
            {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }
            return error == MDFReader34.MDFReadError.ok;
        }
    }
}
