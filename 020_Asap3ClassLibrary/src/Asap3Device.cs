/*
 * Reads and writes one device's measurement channels and calibration items by name over CAN,
 * through a SyneBex communication object. Single channel reads and writes go straight to the
 * device and convert between raw bytes and engineering values using the channel's gains, offsets,
 * size and sign. get_online_values batches every channel in the shared LoopReadingAsapChannels
 * list in three steps. InserisciUnAccesso queues one access per byte, the LetturaDatiConsistenti
 * routines fetch those bytes in one pass per device into a MemoryMap, and ReadBytesDaMemoria picks
 * each channel's bytes back out. Calibration items are read into and written from byte images held
 * in Calibration, using ramData or e4Data as ASAP3UsesELFAddress selects, and results are recorded
 * in shared lists by the UpdateOrCreate methods.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using TalvaLor; using DorroLio;

using CalneZa;
using EvneZa = CalneZa.EvneZa;


namespace Asap3ClassLibrary
{
    using static Asap3Shared;

    /// <summary>
    /// Holds one device's channel and calibration-item tables together with its communication
    /// object; basename is also the key into ECTCommunication.DevIDVAR, which supplies byte order,
    /// protocol version and CAN identifiers.
    /// </summary>
    public class Asap3Device
    {
        /// <summary>
        /// Five calibration slots, indexed by an item's CalibrationTypeIndex; the elements start as
        /// null, so a slot must be filled before any calibration method uses an item that points at
        /// it.
        /// </summary>
        public Asap3Calibration[] Calibration = new Asap3Calibration[5];
        /// <summary>
        /// Channels keyed by exact name; ReadChannelValue trims the name before lookup, while
        /// WriteChannelValue uses it as given.
        /// </summary>
        public Dictionary<string, Asap3Channel> channelsDictionary = new Dictionary<string, Asap3Channel>();
        /// <summary>
        /// Calibration items keyed by exact variable name, searched by GetCalibrationVariable.
        /// </summary>
        public Dictionary<string, Asap3CalibrationItem> calibrationItemsDictionary = new Dictionary<string, Asap3CalibrationItem>();
        /// <summary>
        /// Passed as the device name to every read and write call and used to index
        /// ECTCommunication.DevIDVAR, so it has to match a key there.
        /// </summary>
        public string basename;
        public string fullpath;
        public bool deviceIsEncrypted;

        /// <summary>
        /// reference to Communication Object
        /// </summary>
        private SyneBex ECTCommunication;
        public bool fullydefined;

        /// <summary>
        /// Stores path, name and communication object and starts with empty tables; the Calibration
        /// slots and fullydefined keep their default values.
        /// </summary>
        public Asap3Device(string _fullpath, string _basename, SyneBex _ECTCommObj)
        {
            fullpath = _fullpath;
            basename = _basename;
            deviceIsEncrypted = false;
            channelsDictionary = new Dictionary<string, Asap3Channel>();
            calibrationItemsDictionary = new Dictionary<string, Asap3CalibrationItem>();
            ECTCommunication = _ECTCommObj;
        }

        #region Channels Related Methods

        /// <summary>
        /// Reads one channel directly from the device and converts it to an engineering value. On
        /// success value and the three limit outputs are set and true is returned. An unknown name
        /// sets ErrorCode to EFI_ASAP3_VALUE_NOT_FOUND, and a short read sets it to
        /// EFI_ASAP3_DATA_NOT_AVAILABLE. ErrorCode is left as passed in when the read succeeds.
        /// </summary>
        public bool ReadChannelValue(
            short emulatorlunvalue,
            string channelname,
            ref float value,
            ref float minimumvalue,
            ref float maximumvalue,
            ref float minimumincrement,
            ref Asap3EFIErrorCode ErrorCode)
        {
            DateTime tempReadTime = DateTime.Now;
            bool success = false;

            Asap3Channel myAsap3Channel;
            bool FoundOne = false;

            // Trimming lets a name with surrounding spaces find its dictionary key and match the
            // trimmed names stored in the loop list.
            channelname = channelname.Trim();

            if (channelsDictionary.Keys.Contains(channelname))
            {
                myAsap3Channel = channelsDictionary[channelname];

                // Size plus one bytes, because the buffer is handled as one-based: the hex
                // conversion below takes it as one-based, and the calibration read copies its data
                // from index 1.
                byte[] CANRxBuffer = new byte[myAsap3Channel.Size + 1];

                // The read counts as good only when the returned count equals the channel size
                // exactly; any other count goes to the DATA_NOT_AVAILABLE branch.
                if (ECTCommunication.SCO_ReadCAN_ArrayBytes_Versioni(true, this.basename, myAsap3Channel.Address, ref CANRxBuffer, myAsap3Channel.Size) == myAsap3Channel.Size)
                {
                    tempReadTime = DateTime.Now;

                    // Float channels are decoded by GeneralReadFloatDataFromBuffer and then
                    // scaled. Integer channels are decoded as an unsigned integer and passed
                    // through ForcePositive and Bintoing_X together with the channel's size and
                    // sign.
                    if (myAsap3Channel.IsFloat == true)
                    {
                        bool somethingchanged = false;

                        double DoubleValue = 0;

                        // The result of this integer decode, which passes false for the byte
                        // order, is discarded; DoubleValue comes only from the float decode on the
                        // next line, which uses the device's LSBMSB flag.
                        ECTCommunication.GeneralReadDataFromBuffer(CANRxBuffer, myAsap3Channel.Size, false, ref somethingchanged);
                        DoubleValue = ECTCommunication.GeneralReadFloatDataFromBuffer(CANRxBuffer, myAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref somethingchanged);

                        string UnUtilizedString = StringModule.FromOneBasedByteArrayToHexString(myAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, CANRxBuffer);

                        // Both gain and offset pairs of the channel are applied to the decoded
                        // float to produce the engineering value returned to the caller.
                        value = EvneZa.IngOrigToScaledIng_X_Single((float)(DoubleValue), myAsap3Channel.Gain1, myAsap3Channel.Offset1, myAsap3Channel.Gain2, myAsap3Channel.Offset2);
                    }
                    else
                    {
                        bool somethingchanged = false;

                        UInt64 UI64Value = 0;

                        // The raw integer is assembled from Size bytes in the byte order given by
                        // DevIDVAR[basename].LSBMSB.
                        UI64Value = ECTCommunication.GeneralReadDataFromBuffer(CANRxBuffer, myAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref somethingchanged);

                        string UnUtilizedString = StringModule.FromOneBasedByteArrayToHexString(myAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, CANRxBuffer);

                        double UInt64Tondouble;

                        // ForcePositive receives the channel size and IsSigned flag, and its
                        // double result is cast back to ulong before Bintoing_X applies both gain
                        // and offset pairs with the same size and sign.
                        UInt64Tondouble = EvneZa.ForcePositive(UI64Value, myAsap3Channel.Size, myAsap3Channel.IsSigned);

                        value = (float)EvneZa.Bintoing_X((ulong)UInt64Tondouble, myAsap3Channel.Gain1, myAsap3Channel.Offset1, myAsap3Channel.Gain2, myAsap3Channel.Offset2, myAsap3Channel.Size, myAsap3Channel.IsSigned);
                    }

                    // The limits come from the channel definition, not from the device, and are
                    // written only on a successful read.
                    minimumvalue = myAsap3Channel.MinimunValue;
                    maximumvalue = myAsap3Channel.MaximunValue;
                    minimumincrement = myAsap3Channel.MinimumIncrement;
                    success = true;
                }
                else
                {
                    // On this path value and the limit outputs keep whatever the caller passed in.
                    ErrorCode = Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE;
                    tempReadTime = DateTime.Now;
                    success = false;
                }


                // This runs for every channel found in the dictionary. An entry with the same name
                // in the shared loop list is updated in place; otherwise a new entry is appended.
                FoundOne = false;

                for (int i = 0; i < LoopReadingAsapChannels.Count; i++)
                {
                    if (LoopReadingAsapChannels[i].channelname == channelname)
                    {
                        // The list holds structs, so the entry is copied out, changed and stored
                        // back; assigning a field through the list indexer would not compile.
                        AsapChannelType temp = LoopReadingAsapChannels[i];
                        temp.value = value;
                        temp.validValue = true;
                        temp.readWriteTime = tempReadTime;
                        LoopReadingAsapChannels[i] = temp;
                        FoundOne = true;
                        break;
                    }
                }

                if (FoundOne == false)
                {
                    AsapChannelType temp;
                    temp.channelname = channelname;
                    temp.value = value;
                    temp.readWriteTime = tempReadTime;
                    temp.validValue = true;
                    // emulatorLUN is set only when an entry is created; later updates keep the
                    // first LUN.
                    temp.emulatorLUN = emulatorlunvalue;
                    LoopReadingAsapChannels.Add(temp);
                }

            }
            else
            {
                // An unknown channel adds nothing to the loop list.
                ErrorCode = Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND;
            }

            return success;

        }

        /// <summary>
        /// method to write a value in a channel
        /// </summary>
        /// <param name="channelname">name of the channel</param>
        /// <param name="value">value to be sent</param>
        /// <returns>returns true if succesful, false otherwise</returns>
        public bool WriteChannelValue(
            short emulatorlunvalue,
            string channelname,
            float value,
            ref Asap3EFIErrorCode ErrorCode)
        {
            // Returns true once the write call has returned for a known channel; an unknown name
            // returns false with EFI_ASAP3_VALUE_NOT_FOUND.
            DateTime tempWriteTime = DateTime.Now;
            bool success = false;
            float max;
            float min;

            Asap3Channel myAsap3Channel;
            bool IsNeg;

            // Unlike ReadChannelValue, the name is not trimmed, so it must match the dictionary
            // key exactly.
            if (channelsDictionary.Keys.Contains(channelname))
            {
                myAsap3Channel = channelsDictionary[channelname];

                min = myAsap3Channel.MinimunValue;
                max = myAsap3Channel.MaximunValue;

                // Out-of-range values are clamped rather than rejected. With limits 0 and 100, 130
                // is sent as 100 and -5 as 0, and the return value does not show that clamping
                // happened.
                if (value < min)
                {
                    value = min;
                }

                if (value > max)
                {
                    value = max;
                }

                IsNeg = false;

                // Turns the clamped engineering value into the raw integer for the channel's
                // gains, offsets, size and sign.
                UInt64 BinValue = EvneZa.Ingtobin_X(
                    value,
                    myAsap3Channel.Gain1,
                    myAsap3Channel.Offset1,
                    myAsap3Channel.Gain2,
                    myAsap3Channel.Offset2,
                    myAsap3Channel.Size,
                    myAsap3Channel.IsSigned,
                    ref IsNeg);

                // Sends Size bytes at the channel address in the device's LSBMSB byte order.
                ECTCommunication.WriteCAN_numero_versioni(this.basename, myAsap3Channel.Address, BinValue, myAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB);
                success = true;


            }
            else
            {
                ErrorCode = Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND;
                success = false;
            }

            return success;
        }

        /// <summary>
        /// One queued byte access for the batched read. Accesso is the byte's full address and
        /// AccessoFine is set equal to it, so each access covers exactly one byte; DeviceName
        /// groups the accesses by device.
        /// </summary>
        public struct AccessoType
        {
            public string DeviceName;
            public UInt64 Accesso;
            public UInt64 AccessoFine;
        }


        /// <summary>
        /// Per-device bookkeeping for one batched read. BytesDaLeggere counts the queued bytes, and
        /// StartAddressIndex and EndAddressIndex mark the device's range in the one-based
        /// MemoryMap. AllMyChannelsAreWorking records whether the read for the device was carried
        /// out, and cpversion and the answer CAN identifiers go into the read request.
        /// </summary>
        public struct DevToReadFromType
        {
            public int StartAddressIndex;
            public int EndAddressIndex;
            public bool AllMyChannelsAreWorking;

            public int BytesDaLeggere;

            public byte cpversion;
            public int AppAnswerBaseCANId;
            public int AppAnswerMaskCANId;

        }

        /// <summary>
        /// One byte read back from the device, paired with its address.
        /// </summary>
        public struct MemoryMapType
        {
            public uint Address;
            public byte value;
        }


        /// <summary>
        /// Queues NBytes consecutive byte accesses starting at Fulladdress for Devicename. The
        /// device's entry is created on first use with its protocol version and application answer
        /// CAN id from DevIDVAR. AppAnswerMaskCANId is not assigned here, so entries created by
        /// this method carry 0.
        /// </summary>
        public static void InserisciUnAccesso(SyneBex ECTCommObj, string Devicename, UInt64 Fulladdress, int NBytes, ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref AccessoType[] AccessiS, ref uint AccessiTotali)
        {
            UInt64 AddrInt;
            UInt64 Inizio;
            UInt64 Fine;

            if (DevToReadFrom.ContainsKey(Devicename) == false)
            {
                // default gives zero indexes and counts and AllMyChannelsAreWorking false.
                DevToReadFromType TempStruct = default(DevToReadFromType);

                TempStruct.cpversion = (byte)ECTCommObj.DevIDVAR[Devicename].CpVersion;
                TempStruct.AppAnswerBaseCANId = (int)ECTCommObj.DevIDVAR[Devicename].AnswerBaseCANId_Application;

                DevToReadFrom.Add(Devicename, TempStruct);
            }


            // The array doubles when the new accesses would reach its length; it is doubled at
            // most once per call.
            if ((System.Convert.ToInt64(AccessiTotali) + NBytes) >= AccessiS.Length)
            {
                Array.Resize(ref AccessiS, AccessiS.Length * 2);
            }

            // Inizio continues from the bytes already queued for this device. A first call with
            // 0x1000 and 4 bytes gives Inizio 0 and Fine 3, fills AccessiS[0..3] with
            // 0x1000..0x1003, and raises AccessiTotali and BytesDaLeggere to 4. A second call with
            // 0x2000 and 2 bytes gives Inizio 4 and Fine 5 and fills AccessiS[4..5] with 0x2000
            // and 0x2001.
            Inizio = System.Convert.ToUInt64(DevToReadFrom[Devicename].BytesDaLeggere);
            Fine = Inizio + System.Convert.ToUInt64(NBytes) - 1;

            for (AddrInt = Inizio; AddrInt <= Fine; AddrInt++)
            {
                // AccessiTotali is raised before use, so after the increment it is the one-based
                // count, and count minus one is the zero-based slot of the new entry.
                AccessiTotali = AccessiTotali + 1;
                AccessiS[System.Convert.ToInt32(AccessiTotali) - 1].Accesso = System.Convert.ToUInt64(Fulladdress + (AddrInt - Inizio));
                AccessiS[System.Convert.ToInt32(AccessiTotali) - 1].AccessoFine = AccessiS[System.Convert.ToInt32(AccessiTotali) - 1].Accesso;

                AccessiS[System.Convert.ToInt32(AccessiTotali) - 1].DeviceName = Devicename;

            }

            // The dictionary holds struct values, so the entry is copied out, updated and stored
            // back.
            DevToReadFromType TempS = DevToReadFrom[Devicename];
            TempS.BytesDaLeggere = System.Convert.ToInt32(DevToReadFrom[Devicename].BytesDaLeggere + NBytes);
            DevToReadFrom[Devicename] = TempS;
        }

        /// <summary>
        /// reads all analysys variables and then stores the values in the read channels list
        /// </summary>
        public void get_online_values(bool SendDebugMessages)
        {
            bool ABool = false;

            // AccessiS starts with room for 2000 byte accesses and grows inside
            // InserisciUnAccesso.
            uint AccessiTotali = 0;
            AccessoType[] AccessiS = new AccessoType[2000];

            Dictionary<string, DevToReadFromType> DevToReadFrom = new Dictionary<string, DevToReadFromType>();

            // MemoryMap starts empty and is sized by the batched read only when something is read.
            MemoryMapType[] MemoryMap = new MemoryMapType[0];

            DateTime tempReadTime;

            // One buffer is reused for every channel; ReadFromMemoryBuffer resizes it to each
            // channel's size plus one.
            byte[] CANRxBuffer = new byte[0];

            // Loop UN:
            for (int Count = 0; Count < LoopReadingAsapChannels.Count; Count++)
            {
                // First pass: every loop-list channel known to this device has its bytes queued,
                // all under this.basename. Channels not in the dictionary are marked invalid and
                // left out of the read.
                if (channelsDictionary.Keys.Contains(LoopReadingAsapChannels[Count].channelname))
                {
                    var TempAsap3Channel = this.channelsDictionary[LoopReadingAsapChannels[Count].channelname];

                    InserisciUnAccesso(ECTCommunication, this.basename, TempAsap3Channel.Address, TempAsap3Channel.Size, ref DevToReadFrom, ref AccessiS, ref AccessiTotali);

                    // Set valid for now; the second pass sets the final flag once the bytes have
                    // been decoded.
                    AsapChannelType myVar = LoopReadingAsapChannels[Count];
                    myVar.validValue = true;
                    LoopReadingAsapChannels[Count] = myVar;
                }
                else
                {
                    if (SendDebugMessages == true)
                    {
                        // Debug messages are sent only when the caller asks for them.
                        MessageModule.SendDebugMessage(EFIMessageDebugType.ASAP3, "A " + LoopReadingAsapChannels[Count].channelname + " does not exist in the dictionary (" + this.channelsDictionary.Keys.Count + ")");
                    }
                    AsapChannelType myVar = LoopReadingAsapChannels[Count];
                    myVar.validValue = false;
                    LoopReadingAsapChannels[Count] = myVar;
                }

            }


            // One batched read for all queued bytes. It fills MemoryMap and sets each device's
            // MemoryMap range and AllMyChannelsAreWorking flag, which ReadBytesDaMemoria then
            // checks.
            LetturaDatiConsistentiFinestreAttiveWithMaskCan_ASAP3(ECTCommunication, AccessiS, AccessiTotali, ref DevToReadFrom, ref MemoryMap);

            // One timestamp, taken after the batched read, is shared by every channel updated in
            // this call.
            tempReadTime = DateTime.Now;

            // Loop DUE:
            for (int Count = 0; Count < LoopReadingAsapChannels.Count; Count++)
            {
                // Second pass: each known channel is decoded from MemoryMap with the same
                // conversions ReadChannelValue uses. If its bytes cannot be obtained, the entry's
                // value becomes 0 and it is marked invalid.
                if (channelsDictionary.Keys.Contains(LoopReadingAsapChannels[Count].channelname))
                {
                    var TempAsap3Channel = this.channelsDictionary[LoopReadingAsapChannels[Count].channelname];

                    if (ReadBytesDaMemoria(ref DevToReadFrom, ref MemoryMap, this.basename, TempAsap3Channel.Address, TempAsap3Channel.Size, ref CANRxBuffer, SendDebugMessages) == true)
                    {
                        if (TempAsap3Channel.IsFloat == true)
                        {
                            bool somethingchanged = false;
                            double DoubleValue = 0;

                            // As in ReadChannelValue, the result of this integer decode is
                            // discarded and only the float decode below sets DoubleValue.
                            ECTCommunication.GeneralReadDataFromBuffer(CANRxBuffer, TempAsap3Channel.Size, false, ref somethingchanged);

                            DoubleValue = ECTCommunication.GeneralReadFloatDataFromBuffer(CANRxBuffer, TempAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref somethingchanged);

                            DoubleValue = EvneZa.IngOrigToScaledIng_X_Single((float)(DoubleValue), TempAsap3Channel.Gain1, TempAsap3Channel.Offset1, TempAsap3Channel.Gain2, TempAsap3Channel.Offset2);

                            AsapChannelType myVar = LoopReadingAsapChannels[Count];
                            myVar.value = (float)DoubleValue;
                            myVar.validValue = true;
                            myVar.readWriteTime = tempReadTime;
                            LoopReadingAsapChannels[Count] = myVar;
                        }
                        else
                        {

                            bool somethingchanged = false;
                            UInt64 UI64Value;
                            double UInt64Tondouble;
                            float tempRetVal;

                            UI64Value = ECTCommunication.GeneralReadDataFromBuffer(CANRxBuffer, TempAsap3Channel.Size, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref somethingchanged);

                            UInt64Tondouble = EvneZa.ForcePositive(UI64Value, TempAsap3Channel.Size, TempAsap3Channel.IsSigned);

                            tempRetVal = (float)EvneZa.Bintoing_X((ulong)UInt64Tondouble, TempAsap3Channel.Gain1, TempAsap3Channel.Offset1, TempAsap3Channel.Gain2, TempAsap3Channel.Offset2, TempAsap3Channel.Size, TempAsap3Channel.IsSigned);

                            AsapChannelType myVar = LoopReadingAsapChannels[Count];
                            myVar.value = tempRetVal;
                            myVar.validValue = true;
                            myVar.readWriteTime = tempReadTime;
                            LoopReadingAsapChannels[Count] = myVar;
                        }
                    }
                    else
                    {
                        if (SendDebugMessages == true)
                        {
                            MessageModule.SendDebugMessage(EFIMessageDebugType.ASAP3, LoopReadingAsapChannels[Count].channelname + " cannot get bytes from buffer");
                        }
                        AsapChannelType myVar = LoopReadingAsapChannels[Count];
                        myVar.value = 0;
                        myVar.validValue = false;
                        LoopReadingAsapChannels[Count] = myVar;
                    }
                }
                else
                {
                    // Unknown channels were already marked invalid in the first pass, so only the
                    // debug message is sent here.
                    if (SendDebugMessages == true)
                    {
                        MessageModule.SendDebugMessage(EFIMessageDebugType.ASAP3, "B " + LoopReadingAsapChannels[Count].channelname + " does not exist in the dictionary (" + this.channelsDictionary.Keys.Count + ")");
                    }

                }
            }

        }


        /// <summary>
        /// new feature smart reading for minimize the message use on can
        /// </summary>
        public static bool ReadBytesDaMemoria(ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap, string Devicename, UInt64 FullAddress, int Nbyte, ref byte[] CANRxBuffer, bool SendDebugMessages)
        {
            if (FullAddress < 0)
            {
                if (SendDebugMessages == true)
                {
                    MessageModule.SendDebugMessage(EFIMessageDebugType.ASAP3, "invalid address");
                }
                return false;
            }

            // Bytes are taken from MemoryMap only when the batched read set the device's flag. The
            // result is then true even if no MemoryMap entry matches FullAddress, in which case
            // CANRxBuffer is only resized.
            if (DevToReadFrom[Devicename].AllMyChannelsAreWorking == true)
            {
                ReadFromMemoryBuffer(ref DevToReadFrom, ref MemoryMap, Devicename, FullAddress, Nbyte, ref CANRxBuffer);

                return true;
            }
            else
            {
                if (SendDebugMessages == true)
                {
                    MessageModule.SendDebugMessage(EFIMessageDebugType.ASAP3, "parameter AllMyChannelsAreWorking = false");
                }
                return false;
            }
        }

        /// <summary>
        /// Fills ABytes in the one-based layout. Index 0 holds the byte count, or 0 when the count
        /// is 256 or more, and indexes 1..Nbyte hold consecutive MemoryMap values starting at the
        /// entry whose address equals Address. Only the device's StartAddressIndex..EndAddressIndex
        /// range is searched, and the first match is used.
        /// </summary>
        public static void ReadFromMemoryBuffer(ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap, string Devicename, UInt64 Address, int Nbyte, ref byte[] ABytes)
        {
            int Indice;
            int MaxAddress;
            int ABytesIndex;
            int AddressIndexStart;
            int AddressIndexEnd;

            // Array.Resize keeps the existing contents, so slots not written below keep what the
            // buffer held before.
            Array.Resize(ref ABytes, 1 + System.Convert.ToInt32(Nbyte));

            MaxAddress = MemoryMap.Length - 1;
            AddressIndexStart = DevToReadFrom[Devicename].StartAddressIndex;

            // Example: a device range of 1..6 holding addresses 0x1000..0x1003, 0x2000 and 0x2001;
            // reading 2 bytes at 0x2000 matches at Indice 5 and yields ABytes = {2, map[5].value,
            // map[6].value}.
            for (AddressIndexEnd = DevToReadFrom[Devicename].EndAddressIndex, Indice = AddressIndexStart; Indice <= AddressIndexEnd; Indice++)
            {
                if (MemoryMap[Indice].Address == Address)
                {
                    if (Nbyte < 256)
                    {
                        ABytes[0] = System.Convert.ToByte(Nbyte);
                    }
                    else
                    {
                        ABytes[0] = 0;
                    }

                    for (ABytesIndex = 1; ABytesIndex <= Nbyte; ABytesIndex++)
                    {
                        // Positions past the last MemoryMap entry are skipped instead of raising
                        // an index error.
                        if (Indice + ABytesIndex - 1 <= MaxAddress)
                        {
                            ABytes[ABytesIndex] = MemoryMap[Indice + ABytesIndex - 1].value;
                        }
                    }

                    return;
                }
            }

        }

        /// <summary>
        /// Builds one-based request arrays from the queued accesses, runs the per-device read, and
        /// copies the returned bytes into MemoryMap while recording each device's range and working
        /// flag. Slot 0 of both request arrays is unused, and both arrays start with length 1.
        /// </summary>
        private static void LetturaDatiConsistentiFinestreAttiveWithMaskCan_ASAP3(SyneBex ECTCommObj, AccessoType[] AccessiS_1Based, uint AccessiTotali__1Based, ref Dictionary<string, DevToReadFromType> DevToReadFrom, ref MemoryMapType[] MemoryMap)
        {
            TalvaLor.SyneBex.ID11BIT_NAMED_DeviceVarLocation[] DeviceAddressedVarLocationS_1var = new TalvaLor.SyneBex.ID11BIT_NAMED_DeviceVarLocation[1]; //da riempire e passare
            TalvaLor.SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended[] DeviceAddressedShortInfoExtended_1var = new TalvaLor.SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended[1];

            int DVLCounter = 0;
            int DVLCounter2 = 0;
            int Indice, Indice2;
            short Indice3;
            string UltimoDeviceName = "";

            // Indice is the next free slot in the location array and Indice3 the next slot in the
            // device info array; both start at 1 because slot 0 is unused.
            Indice = 1;
            Indice3 = 1;

            foreach (string key in DevToReadFrom.Keys)
            {
                // A device with queued bytes gets one location record per byte and one info
                // record. A device with nothing queued is marked working straight away, since it
                // needs no read.
                if (DevToReadFrom[key].BytesDaLeggere > 0)
                {
                    // The array is grown by the device's byte count before filling and trimmed
                    // after the loop to exactly 1 + DVLCounter.
                    Array.Resize(ref DeviceAddressedVarLocationS_1var, DeviceAddressedVarLocationS_1var.Length + DevToReadFrom[key].BytesDaLeggere);

                    Array.Resize(ref DeviceAddressedShortInfoExtended_1var, 1 + Indice3);

                    // All queued accesses are scanned for this device, so one device's records sit
                    // together in queue order; the MemoryMap range logic below relies on that
                    // grouping.
                    for (Indice2 = 0; Indice2 < AccessiTotali__1Based; Indice2++)
                    {
                        if (AccessiS_1Based[Indice2].DeviceName == key)
                        {
                            DeviceAddressedVarLocationS_1var[Indice].Devicename = key;
                            // The request id comes from DevIDVAR's AskBaseCANId_Application_IDEFI,
                            // cast to a byte.
                            DeviceAddressedVarLocationS_1var[Indice].DLV.idDevice = (byte)ECTCommObj.DevIDVAR[key].AskBaseCANId_Application_IDEFI;
                            DeviceAddressedVarLocationS_1var[Indice].DLV.MemAddr = (uint)AccessiS_1Based[Indice2].Accesso;
                            DeviceAddressedVarLocationS_1var[Indice].DLV.MemAddrEnd = (uint)AccessiS_1Based[Indice2].AccessoFine;
                            DeviceAddressedVarLocationS_1var[Indice].DLV.Value = 0;
                            DVLCounter = DVLCounter + 1;

                            Indice = Indice + 1;
                        }
                    }

                    DeviceAddressedShortInfoExtended_1var[Indice3].Devicename = key;
                    DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.idDevice = (byte)ECTCommObj.DevIDVAR[key].AskBaseCANId_Application_IDEFI;

                    // On a line named "CAN" the answer base id is used as stored; any other line
                    // gets it multiplied by 8, so 0x100 becomes 0x800.
                    if (ECTCommObj.DevIDVAR[key].LineString_Application == "CAN")
                    {
                        DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.baseCANId = DevToReadFrom[key].AppAnswerBaseCANId;
                    }
                    else
                    {
                        DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.baseCANId = DevToReadFrom[key].AppAnswerBaseCANId * 8;
                    }

                    DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.maskCANId = DevToReadFrom[key].AppAnswerMaskCANId;
                    DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.protVers = DevToReadFrom[key].cpversion;
                    // Starts at 0; only the core routine's result can change it.
                    DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.AllMyChannelsAreWorking = 0;

                    Indice3 = System.Convert.ToInt16(Indice3 + 1);
                }
                else
                {
                    DevToReadFromType temp = DevToReadFrom[key];
                    temp.AllMyChannelsAreWorking = true;
                    DevToReadFrom[key] = temp;
                }
            }



            Array.Resize(ref DeviceAddressedVarLocationS_1var, 1 + DVLCounter);

            // Counts the device info records, leaving out unused slot 0.
            DVLCounter2 = DeviceAddressedShortInfoExtended_1var.Length - 1;

            // With no bytes or no device to ask, nothing is read: MemoryMap stays as passed in and
            // no ranges are set.
            if ((DVLCounter == 0) | (DVLCounter2 == 0))
            {
                return;
            }


            // DVLCounter is passed by reference, but the core routine only reads it, so MemoryMap
            // gets one slot per location record plus slot 0.
            LetturaDatiConsistentiFinestreAttiveRoutineCoreWithMaskCan_ASAP3(ECTCommObj, ref DeviceAddressedVarLocationS_1var, ref DVLCounter, ref DeviceAddressedShortInfoExtended_1var, DVLCounter2);

            if (DVLCounter > 0)
            {
                Array.Resize(ref MemoryMap, 1 + DVLCounter);
            }

            UltimoDeviceName = "";
            Indice3 = 0;

            // Walks the results in order. Each time the device name changes, the next info record
            // is taken, the device's StartAddressIndex is set, and its working flag is copied from
            // that record. EndAddressIndex is rewritten on every entry, so it ends on the device's
            // last slot; one device with 4 bytes gets Start 1 and End 4.
            for (Indice = 1; Indice <= DVLCounter; Indice++)
            {
                string Devicename = DeviceAddressedVarLocationS_1var[Indice].Devicename;

                if (UltimoDeviceName != Devicename)
                {
                    UltimoDeviceName = Devicename;
                    Indice3 = System.Convert.ToInt16(Indice3 + 1);

                    DevToReadFromType temp = DevToReadFrom[Devicename];
                    temp.StartAddressIndex = Indice;

                    // Keeps Indice3 inside the info array; info records and location groups follow
                    // the same key order, so the n-th group matches the n-th record.
                    if (Indice3 < DeviceAddressedShortInfoExtended_1var.Length)
                    {
                        temp.AllMyChannelsAreWorking = (DeviceAddressedShortInfoExtended_1var[Indice3].DSIE.AllMyChannelsAreWorking != 0);
                    }

                    DevToReadFrom[Devicename] = temp;
                }

                MemoryMap[Indice].Address = DeviceAddressedVarLocationS_1var[Indice].DLV.MemAddr;
                MemoryMap[Indice].value = DeviceAddressedVarLocationS_1var[Indice].DLV.Value;

                DevToReadFromType temp2 = DevToReadFrom[Devicename];
                temp2.EndAddressIndex = Indice;
                DevToReadFrom[Devicename] = temp2;

            }
        }

        /// <summary>
        /// For each device info record from slot 1 to DVECounter, gathers that device's location
        /// records into a one-based shared array, prepares the line and bit rate, and asks
        /// ECTCommObj for the values. The returned records and device info are then written back
        /// into their original slots.
        /// </summary>
        private static void LetturaDatiConsistentiFinestreAttiveRoutineCoreWithMaskCan_ASAP3(SyneBex ECTCommObj,
            ref TalvaLor.SyneBex.ID11BIT_NAMED_DeviceVarLocation[] DeviceAddressedVarLocationS_1var,
            ref int DVLCounter,
            ref TalvaLor.SyneBex.ID11BIT_NAMED_DeviceShortInfoExtended[] DeviceAddressedShortInfoExtended_1var,
            int DVECounter)
        {
            int Indice, DevLocalCounter;
            bool localBool, localBool2;

            TalvaLor.SyneBex.ID11BIT_SHARED_DeviceShortInfoExtended[] DeviceAddressedShortInfoExtended_1varshared;


            TalvaLor.SyneBex.ID11BIT_SHARED_DeviceVarLocation[]
DLVShared;

            for (Indice = 1; Indice <= DVECounter; Indice++)
            {
                // Only slot 1 of this two-slot array is used, which matches the one-based
                // convention and the count of 1 passed to the read.
                DeviceAddressedShortInfoExtended_1varshared = new TalvaLor.SyneBex.ID11BIT_SHARED_DeviceShortInfoExtended[2];

                DeviceAddressedShortInfoExtended_1varshared[1] = DeviceAddressedShortInfoExtended_1var[Indice].DSIE;

                DevLocalCounter = 0;

                // Sized like the whole location array, so it can hold every record of any one
                // device from slot 1.
                DLVShared = new TalvaLor.SyneBex.ID11BIT_SHARED_DeviceVarLocation[DeviceAddressedVarLocationS_1var.Length];

                // Records are matched by device name, and DevLocalCounter ends as this device's
                // record count.
                for (int Counter = 1; Counter <= DVLCounter; Counter++)
                {
                    if (DeviceAddressedVarLocationS_1var[Counter].Devicename == DeviceAddressedShortInfoExtended_1var[Indice].Devicename)
                    {
                        DevLocalCounter = DevLocalCounter + 1;
                        DLVShared[DevLocalCounter] = DeviceAddressedVarLocationS_1var[Counter].DLV;
                    }
                }

                localBool = true;
                localBool2 = true;

                //Sul device mi metto in una situazione senza filtri
                ECTCommObj.SetLineAndBitRatePerLetturaFinestra(DeviceAddressedShortInfoExtended_1var[Indice].Devicename, ref localBool, ref localBool2);

                // The read is attempted only when SetLineAndBitRatePerLetturaFinestra returns both
                // flags true; otherwise the device is marked not working and its records keep
                // Value 0.
                if (localBool & localBool2)
                {
                    ECTCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(ref DLVShared, ref DevLocalCounter, ref DeviceAddressedShortInfoExtended_1varshared, 1);
                }
                else
                {
                    DeviceAddressedShortInfoExtended_1varshared[1].AllMyChannelsAreWorking = 0;
                }

                // Copies the device info back, including the AllMyChannelsAreWorking result that
                // the caller turns into the device's flag.
                DeviceAddressedShortInfoExtended_1var[Indice].DSIE = DeviceAddressedShortInfoExtended_1varshared[1];


                // Reset because the read call received the counter by reference; the scatter below
                // uses the same name filter in the same order, so the n-th gathered record returns
                // to its original slot.
                DevLocalCounter = 0;

                for (int Counter = 1; Counter <= DVLCounter; Counter++)
                {
                    if (DeviceAddressedVarLocationS_1var[Counter].Devicename == DeviceAddressedShortInfoExtended_1var[Indice].Devicename)
                    {
                        DevLocalCounter = DevLocalCounter + 1;
                        DeviceAddressedVarLocationS_1var[Counter].DLV = DLVShared[DevLocalCounter];
                    }
                }


            }
        }


        /// <summary>
        /// Upserts the trimmed channel name into the shared loop-read list with the given value,
        /// time and validity. A blank name is ignored, and the LUN is stored only when an entry is
        /// created.
        /// </summary>
        public void UpdateOrCreateReadChannelGraphicRow(short emulatorLunNumber, string channelname, float value, DateTime readTime, bool validValue)
        {
            channelname = channelname.Trim();

            if (channelname.Length == 0)
            {
                return;
            }

            bool FoundOne = false;

            for (int i = 0; i < LoopReadingAsapChannels.Count; i++)
            {
                if (LoopReadingAsapChannels[i].channelname == channelname)
                {
                    FoundOne = true;
                    AsapChannelType temp = LoopReadingAsapChannels[i];
                    temp.value = value;
                    temp.readWriteTime = readTime;
                    temp.validValue = validValue;
                    LoopReadingAsapChannels[i] = temp;
                    break;
                }
            }

            if (FoundOne == false)
            {
                AsapChannelType temp;
                temp.channelname = channelname;
                temp.value = value;
                temp.readWriteTime = readTime;
                temp.validValue = validValue;
                temp.emulatorLUN = emulatorLunNumber;
                LoopReadingAsapChannels.Add(temp);
            }
        }

        /// <summary>
        /// Same upsert for the shared write list, except that a blank name is not skipped and is
        /// stored as an entry with an empty name.
        /// </summary>
        public void UpdateOrCreateWriteChannelGraphicRow(short emulatorLunNumber, string channelname, float value, DateTime writeTime, bool validValue)
        {
            channelname = channelname.Trim();

            bool FoundOne = false;

            for (int i = 0; i < WriteAsapChannels.Count; i++)
            {
                if (WriteAsapChannels[i].channelname == channelname)
                {
                    FoundOne = true;
                    AsapChannelType temp = WriteAsapChannels[i];
                    temp.value = value;
                    temp.readWriteTime = writeTime;
                    temp.validValue = validValue;
                    WriteAsapChannels[i] = temp;
                    break;
                }
            }

            if (FoundOne == false)
            {
                AsapChannelType temp;
                temp.channelname = channelname;
                temp.value = value;
                temp.readWriteTime = writeTime;
                temp.validValue = validValue;
                temp.emulatorLUN = emulatorLunNumber;
                WriteAsapChannels.Add(temp);
            }
        }
        #endregion //: Channels Related Methods

        #region Calibration Items Related Methods

        /// <summary>
        /// Reads Size bytes at FullAddress into a one-based buffer. Only when exactly Size bytes
        /// arrive are buffer indexes 1..Size copied into the calibration image at RelativeAddress.
        /// ASAP3UsesELFAddress selects ramData, otherwise e4Data, of the slot at
        /// CalibrationTypeIndex, and a short read returns false and leaves the image unchanged.
        /// </summary>
        public bool ReadCalibrationVariableAndUpdateCalibrationBuffer(Asap3CalibrationItem myCalibrationVariable)
        {
            byte[] CANRxBuffer = new byte[myCalibrationVariable.Size + 1];

            if (ECTCommunication.SCO_ReadCAN_ArrayBytes_Versioni(true, this.basename,
                myCalibrationVariable.FullAddress,
                ref CANRxBuffer,
                myCalibrationVariable.Size) == myCalibrationVariable.Size)
            {
                if (myCalibrationVariable.ASAP3UsesELFAddress == true)
                {
                    // ConstrainedCopy throws if the range runs past the image and in that case
                    // leaves the destination unchanged.
                    Array.ConstrainedCopy(CANRxBuffer, 1,
                        this.Calibration[myCalibrationVariable.CalibrationTypeIndex].ramData,
                        (int)myCalibrationVariable.RelativeAddress,
                        myCalibrationVariable.Size);
                }
                else
                {
                    Array.ConstrainedCopy(CANRxBuffer, 1,
                        this.Calibration[myCalibrationVariable.CalibrationTypeIndex].e4Data,
                        (int)myCalibrationVariable.RelativeAddress,
                        myCalibrationVariable.Size);
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Sends Size bytes from the calibration image back to the device, copied into a zero-based
        /// buffer and written with the slot's page size and byte update delay. Returns true once
        /// the write call has returned.
        /// </summary>
        public bool WriteCalibrationVariableFromUpdatedCalibrationBuffer(Asap3CalibrationItem myCalibrationVariable)
        {
            // Unlike the read path, this buffer is zero-based, which matches the start index 0
            // passed to WriteCAN_XBasedBuffer.
            byte[] CANRxBuffer = new byte[myCalibrationVariable.Size];

            if (myCalibrationVariable.ASAP3UsesELFAddress == true)
            {
                Array.ConstrainedCopy(this.Calibration[myCalibrationVariable.CalibrationTypeIndex].ramData,
                    (int)myCalibrationVariable.RelativeAddress,
                    CANRxBuffer,
                    0,
                    myCalibrationVariable.Size);
            }
            else
            {
                Array.ConstrainedCopy(this.Calibration[myCalibrationVariable.CalibrationTypeIndex].e4Data,
                    (int)myCalibrationVariable.RelativeAddress,
                    CANRxBuffer,
                    0,
                    myCalibrationVariable.Size);
            }

            ECTCommunication.WriteCAN_XBasedBuffer(this.basename,
                myCalibrationVariable.FullAddress,
                CANRxBuffer,
                0,
                myCalibrationVariable.Size,
                this.Calibration[myCalibrationVariable.CalibrationTypeIndex].DD_PageSize,
                (int)(this.Calibration[myCalibrationVariable.CalibrationTypeIndex].DD_ByteUpdateDelay));

            return true;
        }

        public bool GetCalibrationVariable(string VariableName, ref Asap3CalibrationItem calibrationItem)
        {
            // Cleared first, so on a miss the caller gets false and a null item.
            calibrationItem = null;

            if (calibrationItemsDictionary.Keys.Contains(VariableName) == true)
            {
                calibrationItemsDictionary.TryGetValue(VariableName, out calibrationItem);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Copies the descriptor's byte range, starting at byte_inizio.QByte for
        /// lunghezza_in_bytes.QByte bytes, from calibration slot DDlavl into BBytes, taking ramData
        /// or e4Data as the item's ASAP3UsesELFAddress selects. A value is then extracted into the
        /// two-byte ABytes, and on success the descriptor is marked GiaLetto.
        /// </summary>
        private bool get_myVal(Asap3CalibrationItem myCalibrationVariableItem, int DDlavl, CalneZa.OggettoDescrittoreClass OD_1, ref byte[] ABytes)
        {
            int I;
            int K;
            int KRIf;
            int KRip;
            int DK;
            short CK;
            int Maskk;
            int Maskk_2;

            Array.Resize(ref ABytes, 2);

            byte[] BBytes = new byte[0];

            Array.Resize(ref BBytes, OD_1.lunghezza_in_bytes.QByte);

            if (myCalibrationVariableItem.ASAP3UsesELFAddress == true)
            {
                Array.ConstrainedCopy(this.Calibration[DDlavl].ramData,
                    OD_1.byte_inizio.QByte,
                    BBytes,
                    0,
                    OD_1.lunghezza_in_bytes.QByte);
            }
            else
            {
                Array.ConstrainedCopy(this.Calibration[DDlavl].e4Data,
                    OD_1.byte_inizio.QByte,
                    BBytes,
                    0,
                    OD_1.lunghezza_in_bytes.QByte);
            }

            // tipo 9 is handled as a bit field: its bits come from the first byte and, when they
            // run past bit 7, also from the second. For a start bit of 6 and length 4, 6 + 4 = 10
            // > 8, so BBytes[1] is used too and the end bit passed on is 9.
            if (OD_1.tipo == 9)
            {
                Maskk = BBytes[0];

                if ((OD_1.byte_inizio.QBit + OD_1.lunghezza_in_bytes.QBit) > 8)
                {
                    Maskk_2 = BBytes[1];
                }
                else
                {
                    Maskk_2 = 0;
                }

                ABytes[0] = (byte)(
                    MathModule.valore_dei_bit_integer(System.Convert.ToByte(Maskk),
                    System.Convert.ToByte(Maskk_2),
                    OD_1.byte_inizio.QBit,
                    (byte)(OD_1.byte_inizio.QBit + (OD_1.lunghezza_in_bytes.QBit - 1)),
                    ECTCommunication.DevIDVAR[this.basename].LSBMSB));
            }
            else
            {
                // For the other types the copy direction is set here. A result of 1 from
                // MathModule.LimitaIntegerA(4, BytesSingolaVar) gives a single step, and LSBMSB
                // true fills ABytes positions 0..BytesSingolaVar-1 in ascending order.
                if (MathModule.LimitaIntegerA(4, OD_1.BytesSingolaVar) == 1)
                {
                    KRip = 1;
                    K = 0;
                    KRIf = 0;
                }
                else if (ECTCommunication.DevIDVAR[this.basename].LSBMSB == true)
                {
                    K = 0;
                    KRIf = OD_1.BytesSingolaVar - 1;
                    KRip = 1;
                }
                else
                {
                    K = OD_1.BytesSingolaVar - 1;
                    KRIf = 0;
                    KRip = -1;
                }

                Array.Clear(ABytes, 0, ABytes.Length);

                I = -1;

                for (DK = K; DK <= KRIf; DK += (int)KRip)
                {
                    I = (short)(I + 1);

                    int Index = 0;
                    CK = BBytes[I];
                    if (Index == 0)
                    { return false; }
                    else
                    {
                        ABytes[DK] = System.Convert.ToByte(CK);
                    }
                }
            }

            OD_1.GiaLetto = true;

            return true;
        }

        /// <summary>
        /// Decodes a curve or map item from its calibration image into axis and value arrays.
        /// GetIngMatrixOfCalibrationArray fills ValDouble, and the code below reads the x axis from
        /// row 0 starting at column 1 and the y axis from column 0 starting at row 1. tipo 1 and
        /// unlisted codes return false and leave the outputs untouched.
        /// </summary>
        public bool ReadCalibrationItemValues(Asap3CalibrationItem calibrationItem, ref float[] xValues, ref float[] yValues, ref float[] zValuesXY, ref string[,] FormattedStringValuesMatrix)
        {
            bool bRetVal = false;

            double[,] ValDouble;
            long[,] ValLong;
            int zIndex;

            ValDouble = new double[0, 0];
            ValLong = new long[0, 0];

            switch (calibrationItem.DescriptorItem.tipo)
            {

                case 1:
                    //' Costante di caratteristica
                    bRetVal = false;

                    break;

                case 2:
                case 4://'Curva custom caratteristica 
                case 7:
                case 62:
                case 64:
                case 67:
                case 72:
                case 74:

                    if (calibrationItem.ASAP3UsesELFAddress == true)
                    {
                        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, this.Calibration[calibrationItem.CalibrationTypeIndex].ramData, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }
                    else
                    {
                        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, this.Calibration[calibrationItem.CalibrationTypeIndex].e4Data, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }

                    // The outputs are resized to the descriptor's breakpoint counts, so arrays of
                    // any length can be passed in.
                    Array.Resize(ref xValues, calibrationItem.DescriptorItem.Bp1Count);
                    Array.Resize(ref yValues, calibrationItem.DescriptorItem.Bp2Count);
                    Array.Resize(ref zValuesXY, calibrationItem.DescriptorItem.Bp1Count * calibrationItem.DescriptorItem.Bp2Count);

                    //copia i valori della matrice da double a float
                    yValues[0] = 1;

                    // Curves take x from row 0 and values from row 1, columns 1..Bp1Count; with
                    // Bp1Count 3, xValues is ValDouble[0,1..3] and zValuesXY is ValDouble[1,1..3].
                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; i++)
                    {
                        xValues[i] = (float)ValDouble[0, i + 1];
                        zValuesXY[i] = (float)ValDouble[1, i + 1];
                    }


                    bRetVal = true;

                    break;


                case 3://'Mappa custom caratteristica       
                case 5://'Curva custom by X
                case 8://'Mappa custom by X
                case 63:
                case 65:
                case 68:
                case 73:
                case 75:
                    if (calibrationItem.ASAP3UsesELFAddress == true)
                    {
                        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, this.Calibration[calibrationItem.CalibrationTypeIndex].ramData, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }
                    else
                    {
                        ECTCalibrationMethods.GetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, this.Calibration[calibrationItem.CalibrationTypeIndex].e4Data, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }

                    Array.Resize(ref xValues, calibrationItem.DescriptorItem.Bp1Count);
                    Array.Resize(ref yValues, calibrationItem.DescriptorItem.Bp2Count);
                    Array.Resize(ref zValuesXY, calibrationItem.DescriptorItem.Bp1Count * calibrationItem.DescriptorItem.Bp2Count);


                    // Maps take x from row 0 and y from column 0, leaving ValDouble[0,0] unused.
                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; ++i)
                    {
                        xValues[i] = (float)ValDouble[0, i + 1];
                    }

                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp2Count; ++i)
                    {
                        yValues[i] = (float)ValDouble[i + 1, 0];
                    }

                    // z is flattened row by row: with Bp1Count 3 and Bp2Count 2, zValuesXY[0..2]
                    // is matrix row 1 and [3..5] is row 2, so zValuesXY[4] is ValDouble[2,2].
                    zIndex = 0;

                    for (int j = 0; j < calibrationItem.DescriptorItem.Bp2Count; ++j)
                    {
                        for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; ++i)
                        {
                            zValuesXY[zIndex++] = (float)ValDouble[j + 1, i + 1];
                        }
                    }

                    bRetVal = true;
                    break;

                default:
                    bRetVal = false;
                    break;

            }

            return bRetVal;
        }

        /// <summary>
        /// Uses the layout that ReadCalibrationItemValues reads: builds ValDouble from the passed
        /// arrays and lets SetIngMatrixOfCalibrationArray encode it into the selected image, which
        /// is passed by reference. Nothing is sent to the device here;
        /// WriteCalibrationVariableFromUpdatedCalibrationBuffer sends image bytes.
        /// </summary>
        public bool WriteCalibrationItemValues(
            Asap3CalibrationItem calibrationItem,
            ref float[] xValues,
            ref float[] yValues,
            ref float[] zValuesXY,
            ref string[,] FormattedStringValuesMatrix)
        {
            bool bRetVal = false;

            double[,] ValDouble;
            long[,] ValLong;
            int zIndex;

            ValDouble = new double[0, 0];
            ValLong = new long[0, 0];

            switch (calibrationItem.DescriptorItem.tipo)
            {

                // tipo 1 returns false without touching the image.
                case 1:
                    //' Costante di caratteristica
                    bRetVal = false;

                    break;

                case 2:
                case 4://'Curva custom caratteristica 
                case 7:
                case 62:
                case 64:
                case 67:
                case 72:
                case 74:

                    // The matrix is sized from the array lengths while the copy loops use the
                    // descriptor counts, so the arrays must be at least that long; 4 x values and
                    // 1 y value give a 2 by 5 matrix.
                    ResizeMatrix<double>(ref ValDouble, yValues.Length + 1, xValues.Length + 1);
                    ResizeMatrix<long>(ref ValLong, yValues.Length + 1, xValues.Length + 1);

                    // Curves fill row 0 with x and row 1 with values from column 1; column 0 and
                    // yValues are not copied.
                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; ++i)
                    {
                        ValDouble[0, i + 1] = xValues[i];
                        ValDouble[1, i + 1] = zValuesXY[i];
                    }

                    if (calibrationItem.ASAP3UsesELFAddress == true)
                    {
                        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref this.Calibration[calibrationItem.CalibrationTypeIndex].ramData, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }
                    else
                    {
                        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref this.Calibration[calibrationItem.CalibrationTypeIndex].e4Data, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }

                    bRetVal = true;
                    break;

                case 3://'Mappa custom caratteristica       
                case 5://'Curva custom by X
                case 8://'Mappa custom by X
                case 63:
                case 65:
                case 68:
                case 73:
                case 75:

                    // SetIngMatrixOfCalibrationArray keeps the values with ReDim Preserve, which
                    // needs the map's first dimension, Bp2Count + 2 rows.
                    ResizeMatrix<double>(ref ValDouble, yValues.Length + 2, xValues.Length + 1);
                    ResizeMatrix<long>(ref ValLong, yValues.Length + 1, xValues.Length + 1);

                    // Fills the map in the same layout the read path uses: x in row 0, y in column
                    // 0, z inside.
                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; ++i)
                    {
                        ValDouble[0, i + 1] = xValues[i];
                    }

                    for (int i = 0; i < calibrationItem.DescriptorItem.Bp2Count; ++i)
                    {
                        ValDouble[i + 1, 0] = yValues[i];
                    }

                    zIndex = 0;

                    // zValuesXY is consumed row by row, in the same order
                    // ReadCalibrationItemValues produces, so arrays from a read can be written
                    // back unchanged.
                    for (int j = 0; j < calibrationItem.DescriptorItem.Bp2Count; ++j)
                    {
                        for (int i = 0; i < calibrationItem.DescriptorItem.Bp1Count; ++i)
                        {
                            ValDouble[j + 1, i + 1] = zValuesXY[zIndex++];
                        }
                    }

                    if (calibrationItem.ASAP3UsesELFAddress == true)
                    {
                        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref this.Calibration[calibrationItem.CalibrationTypeIndex].ramData, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }
                    else
                    {
                        ECTCalibrationMethods.SetIngMatrixOfCalibrationArray(calibrationItem.DescriptorItem, this.Calibration[calibrationItem.CalibrationTypeIndex].OGGETTI_ARRAY, ref this.Calibration[calibrationItem.CalibrationTypeIndex].e4Data, ECTCommunication.DevIDVAR[this.basename].LSBMSB, ref ValDouble, ref FormattedStringValuesMatrix, ref ValLong);
                    }

                    bRetVal = true;
                    break;

                default:
                    bRetVal = false;
                    break;

            }

            return bRetVal;
        }

        /// <summary>
        /// Returns a new m by n matrix that holds the old rows at the same row indexes, each copied
        /// whole to the start of its new row through the flat row-major order Array.Copy sees. It
        /// needs n at least the old column count and m at least the old row count. For the 0 by 0
        /// matrices used above, GetUpperBound(0) is -1, so nothing is copied and the result is all
        /// zeros.
        /// </summary>
        private static void ResizeMatrix<T>(ref T[,] matrix, int m, int n)
        {
            T[,] newMatrix = new T[m, n];
            int columns = matrix.GetLength(1);
            int newColumns = n;
            int len = matrix.GetUpperBound(0);
            for (int i = 0; i <= len; i++)
                Array.Copy(matrix, i * columns, newMatrix, i * newColumns, columns);
            matrix = newMatrix;
        }
        
        /// <summary>
        /// Upserts a calibration item's values into the shared loop-read list under the trimmed
        /// name. The arrays are stored as references, so later changes made to them by the caller
        /// show in the list, and the LUN is kept from creation.
        /// </summary>
        public void UpdateOrCreateReadCalibrationItemGraphicRow(
            short emulatorLunValue,
            string READVariableName,
            float[] READxValues,
            float[] READyValues,
            float[] READzValues,
            string[,] READFormattedStringValuesMatrix,
            DateTime readTime,
            bool validValue)
        {
            READVariableName = READVariableName.Trim();

            bool FoundOne = false;

            for (int i = 0; i < LoopReadingAsapCalibrationItems.Count; i++)
            {
                AsapCalibrationItemType temp = LoopReadingAsapCalibrationItems[i];
                if (temp.calibrationitemname == READVariableName)
                {
                    FoundOne = true;
                    temp.xValues = READxValues;
                    temp.yValues = READyValues;
                    temp.zValues = READzValues;
                    temp.FormattedStringValuesMatrix = READFormattedStringValuesMatrix;
                    temp.readWriteTime = readTime;
                    temp.validValue = validValue;
                    LoopReadingAsapCalibrationItems[i] = temp;
                    break;
                }
            }

            if (FoundOne == false)
            {
                AsapCalibrationItemType temp;
                temp.calibrationitemname = READVariableName;
                temp.xValues = READxValues;
                temp.yValues = READyValues;
                temp.zValues = READzValues;
                temp.FormattedStringValuesMatrix = READFormattedStringValuesMatrix;
                temp.readWriteTime = readTime;
                temp.validValue = validValue;
                temp.emulatorLUN = emulatorLunValue;
                LoopReadingAsapCalibrationItems.Add(temp);
            }
        }

        /// <summary>
        /// Same upsert for the shared write list; the readTime argument is stored as the entry's
        /// time, and a blank name is stored rather than skipped.
        /// </summary>
        public void UpdateOrCreateWriteCalibrationItemGraphicRow(
            short emulatorLunValue,
            string WRITEVariableName,
            float[] WRITExValues,
            float[] WRITEyValues,
            float[] WRITEzValues,
            string[,] WRITEFormattedStringValuesMatrix,
            DateTime readTime,
            bool validValue)
        {
            WRITEVariableName = WRITEVariableName.Trim();

            bool FoundOne = false;

            for (int i = 0; i < WriteAsapCalibrationItems.Count; i++)
            {
                AsapCalibrationItemType temp = WriteAsapCalibrationItems[i];
                if (temp.calibrationitemname == WRITEVariableName)
                {
                    FoundOne = true;
                    temp.xValues = WRITExValues;
                    temp.yValues = WRITEyValues;
                    temp.zValues = WRITEzValues;
                    temp.FormattedStringValuesMatrix = WRITEFormattedStringValuesMatrix;
                    temp.readWriteTime = readTime;
                    temp.validValue = validValue;
                    WriteAsapCalibrationItems[i] = temp;
                    break;
                }
            }

            if (FoundOne == false)
            {
                AsapCalibrationItemType temp;
                temp.calibrationitemname = WRITEVariableName;
                temp.xValues = WRITExValues;
                temp.yValues = WRITEyValues;
                temp.zValues = WRITEzValues;
                temp.FormattedStringValuesMatrix = WRITEFormattedStringValuesMatrix;
                temp.readWriteTime = readTime;
                temp.validValue = validValue;
                temp.emulatorLUN = emulatorLunValue;
                WriteAsapCalibrationItems.Add(temp);
            }
        }

        #endregion //: Calibration Items Related Methods
    }
}
