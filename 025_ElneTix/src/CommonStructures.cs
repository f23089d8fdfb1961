/*
 * Declares fixed-layout value types: one with three double time fields, and one with header
 * strings whose marshaling attributes give each string an inline buffer of fixed length.
 */
using System.Runtime.InteropServices;

namespace ElneTix
{
    public class CommonStructures
    {
        public CommonStructures()
        {
        }

        public struct eventTimes
        {
            public double triggerTime, preTriggerTime, postTriggerTime;
        }

        public struct fileInfo
        {
            /// <summary>
            /// With ByValTStr, SizeConst counts the terminating null, so when marshaled these
            /// buffers hold at most 8, 10 or 32 characters.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string mdfFileVersion;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 11)]
            public string datev;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string timev;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string author;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string organization;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string project;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string measurementObj;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string programIdentifier;
        }
    }
}
