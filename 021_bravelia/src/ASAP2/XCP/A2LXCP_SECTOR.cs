/*
 * Holds one SECTOR entry of an XCP programming description: long name, number, start address,
 * length, clear and program sequence numbers, and program method. parseInternal reads all seven
 * values in that fixed order from the tokens the parser passes, starting at startIndex.
 */
namespace bravelia.ASAP2.XCP
{
    using bravelia.Helpers;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Xml.Serialization;

    /// <summary>
    /// XCP 1.1 element /begin XCP/IF_DATA/SECTOR
    /// </summary>
    public sealed class A2LXCP_SECTOR : A2LXCP_NODE
    {
        string nameLong;
        byte number;
        uint address;
        uint length;
        byte clearSeqNo;
        byte pgmSeqNo;
        byte pgmMethod;

        #region C'TOR
        /// <summary>
        /// C'TOR
        /// </summary>
        /// <param name="startLine">Start position in document</param>
        internal A2LXCP_SECTOR(int startLine) : base(startLine) { }
        #endregion

        [Category("Data")]
        [XmlAttribute]
        public string NameLong
        {
            get { return this.nameLong; }
            set { this.nameLong = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte Number
        {
            get { return this.number; }
            set { this.number = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public uint Address
        {
            get { return this.address; }
            set { this.address = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public uint Length
        {
            get { return this.length; }
            set { this.length = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte ClearSeqNo
        {
            get { return this.clearSeqNo; }
            set { this.clearSeqNo = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte PgmSeqNo
        {
            get { return this.pgmSeqNo; }
            set { this.pgmSeqNo = value; }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte PgmMethod
        {
            get { return this.pgmMethod; }
            set { this.pgmMethod = value; }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pP = startIndex;
            // Reads seven tokens with no length check, so the block must hold at least seven
            // tokens from startIndex. With fewer, the list indexer throws
            // ArgumentOutOfRangeException.
            NameLong = parameterList[pP++];
            // Byte-sized fields are clamped with Math.Min first, so a sector number of 260 is
            // stored as 255.
            Number = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            // Address and length are cast straight to uint without clamping, keeping their full
            // 32-bit range.
            Address = (uint)parameterList[pP++].parse2IntVal();
            Length = (uint)parameterList[pP++].parse2IntVal();
            ClearSeqNo = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            PgmSeqNo = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            PgmMethod = (byte)Math.Min(parameterList[pP++].parse2IntVal(), 0xFF);
            return true;
        }
    }
}
