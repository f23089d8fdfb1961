/*
 * Reads an event block from an MDF 4 stream. The data covers its link list, its one-byte type,
 * sync, range and cause codes and flags, its creator index, its synchronisation base and factor,
 * and the text blocks for name and comment. Only the next-event link is kept as a field, for
 * walking the event chain. Links from index 5 on are collected in a list. Apart from Comment, the
 * values are exposed read-only.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using bravelia.Helpers;

namespace bravelia.MDF.V4
{
    public sealed class EVBLOCKV4 : BLOCKBASEV4, IMDFComment, IMDFBlock
    {
        /// mandatory
        internal long _evNext;
        private readonly List<long> _linkList;
        private readonly EventType _type;
        private readonly SyncType _sync;
        private readonly RangeType _range;
        private readonly CauseType _cause;
        private readonly EventFlags _flags;
        private readonly ushort _creatorIndex;
        private readonly long _syncBaseValue;
        private readonly double _syncFactor;

        /// optional
        private string _comment;

        internal EVBLOCKV4(BinaryReader br)
        {
            _linkList = new();
            _comment = string.Empty;

            readData(br, out long[] linkList);
            long nameAddr = 0L;
            long commentAddr = 0L;
            for (int i = 0; i < linkList.Length; i++)
            {
                var link = linkList[i];
                switch (i)
                {
                    case 0: _evNext = link; break;
                    // Links 1 and 2 are skipped; continue inside the switch moves straight on to
                    // the next link.
                    case 1: continue;
                    case 2: continue;
                    case 3: nameAddr = link; break;
                    case 4: commentAddr = link; break;
                    default:
                        // Zero links past index 4 are dropped, so positions in _linkList do not
                        // line up with link indices.
                        if (link > 0)
                        {
                            _linkList.Add(link);
                        }

                        break;
                }
            }

            // Fixed data: five one-byte codes, three reserved bytes, a 32-bit scope length and a
            // 16-bit parent count (both discarded), then the creator index, sync base value and
            // sync factor.
            _type = (EventType)br.ReadByte();
            _sync = (SyncType)br.ReadByte();
            _range = (RangeType)br.ReadByte();
            _cause = (CauseType)br.ReadByte();
            _flags = (EventFlags)br.ReadByte();
            _ = br.BaseStream.Position += 3;
            _ = br.ReadUInt32(); // length of scope (lscope)ls
            _ = br.ReadUInt16(); // number of additinal parent event blocks evilnk n
            _creatorIndex = br.ReadUInt16();
            _syncBaseValue = br.ReadInt64();
            _syncFactor = br.ReadDouble();

            // Each text block is read at its link, and the stream is returned to where it was; a
            // zero link reads nothing.
            Name = new TXBLOCKV4(br, nameAddr).Text;
            Comment = new TXBLOCKV4(br, commentAddr).Text;
        }

        [Category("Data")] public EventType Type => _type;
        [Category("Data"), DisplayName(SYNC_TYPE)] public SyncType Sync => _sync;
        [Category("Data"), DisplayName("Range type")] public RangeType Range => _range;
        [Category("Data"), DisplayName("Cause type")] public CauseType Cause => _cause;
        [Category("Data")] public EventFlags Flags => _flags;
        [Category("Data"), ReadOnly(true)] public ushort CreatorIndex => _creatorIndex;
        [Category("Data"), ReadOnly(true)] public long SyncBaseValue => _syncBaseValue;
        [Category("Data"), ReadOnly(true)] public double SyncFactor => _syncFactor;
        [Category("Data")] public string Comment { get => _comment; set => _comment = value; }
    }
}
