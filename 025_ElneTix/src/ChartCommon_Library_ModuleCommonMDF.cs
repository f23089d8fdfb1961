/*
 * Parses channel-group, channel, conversion and extension blocks of an MDF 3.x file from a
 * BinaryReader and turns record bytes into converted channel values. CGBLOCK3.Read follows the
 * group's linked chain of CN blocks, and each CNBLOCK3.Read pulls in its CC and CE blocks by
 * offset and works out where its bits sit in a record. After that, ReadChannelValuesRecord is
 * called once per record: it hands the record bytes to each channel's ReadValue, which extracts
 * the field, applies the CC formula and stores the result in DataArray. The block reads here share
 * the reader's position, which each restores on success, and one ref MDFReadError that every step
 * sets and tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using static ElneTix.MDFReader34;

using CalneZa;

namespace ElneTix
{
    #region CC-Block(3)
    /// <summary>
    /// Holds one conversion block: the physical value range, the unit, the formula type and up to
    /// seven parameters. CNBLOCK3.ReadValue passes every decoded raw number through
    /// ConvertFromRawToDouble.
    /// </summary>
    public class CCBLOCK3 { // conversion formula block for primary and secondary channels
        // Physical value range
        private bool valid;
        private double minp;
        private double maxp;
        // conversion formula 
        private string puh;
        /// <summary>
        /// Formula type. It selects both how many parameters Read takes and which branch
        /// ConvertFromRawToDouble uses; 65535 means pass-through, and Read rewrites an unknown type
        /// to 0.
        /// </summary>
        private ushort uft;
        private ushort cycount;
        /// <summary>
        /// The polynomial and rational types use p1 to p6, and the exponential and logarithmic
        /// types use p1 to p7; parameters a type does not read keep their constructor values.
        /// </summary>
        private double p1, p2, p3, p4, p5, p6, p7;    // conversion arguments

        public string PhysicalUnit{
            get{ return puh; }
        }
        public double MaximumPhysicalSignalValue{
            get{ return maxp; }
        }
        public double MinimumPhysicalSignalValue{
            get{ return minp; }
        }
        // The maximum and minimum physical signal values can be unknown or not well defined. In this case, PhysicalValueRangeValid is false.
        public bool PhysicalValueRangeValid{
            get{ return valid; }
        }

        public CCBLOCK3(){
            valid = false;
            minp = 0;
            maxp = 0;
            puh = "";
            uft = 0;
            cycount = 0;
            // With uft 0, p1 0 and p2 1, a channel that has no conversion link converts x to
            // x*1+0, so its raw values come through unchanged.
            p1 = 0; p2 = 1; p3 = 0; p4 = 0;
            p5 = 0; p6 = 0; p7 = 0;
        }
        /// <summary>
        /// Seeks to pointer, parses the block and, on success, puts the stream back where it was,
        /// so a caller in the middle of its own block can keep reading. Returns true only when
        /// error is still ok, so an error set by an earlier call also makes it return false.
        /// </summary>
        public bool Read(BinaryReader br, VersionType version, int codePageNumber, long pointer, ref MDFReadError error){
            try{
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                // Block id and length are only consumed to move past the header.
                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bytelength = br.ReadUInt16();
                valid = (br.ReadUInt16() == 1);
                minp = br.ReadDouble();
                maxp = br.ReadDouble();
                puh = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(20)).clean0();
                uft = br.ReadUInt16();
                cycount = br.ReadUInt16();
                // The number of doubles read depends on the type: 2 for linear, 6 for polynomial
                // and rational, 7 for exponential and logarithmic, and none for 65535.
                switch (uft){
                    case 0: // linear formula --> offset and factor
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble(); 
                        break;
                    case 6: // polynomial formula
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble(); 
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        break;
                    case 7: // exponential formula
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble(); 
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        p7 = br.ReadDouble();
                        break;
                    case 8: // logarithmic formula
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble(); 
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        p7 = br.ReadDouble();
                        break;
                    case 9: // rational formula
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble(); 
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        break;
                    case 65535: // no conversion (1:1)
                        break;
                    // An unknown type becomes linear with factor 0 and offset 0, so every value
                    // converted through it comes out as 0.
                    default: // unsupported formula
                        uft = 0;
                        p1 = 0.0; p2 = 0.0;
                        break;
                }
                // Restoring the position lets CNBLOCK3.Read follow the CC link and then continue
                // with its own next field.
                br.BaseStream.Position = startposition;
            } catch(Exception e) {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReadError.generalReadError;
            }
            return error == MDFReadError.ok;
        }

        /// <summary>
        /// Scale raw values into physical values
        /// </summary>
        /// <param name="myinputvalue"></param>
        /// <returns></returns>
        public double ConvertFromRawToDouble(double myinputvalue)
        {
            // Applies the formula chosen by uft to one raw value. Divisions by zero, or logs of
            // non-positive numbers, follow double arithmetic and give infinity or NaN rather than
            // throwing.
            double resultvalue = 0;

            switch (uft)
            {
                case 0: // LinearConversion --> resultvalue = p2 (factor) * value + p1 (offset)
                    // Example: raw 100 with factor p2 = 0.5 and offset p1 = -10 gives 100*0.5 - 10
                    // = 40.
                    resultvalue = myinputvalue * p2 + p1;
                    break;

                case 6: // Polynomial conversion
                    // Example: p1 = 0, p2 = 10, p3 = 1, p4 = p5 = p6 = 0 and raw 5 give (10 - 0) /
                    // (1*5 - 0) = 2.
                    resultvalue = (p2 - p4 * (myinputvalue - p5 - p6)) / (p3 * (myinputvalue - p5 - p6) - p1);
                    break;

                case 7: // Exponential conversion
                    // Computes with Math.Log. A zero p4 selects the first form, otherwise a zero
                    // p1 selects the second, and when both are nonzero the result is 0.
                    if (p4 == 0)
                    {
                        resultvalue = Math.Log((((myinputvalue - p7) * p6) - p3) / p1) / p2;
                    }
                    else if (p1 == 0)
                    {
                        resultvalue = Math.Log(((p3 / (myinputvalue - p7)) - p6) / p4) / p5;
                    }
                    else
                        resultvalue = 0; // invalid!
                    break;

                case 8: // logarithmic conversion
                    // Mirrors the exponential case with Math.Exp in place of Math.Log, using the
                    // same p4 and then p1 test.
                    if (p4 == 0)
                    {
                        resultvalue = Math.Exp((((myinputvalue - p7) * p6) - p3) / p1) / p2;
                    }
                    else if (p1 == 0)
                    {
                        resultvalue = Math.Exp(((p3 / (myinputvalue - p7)) - p6) / p4) / p5;
                    }
                    else
                        resultvalue = 0; // invalid!
                    break;

                case 9: // rational conversion
                    // Example: p2 = 2, p3 = 1, p6 = 1 and all other parameters 0, with raw 3, give
                    // (2*3 + 1) / 1 = 7.
                    resultvalue = (p1 * myinputvalue * myinputvalue + p2 * myinputvalue + p3) / (p4 * myinputvalue * myinputvalue + p5 * myinputvalue + p6);
                    break;

                case 65535: // One to one conversion
                    return myinputvalue;
                default:
                    resultvalue = 0;
                    break;
            }
            return resultvalue;
        }
    }
    #endregion

    /// <summary>
    /// Holds an extension block that is either ECU data (type 0x02) or CAN message data (type
    /// 0x13). The fields of the other kind keep their empty defaults.
    /// </summary>
    public class CEBLOCK3 { // Extended data block
        private ushort xtype;
        //  ECU extension:
        private ushort nom; // number of modules
        private uint addr;
        private string mdesc;
        private string eid;
        //  CAN Bus extension:
        private uint msgid;
        private uint channelidx;
        private string msgname;
        private string sendername;

        public CEBLOCK3(){
            xtype = 0;
            nom = 0;
            addr = 0;
            mdesc = "";
            eid = "";
            msgid = 0;
            channelidx = 0;
            msgname = "";
            sendername = "";
        }
        public ushort ExtensionType{
            get{ return xtype; }
        }
        public ushort NumberOfModule{
            get{ return nom; }
        }
        public uint Address{
            get{ return addr; }
        }
        public string Description{
            get{ return mdesc; }
        }
        public string IdentificationOfECU{
            get{ return eid; }
        }
        public uint IdentifierOfCANMessage{
            get{ return msgid; }
        }
        public uint IndexOfCANChannel{
            get{ return channelidx; }
        }
        public string NameOfMessage{
            get{ return msgname; }
        }
        public string NameOfSender{
            get{ return sendername; }
        }
        /// <summary>
        /// Same seek, parse and restore pattern and the same ok-based result as CCBLOCK3.Read. For
        /// an extension type other than 0x02 or 0x13, only the type word is read.
        /// </summary>
        public bool Read(BinaryReader br, VersionType version, int codePageNumber, long pointer, ref MDFReadError error){
            try{
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bytelength = br.ReadUInt16();
                xtype = br.ReadUInt16();
                // ECU data: module count, then a 4-byte address, then 80 bytes of description and
                // 32 bytes of ECU id, both decoded with the file code page.
                if (xtype == 0x02){
                        nom = br.ReadUInt16();
                        addr = br.ReadUInt32();
                        mdesc = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(80)).clean0();
                        eid = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).clean0();
                } else if (xtype == 0x13){
                        // CAN data: message id and channel index, then two 36-byte names, one for
                        // the message and one for the sender.
                        msgid = br.ReadUInt32();
                        channelidx = br.ReadUInt32();
                        msgname = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(36)).clean0();
                        sendername = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(36)).clean0();
                }

                br.BaseStream.Position = startposition;
            } catch(Exception e) {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReadError.generalReadError;
            }
            return error == MDFReadError.ok;
        }
    }
    #region CG-Block(3)
    /// <summary>
    /// Holds one channel group: its header, the channels found by following the CN link chain, and
    /// the index of the master channel. After Read, it takes records one at a time through
    /// ReadChannelValuesRecord.
    /// </summary>
    public class CGBLOCK3 { // channel group block
        private uint cgpntr;
        private string comment;
        private ushort record_id;
        private ushort chcount;
        private ushort reclength;
        private uint recordcount;
        private List<CNBLOCK3> cnblocks;
        /// <summary>
        /// Stays -1 when no channel has type 1; when several channels do, the last one in the chain
        /// wins.
        /// </summary>
        private int xaxischannelindex;       // Index for the channel used for the x Axis

        /// <summary>
        /// Slot in every channel's DataArray that the next ReadChannelValuesRecord call writes. It
        /// only ever grows.
        /// </summary>
        private int recordCounter;    // count records read

        public CGBLOCK3(){
            cgpntr = 0;
            comment = "";
            record_id = 0;
            chcount = 0;
            reclength = 0;
            recordcount = 0;
            cnblocks = new List<CNBLOCK3>();
            xaxischannelindex = -1;
            recordCounter = 0;
        }
        public uint LinkToNextChannelGroup{
            get{ return cgpntr; }
        }
        public ushort RecordID{
            get{ return record_id; }
        }
        public ushort NumberOfChannels{
            get{ return chcount; }
        }
        public ushort SizeOfDataRecordWithoutRecordID{
            get{ return reclength; }
        }
        public uint NumberOfRecords{
            get{ return recordcount; }
        }
        public string Comment{
            get{ return comment; }
        }
        public List<CNBLOCK3> ChannelList{
            get{ return cnblocks; }
        }
        public int XAxisChannelIndex{
            get{ return xaxischannelindex; }
        }
        /// <summary>
        /// Reads the group header at pointer, then builds one CNBLOCK3 per link in the channel
        /// chain, each sized for NumberOfRecords values. Returns true only when error is still ok
        /// after all of it.
        /// </summary>
        public bool Read(BinaryReader br, VersionType version, int codePageNumber, ushort defaultByteOrder, long pointer, ref MDFReadError error){
            try{
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bytelength = br.ReadUInt16();
                cgpntr = br.ReadUInt32();   // LINK Pointer to the next channel group block
                uint cnptr = br.ReadUInt32();   // LINK Pointer to the first channel block
                uint txpntr = br.ReadUInt32();  // LINK Pointer to the channel group comment (TX block)
                // The comment is read from a TX block at its own offset. The header reads that
                // follow rely on TXBLOCK3.Read leaving the stream position where it found it.
                if (txpntr > 0){
                    TXBLOCK3 tx = new TXBLOCK3();
                    if (tx.Read(br, txpntr, codePageNumber, ref error)){
                        comment = tx.Text;
                    }

                }
                record_id = br.ReadUInt16();  // RecordID of data records
                chcount = br.ReadUInt16();    // number of channels
                reclength = br.ReadUInt16();	 // size of data record without record id byte
                recordcount = br.ReadUInt32(); // number of records in this channel group
                // Rejects counts the file cannot hold, treating reclength 0 as 1 byte per record.
                // With reclength 0, 1000 records need 1000 bytes of file; with reclength 8,
                // 1,000,000 records need 8,000,000 bytes. The int.MaxValue limit keeps the later
                // cast to int for array sizes non-negative.
                if (recordcount > int.MaxValue || (ulong)recordcount * Math.Max(reclength, (ushort)1) > (ulong)br.BaseStream.Length){
                    // The catch below turns this into generalReadError.
                    throw new InvalidDataException("Number of records exceeds the size of the file.");
                }

                if (version.ToNumber() >= 300){ // MDF 3.00 and higher
                    //read SR
                    if (bytelength > br.BaseStream.Position - pointer){  // bytecount is not over
                        UInt32 srpntr = br.ReadUInt32(); // LINK
                    }
                }

                // Walks the singly linked channel list until it reaches a zero link.
                // channelsequenznumber is the position in cnblocks, and XAxisChannelIndex refers
                // to that position.
                uint cnpntr = cnptr;
                int channelsequenznumber = 0;
                while (cnpntr > 0){
                    CNBLOCK3 cn = new CNBLOCK3((int)recordcount);
                    // A failed channel stops the walk. Channels already added stay in the list,
                    // and error keeps the failure, so Read returns false.
                    if (!cn.Read(br, version, codePageNumber, defaultByteOrder, cnpntr, ref error)){
                        break;
                    }
                    if (cn.ChannelType == 1){  // 1 = master
                        xaxischannelindex = channelsequenznumber;
                    }
                    cnblocks.Add(cn);
                    cnpntr = cn.LinkToNextChannelBlock;
                    channelsequenznumber++;
                }

                br.BaseStream.Position = startposition;
            } catch(Exception e) {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReadError.generalReadError;
            }
            return error == MDFReadError.ok;
        }

        /// <summary>
        /// Consumes one record of reclength bytes from the current position. The caller must place
        /// the reader at the record data, past any record id, and call this once per record, at
        /// most NumberOfRecords times. recordCounter indexes arrays of that size, and this method
        /// catches nothing.
        /// </summary>
        public void ReadChannelValuesRecord(System.IO.BinaryReader br, ushort defaultByteOrder, ulong StartTimeInNanoSeconds, ref MDFReadError error) {

            byte[] recordbuffer = new byte[SizeOfDataRecordWithoutRecordID];
            // If the stream ends early, ReadBytes returns fewer bytes, and channels whose bytes
            // lie beyond the end report dataReading through ReadValue.
            recordbuffer = br.ReadBytes((int)SizeOfDataRecordWithoutRecordID);

            for (int channelsequenznumber = 0; channelsequenznumber < ChannelList.Count; channelsequenznumber++) {
                CNBLOCK3 cn = ChannelList[channelsequenznumber];
                // for master channel without value, calculate timestamp from index reference
                if (cn.ChannelType == 1) {    // 1 = master
                    // A master channel with no stored bits gets synthetic times: 0 for the first
                    // record, then the previous time plus SamplingRate, so a rate of 0.01 gives 0,
                    // 0.01, 0.02. A rate of 0 or less sends the channel to ReadValue instead.
                    if (cn.NumberOfBits == 0 && cn.SamplingRate > 0) {
                        if (recordCounter == 0) {
                            cn.DataArray[recordCounter] = 0;
                        } else {
                            cn.DataArray[recordCounter] = cn.DataArray[recordCounter - 1] + cn.SamplingRate;
                        }
                    } else {    // read calculated timestamps
                        cn.DataArray[recordCounter] = cn.ReadValue(recordbuffer, ref error);
                        if (error != MDFReadError.ok) {
                            // A failing channel ends the loop and leaves the later channels of
                            // this record at 0. recordCounter still advances, so the next record
                            // goes to the next slot.
                            break;
                        }
                    }
                } else {
                    cn.DataArray[recordCounter] = cn.ReadValue(recordbuffer, ref error);
                    if (error != MDFReadError.ok) {
                        break;
                    }
                }
            }
            recordCounter++;
        }
    }
    #endregion

    #region CN-Block(3)
    /// <summary>
    /// One channel: where its bits sit in a record, how to decode them and which conversion to
    /// apply, plus the DataArray that collects one converted value per record.
    /// </summary>
    public class CNBLOCK3 {  // channel block

        private uint cpntr;					    // link to next channel block
        private string comment;				    // Comment in CN block
        private ushort chtype;					// channel type
        private string sname;				    // short signal name Comment
        private string lname;					// long signal name  (version >= MDF2.12)
        private string displayname;				// display signal name (version >= MDF3.0)
        private string sdesc;					// signal description
        private ushort bitsoffset;				// Bit Offset 0-7
        private ushort bitcount;				// Bit Count
        private ushort datatype;				// 0	unsigned 
                                                // 1	signed
                                                // 2	float
                                                // 3	Double
                                                // 9	Unsigned (Motorola)
                                                // 10	Signed (Motorola)
                                                // 11	float (Motorola)
                                                // 12	Double (Motorola)
                                                // 13	Unsigned (Intel)
                                                // 14	Signed (Intel)
                                                // 15	float (Intel)
                                                // 16	Double (Intel)

        private bool hasnegativevalues;         // Datatype is signed integer 

        private byte endianness;				// 0 = little endian, 1 = big endian

        /// <summary>
        /// Byte and bit placement, computed at the end of Read from the byte order, the additional
        /// byte offset, the bit offset and the bit count. ReadValue uses it for every record.
        /// </summary>
        private signalbitmap bitmap;
        private ushort valutype;				// 0: Range unknown
        private double min;
        private double max;
        private double samplingrate;
        private ushort addbyteoffset;			// additional byte offset

        private CCBLOCK3 cc;
        private CEBLOCK3 ce;
        /// <summary>
        /// One value per record, sized by the constructor; CGBLOCK3 writes into it by record index.
        /// </summary>
        private double[] dataarray;
        private int numberOfRecords;


        /// <summary>
        /// Array.Resize on the still-null field creates a zero-filled array of the requested
        /// length; a negative count would throw.
        /// </summary>
        public CNBLOCK3(int IN_numberOfRecords) {
            numberOfRecords = IN_numberOfRecords;
            Array.Resize<double>(ref dataarray, numberOfRecords);

            cpntr = 0;
            comment = "";
            chtype = 0;
            sname = "";
            lname = "";
            displayname = "";
            bitsoffset = 0;
            bitcount = 0;
            datatype = 0;
            valutype = 0;
            min = 0.0;
            max = 0.0;
            addbyteoffset = 0;
			samplingrate = 0.0;
            cc = new CCBLOCK3();
            ce = new CEBLOCK3();
            hasnegativevalues = false;
            endianness = 0;
        }
        public uint LinkToNextChannelBlock{
            get{ return cpntr; }
        }
        public ushort ChannelType{
            get{ return chtype; }
        }
        public string ShortSignalName{
            get{ return sname; }
        }
        public string LongSignalName{
            get{ return lname; }
        }
        public string DisplayName{
            get{ return displayname; }
        }
        public string SignalDescription{
            get{ return sdesc; }
        }
        public ushort StartOffsetInBits{
            get{ return bitsoffset; }
        }
        public ushort NumberOfBits{
            get{ return bitcount; }
        }
        public ushort SignalDataType{
            get{ return datatype; }
        }
        public ushort ValueRangeValidFlag{
            get{ return valutype; }
        }
        public double MinimumSignalValue{
            get{ return min; }
        }
        public double MaximumSignalValue{
            get{ return max; }
        }
        public double SamplingRate{
            get{ return samplingrate; }
        }
        public ushort AdditionalByteOffset{
            get{ return addbyteoffset; }
        }
        public string Comment {
            get { return comment; }
        }
        public CEBLOCK3 Extension{
            get{ return ce; }
        }
        public double[] DataArray {
            get { return dataarray; }
            set { dataarray = value; }
        }
        public CCBLOCK3 ConversionFormula {
            get { return cc; }
        }

        /// <summary>
        /// Reads the channel block at pointer, following its conversion, extension and comment
        /// links on the way, and restores the stream position on success. The conversion and
        /// extension reads report only through the shared error, so a failure there makes this
        /// method return false even though parsing goes on.
        /// </summary>
        public bool Read(BinaryReader br, VersionType version, int codePageNumber, ushort defaultByteOrder, long pointer, ref MDFReadError error){
            try{
                long startposition = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string id = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                ushort bytelength = br.ReadUInt16();
                cpntr = br.ReadUInt32();		// LINK
                uint ccpntr = br.ReadUInt32();	// LINK
                if (ccpntr > 0){
                    // cc.Read restores the position on success, so reading continues with the next
                    // link of this block.
                    cc.Read(br, version, codePageNumber, ccpntr, ref error);
                }
                uint cepntr = br.ReadUInt32();	// LINK
                if (cepntr > 0){
                    ce.Read(br, version, codePageNumber, cepntr, ref error);
                }
                // This link is consumed and not followed.
                br.ReadUInt32();	// LINK
                uint txpntr = br.ReadUInt32();	// LINK
                if (txpntr > 0){
                    TXBLOCK3 tx = new TXBLOCK3();
                    if (tx.Read(br, txpntr, codePageNumber, ref error)){
                        comment = tx.Text;
                    }
                }
                chtype = br.ReadUInt16();
                // The short name takes 32 fixed bytes and the description 128 bytes, both decoded
                // with the file's code page.
                sname = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).clean0();
                // The long name defaults to the short name. It is replaced only if a long name
                // link is present and readable.
                lname = sname;
                sdesc = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(128)).clean0();
                bitsoffset = br.ReadUInt16();		// lower 0 - 7 bits
                bitcount = br.ReadUInt16();			// lower 0 - 7 bits
                datatype = br.ReadUInt16();
                // Only the three signed integer types set hasnegativevalues, which selects the
                // sign-extending path in ReadValue.
                switch (datatype){
                    case 0x01:	// 0x0001	signed int	-
                    case 0x0A:	// 0x000A	signed int	MSB first
                    case 0x0E:	// 0x000E	signed int	LSB first
                        hasnegativevalues = true;
                        break;
                }
                
                // The file's default byte order applies first. Types 9 to 12 then force big endian
                // and types 13 to 16 force little endian, so type 0x0E in a big-endian file is
                // still read little endian.
                if(defaultByteOrder == 0) /* 0 = little endian */ 
                    endianness = 0;
                else
                    endianness = 1;      /* 1 = big endian */
                switch (datatype){
                    case 0x09:
                    case 0x0A:
                    case 0x0B:
                    case 0x0C:
                        endianness = 1;  /* 1 = big endian */
                        break;
                    case 0x0D:
                    case 0x0E:
                    case 0x0F:
                    case 0x10:
                        endianness = 0;  /* 0 = little endian */
                        break;
                }

                valutype = br.ReadUInt16();
                min = br.ReadDouble();
                max = br.ReadDouble();
                samplingrate = br.ReadDouble();

                // The fixed part ends 218 bytes into the block, so a larger bytelength means the
                // optional long name link follows. With bytelength 218, the test 218 > 218 fails
                // and the long name stays the short name.
                if (version.ToNumber() >= 212){ // Version 2.12 and higher
                    // LongSignalName LINK (name in displayed characters)
                    if (bytelength > br.BaseStream.Position - pointer){  // bytecount is not over
                        UInt32 lnpntr = br.ReadUInt32();
                        if (lnpntr > 0){
                            TXBLOCK3 ln = new TXBLOCK3();
                            if (ln.Read(br, lnpntr, codePageNumber, ref error)){
                                lname = ln.Text;
                            }
                        } else {
                            lname = sname;
                        }
                    } else {
                        lname = sname;
                    }
                }

                // Each later optional field is read only if bytelength still reaches past the
                // current offset: 222 for the display name link, then 226 for the additional byte
                // offset.
                if (version.ToNumber() >= 300){ // Version 3.00 and higher
                    // DisplayName LINK (name in displayed characters)
                    if (bytelength > br.BaseStream.Position - pointer){
                        uint dnpntr = br.ReadUInt32();
                        if (dnpntr > 0){
                            TXBLOCK3 dn = new TXBLOCK3();
                            if (dn.Read(br, dnpntr, codePageNumber, ref error)){
                                displayname = dn.Text;
                            }
                        }
                    }
                }

                if (version.ToNumber() >= 300){ // Version 3.00 and higher
                    // add byte offset buffer (number of bytes between the actual byte and where the data should have taken place without the byte offset
                    if (bytelength > br.BaseStream.Position - pointer){
                        addbyteoffset = br.ReadUInt16();
                    }
                }

                // The start bit counts from the start of the record: additional byte offset 2 and
                // bit offset 3 give 2*8 + 3 = 19.
                bitmap = CNBLOCK3.GetBitFieldProperties(endianness, (addbyteoffset * 8 + bitsoffset), bitcount);

				br.BaseStream.Position = startposition;
            } catch(Exception e) {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReadError.generalReadError;
            }
            return error == MDFReadError.ok;
        }

        /// <summary>
        /// Decodes this channel's value from one record buffer. It cuts out the channel's bytes,
        /// reverses them if big endian, reads them as a float, a double or a bit field by data
        /// type, then applies the conversion block. Any exception sets error to dataReading and
        /// returns 0; unknown data types also give 0, without an error.
        /// </summary>
        public double ReadValue(byte[] recordBuffer, ref MDFReadError error) {

            double value = 0;
            try {
                byte[] intelizedbuffer = IsolateBytesAndIntelizeOrderBytesToUnsignedNumber(endianness, recordBuffer, bitmap.startbyte, bitmap.bytelength);
                #region datatypes signed floating values
                switch (datatype) {
                    case 2: // signedfloat
                    case 11: // type 0x0B
                    case 15: // type 0x0F

                        if (bitmap.bytelength == 4) {
                            value = BitConverter.ToSingle(intelizedbuffer, 0);
                        } else {    // bytelength can only be 4 or 8!!!!
                            value = BitConverter.ToDouble(intelizedbuffer, 0);
                        }
                        value = cc.ConvertFromRawToDouble(value);

                        break;
                    case 3: // doublefloat
                    case 12: // type 0x0C
                    case 16: // type 0x10

                        value = BitConverter.ToDouble(intelizedbuffer, 0);
                        value = cc.ConvertFromRawToDouble(value);

                        break;
                    #endregion
                    #region datatypes integer values
                    case 0:
                    case 1:
                    case 9:
                    case 10:
                    case 13:
                    case 14:
                        // The signed path sign-extends the extracted field to a long before
                        // conversion.
                        if (!hasnegativevalues) {
                            // Example: a 4-bit field holding 1110 gives 14 on this path and -2 on
                            // the signed path.
                            ulong integervalue = UnsignedBitExtracted(intelizedbuffer, NumberOfBits, bitmap.startbyte, bitmap.intelstartbit);
                            value = cc.ConvertFromRawToDouble(integervalue);
                        } else {
                            long integervalue = CNBLOCK3.SignedBitExtracted(intelizedbuffer, NumberOfBits, bitmap.startbyte, bitmap.intelstartbit);
                            value = cc.ConvertFromRawToDouble(integervalue);
                        }
                        break;
                    default:
                        value = 0;
                        break;
                        #endregion
                }
            } catch(Exception e) {
                CommonModuleAC.SuperDebugPrint(e.Message);
                error = MDFReadError.dataReading;
            }
            return value;
        }


        /// <summary>
        /// returns the number
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="bitcount"></param>
        /// <param name="startbyteposition"></param>
        /// <param name="startbitposition"></param>
        /// <returns></returns>
        public static ulong UnsignedBitExtracted(byte[] buffer, int bitcount, int startbyteposition, int startbitposition) {
            // Shortcut ohne bitoperation
            if (startbitposition % 8 == 0) {
                // Reads a field from the isolated bytes, whose index 0 is the field's first byte.
                // An aligned field of 8, 16, 32 or 64 bits is converted directly; every other
                // field is shifted and masked below.
                if (bitcount == 64)
                    return BitConverter.ToUInt64(buffer, 0);
                else if (bitcount == 32)
                    return BitConverter.ToUInt32(buffer, 0);
                else if (bitcount == 16)
                    return BitConverter.ToUInt16(buffer, 0);
                else if (bitcount == 8)
                    return buffer[0];
            }
            // mit bitoperation
            if (bitcount < 64) {
                // bitoffset is the bit position inside the first isolated byte, because startbyte
                // is startbit / 8. With startbit 19 and startbyte 2 it is 3, and wholebytes comes
                // out 0.
                int bitoffset = startbitposition - (startbyteposition * 8);
                int wholebytes = (int)Math.Truncate((double)(bitoffset / 8));
                // The buffer is widened to the next size BitConverter reads: 3 bytes are
                // zero-padded to 4, and 5 to 7 bytes to 8. The padding replaces only the local
                // reference, not the caller's array. Longer buffers, and unaligned fields of 64
                // bits or more, return 0.
                switch (buffer.Length) {
                    case 1:
                        // Example: byte 0x78 with offset 3 and 4 bits gives (0x78 >> 3) & 0xF =
                        // 15.
                        return BitExtracted(buffer[0], bitcount, (bitoffset - (wholebytes * 8)));
                    case 2:
                        return BitExtracted(BitConverter.ToUInt16(buffer, 0), bitcount, (bitoffset - (wholebytes * 8)));
                    case 3:
                        Array.Resize<byte>(ref buffer, 4);
                        return BitExtracted(BitConverter.ToUInt32(buffer, 0), bitcount, (bitoffset - (wholebytes * 8)));
                    case 4:
                        return BitExtracted(BitConverter.ToUInt32(buffer, 0), bitcount, (bitoffset - (wholebytes * 8)));
                    case 5:
                    case 6:
                    case 7:
                        Array.Resize<byte>(ref buffer, 8);
                        return BitExtracted(BitConverter.ToUInt64(buffer, 0), bitcount, (bitoffset - (wholebytes * 8)));
                    case 8:
                        return BitExtracted(BitConverter.ToUInt64(buffer, 0), bitcount, (bitoffset - (wholebytes * 8)));
                }
            }
            return 0;
        }


        /// <summary>
        /// Returns the signed integer
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="bitcount"></param>
        /// <param name="startbyteposition"></param>
        /// <param name="startbitposition"></param>
        /// <returns></returns>
        public static long SignedBitExtracted(byte[] buffer, int bitcount, int startbyteposition, int startbitposition) {

            // Aligned 16, 32 and 64 bit fields use the signed BitConverter reads, and an aligned
            // 8-bit field is reinterpreted as sbyte.
            if (startbitposition % 8 == 0) {
                if (bitcount == 64)
                    return BitConverter.ToInt64(buffer, 0);
                else if (bitcount == 32)
                    return BitConverter.ToInt32(buffer, 0);
                else if (bitcount == 16)
                    return BitConverter.ToInt16(buffer, 0);
                else if (bitcount == 8)
                    return Array.ConvertAll(buffer, b => (sbyte)b)[0];
            }
            // Sign extension: the unsigned field is shifted to the top of 64 bits and then shifted
            // back arithmetically. For a 4-bit 1110 the shift is 60, the field's top bit becomes
            // the sign, and the result is -2. Zero bits, or 64 unaligned bits, return 0.
            if (bitcount > 0 && bitcount < 64) {
                int shift = 64 - bitcount;
                return unchecked((long)(UnsignedBitExtracted(buffer, bitcount, startbyteposition, startbitposition) << shift)) >> shift;
            }
            return 0;
        }


        /// <summary>
        /// returns the number
        /// </summary>
        /// <param name="number"></param>
        /// <param name="bitCount"></param>
        /// <param name="startBitPosition"></param>
        /// <returns></returns>
        public static byte BitExtracted(byte number, int bitcount, int startbitposition) {
            // Shifts the field down to bit 0 and keeps bitcount bits: 3 bits at offset 2 of 0xFF
            // use mask 7 and give 7.
            return (byte)((byte)((1 << bitcount) - 1) & (byte)(number >> startbitposition));
        }
        /// <summary>
        /// returns the number
        /// </summary>
        /// <param name="number"></param>
        /// <param name="bitCount"></param>
        /// <param name="startBitPosition"></param>
        /// <returns></returns>
        public static ushort BitExtracted(ushort number, int bitcount, int startbitposition) {
            // Same shift and mask as the byte overload, on 16 bits.
            return (ushort)((ushort)((1 << bitcount) - 1) & (ushort)(number >> startbitposition));
        }
        /// <summary>
        /// returns the number
        /// </summary>
        /// <param name="number"></param>
        /// <param name="bitCount"></param>
        /// <param name="startBitPosition"></param>
        /// <returns></returns>
        public static uint BitExtracted(uint number, int bitcount, int startbitposition) {
            // Same shift and mask, on 32 bits.
            return (uint)((1 << bitcount) - 1) & (uint)(number >> startbitposition);
        }
        /// <summary>
        /// returns the number
        /// </summary>
        /// <param name="number"></param>
        /// <param name="bitCount"></param>
        /// <param name="startBitPosition"></param>
        /// <returns></returns>
        public static ulong BitExtracted(ulong number, int bitcount, int startbitposition) {
            // Uses 1UL so the mask is built in 64-bit arithmetic; UnsignedBitExtracted only calls
            // this with fewer than 64 bits.
            return (ulong)((1UL << bitcount) - 1) & (ulong)(number >> startbitposition);
        }

        /// <summary>
        /// Zyklus 1 von 3
        /// </summary>
        /// <param name="endianness">Byte Order</param>
        /// <param name="startbit"></param>
        /// <param name="bitlength"></param>
        /// <returns></returns>
        public static signalbitmap GetBitFieldProperties(byte endianness, int startbit, int bitlength) {

            // Builds the placement record for a field. Byte order 1 goes through CalcParamsIntel
            // and any other value through CalcParamsMotorola. Both keep the absolute start bit as
            // intelstartbit, so only startbyte and bytelength differ between them.
            signalbitmap signalbitmap;
            signalbitmap.endianness = endianness; //1 = big endian; 0 = little endian

            signalbitmap.startbit = startbit;
            signalbitmap.bitlength = bitlength;

            if (endianness == 1) {
                #region intel cycles

                Int32 startbyte = 0;
                Int32 bytelength = 0;
                Int32 revcalc = 0;

                CalcParamsIntel(startbit, bitlength, out startbyte, out bytelength, out revcalc);

                signalbitmap.intelstartbit = startbit;
                signalbitmap.startbyte = startbyte;
                signalbitmap.bytelength = bytelength;

                return signalbitmap;

                #endregion
            } else {
                #region motorola cycles

                Int32 startbyte = 0;
                Int32 bytelength = 0;

                CalcParamsMotorola(startbit, bitlength, out startbyte, out bytelength);

                signalbitmap.intelstartbit = startbit;
                signalbitmap.startbyte = startbyte;
                signalbitmap.bytelength = bytelength;

                return signalbitmap;

                #endregion
            }
        }
        /// <summary>
        /// Zyklus 2 von 3
        /// </summary>
        /// <param name="startbit"></param>
        /// <param name="bitlength"></param>
        /// <param name="startbyte"></param>
        /// <returns></returns>
        private static void CalcParamsIntel(int startbit, int bitlength, out Int32 startbyte, out Int32 bytelength, out Int32 IntelStartBitPosition) {
            // Counts how many bytes a big-endian field touches. The walk steps bit numbers
            // downward inside a byte and, on reaching a multiple of 8 before the last bit, jumps
            // 16 up to the top of the next byte. Example: start 3 with 8 bits steps 3, 2, 1, 0,
            // jumps to 16, then 15 down to 12, giving 2 bytes and a start position of 12 - 8 = 4.
            startbyte = startbit / 8;

            int myrevellationcounter = 1;
            int revertedindex = 0;
            int myrevelvalue = (startbit + 1);

            for (int i = startbit; i < startbit + bitlength; i++) {
                myrevelvalue--;
                revertedindex = myrevelvalue;

                // The (i + 1) test keeps a boundary reached on the last bit from adding a byte, so
                // start 7 with 8 bits ends at 0 and still gives 1 byte. Zero bits leave the count
                // at 1.
                if (myrevelvalue % 8 == 0 && i > startbit && (i + 1) < startbit + bitlength) {
                    myrevelvalue += 16;
                    myrevellationcounter++;
                }
            }
            bytelength = myrevellationcounter;
            IntelStartBitPosition = (UInt16)(revertedindex - ((myrevellationcounter - 1) * 8));
        }
        /// <summary>
        /// Zyklus 2 von 3
        /// </summary>
        /// <param name="startbit"></param>
        /// <param name="bitlength"></param>
        /// <param name="startbyte"></param>
        /// <returns></returns>
        private static void CalcParamsMotorola(int startbit, int bitlength, out Int32 startbyte, out Int32 bytelength) {

            // Counts bytes for a little-endian field by stepping bit numbers upward and adding a
            // byte at each multiple of 8 after the first bit. Examples: start 6 with 4 bits passes
            // 8 once and gives 2 bytes, start 0 with 16 bits gives 2, and start 19 with 4 bits
            // gives 1. Zero bits still give 1.
            startbyte = startbit / 8;

            int myrevelvalue = (startbit - 1);
            int myrevellationcounter = 1;

            for (int i = startbit; i < startbit + bitlength; i++) {
                myrevelvalue++;

                if (myrevelvalue % 8 == 0 && i > startbit) {
                    myrevelvalue -= 16;
                    myrevellationcounter++;
                }
            }
            bytelength = myrevellationcounter;
        }
        /// <summary>
        /// Zyklus 3 von 3
        /// </summary>
        /// <param name="endianness"></param>
        /// <param name="buffer"></param>
        /// <param name="startbyte"></param>
        /// <param name="bytelength"></param>
        /// <returns></returns>
        public static byte[] IsolateBytesAndIntelizeOrderBytesToUnsignedNumber(byte endianness, byte[] buffer, int startbyte, int bytelength) {
            // Copies bytelength bytes, starting at startbyte, out of the record. For byte order 1
            // they are reversed so the least significant byte comes first, the order BitConverter
            // reads on little-endian hosts. A range past the end of the record throws, and
            // ReadValue turns that into dataReading.
            byte[] retValue = new byte[bytelength];
            for (int i = startbyte; i < startbyte + bytelength; i++) {
                retValue[i - startbyte] = buffer[i];
            }
            if (endianness == 1) {
                Array.Reverse(retValue);
            }
            return retValue;
        }

        /// <summary>
        /// Placement of one field, filled by GetBitFieldProperties. startbit and intelstartbit hold
        /// the same absolute bit, startbyte is startbit / 8, and bytelength is the number of record
        /// bytes the field touches.
        /// </summary>
        public struct signalbitmap {
            public Byte endianness;            // 1 = big endian; 0 = little endian
            public int startbit;
            public int intelstartbit;

            public int bitlength;              // Size in bit

            public int startbyte;
            public int bytelength;
        }
    }
    #endregion

}
