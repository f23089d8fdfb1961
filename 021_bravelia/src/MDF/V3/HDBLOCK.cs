/*
 * Holds the MDF version 3 header block: recording date and time, author, organization, project,
 * subject, optional timing fields, two text blocks and the chain of data group blocks. One
 * constructor reads it from a stream, following the data group link chain and the text block
 * links. The other builds it from values. writeBlock writes the text and data group blocks first,
 * so their offsets are known, then seeks back and writes the header fields with those links.
 * Dispose passes on to every data group block.
 */
namespace bravelia.MDF.V3
{
 using System;
 using System.Collections.Generic;
 using System.ComponentModel;
 using System.Globalization;
 using System.IO;
 using System.Text;
 using bravelia.ASAP2.Properties;
 using bravelia.Helpers;
 public sealed class HDBLOCK : BLOCKBASE, IHDBLOCK, IDisposable
 {
  #region Fields
  private uint dgBlockLink;
  private uint commentLink;
  private uint programSpecificDataLink;
  /// <summary>
  /// Holds 10 ASCII bytes such as "05:03:2021"; Date shows it with dots.
  /// </summary>
  private readonly byte[] deriviedDate = new byte[10];
  private readonly byte[] deriviedTime = new byte[8];
  private byte[] author;
  private byte[] organization;
  private byte[] project;
  private byte[] subject;
  /// <summary>
  /// Stored in nanoseconds since ASAM_REF_TIME (ticks × 100).
  /// </summary>
  private readonly ulong timeStamp;
  /// <summary>
  /// Stays null when a read block is too short to contain it.
  /// </summary>
  private readonly byte[] timerID;
  private readonly short utcOffset;
  private readonly TimeQualityType timeQuality;
  private string comment;
  private string programSpecificData;
  #endregion Fields 
  #region Constructors (2) 
  internal HDBLOCK(IIDBLOCK parent,
      BinaryReader br,
      IDictionary<long, IMDFBlock> references,
      BYTEORDER_TYPE byteOrder)
  {
   comment = string.Empty;
          programSpecificData = string.Empty;
          DGBlocks = new List<IDGBLOCK>();
   Parent = parent;
   // Remembering the start lets each optional field below check how many bytes of BlockSize have
   // been consumed.
   long start = br.BaseStream.Position;
   base.readData(br);
   this.dgBlockLink = br.ReadUInt32();
   this.commentLink = br.ReadUInt32();
   this.programSpecificDataLink = br.ReadUInt32();
   // The stored count is discarded; the list is filled by walking the link chain instead.
   br.ReadUInt16(); // number of DG blocks
   br.Read(this.deriviedDate, 0, this.deriviedDate.Length);
   br.Read(this.deriviedTime, 0, this.deriviedTime.Length);
   this.author = new byte[32];
   br.Read(this.author, 0, this.author.Length);
   this.organization = new byte[32];
   br.Read(this.organization, 0, this.organization.Length);
   this.project = new byte[32];
   br.Read(this.project, 0, this.project.Length);
   this.subject = new byte[32];
   br.Read(this.subject, 0, this.subject.Length);
   // Shorter blocks omit the trailing fields, so each one is read only while the bytes consumed
   // are still below BlockSize.
   if ((br.BaseStream.Position - start) < BlockSize)
    this.timeStamp = br.ReadUInt64();
   if ((br.BaseStream.Position - start) < BlockSize)
    utcOffset = br.ReadInt16(); // time zone offset
   if ((br.BaseStream.Position - start) < BlockSize)
    timeQuality = (TimeQualityType)br.ReadUInt16(); // time quality class
   if ((br.BaseStream.Position - start) < BlockSize)
   {
    this.timerID = new byte[32];
    br.Read(this.timerID, 0, this.timerID.Length);
   }
   #region read DG Blocks 
   // Follows nextDGBlockLink until it is 0. Each block is registered in references under its file
   // offset, and splitByRecordID can add several entries per block.
   long dgPos = this.dgBlockLink;
   while (dgPos > 0)
   {
    br.BaseStream.Position = dgPos;
    DGBLOCK dg = new DGBLOCK(this, br, references, byteOrder);
    references[dgPos] = dg;
    DGBlocks.AddRange(dg.splitByRecordID());
    dgPos = dg.nextDGBlockLink;
   }
   #endregion
   this.Comment = new TXBLOCK(br, this.commentLink).Text;
   this.ProgramSpecificData = new TXBLOCK(br, this.programSpecificDataLink).Text;
  }
  # endregion Constructors 
  # region Factory  
  internal HDBLOCK(DateTime dateTime,
      TimeQualityType timeQuality,
      string _author,
      string _organization,
      string _project,
      string _subject,
      string comment,
      string programSpecificData = "")
      : base("HD", 208)
  {
   this.comment = string.Empty;
          this.programSpecificData = string.Empty;
          DGBlocks = new List<IDGBLOCK>();
   this.deriviedDate = Encoding.ASCII.GetBytes(dateTime.ToString("dd:MM:yyyy", CultureInfo.InvariantCulture));
   this.deriviedTime = Encoding.ASCII.GetBytes(dateTime.ToString("HH:mm:ss", CultureInfo.InvariantCulture));
   // One second is 10,000,000 ticks, which gives 1,000,000,000 nanoseconds.
   TimeSpan ts = dateTime.Subtract(Utilities.Helper.ASAM_REF_TIME);
   this.timeStamp = (ulong)(ts.Ticks * 100);
   // Uses the base offset in whole hours, so daylight saving is ignored. A +5:30 zone gives 5.5,
   // which Math.Round rounds to even, giving 6.
   this.utcOffset = Convert.ToInt16(Math.Round(TimeZoneInfo.Local.BaseUtcOffset.TotalHours));
   this.timeQuality = timeQuality;
   Utilities.Helper.FixedSizeAnsiString(out this.author, 32, _author, true);
   Utilities.Helper.FixedSizeAnsiString(out this.organization, 32, _organization, true);
   Utilities.Helper.FixedSizeAnsiString(out this.project, 32, _project, true);
   Utilities.Helper.FixedSizeAnsiString(out this.subject, 32, _subject, true);
   Utilities.Helper.FixedSizeAnsiString(out this.timerID, 32, Resources.strMDFRefTime, true);
   this.Comment = comment;
   this.ProgramSpecificData = programSpecificData;
  }
  #endregion Factory 
  #region Properties (11) 
  [Category("Data")]
  public DateTime RecordingTime
  {
   // A nonzero timestamp wins. Otherwise Date and Time are parsed as local time, and if that fails
   // the zero timestamp yields ASAM_REF_TIME itself.
   get { return this.timeStamp > 0 ? TimeStamp : (DateTime.TryParseExact(Date + ' ' + Time, "dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, out DateTime dt) ? dt : TimeStamp); }
  }
  [Category("Data")]
  [ReadOnly(false)]
  public string Author
  {
   get { return Utilities.Helper.TrimAnsiString(this.author); }
   set { Utilities.Helper.FixedSizeAnsiString(out this.author, 32, value, true); }
  }
  [Category("Data")]
  [ReadOnly(false)]
  public string Organization
  {
   get { return Utilities.Helper.TrimAnsiString(this.organization); }
   set { Utilities.Helper.FixedSizeAnsiString(out this.organization, 32, value, true); }
  }
  [Category("Data")]
  [ReadOnly(false)]
  public string Project
  {
   get { return Utilities.Helper.TrimAnsiString(this.project); }
   set { Utilities.Helper.FixedSizeAnsiString(out this.project, 32, value, true); }
  }
  [ReadOnly(false),Category("Data")]
  public string Subject
  {
   get { return Utilities.Helper.TrimAnsiString(this.subject); }
   set { Utilities.Helper.FixedSizeAnsiString(out this.subject, 32, value, true); }
  }
  [Browsable(false)]
  public string Date
  {
   // Colons become dots so the text matches the format parsed in RecordingTime.
   get { return Utilities.Helper.TrimAnsiString(this.deriviedDate).Replace(':', '.'); }
  }
  [Browsable(false)]
  public string Time
  {
   get { return Utilities.Helper.TrimAnsiString(this.deriviedTime); }
  }
  [Browsable(false)]
  public DateTime TimeStamp
  {
   // Dividing by 100 turns nanoseconds back into ticks, so anything finer than 100 ns is lost.
   get { return Utilities.Helper.ASAM_REF_TIME.AddTicks((long)(this.timeStamp / 100)); }
  }
  [Category("Data")]
  public short UTCOffset
  {
   get { return this.utcOffset; }
  }
  [Category("Data"), DisplayName("Time quality")]
  public TimeQualityType TimeQuality
  {
   get { return this.timeQuality; }
  }
  [Category("Data")]
  public string TimerID
  {
   get { return Utilities.Helper.TrimAnsiString(this.timerID); }
  }
  [Category("Data")]
  public string Comment { get => comment; set => comment = value; }
  [Category("Data")]
  public string ProgramSpecificData { get => programSpecificData; set => programSpecificData = value; }
  [Browsable(false)]
  public List<IDGBLOCK> DGBlocks { get; }
  [Browsable(false)]
  public override string Name => !string.IsNullOrEmpty(Project) ? Project : base.Name;
  #endregion Properties 
  #region Methods (2) 
  public override long writeBlock(BinaryWriter bw, bool isLast = true)
  {
   // The header is written at fixed offset 64. Dependent blocks go right after the header's
   // BlockSize, so their positions become the links.
   bw.BaseStream.Position = 64 + BlockSize;
   // Links are reset so that an empty comment or program data writes a 0 link.
   this.commentLink = 0;
   this.programSpecificDataLink = 0;
   if (!string.IsNullOrEmpty(Comment))
   {
    this.commentLink = (uint)bw.BaseStream.Position;
    new TXBLOCK(Comment).writeBlock(bw);
   }
   if (!string.IsNullOrEmpty(ProgramSpecificData))
   {
    this.programSpecificDataLink = (uint)bw.BaseStream.Position;
    new TXBLOCK(ProgramSpecificData).writeBlock(bw);
   }
   // A 0 link marks an empty data group list. The last block gets isLast set to true.
   this.dgBlockLink = DGBlocks.Count > 0 ? (uint)bw.BaseStream.Position : UInt32.MinValue;
   for (int i = 0; i < DGBlocks.Count; i++)
   {
    ((IMDFBlock)DGBlocks[i]).writeBlock(bw, i == DGBlocks.Count - 1);
   }
   // Seeks back to write the header. The field order matches the order the reading constructor
   // uses.
   bw.BaseStream.Position = 64;
   base.writeBlock(bw);
   bw.Write(this.dgBlockLink);
   bw.Write(this.commentLink);
   bw.Write(this.programSpecificDataLink);
   bw.Write((ushort)DGBlocks.Count);
   bw.Write(this.deriviedDate);
   bw.Write(this.deriviedTime);
   bw.Write(this.author);
   bw.Write(this.organization);
   bw.Write(this.project);
   bw.Write(this.subject);
   // The same BlockSize checks as in reading decide which trailing fields are written.
   if ((bw.BaseStream.Position - 64) < BlockSize)
    bw.Write(this.timeStamp);
   if ((bw.BaseStream.Position - 64) < BlockSize)
    bw.Write(UTCOffset);
   if ((bw.BaseStream.Position - 64) < BlockSize)
    bw.Write((ushort)TimeQuality);
   if ((bw.BaseStream.Position - 64) < BlockSize)
    bw.Write(this.timerID);
   // Returns the header's own offset, not the end of the written data.
   return 64;
  }
  void IDisposable.Dispose()
  {
   // Each data group block is disposed; the header holds nothing else to release.
   foreach (IDGBLOCK dg in DGBlocks)
    dg.Dispose();
  }
  #endregion Methods 
 }
}
