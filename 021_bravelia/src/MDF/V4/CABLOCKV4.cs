using System;
using System.IO;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Block class for channel array block (<see cref="CABLOCKV4"/>).
    /// </summary>
    /// <remarks>
    /// The channel array block contains the ND array structure of a channel.
    /// It is an extension of a <see cref="BLOCKBASEV4"/>.
    /// </remarks>
    /// <seealso cref="BLOCKBASEV4" />
    public sealed class CABLOCKV4 : BLOCKBASEV4
	{
        /// <summary>
        /// All fields are settable, but only the fixed data section is filled in by the
        /// constructor.
        /// </summary>
        private CAType type;
        private CATemplate templateType;
        private ushort nDim;
        private CAFlags flags;
        private uint byteOffsetBase;
        private uint invalBitPosBase;
        private ulong dimSize;
        /// <summary>
        /// Neither array is read by the constructor, so both stay null unless a caller assigns
        /// them.
        /// </summary>
        private double[] axisValue;
        private ulong[] cycleCount;

        /// <summary>
        /// Initializes a new instance of the <see cref="CABLOCKV4"/> class.
        /// </summary>
        /// <param name="br">Binary reader.</param>
        internal CABLOCKV4(BinaryReader br)
        {
            // The links are read to advance the stream but are not kept, so linked blocks are not
            // reachable from this object.
            long[] links;
            readData(br, out links);
            // Field order and widths must match the file layout: 1, 1, 2, 4, 4, 4 and 8 bytes, 24
            // bytes in all.
            Type = (CAType)br.ReadByte();
            TemplateType = (CATemplate)br.ReadByte();
            NDim = br.ReadUInt16();
            Flags = (CAFlags)br.ReadUInt32(); 
            ByteOffsetBase = br.ReadUInt32();
            InvalBitPosBase = br.ReadUInt32();
            // Only one dimension size is read, even when NDim is larger than 1.
            DimSize = br.ReadUInt64();
        }

        #region properties

        /// <summary>
        /// Gets the array type.
        /// </summary>
        /// <value>
        /// The type.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public CAType Type { get { return type; } set { type = value; } }

        /// <summary>
        /// Gets or sets the type of the template.
        /// </summary>
        /// <value>
        /// The type of the template.
        /// </value>
        [Category("Data")]
        [ReadOnly(true)]
        public CATemplate TemplateType { get { return templateType; } set { templateType = value; } }

        /// <summary>
        /// Gets the dimension.
        /// </summary>
        /// <value>
        /// The dimension.
        /// </value>
        [Category("Data")]
        [ReadOnly(true)]
        public ushort NDim { get { return nDim; } set { nDim = value; } }

        /// <summary>
        /// Gets the ca flags.
        /// </summary>
        /// <value>
        /// The flags.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public CAFlags Flags { get { return flags; } set { flags = value; } }

        /// <summary>
        /// Gets the base value for the calculation of the byte offsets.
        /// </summary>
        /// <value>
        /// The byte offset base.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public uint ByteOffsetBase { get { return byteOffsetBase; } set { byteOffsetBase = value; } }

        /// <summary>
        /// Gets the number of invalidation bits (usually zero, but can be larger for custom storage).
        /// </summary>
        /// <value>
        /// The inval bit position base.
        /// </value>
        [Category("Data")]
        [ReadOnly(true)]
        public uint InvalBitPosBase { get { return invalBitPosBase; } set { invalBitPosBase = value; } }

        /// <summary>
        /// Gets the number of elements along this dimension.
        /// </summary>
        /// <value>
        /// The dim size.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public ulong DimSize { get { return dimSize; } set { dimSize = value; } }

        /// <summary>
        /// Gets the axis value.
        /// </summary>
        /// <value>
        /// The axis value.
        /// </value>
        [ReadOnly(true)]
        [Category("Data")]
        public double[] AxisValue { get { return axisValue; } set { axisValue = value; } }

        /// <summary>
        /// Gets the cycle count for each element of the array.
        /// </summary>
        /// <value>
        /// The cycle count.
        /// </value>
        [Category("Data")]
        [ReadOnly(true)]
        public ulong[] CycleCount { get { return cycleCount; } set { cycleCount = value; } }
        #endregion
    }
}
