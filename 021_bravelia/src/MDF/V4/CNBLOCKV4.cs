/*
 * Reads, holds and writes one channel block of an MDF version 4 file: a channel's name, unit,
 * comment, bit layout within a record, limits and links to conversion, source, composition and
 * signal data blocks. The reading constructor parses the fixed link table and fields, then follows
 * each non-zero link to build the child blocks, using the shared references dictionary to reuse
 * blocks and to stop on cycles. writeBlock does the reverse: it reserves space for the block,
 * writes all children after it, then goes back and fills in the links and fields.
 * resolveAttachments must run after all blocks are read, and Dispose releases the decompressed
 * data cache.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
	public sealed class CNBLOCKV4 : BLOCKBASEV4, ICNBLOCK, IMDFComment, IMDFBlock, IDisposable
	{
		#region Internal

		/// <summary>
		/// File position of the next sibling channel, taken from link 0 when reading and recomputed
		/// by writeBlock before it is written.
		/// </summary>
		internal long nextCNBlockAdress;
		/// <summary>
		/// Positions of links after index 7, with zero links dropped; turned into Attachments only
		/// when resolveAttachments runs.
		/// </summary>
		private readonly List<long> addressAttachments = new List<long>();

		private string unit;
		/// <summary>
		/// Decompressed signal data shared with HL and DL blocks by reference; it is created lazily
		/// for a DZ block and released in Dispose.
		/// </summary>
		private MemoryManager dataCache;
		/// <summary>
		/// Parsed form of Comment that Description and Rate read; it stays null when a read channel
		/// has an empty comment or for an array element copy.
		/// </summary>
		private readonly CNcomment komment;
		private string name;
		private string comment = string.Empty;
		private readonly ushort bitOffset;
		private readonly ChannelType channelType;
		private readonly SyncType syncType;
		private readonly SignalType signalType;
		private readonly uint addOffset;
		private readonly uint invalBitPos;
		private readonly byte precision;
		private readonly ICGBLOCK cgBlock;
		private ICCBLOCK ccBlock;
		private CABLOCKV4 caBlock;
		private readonly SIBLOCKV4 siBlock;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a channel.
		/// </summary>
		internal CNBLOCKV4(SignalType signalType, ChannelType channelType, string name, string description, uint bitOffset, uint addOffset, uint noOfBits, ICCBLOCK ccBlock = null,
			SyncType syncType = SyncType.None, ChannelFlags flags = ChannelFlags.None, uint invalBitPos = 0, byte precision = 0)
			: base("CN", 160, 8)
		{
			this.signalType = signalType;
			this.channelType = channelType;
			Name = name;
			this.komment = new CNcomment { TX = description ?? string.Empty };
			// Comment holds the serialized komment, so writeBlock stores the structured
			// description rather than the plain text.
			Comment = komment.serialize();
			this.syncType = syncType;
			NoOfBits = noOfBits;

			// Whole bytes of bitOffset move into addOffset so that only 0 to 7 bits remain, e.g.
			// addOffset 2 and bitOffset 13 become addOffset 3 and bitOffset 5.
			this.addOffset = addOffset + bitOffset / 8;
			this.bitOffset = (byte)(bitOffset % 8);

			this.Flags = flags;
			this.invalBitPos = invalBitPos;
			this.precision = precision;

			CCBlock = ccBlock;
		}

		/// <summary>
		/// Creates the channel of a single array element.
		/// </summary>
		internal CNBLOCKV4(CNBLOCKV4 src, ulong idx)
		{
			cgBlock = src.CGBlock;
			CCBlock = src.CCBlock;
			Name = string.Format("{0}[{1}]", src.Name, idx);
			Comment = src.Comment;
			bitOffset = src.BitOffset;
			NoOfBits = src.NoOfBits;
			channelType = src.ChannelType;
			syncType = src.SyncType;
			signalType = src.SignalType;
			// Each element lies idx times its size further on, e.g. 16 bits and idx 3 add 6 bytes;
			// komment, CABlock, CNBlocks and SDBlock are not copied, so Description is empty and
			// Rate is 0.
			addOffset = src.AddOffset + (uint)(idx * NoOfBits / 8);
			Flags = src.Flags;
			invalBitPos = src.InvalBitPos;
			precision = src.Precision;
			MinRaw = src.MinRaw;
			MaxRaw = src.MaxRaw;
			Min = src.Min;
			Max = src.Max;
			MinEx = src.MinEx;
			MaxEx = src.MaxEx;
		}

		internal CNBLOCKV4(ICGBLOCK cgBlock, BinaryReader br, IDictionary<long, IMDFBlock> references)
		{
			this.cgBlock = cgBlock;

			// readData supplies the link addresses in the block's order; indices 0 to 7 have fixed
			// meanings and any further ones are attachments.
			readData(br, out long[] links);

			var linkComposition = 0L;
			var linkName = 0L;
			var linkSource = 0L;
			var linkConversion = 0L;
			var linkData = 0L;
			var linkUnit = 0L;
			var linkComment = 0L;

			for (var i = 0; i < links.Length; i++)
			{
				var address = links[i];
				switch (i)
				{
					case 0:
						{
							nextCNBlockAdress = address;
						}
						break;

					case 1:
						{
							linkComposition = address;
						}
						break;

					case 2:
						{
							linkName = address;
						}
						break;

					case 3:
						{
							linkSource = address;
						}
						break;

					case 4:
						{
							linkConversion = address;
						}
						break;

					case 5:
						{
							linkData = address;
						}
						break;

					case 6:
						{
							linkUnit = address;
						}
						break;

					case 7:
						{
							linkComment = address;
						}
						break;

					default:
						// attachment
						if (address > 0)
						{
							addressAttachments.Add(address);
						}
						break;
				}

			}

			// read channel fields
			channelType = (ChannelType)br.ReadByte();
			syncType = (SyncType)br.ReadByte();
			signalType = (SignalType)br.ReadByte();
			bitOffset = br.ReadByte();
			addOffset = br.ReadUInt32();
			NoOfBits = br.ReadUInt32();
			Flags = (ChannelFlags)br.ReadUInt32();
			invalBitPos = br.ReadUInt32();
			precision = br.ReadByte();
			br.ReadByte(); // [5] Reserved
			// The attachment count is discarded because the attachments come from the extra links
			// collected above.
			br.ReadUInt16(); // no of attachments

			// Each limit pair takes 16 bytes, two doubles, which are skipped when the flag is
			// clear so that the next pair is read from its own offset; skipped limits stay NaN.
			if ((Flags & ChannelFlags.RangeValid) > 0)
			{
				MinRaw = br.ReadDouble();
				MaxRaw = br.ReadDouble();
			}
			else
			{
				br.BaseStream.Position += 16;
			}


			if ((Flags & ChannelFlags.LimitRangeValid) > 0)
			{
				Min = br.ReadDouble();
				Max = br.ReadDouble();
			}
			else
			{
				br.BaseStream.Position += 16;
			}

			if ((Flags & ChannelFlags.LimitExtendedRangeValid) > 0)
			{
				MinEx = br.ReadDouble();
				MaxEx = br.ReadDouble();
			}
			else
			{
				br.BaseStream.Position += 16;
			}

			// check for non-standard block concatenations
			if (linkComposition > 0)
			{
				// Only the header is read here, to learn the Id; the position is reset before the
				// matching block reads itself again.
				br.BaseStream.Position = linkComposition;
				BLOCKBASEV4 block = new BLOCKBASEV4(br);

				switch (block.Id)
				{
					case "CA":
						// channel array
						br.BaseStream.Position = linkComposition;
						CABlock = new CABLOCKV4(br);
						break;

					case "CN":
						{
							// structure
							br.BaseStream.Position = linkComposition;
							var cnBlocks = new List<ICNBLOCK>();

							long nextPointer = linkComposition;
							// Walks the chain of child channels. Each address is entered as null
							// before recursion, so a chain that leads back to an address already
							// being read ends the loop instead of recursing forever.
							while (nextPointer > 0 && !references.ContainsKey(nextPointer))
							{
								br.BaseStream.Position = nextPointer;
								references[nextPointer] = null;
								var cn = new CNBLOCKV4(cgBlock, br, references);
								references[nextPointer] = cn;
								cnBlocks.Add(cn);
								nextPointer = cn.nextCNBlockAdress;
							}

							// Orders the children by byte position in the record, e.g. AddOffset 4
							// with BitOffset 9 sorts at 5.
							cnBlocks.Sort(delegate (ICNBLOCK x, ICNBLOCK y)
							{
								return ((x.AddOffset + (x.BitOffset / 8))).CompareTo(y.AddOffset + (y.BitOffset / 8));
							});

							CNBlocks = cnBlocks;
						}
						break;
				}
			}

			// longname ascii
			Name = new TXBLOCKV4(br, linkName).Text;

			// unit ascii
			unit = new TXBLOCKV4(br, linkUnit).Text;

			// comment ascii/xml
			Comment = new TXBLOCKV4(br, linkComment).Text;

			// A structured comment is parsed into its parts; plain text that does not parse
			// becomes the description alone.
			if (!string.IsNullOrEmpty(Comment))
			{
				komment = CNcomment.ToChannelNames(Comment) ?? new CNcomment { TX = Comment };
			}

			// source information
			if (linkSource > 0)
			{
				br.BaseStream.Position = linkSource;
				siBlock = new SIBLOCKV4(br);
			}

			// CC-block (conversion formula)
			if (linkConversion > 0)
			{
				br.BaseStream.Position = linkConversion;
				CCBlock = new CCBLOCKV4(br);

				// if channel has no min,max value but CC min,max, then use CC min/max
				if (double.IsNaN(Min) && !double.IsNaN(CCBlock.Min))
				{
					Min = CCBlock.Min;
				}

				if (double.IsNaN(Max) && !double.IsNaN(CCBlock.Max))
				{
					Max = CCBlock.Max;
				}
			}

			// data block
			if (linkData > 0)
			{
				// A data block already read for another channel is shared rather than read again;
				// the return ends the constructor, which has nothing left to do.
				if (references.TryGetValue(linkData, out IMDFBlock sdBlock))
				{
					SDBlock = (BLOCKBASEV4)sdBlock;
					return;
				}

				br.BaseStream.Position = linkData;
				BLOCKBASEV4 block = new BLOCKBASEV4(br);
				// The header was read only to get the Id, so the position goes back for the
				// concrete block's constructor; an Id not matched below leaves SDBlock null.
				br.BaseStream.Position = linkData; //restore position

				switch (block.Id)
				{
					case "AT":
						SDBlock = new ATBLOCKV4(br);
						break;

					case string id when id == HL:
						// The list block receives dataCache by reference, so it can set or fill
						// the cache this channel later disposes.
						SDBlock = new HLBLOCKV4(br, ref dataCache);
						break;

					case string id when id == DL:
						SDBlock = new DLBLOCKV4(br, ref dataCache);
						break;

					case string id when id == DZ:
						{
							// init the cache
							SDBlock = new DZBLOCKV4(br, out byte[] data);
							dataCache ??= new MemoryManager();
							dataCache.set((DZBLOCKV4)SDBlock, data);
						}
						break;
				}
			}
		}

		#endregion

		#region Public properties

		/// <summary>
		/// Unit of channel, or of CC block if the channel has none
		/// </summary>
		[Category("Data")]
		public string Unit
		{
			get
			{
				// Falls back to the conversion block's unit, and is null when both are empty and
				// there is no CC block.
				return string.IsNullOrEmpty(unit) ? CCBlock?.Unit : unit;
			}
			set
			{
				unit = value;
			}
		}

		[Category("Data")]
		public override string Name
		{
			get
			{
				return name;
			}
			protected set
			{
				name = value;
			}
		}

		[ReadOnly(true)]
		[Category("Data")]
		public string Description
		{
			get
			{
				return komment?.TX ?? string.Empty;
			}
		}

		[Category("Data")]
		[ReadOnly(true)]
		public double Rate
		{
			get
			{
				// Raster value parsed from the comment, or 0 when there is none.
				return komment?.raster?.value ?? 0;
			}
		}

		[Category("Data")]
		[ReadOnly(true)]
		public string Comment
		{
			get
			{
				return comment;
			}
			set
			{
				comment = value;
			}
		}

		[Category("Data")]
		[DisplayName("Bit offset")]
		public ushort BitOffset
		{
			get
			{
				return bitOffset;
			}
		}

		[Category("Data")]
		[DisplayName("Number of Bits")]
		[ReadOnly(true)]
		public uint NoOfBits
		{
			get;
			set;
		}

		[Category("Data")]
		[DisplayName("Type")]
		public ChannelType ChannelType
		{
			get
			{
				return channelType;
			}
		}

		[DisplayName("Sync type")]
		[Category("Data")]
		public SyncType SyncType
		{
			get
			{
				return syncType;
			}
		}

		[Category("Data")]
		[DisplayName("Signal type")]
		public SignalType SignalType
		{
			get
			{
				return signalType;
			}
		}

		[DisplayName("Additional byte offset")]
		[Category("Data")]
		public uint AddOffset
		{
			get
			{
				return addOffset;
			}
		}

		[Category("Data")]
		public ChannelFlags Flags
		{
			get;
			private set;
		}

		[Category("Data")]
		public uint InvalBitPos
		{
			get
			{
				return invalBitPos;
			}
		}

		[Category("Data")]
		public byte Precision
		{
			get
			{
				return precision;
			}
		}

		/// <summary>
		/// NaN marks a limit that is absent; MinRaw and MaxRaw keep the values read, or NaN.
		/// </summary>
		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double MinRaw
		{
			get;
			set;
		} = double.NaN;

		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double MaxRaw
		{
			get;
			set;
		} = double.NaN;

		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double Min
		{
			get;
			set;
		} = double.NaN;

		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double Max
		{
			get;
			set;
		} = double.NaN;

		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double MinEx
		{
			get;
			set;
		} = double.NaN;

		[Category("Data.Limit")]
		[DefaultValue(double.NaN)]
		[ReadOnly(true)]
		public double MaxEx
		{
			get;
			set;
		} = double.NaN;

		[Category("Navigation")]
		public ICGBLOCK CGBlock
		{
			get
			{
				return cgBlock;
			}
		}

		[Category("Data.Link")]
		public ICCBLOCK CCBlock
		{
			get
			{
				return ccBlock;
			}
			set
			{
				ccBlock = value;
			}
		}

		[Category("Data.Link")]
		public CABLOCKV4 CABlock
		{
			get
			{
				return caBlock;
			}
			set
			{
				caBlock = value;
			}
		}

		/// <summary>
		/// Child channels of a structure, sorted by their byte position when read.
		/// </summary>
		[Category("Data.Link")]
		public IList<ICNBLOCK> CNBlocks
		{
			get;
		} = new List<ICNBLOCK>();

		[Category("Data.Link")]
		public BLOCKBASEV4 SDBlock
		{
			get;
			set;
		}

		[Category("Data.Link")]
		public SIBLOCKV4 SIBlock
		{
			get
			{
				return siBlock;
			}
		}

		[Category("Data.Link")]
		public IMDFBlock CEBlock
		{
			get;
			set;
		}

		[Category("Data.Link")]
		public IMDFBlock CDBlock
		{
			get;
			set;
		}

		/// <summary>
		/// optional attachments
		/// </summary>
		[Category("Data.Link")]
		public List<ATBLOCKV4> Attachments { get; } = new List<ATBLOCKV4>();

		[Browsable(false)]
		public ulong BitmaskCache { get; set; }

		#endregion

		#region Channel interface implementations

		/// <summary>
		/// Writes this block and everything it links to, and returns the block's start position;
		/// the stream is left just past the last child.
		/// </summary>
		public override long writeBlock(BinaryWriter bw, bool isLast = true)
		{
			// Start of block
			var blockStart = bw.BaseStream.Position;

			// write empty block (we know the block size...)
			bw.BaseStream.Position += BlockSize;

			var linkCABlock = 0L;
			var linkSDBlock = 0L;

			// An array block takes priority over structure children. The children are written one
			// after another, link 1 points to the first one, and only the last is written as last.
			if (CABlock != null)
			{
				linkCABlock = CABlock.writeBlock(bw);
			}
			else if (CNBlocks?.Count > 0)
			{
				linkCABlock = bw.BaseStream.Position;
				for (var i = 0; i < CNBlocks.Count; i++)
				{
					((IMDFBlock)CNBlocks[i]).writeBlock(bw, i == CNBlocks.Count - 1);
				}
			}

			// signal data
			if (SDBlock != null)
			{
				linkSDBlock = SDBlock.writeBlock(bw);
			}

			// Source Information
			var linkCSBlock = 0L;
			if (SIBlock != null)
			{
				linkCSBlock = SIBlock.writeBlock(bw);
			}

			// CC Block
			var linkCCBlock = 0L;
			if (CCBlock != null)
			{
				linkCCBlock = ((IMDFBlock)CCBlock).writeBlock(bw);
			}

			// Long Name
			var linkTXName = 0L;
			if (!string.IsNullOrEmpty(Name))
			{
				var txBlock = new TXBLOCKV4(Name, false);
				linkTXName = txBlock.writeBlock(bw);
			}

			// Channel Unit
			var linkUnitTXBlock = 0L;
			if (!string.IsNullOrEmpty(Unit))
			{
				var txBlock = new TXBLOCKV4(Unit, false);
				linkUnitTXBlock = txBlock.writeBlock(bw);
			}

			// Description
			var linkCommentBlock = 0L;
			if (!string.IsNullOrEmpty(Comment))
			{
				// comment can be either plain text, or xml
				var txBlock = new TXBLOCKV4(Comment, true);
				linkCommentBlock = txBlock.writeBlock(bw);
			}

			var next = bw.BaseStream.Position;
			// The next link points just past this block's children when a sibling follows, and is
			// 0 for the last channel.
			nextCNBlockAdress = isLast ? 0 : next;

			bw.BaseStream.Position = blockStart;
			base.writeBlock(bw);

			// Links after index 7 are written as zero.
			for (ulong i = 0; i < mNoLinks; i++)
			{
				switch (i)
				{
					case 0:
						bw.Write(nextCNBlockAdress);
						break;

					case 1:
						bw.Write(linkCABlock);
						break;

					case 2:
						bw.Write(linkTXName);
						break;

					case 3:
						bw.Write(linkCSBlock);
						break;

					case 4:
						bw.Write(linkCCBlock);
						break;

					case 5:
						bw.Write(linkSDBlock);
						break;

					case 6:
						bw.Write(linkUnitTXBlock);
						break;

					case 7:
						bw.Write(linkCommentBlock);
						break;

					default:
						bw.Write((ulong)0);
						break;
				}
			}

			//write channel properties
			bw.Write((byte)ChannelType);
			bw.Write((byte)SyncType);
			bw.Write((byte)SignalType);
			bw.Write((byte)BitOffset);
			bw.Write(AddOffset);
			bw.Write(NoOfBits);

			// update limits 
			if (CCBlock != null)
			{
				// With a conversion block present, its limits replace the channel's unless
				// they are NaN.
				if (!double.IsNaN(CCBlock.Min))
				{
					Min = CCBlock.Min;
				}

				if (!double.IsNaN(CCBlock.Max))
				{
					Max = CCBlock.Max;
				}
			}

			// The valid-range flag is only ever added here, when both Min and Max are not NaN, and
			// never cleared.
			if (!double.IsNaN(Min) && !double.IsNaN(Max))
			{
				Flags |= ChannelFlags.LimitRangeValid;
			}

			bw.Write((UInt32)Flags);
			bw.Write(InvalBitPos);
			bw.Write(Precision);
			bw.Write((byte)0);
			bw.Write((UInt16)(Attachments.Count));

			bw.Write(MinRaw);
			bw.Write(MaxRaw);

			bw.Write(Min);
			bw.Write(Max);

			bw.Write(MinEx);
			bw.Write(MaxEx);


			// Returning to the end of the children lets the caller write the next sibling at the
			// address stored in link 0.
			bw.BaseStream.Position = next;

			return blockStart;
		}

		#endregion

		#region Internal methods

		/// <summary>
		/// Must run after blocks holds every block read. Addresses that are missing or not
		/// attachment blocks are skipped, it always returns true, and calling it twice adds each
		/// attachment twice.
		/// </summary>
		internal bool resolveAttachments(IDictionary<long, IMDFBlock> blocks)
		{
			foreach (var address in addressAttachments)
			{
				if (blocks.TryGetValue(address, out IMDFBlock block))
				{
					if (block is ATBLOCKV4 atb)
					{
						Attachments.Add(atb);
					}
				}
			}
			return true;
		}

		#endregion

		#region IDisposable


		void IDisposable.Dispose()
		{

			dataCache?.Dispose();
			// Clearing the field makes a second Dispose do nothing.
			dataCache = null;
		}


		#endregion


		#region Various

	

		long ICNBLOCK.getReadPosition(long recordIndex)
		{
			// Start of a record: index times record size plus the record ID type value, e.g. index
			// 3, size 20 and a value of 1 give 61.
			return recordIndex * CGBlock.getRecordSize() + (int)CGBlock.DGBlock.RecordIDType;
		}

		#endregion
	}
}
