/*
 * Emulates the server side of an ASAP3 link, with all state held statically so every emulator
 * instance in the process shares it. ParseCommand takes one raw telegram, reads the big-endian
 * command word and dispatches on it. Each branch decodes its fields by reversing bytes in place in
 * the caller's array, calls the Asap3Device for values, calibration maps and display rows, and
 * sends a reply. Replies are framed as length, command, status, payload and a 16-bit word
 * checksum, and go out over TCP or serial. Emulator LUNs and map indices are registered as clients
 * select files and look-up tables. INIT wipes all of this state.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO.Ports;
using CalneZa;
using TalvaLor; using DorroLio;
using ChannelData;

namespace Asap3ClassLibrary
{



    /*
    questa classe deve contenere tutte le varabili e gli enumerativi che si devono condividere
    tra le diverse istanze della classe asapemulator
    le classi di una stessa DLL hanno la stessa area di memoria la memoria viene condivisa tra le diverse istanze della stessa DLL
    le diverse istanze di una classe definitia da una DLL invece condividono solo la dll
    */
    public static class Asap3Shared//le shared le puoi usare senza instanziare
    {
        /// <summary>
        /// Server-side error codes. These are used internally and translated to the client
        /// dialect's numbering before they go on the wire.
        /// </summary>
        public enum Asap3EFIErrorCode : int
        {
            /// <summary>
            /// NoError is -1 so that it stays apart from the syntax error, which takes 0.
            /// Successful replies carry a status word of 0 regardless, and error replies carry
            /// 0xFFFF plus the translated code.
            /// </summary>
            NoError = -1,                                       //#define EFI_ASAP3_NO_ERROR                    0

            EFI_ASAP3_MESSAGE_SYNTAX_ERROR = 0,                 //#define EFI_ASAP3_MESSAGE_SYNTAX_ERROR        0
            EFI_ASAP3_RANGE_ERROR,                              //#define EFI_ASAP3_RANGE_ERROR                 1
            EFI_ASAP3_OPERATION_FAILED,                         //#define EFI_ASAP3_OPERATION_FAILED            2
            EFI_ASAP3_NOT_INITIALIZED,                          //#define EFI_ASAP3_NOT_INITIALIZED             3
            EFI_ASAP3_DEVICE_NOT_FOUND,                         //#define EFI_ASAP3_DEVICE_NOT_FOUND            4
            EFI_ASAP3_EMULATOR_NOT_FOUND,                       //#define EFI_ASAP3_EMULATOR_NOT_FOUND          5
            EFI_ASAP3_MAP_NOT_FOUND,                            //#define EFI_ASAP3_MAP_NOT_FOUND               6
            EFI_ASAP3_DATA_NOT_AVAILABLE,                       //#define EFI_ASAP3_DATA_NOT_AVAILABLE          7
            EFI_ASAP3_COULD_NOT_CHANGE,                         //#define EFI_ASAP3_COULD_NOT_CHANGE            8
            EFI_ASAP3_INVALID_ACCESS_MODE,                      //#define EFI_ASAP3_INVALID_ACCESS_MODE         9
            EFI_ASAP3_VALUE_NOT_FOUND,                          //#define EFI_ASAP3_VALUE_NOT_FOUND             10
            EFI_ASAP3_RECORDER_NOT_INITIALIZED,                 //#define EFI_ASAP3_RECORDER_NOT_INITIALIZED    11
            /// <summary>
            /// No ATI counterpart exists for this code, so the dialect conversion passes 10001
            /// through unchanged.
            /// </summary>
            EFI_UNAUTHORIZED_FEATURE = 10001,                   //#define EFI_UNAUTHORIZED_FEATURE              (EFIError( ESF_INSTALLER, 1 ))
        };

        /// <summary>
        /// Only one dialect is defined, so the ATI branch of
        /// ConvertASAP3ServerStatusToASAP3ClientStatus is the one taken unless ASAP3CurrentDialect
        /// is set to another number.
        /// </summary>
        public enum Asap3Dialect : int
        {
            ATI = 0,        //0x0000 ASAP Twin
        }

        /// <summary>
        /// Numbering used on the wire for the ATI dialect. It matches the EFI codes value for
        /// value, so the translation keeps the number.
        /// </summary>
        public enum Asap3ATIErrorCode : int
        {
            NoError = -1,                                   //#define ATI_ASAP3_NO_ERROR                    0

            ATI_ASAP3_MESSAGE_SYNTAX_ERROR = 0,             //#define ATI_ASAP3_MESSAGE_SYNTAX_ERROR        0
            ATI_ASAP3_RANGE_ERROR,                          //#define ATI_ASAP3_RANGE_ERROR                 1
            ATI_ASAP3_OPERATION_FAILED,                     //#define ATI_ASAP3_OPERATION_FAILED            2
            ATI_ASAP3_NOT_INITIALIZED,                      //#define ATI_ASAP3_NOT_INITIALIZED             3
            ATI_ASAP3_DEVICE_NOT_FOUND,                     //#define ATI_ASAP3_DEVICE_NOT_FOUND            4
            ATI_ASAP3_EMULATOR_NOT_FOUND,                   //#define ATI_ASAP3_EMULATOR_NOT_FOUND          5
            ATI_ASAP3_MAP_NOT_FOUND,                        //#define ATI_ASAP3_MAP_NOT_FOUND               6
            ATI_ASAP3_DATA_NOT_AVAILABLE,                   //#define ATI_ASAP3_DATA_NOT_AVAILABLE          7
            ATI_ASAP3_COULD_NOT_CHANGE,                     //#define ATI_ASAP3_COULD_NOT_CHANGE            8
            ATI_ASAP3_INVALID_ACCESS_MODE,                  //#define ATI_ASAP3_INVALID_ACCESS_MODE         9
            ATI_ASAP3_VALUE_NOT_FOUND,                      //#define ATI_ASAP3_VALUE_NOT_FOUND             10
            ATI_ASAP3_RECORDER_NOT_INITIALIZED,             //#define ATI_ASAP3_RECORDER_NOT_INITIALIZED    11
        };

        /// <summary>
        /// Selects which error numbering SendAsapErrorMessage sends. It is stored as a plain Int16
        /// and compared against the enum cast.
        /// </summary>
        public static Int16 ASAP3CurrentDialect = (Int16)Asap3Dialect.ATI;

        /// <summary>
        /// Command codes as read from bytes 2-3 of a telegram after the byte swap. ParseCommand
        /// switches on these values, and anything else falls to the default branch.
        /// </summary>
        public const Int16 REPEAT_COMMAND = 0;
        public const Int16 INIT_COMMAND = 2;
        public const Int16 SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND = 3;
        public const Int16 SELECT_LOOK_UP_TABLE = 6;
        public const Int16 PUT_LOOK_UP_TABLE = 7;
        public const Int16 GET_LOOK_UP_TABLE = 8;
        public const Int16 PARAMETER_FOR_VALUE_ACQUISITION_COMMAND = 12;
        public const Int16 SWITCHING_OFFLINE_ONLINE_COMMAND = 13;
        public const Int16 GET_ONLINE_VALUE_COMMAND = 19;
        public const Int16 GET_PARAMETER_COMMAND = 14;
        public const Int16 SET_PARAMETER_COMMAND = 15;
        public const Int16 IDENTIFY_COMAMND = 20;
        public const Int16 EXIT_COMMAND = 50;


        /// <summary>
        /// Map index to LUN and variable-name records, built by GetOrCreateMapIndex and searched by
        /// GetMapVariableCoordinates. It stays null until the first ParseCommand call creates it.
        /// </summary>
        private static List<ChannelRecord> mapRegistry;
        /// <summary>
        /// The last map index handed out. Indices grow from 1 and are reset only by ClearAllData.
        /// </summary>
        private static Int16 lastMapIndex = 0;
        /// <summary>
        /// Chooses the send path in SendBufferToAusy. While UNDEFINED or SYSTEMCALL, replies are
        /// neither sent nor logged.
        /// </summary>
        public static transport ASAP3CommunicationMode = transport.UNDEFINED;
        private static String serverName = "";
        public static System.Net.Sockets.Socket TCPclient;
        public static SerialPort Asap3SerialPort;
        /// <summary>
        /// Milliseconds slept before every transmission, on both TCP and serial.
        /// </summary>
        public static int AnswerDelay = 0;
        /// <summary>
        /// Holds a copy of the last telegram sent through Send_macro, so that a REPEAT request can
        /// resend it. Send_macro resizes it to each telegram's length.
        /// </summary>
        public static Byte[] lastsentbuffer = new Byte[65535];
        /// <summary>
        /// Index 0 is a placeholder with an empty id. Real LUNs start at 1 and are appended by
        /// SELECT_DESCRIPTION_FILE_AND_BINARY_FILE.
        /// </summary>
        public static List<Asap3EmulatorLUN> emulatorLuns = new List<Asap3EmulatorLUN>();
        private static String ausyName;
        /// <summary>
        /// Version word returned first in the IDENTIFY reply payload.
        /// </summary>
        private static Int16 asap3Version = 512;
        /// <summary>
        /// GET_ONLINE_VALUE reports this list in order, one float per entry. It is emptied when an
        /// acquisition request names zero channels, and by ClearAllData.
        /// </summary>
        public static List<AsapChannelType> LoopReadingAsapChannels = new List<AsapChannelType>();
        public static List<AsapChannelType> WriteAsapChannels = new List<AsapChannelType>();
        public static List<AsapCalibrationItemType> LoopReadingAsapCalibrationItems = new List<AsapCalibrationItemType>();
        public static List<AsapCalibrationItemType> WriteAsapCalibrationItems = new List<AsapCalibrationItemType>();

        /// <summary>
        /// Builds the name returned by IDENTIFY and pads it to even length, since the protocol
        /// skips strings in even-sized blocks. For example, "Emu 1.0" has 7 characters and becomes
        /// "Emu 1.0 " with 8.
        /// </summary>
        public static void SetServerName(String ProductName, String ProductVersion)
        {
            serverName = ProductName + " " + ProductVersion;
            if (serverName.Length % 2 == 1)
            {
                serverName += " ";
            }
        }

        /// <summary>
        /// Returns the name stored by SetServerName. It stays empty until SetServerName is called,
        /// and ClearAllData does not reset it.
        /// </summary>
        public static String GetEvenLengthServerName()
        {
            return serverName;
        }

        public static string AusyName
        {
            get { return ausyName; }
            set { ausyName = value; }
        }

        /// <summary>
        /// Treats a socket as closed when Poll reports it readable within 1000 microseconds and yet
        /// no bytes are available, which is how a graceful close by the peer shows up. Any other
        /// combination counts as connected.
        /// </summary>
        public static bool SocketConnected(System.Net.Sockets.Socket s)
        {
            bool part1 = s.Poll(1000, System.Net.Sockets.SelectMode.SelectRead);
            bool part2 = (s.Available == 0);
            if (part1 && part2)
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Adds the telegram as big-endian 16-bit words, skipping the last two bytes where the
        /// checksum itself goes, and keeps the low 16 bits of the sum. Words at or above 0x8000 are
        /// added as negative shorts, but after the mask the low 16 bits match those of an unsigned
        /// sum. Example: an INIT acknowledgment 00 08 00 02 00 00 gives 8 + 2 + 0 = 10, so the
        /// checksum bytes are 00 0A.
        /// </summary>
        public static byte[] checksumbuffer(int overalllength, byte[] buffer)
        {
            byte[] Dumbuffer = new byte[2];
            int totalsum = 0;
            for (int loopa = 0; loopa < overalllength - 2; loopa = loopa + 2)
            {
                Array.Resize<byte>(ref Dumbuffer, 2);
                Array.Copy(buffer, loopa, Dumbuffer, 0, 2);
                Array.Reverse(Dumbuffer);
                short tempshortvalue = BitConverter.ToInt16(Dumbuffer, 0);
                totalsum = totalsum + tempshortvalue;
            }
            // Masking before the Int16 cast keeps only the bits that fit the checksum field. The
            // result is then written big-endian, like every other word.
            totalsum &= 0x0000FFFF;
            Dumbuffer = BitConverter.GetBytes((Int16)(totalsum));
            Array.Reverse(Dumbuffer);
            return Dumbuffer;
        }

        /// <summary>
        /// Builds the fixed 8-byte reply with no payload: length 8, command echo, status, checksum,
        /// all big-endian. The status is 0 for every call in ParseCommand except the default
        /// branch.
        /// </summary>
        public static byte[] GetAcknwoledgmentBuffer(Int16 asapcommand, UInt16 answerstatus)
        {
            byte[] totobuffer = new byte[8];
            byte[] Dumbuffer = BitConverter.GetBytes((Int16)8); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, totobuffer, 0, Dumbuffer.Length);
            Dumbuffer = BitConverter.GetBytes(asapcommand); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, totobuffer, 2, Dumbuffer.Length);
            Dumbuffer = BitConverter.GetBytes(answerstatus); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, totobuffer, 4, Dumbuffer.Length);
            Array.Copy(checksumbuffer(8, totobuffer), 0, totobuffer, 6, 2);
            String debugstring = ByteArrayToHexViaStringBuilder(totobuffer);
            return totobuffer;
        }

        /// <summary>
        /// Frames a reply as 6 header bytes, the payload and 2 checksum bytes. For a 4-byte payload
        /// the length word is 12 and the checksum occupies bytes 10-11. The payload must be short
        /// enough for the total length to fit an Int16.
        /// </summary>
        public static byte[] BuildAnswer(Int16 asapcommand, UInt16 status, byte[] payload)
        {
            short thislength = (short)(6 + payload.Length + 2);
            var masterbufffer = new byte[thislength];
            byte[] Dumbuffer = BitConverter.GetBytes(thislength); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, masterbufffer, 0, Dumbuffer.Length);
            Dumbuffer = BitConverter.GetBytes(asapcommand); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, masterbufffer, 2, Dumbuffer.Length);
            Dumbuffer = BitConverter.GetBytes(status); Array.Reverse(Dumbuffer); Array.Copy(Dumbuffer, 0, masterbufffer, 4, Dumbuffer.Length);
            Array.Copy(payload, 0, masterbufffer, 6, payload.Length);
            Array.Copy(checksumbuffer(thislength, masterbufffer), 0, masterbufffer, thislength - 2, 2);
            return masterbufffer;
        }

        /// <summary>
        /// Formats bytes as lowercase two-digit hex joined by colons, for example 0A 1B becomes
        /// "0a:1b". Used only for log lines.
        /// </summary>
        private static string ByteArrayToHexViaStringBuilder(byte[] bytes)
        {
            StringBuilder stringBuilder = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
            {
                if (stringBuilder.Length > 0)
                    stringBuilder.Append(":");
                stringBuilder.AppendFormat("{0:x2}", b);
            }
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Handles exactly one received telegram. The data array is modified: each field's bytes
        /// are reversed in place as it is read, so a field must be read only once, and the caller
        /// must not reuse the buffer expecting the original bytes. asapcommand returns the decoded
        /// command even when the telegram is rejected later in a branch. loglist receives the hex
        /// dump and any diagnostics.
        /// </summary>
        public static void ParseCommand(SyneBex ECTCommObj, Asap3Device DeviceForASAP, byte[] data, ref Int16 asapcommand, ref List<string> loglist, bool autorizza_scrittura_ASAP3, bool SendDebugMessages)
        {
            // ClearAllData replaces the LUN list with an empty one, so the placeholder at index 0
            // is re-added on the next telegram after INIT.
            if (emulatorLuns.Count == 0) { emulatorLuns.Add(new Asap3EmulatorLUN("")); }//il primo emulator lun è quello indicato come NONE
            if (mapRegistry == null) { mapRegistry = new List<ChannelRecord>(); }
            String debugstring = ByteArrayToHexViaStringBuilder(data);
            SuperDebugPrintAndLog("AUSY: " + debugstring, ref loglist);
            // Only the command word is checked here. Each branch checks its own fields with
            // HasBytes before reading them.
            if (!HasBytes(data, 2, 2))
            {
                SuperDebugPrintAndLog("telegram too short!", ref loglist);
                return;
            }

            Int16 lunghezza_stringa = 0;
            UInt16 messaggio_di_stato_ASAP = 0;
            byte[] totodatabyte; byte[] datafobyte;

            // From here on, bytes 2-3 of data are in little-endian order.
            Array.Reverse(data, 2, 2); asapcommand = (BitConverter.ToInt16(data, 2));//swap the byte order

            Asap3EFIErrorCode answerstatus = Asap3EFIErrorCode.NoError;
            String StringaRicevuta;
            String StringaRicevuta_2;
            Int16 formattedASAP3Datalength;


            switch (asapcommand)
            {
                // Resends whatever Send_macro stored last. Plain acknowledgments are not stored,
                // so this repeats the last payload-bearing reply or error message.
                case REPEAT_COMMAND:
                    ReSend_Last_Telegram(ref loglist);
                    break;

                // The acknowledgment goes out before the reset, so the reply is sent using the
                // transport settings that are in effect when INIT arrives. ClearAllData does not
                // touch those settings either way.
                case INIT_COMMAND:
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist);
                    ClearAllData();
                    break;

                case EXIT_COMMAND:
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist);
                    break;

                // The request carries a dialect word and then a length-prefixed client name at
                // offset 6. The dialect is read but the reply does not depend on it.
                case IDENTIFY_COMAMND:
                    int selected_dialect = 0;
                    if (!HasBytes(data, 4, 4)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    Array.Reverse(data, 4, 2); selected_dialect = (BitConverter.ToInt16(data, 4));//swap the byte order
                    Array.Reverse(data, 6, 2); lunghezza_stringa = BitConverter.ToInt16(data, 6);//swap the byte order
                    if (!HasBytes(data, 8, lunghezza_stringa)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    // Stores the client's name, which the AusyName property exposes.
                    ausyName = Encoding.UTF8.GetString(data, 8, lunghezza_stringa);

                    // The length sent is the character count of the padded server name. The reply
                    // payload is version word, name length word and then the name bytes.
                    lunghezza_stringa = (Int16)GetEvenLengthServerName().Length;
                    datafobyte = new byte[4 + lunghezza_stringa];
                    totodatabyte = BitConverter.GetBytes(asap3Version); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 0, totodatabyte.Length);
                    totodatabyte = BitConverter.GetBytes(lunghezza_stringa); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 2, totodatabyte.Length);
                    Array.Copy(Encoding.UTF8.GetBytes(GetEvenLengthServerName()), 0, datafobyte, 4, lunghezza_stringa);//Parte Stringa Server Name da Compilare
                    Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                    break;

                // The request holds two length-prefixed strings starting at offset 4, followed by
                // an emulator number. Each string occupies 2 + padded-length bytes, so the second
                // one starts at 4 + 2 + the first one's even-rounded length.
                case SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND:
                    StringaRicevuta = ""; StringaRicevuta_2 = ""; Int16 indice = 4; Int16 lunghezzastringafile = 0; Int16 lunghezza_dato = 0;
                    if (!CaricaStringaDaBufferASAP3(data, indice, ref lunghezzastringafile, ref lunghezza_dato, ref StringaRicevuta)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    formattedASAP3Datalength = (Int16)(indice + 2 + lunghezza_dato);
                    Int16 lunghezzastringafile_2 = 0; Int16 lunghezza_dato_2 = 0;
                    if (!CaricaStringaDaBufferASAP3(data, formattedASAP3Datalength, ref lunghezzastringafile_2, ref lunghezza_dato_2, ref StringaRicevuta_2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    // The two strings form one id, second string first, and that id decides
                    // whether a LUN is reused. The same pair of files always maps to the same LUN.
                    String nome_file = StringModule.PULISCI_STRINGA(StringaRicevuta_2 + " " + StringaRicevuta).Trim();

                    Int16 indice_emulatore = (Int16)(formattedASAP3Datalength + 2 + lunghezza_dato_2);
                    if (!HasBytes(data, indice_emulatore, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    Array.Reverse(data, indice_emulatore, 2); Int16 which_emulator_numeric = BitConverter.ToInt16(data, indice_emulatore);
                    Int16 which_emulator_lun = 0;
                    // Only emulator 0 is accepted. Any other number gets DEVICE_NOT_FOUND.
                    if (which_emulator_numeric == 0)
                    {
                        bool connesso = false;

                        // The search starts at 1 to skip the placeholder. Example: the first
                        // selection of a new pair appends it as LUN 1, a different pair becomes
                        // LUN 2, and reselecting the first pair returns 1 without appending.
                        for (Int16 loop_lun = 1; loop_lun < emulatorLuns.Count; loop_lun++)
                        {
                            if (emulatorLuns[loop_lun].Id == nome_file)
                            {
                                connesso = true;
                                which_emulator_lun = loop_lun;
                                break;
                            }
                        }
                        if (!connesso)
                        {
                            Asap3EmulatorLUN next_calibration = new Asap3EmulatorLUN(nome_file);
                            emulatorLuns.Add(next_calibration);
                            which_emulator_lun = (Int16)(emulatorLuns.Count - 1);
                        }

                        // The reply payload is just the chosen LUN as a big-endian word.
                        datafobyte = new byte[2]; datafobyte = BitConverter.GetBytes(which_emulator_lun); Array.Reverse(datafobyte, 0, 2);
                        Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                    }
                    else
                    {
                        answerstatus = Asap3EFIErrorCode.EFI_ASAP3_DEVICE_NOT_FOUND;
                        SendAsapErrorMessage(asapcommand, answerstatus, ref loglist);
                    }
                    break;

                // The fixed part is LUN, access mode and channel count at offsets 4, 6 and 8. The
                // channel names follow from offset 10, each one length-prefixed.
                case PARAMETER_FOR_VALUE_ACQUISITION_COMMAND:
                    {
                        if (!HasBytes(data, 4, 6)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                        Int16 indice_lun = 4; Int16 indirizzo_lun_channel = 0; Array.Reverse(data, indice_lun, 2); indirizzo_lun_channel = BitConverter.ToInt16(data, indice_lun);
                        Int16 indice_access = 6; int access_mode = 0; Array.Reverse(data, indice_access, 2); access_mode = BitConverter.ToInt16(data, indice_access);
                        Int16 indice_list = 8; int number_of_channels_in_list = 0; Array.Reverse(data, indice_list, 2); number_of_channels_in_list = BitConverter.ToInt16(data, indice_list);

                        // IsValidLUN accepts only the most recently created LUN, so a request for
                        // an older LUN fails here.
                        if (!IsValidLUN(indirizzo_lun_channel))
                        {
                            SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_EMULATOR_NOT_FOUND, ref loglist);
                            break;
                        }

                        DateTime AcquisitionTime = System.DateTime.Now;
                        if (number_of_channels_in_list > 0)
                        {
                            Int16 indice2 = (Int16)(indice_list + 2); Int16 lun_cursor, index_cursor, string_length; string channel_name;
                            for (int loopb = 0; loopb < number_of_channels_in_list; loopb++)
                            {
                                lun_cursor = indice2; index_cursor = 0; string_length = 0; channel_name = "";
                                // index_cursor receives the raw name length and string_length the
                                // even-rounded one. The loop stops at the first name that runs
                                // past the buffer, but the request is still acknowledged.
                                if (!CaricaStringaDaBufferASAP3(data, lun_cursor, ref index_cursor, ref string_length, ref channel_name)) { break; }
                                // Each named channel gets a display row with value 0 marked not
                                // valid. This call does not add it to LoopReadingAsapChannels.
                                if (index_cursor > 0) { DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(indirizzo_lun_channel, channel_name, 0, AcquisitionTime, false); }
                                // Moves past the 2-byte length and the padded name. A 5-character
                                // name advances the cursor by 8.
                                indice2 = (Int16)(indice2 + 2 + string_length);
                            }
                        }
                        else
                        {
                            // A count of zero means no channel list, and the read and write
                            // channel lists are emptied.
                            LoopReadingAsapChannels.Clear();
                            WriteAsapChannels.Clear();
                        }
                        MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist);
                    }
                    break;

                case SWITCHING_OFFLINE_ONLINE_COMMAND:
                    if (!HasBytes(data, 4, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    // The access mode is decoded but does not affect the reply, which is always a
                    // plain acknowledgment.
                    int indice_lun_switch = 4; int access_mode_switch = 0; Array.Reverse(data, indice_lun_switch, 2); access_mode_switch = BitConverter.ToInt16(data, indice_lun_switch);
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist);
                    break;

                case GET_ONLINE_VALUE_COMMAND:
                    // The device is asked to refresh values first. The reply then takes whatever
                    // LoopReadingAsapChannels holds after that call.
                    DeviceForASAP.get_online_values(SendDebugMessages);
                    DateTime DataLetturaValori = System.DateTime.Now;

                    // The payload is a count word plus one big-endian float per channel. Three
                    // channels give a 14-byte payload and a 22-byte telegram.
                    datafobyte = new byte[2 + (LoopReadingAsapChannels.Count) * 4];
                    totodatabyte = BitConverter.GetBytes((Int16)(LoopReadingAsapChannels.Count)); Array.Reverse(totodatabyte, 0, 2);
                    Array.Copy(totodatabyte, 0, datafobyte, 0, totodatabyte.Length);

                    for (int loopb = 0; loopb < LoopReadingAsapChannels.Count; loopb++)
                    {
                        AsapChannelType TempAsapChannel;
                        TempAsapChannel = LoopReadingAsapChannels[loopb];
                        // List elements are structs, so the indexer returns a copy. The timestamp
                        // has to be set on the copy and then written back, or it would be lost.
                        TempAsapChannel.readWriteTime = DataLetturaValori;
                        LoopReadingAsapChannels[loopb] = TempAsapChannel;
                        totodatabyte = BitConverter.GetBytes(LoopReadingAsapChannels[loopb].value); Array.Reverse(totodatabyte);
                        Array.Copy(totodatabyte, 0, datafobyte, 2 + totodatabyte.Length * loopb, totodatabyte.Length);
                    }
                    Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                    // Display rows are updated only after the reply has gone out, using the
                    // timestamp stamped above.
                    for (int loopb = 0; loopb < LoopReadingAsapChannels.Count; loopb++)
                    {
                        DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(LoopReadingAsapChannels[loopb].emulatorLUN, LoopReadingAsapChannels[loopb].channelname, LoopReadingAsapChannels[loopb].value, LoopReadingAsapChannels[loopb].readWriteTime, LoopReadingAsapChannels[loopb].validValue);
                    }
                    break;

                case GET_PARAMETER_COMMAND:
                    {
                        Byte[] floatvalue = { 0, 0, 0, 0 };
                        float minimum, maximum, relativerepresentation, physicalrepresentation;

                        if (!HasBytes(data, 4, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                        // The request holds the LUN at offset 4 and the length-prefixed parameter
                        // name at offset 6. The name length returned as 0 also covers a name that
                        // could not be read.
                        int indice_lun_get = 4; Int16 indirizzo_lun = 0; Array.Reverse(data, indice_lun_get, 2); indirizzo_lun = BitConverter.ToInt16(data, indice_lun_get);
                        Int16 indice_nome_get = 6; Int16 lunghezza_nome_parametro = 0; Int16 che_se_ne_fa_della_lunghezza_lun_1 = 0; String parameter_name = ""; CaricaStringaDaBufferASAP3(data, indice_nome_get, ref lunghezza_nome_parametro, ref che_se_ne_fa_della_lunghezza_lun_1, ref parameter_name);

                        if (!IsValidLUN(indirizzo_lun))
                        {
                            SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND, ref loglist);
                            break;
                        }
                        if (lunghezza_nome_parametro == 0)
                        {
                            SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND, ref loglist);
                            break;
                        }
                        Asap3CalibrationItem calibrationvariable = null;
                        if (DeviceForASAP.GetCalibrationVariable(parameter_name, ref calibrationvariable)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE, ref loglist); break; }
                        minimum = 0; maximum = 0; relativerepresentation = 0; physicalrepresentation = 0;
                        // ReadChannelValue sets answerstatus itself. Its return value is passed on
                        // as the validity flag of the display row.
                        bool connessione = DeviceForASAP.ReadChannelValue(indirizzo_lun, parameter_name, ref physicalrepresentation, ref minimum, ref maximum, ref relativerepresentation, ref answerstatus);
                        //Attenzione che l'orario della write va messo anche se non va a buon fine
                        DateTime set_time = System.DateTime.Now;
                        if (answerstatus == Asap3EFIErrorCode.NoError)
                        {
                            // The success payload is four big-endian floats: minimum, maximum,
                            // relative value and physical value, 16 bytes in all.
                            datafobyte = new byte[16]; floatvalue = BitConverter.GetBytes(minimum); Array.Reverse(floatvalue); Array.Copy(floatvalue, 0, datafobyte, 0, floatvalue.Length);
                            floatvalue = BitConverter.GetBytes(maximum); Array.Reverse(floatvalue); Array.Copy(floatvalue, 0, datafobyte, 4, floatvalue.Length);
                            floatvalue = BitConverter.GetBytes(relativerepresentation); Array.Reverse(floatvalue); Array.Copy(floatvalue, 0, datafobyte, 8, floatvalue.Length);
                            floatvalue = BitConverter.GetBytes(physicalrepresentation); Array.Reverse(floatvalue); Array.Copy(floatvalue, 0, datafobyte, 12, floatvalue.Length);
                            Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                        }
                        else
                        {
                            SendAsapErrorMessage(asapcommand, (Asap3EFIErrorCode)answerstatus, ref loglist);
                        }
                        // The display row is updated whether or not the read succeeded.
                        DeviceForASAP.UpdateOrCreateReadChannelGraphicRow(indirizzo_lun, parameter_name, physicalrepresentation, set_time, connessione);
                    }
                    break;

                case SET_PARAMETER_COMMAND:
                    {
                        // Writes are refused with EFI_UNAUTHORIZED_FEATURE unless the caller
                        // passes the authorization flag. The error text for this code is
                        // "Unauthorized Feature".
                        if (!autorizza_scrittura_ASAP3) { answerstatus = Asap3EFIErrorCode.EFI_UNAUTHORIZED_FEATURE; SendAsapErrorMessage(asapcommand, answerstatus, ref loglist); break; }
                        Byte[] floatvalue = { 0, 0, 0, 0 };
                        int floatvalue_indice = 0;

                        if (!HasBytes(data, 4, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                        int indice_lun_set = 4; Int16 indirizzo_lun_set = 0; Array.Reverse(data, indice_lun_set, 2); indirizzo_lun_set = BitConverter.ToInt16(data, indice_lun_set);
                        Int16 indice_nome_set = 6; Int16 lunghezza_nome_set = 0; Int16 Lunghezza_del_nome_del_emulator = 0; String channel_name = ""; bool risultato = CaricaStringaDaBufferASAP3(data, indice_nome_set, ref lunghezza_nome_set, ref Lunghezza_del_nome_del_emulator, ref channel_name);


                        if (!IsValidLUN(indirizzo_lun_set))
                        {
                            SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND, ref loglist);
                            break;
                        }
                        if (lunghezza_nome_set == 0)
                        {
                            SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND, ref loglist);
                            break;
                        }
                        // The value follows the name: 4 bytes of header, 2 of LUN and 2 of name
                        // length, then the even-rounded name. For example, a 5-character name puts
                        // the float at offset 8 + 6 = 14.
                        floatvalue_indice = 8 + Lunghezza_del_nome_del_emulator;
                        if (!HasBytes(data, floatvalue_indice, 4)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                        Array.Reverse(data, floatvalue_indice, 4); float value = BitConverter.ToSingle(data, floatvalue_indice);
                        // WriteChannelValue sets answerstatus, and its boolean result marks the
                        // display row valid or not.
                        bool connessione = DeviceForASAP.WriteChannelValue(indirizzo_lun_set, channel_name, value, ref answerstatus);
                        //Attenzione che l'orario della write va messo anche se non va a buon fine
                        DateTime set_time = System.DateTime.Now;
                        DeviceForASAP.UpdateOrCreateWriteChannelGraphicRow(indirizzo_lun_set, channel_name, (float)value, set_time, connessione);

                        // Success is a plain acknowledgment with no payload.
                        if (answerstatus == Asap3EFIErrorCode.NoError) { MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist); }
                        else { SendAsapErrorMessage(asapcommand, (Asap3EFIErrorCode)answerstatus, ref loglist); }
                    }
                    break;

                // This branch resolves a calibration variable name to a map index that GET and
                // PUT_LOOK_UP_TABLE later use. Here a true result from GetCalibrationVariable
                // means the variable was found.
                case SELECT_LOOK_UP_TABLE:
                    {
                        Asap3CalibrationItem calibrationvariable = null;
                        Int16 Mapindex = 0;

                        if (!HasBytes(data, 4, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                        int indice_lun = 4; Int16 indirizzo_lun = 0; Array.Reverse(data, indice_lun, 2); indirizzo_lun = BitConverter.ToInt16(data, indice_lun);
                        if (!IsValidLUN(indirizzo_lun))
                        {
                            SendAsapErrorMessage(asapcommand, answerstatus, ref loglist);
                            break;
                        }
                        Int16 indice_nome_get = 6; Int16 lunghezza_nome_parametro = 0; Int16 che_se_ne_fa_della_lunghezza_lun_1 = 0; String nomemapvariabile = ""; CaricaStringaDaBufferASAP3(data, indice_nome_get, ref lunghezza_nome_parametro, ref che_se_ne_fa_della_lunghezza_lun_1, ref nomemapvariabile);

                        if (lunghezza_nome_parametro > 0)
                        {
                            // Asking again for the same LUN and name returns the index already
                            // assigned, so clients can select repeatedly without the registry
                            // growing.
                            if (DeviceForASAP.GetCalibrationVariable(nomemapvariabile, ref calibrationvariable)) { Mapindex = GetOrCreateMapIndex(indirizzo_lun, nomemapvariabile); }
                            else { answerstatus = Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND; }
                        }
                        else { answerstatus = Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND; }

                        if (answerstatus == Asap3EFIErrorCode.NoError)
                        {
                            // The payload is four big-endian words: map index, columns, rows and
                            // 0.
                            datafobyte = new byte[8];
                            totodatabyte = BitConverter.GetBytes(Mapindex);
                            Array.Reverse(totodatabyte);
                            Array.Copy(totodatabyte, 0, datafobyte, 0, totodatabyte.Length);

                            // If GetDimensions leaves them unchanged, both dimensions stay at 1.
                            int number_of_rows = 1;
                            int number_of_columns = 1;
                            calibrationvariable.GetDimensions(ref number_of_rows, ref number_of_columns);

                            totodatabyte = BitConverter.GetBytes((UInt16)(number_of_columns)); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 2, totodatabyte.Length);
                            totodatabyte = BitConverter.GetBytes((UInt16)(number_of_rows)); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 4, totodatabyte.Length);
                            totodatabyte = BitConverter.GetBytes((UInt16)(0)); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 6, totodatabyte.Length);
                            Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                        }
                        else
                        {
                            SendAsapErrorMessage(asapcommand, answerstatus, ref loglist);
                        }
                    }
                    break;

                // The only request field is the map index at offset 4. The LUN and variable name
                // come from the map registry, so SELECT_LOOK_UP_TABLE must have run first for that
                // index.
                case GET_LOOK_UP_TABLE:
                    Asap3CalibrationItem calibrationvariable2 = null;
                    if (!HasBytes(data, 4, 2)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    int indice_mapnumber = 4; Int16 map_index = 0; Array.Reverse(data, indice_mapnumber, 2); map_index = BitConverter.ToInt16(data, indice_mapnumber); indice_mapnumber += 2;//questo è il map index
                    String variable_name = "";
                    Int16 which_emulator_lun_get_map = 0;
                    float[] X_Vector = new float[0];
                    float[] Y_Vector = new float[0];
                    float[] Z_Matrix = new float[0];
                    String[,] formattedStringValuesMatrix = new string[0, 0];
                    DateTime map_get_time = System.DateTime.Now;
                    bool validmatrixvalues = false;
                    if (GetMapVariableCoordinates(map_index, ref which_emulator_lun_get_map, ref variable_name))
                    {
                        DeviceForASAP.GetCalibrationVariable(variable_name, ref calibrationvariable2);
                        // The device buffer is refreshed from the variable first, and only then
                        // are the axis and value arrays read out of it.
                        if (DeviceForASAP.ReadCalibrationVariableAndUpdateCalibrationBuffer(calibrationvariable2))
                        {
                            map_get_time = System.DateTime.Now;
                            if (DeviceForASAP.ReadCalibrationItemValues(calibrationvariable2, ref X_Vector, ref Y_Vector, ref Z_Matrix, ref formattedStringValuesMatrix))
                            {
                                validmatrixvalues = true;
                            }
                            else
                            {
                                answerstatus = Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE;
                            }
                        }
                        else
                        {
                            map_get_time = System.DateTime.Now;
                            answerstatus = Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE;
                        }
                    }
                    else
                    {
                        answerstatus = Asap3EFIErrorCode.EFI_ASAP3_MAP_NOT_FOUND;
                    }

                    if (answerstatus == Asap3EFIErrorCode.NoError)
                    {
                        // The payload is a count word, Y axis, X axis, three floats (minimum,
                        // maximum, increment) and the Y×X values. With X = 3 and Y = 2 the count
                        // is 2 + 3 + 3 + 6 = 14 floats, and the payload is 2 + 56 = 58 bytes.
                        datafobyte = new byte[2 + 4 * (Y_Vector.Length) + 4 * (X_Vector.Length) + 12 + (4 * (Y_Vector.Length * X_Vector.Length))];

                        int posizione_buffer_x = 0;
                        // The count is the number of floats that follow, not a byte count.
                        // PUT_LOOK_UP_TABLE expects the same formula.
                        totodatabyte = BitConverter.GetBytes((Int16)(Y_Vector.Length + X_Vector.Length + 3 + (Y_Vector.Length * X_Vector.Length))); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, 2); posizione_buffer_x = posizione_buffer_x + 2;
                        for (int loopb = 0; loopb < Y_Vector.Length; loopb++) { totodatabyte = BitConverter.GetBytes(Y_Vector[loopb]); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4; }
                        for (int loopb = 0; loopb < X_Vector.Length; loopb++) { totodatabyte = BitConverter.GetBytes(X_Vector[loopb]); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4; }

                        totodatabyte = BitConverter.GetBytes(calibrationvariable2.MinimunValue); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4;
                        totodatabyte = BitConverter.GetBytes(calibrationvariable2.MaximunValue); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4;
                        totodatabyte = BitConverter.GetBytes(calibrationvariable2.MinimumIncrement); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4;

                        int indice_z_maxtrix = 0;
                        // Z_Matrix is taken as row-major with Y as the outer index, so it must
                        // hold at least Y×X entries.
                        for (int loopb = 0; loopb < Y_Vector.Length; loopb++)
                        {
                            for (int loopc = 0; loopc < X_Vector.Length; loopc++)
                            {
                                totodatabyte = BitConverter.GetBytes(Z_Matrix[indice_z_maxtrix++]); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, posizione_buffer_x, totodatabyte.Length); posizione_buffer_x = posizione_buffer_x + 4;
                            }
                        }
                        Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
                        // The read display row is updated only on success. On failure only the
                        // error reply goes out.
                        DeviceForASAP.UpdateOrCreateReadCalibrationItemGraphicRow(which_emulator_lun_get_map, variable_name, X_Vector, Y_Vector, Z_Matrix, formattedStringValuesMatrix, map_get_time, validmatrixvalues);
                    }
                    else
                    {
                        SendAsapErrorMessage(asapcommand, answerstatus, ref loglist);
                    }
                    break;

                // The request holds the map index at offset 4 and a float count at offset 6, and
                // the floats follow in the same order GET_LOOK_UP_TABLE sends them.
                case PUT_LOOK_UP_TABLE:
                    Asap3CalibrationItem calibrationvariable3 = null;
                    if (!HasBytes(data, 4, 4)) { SendAsapErrorMessage(asapcommand, Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR, ref loglist); break; }
                    int indice_mapnumber_set = 4; Int16 map_index_set = 0; Array.Reverse(data, indice_mapnumber_set, 2); map_index_set = BitConverter.ToInt16(data, indice_mapnumber_set); indice_mapnumber_set += 2;//questo è il map index
                    Array.Reverse(data, indice_mapnumber_set, 2); int length = BitConverter.ToInt16(data, indice_mapnumber_set); indice_mapnumber_set += 2;
                    String variable_name_set = "";
                    Int16 which_emulator_lun_set_map = 0;
                    float[] X_Vector_Set = new float[0];
                    float[] Y_Vector_Set = new float[0];
                    float[] Z_Matrix_Set = new float[0];
                    String[,] formattedStringValuesMatrix_Set = new string[0, 0];
                    DateTime map_set_time = System.DateTime.Now;
                    bool validmatrixvalues_Set = false;

                    if (GetMapVariableCoordinates(map_index_set, ref which_emulator_lun_set_map, ref variable_name_set))
                    {
                        DeviceForASAP.GetCalibrationVariable(variable_name_set, ref calibrationvariable3);//NON LEGGO LE CURVE PERCHE DEVO SOLTANTO SCRIVERLE

                        // The count must match the variable's own breakpoints, and the telegram
                        // must really hold that many floats. Example: Bp1Count 3 and Bp2Count 2
                        // require 2 + 3 + 3 + 6 = 14, which is 56 bytes after offset 8.
                        if (length == (calibrationvariable3.DescriptorItem.Bp1Count + calibrationvariable3.DescriptorItem.Bp2Count + 3 + (calibrationvariable3.DescriptorItem.Bp1Count * calibrationvariable3.DescriptorItem.Bp2Count)) && HasBytes(data, indice_mapnumber_set, length * 4))
                        {
                            // Y has Bp2Count points and comes first, X has Bp1Count, as
                            // GET_LOOK_UP_TABLE sends them.
                            Y_Vector_Set = new float[calibrationvariable3.DescriptorItem.Bp2Count];
                            for (int loopb = 0; loopb < Y_Vector_Set.Length; loopb++)
                            {
                                Array.Reverse(data, indice_mapnumber_set, 4); Y_Vector_Set[loopb] = BitConverter.ToSingle(data, indice_mapnumber_set); indice_mapnumber_set += 4;// questo è il riferimento Y
                            }

                            X_Vector_Set = new float[calibrationvariable3.DescriptorItem.Bp1Count];
                            for (int loopb = 0; loopb < X_Vector_Set.Length; loopb++)
                            {
                                Array.Reverse(data, indice_mapnumber_set, 4); X_Vector_Set[loopb] = BitConverter.ToSingle(data, indice_mapnumber_set); indice_mapnumber_set += 4;// questo è il riferimento X
                            }

                            // Minimum, maximum and step have to be read to move the cursor past
                            // them to the Z values.
                            Array.Reverse(data, indice_mapnumber_set, 4); var valuex_min_Set = BitConverter.ToSingle(data, indice_mapnumber_set); indice_mapnumber_set += 4;// questo è il min
                            Array.Reverse(data, indice_mapnumber_set, 4); var valuex_max_Set = BitConverter.ToSingle(data, indice_mapnumber_set); indice_mapnumber_set += 4;// questo è il max
                            Array.Reverse(data, indice_mapnumber_set, 4); var step_Set = BitConverter.ToSingle(data, indice_mapnumber_set); indice_mapnumber_set += 4;// questo è lo step

                            Z_Matrix_Set = new float[calibrationvariable3.DescriptorItem.Bp1Count * calibrationvariable3.DescriptorItem.Bp2Count];
                            int indice_z_maxtrix = 0;
                            // Z row by row, Y as the outer loop, as GET_LOOK_UP_TABLE sends it.
                            for (int loopb = 0; loopb < Y_Vector_Set.Length; loopb++)
                            {
                                for (int loopc = 0; loopc < X_Vector_Set.Length; loopc++)
                                {
                                    Array.Reverse(data, indice_mapnumber_set, 4);
                                    Z_Matrix_Set[indice_z_maxtrix++] = BitConverter.ToSingle(data, indice_mapnumber_set);
                                    indice_mapnumber_set = indice_mapnumber_set + +4;
                                }
                            }

                            // The values go into the device's calibration buffer first, and the
                            // buffer is then written out. Either step failing gives
                            // OPERATION_FAILED.
                            if (DeviceForASAP.WriteCalibrationItemValues(calibrationvariable3, ref X_Vector_Set, ref Y_Vector_Set, ref Z_Matrix_Set, ref formattedStringValuesMatrix_Set))
                            {
                                if (DeviceForASAP.WriteCalibrationVariableFromUpdatedCalibrationBuffer(calibrationvariable3))
                                {
                                    map_set_time = System.DateTime.Now;
                                    validmatrixvalues_Set = true;
                                }
                                else
                                {
                                    map_set_time = System.DateTime.Now;
                                    validmatrixvalues_Set = false;
                                    answerstatus = Asap3EFIErrorCode.EFI_ASAP3_OPERATION_FAILED;
                                }
                            }
                            else
                            {
                                answerstatus = Asap3EFIErrorCode.EFI_ASAP3_OPERATION_FAILED;
                            }
                        }
                        else
                        {
                            answerstatus = Asap3EFIErrorCode.EFI_ASAP3_OPERATION_FAILED;
                        }
                    }
                    else
                    {
                        answerstatus = Asap3EFIErrorCode.EFI_ASAP3_MAP_NOT_FOUND;
                    }

                    // A failed write sends only the error, with no display update.
                    if (answerstatus == Asap3EFIErrorCode.NoError)
                    {
                        MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, messaggio_di_stato_ASAP), ref loglist);
                        DeviceForASAP.UpdateOrCreateWriteCalibrationItemGraphicRow(which_emulator_lun_set_map, variable_name_set, X_Vector_Set, Y_Vector_Set, Z_Matrix_Set, formattedStringValuesMatrix_Set, map_set_time, validmatrixvalues_Set);
                    }
                    else
                    {
                        SendAsapErrorMessage(asapcommand, answerstatus, ref loglist);
                    }
                    break;
                
                default:
                    // Unknown commands get an acknowledgment that echoes the command with a fixed
                    // non-zero status, and the event is logged.
                    MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(asapcommand, 22102), ref loglist);
                    SuperDebugPrintAndLog("unknown command!", ref loglist);
                        break;
            }
        }

        /// <summary>
        /// Only the most recent LUN is valid. After selecting two different file pairs, Count is 3
        /// and only LUN 2 passes, while LUN 0, the placeholder, never passes once a real LUN
        /// exists.
        /// </summary>
        public static bool IsValidLUN(Int16 givenLUN)
        {
            return (givenLUN == (emulatorLuns.Count - 1));
        }

        /// <summary>
        /// Comparing offset against Length - count avoids overflowing offset + count. With a
        /// 10-byte buffer, offset 8 with count 2 passes and count 3 fails.
        /// </summary>
        private static bool HasBytes(byte[] buffer, int offset, int count)
        {
            return buffer != null && offset >= 0 && count >= 0 && offset <= buffer.Length - count;
        }

        /// <summary>
        /// The buffer is sent unchanged over whichever transport ASAP3CommunicationMode names.
        /// Failures are logged, not thrown: socket errors and partial sends on TCP, and exceptions
        /// on serial.
        /// </summary>
        public static void SendBufferToAusy(Byte[] buffer, ref List<string> loglist) //Funzione per inviare direttamente il buffer
        {
            if (ASAP3CommunicationMode == transport.TCPIP)
            {
                System.Threading.Thread.Sleep(AnswerDelay);
                var returnvalue = TCPclient.Send(buffer, 0, buffer.Length, System.Net.Sockets.SocketFlags.None, out System.Net.Sockets.SocketError errorCode);
                if (errorCode != System.Net.Sockets.SocketError.Success) { SuperDebugPrintAndLog("ERROR: " + errorCode.ToString(), ref loglist); }
                else
                { if (returnvalue != buffer.Length) { SuperDebugPrintAndLog("LENGTH CHECK ERROR: " + buffer.Length.ToString() + " ! " + returnvalue.ToString(), ref loglist); } }
                String debugstring = ByteArrayToHexViaStringBuilder(buffer);
                SuperDebugPrintAndLog("MC  : " + debugstring + Environment.NewLine, ref loglist);
            }
            else if (ASAP3CommunicationMode == transport.RS232)
            {
                System.Threading.Thread.Sleep(AnswerDelay);
                try { Asap3SerialPort.Write(buffer, 0, buffer.Length); }
                catch (Exception e) { SuperDebugPrintAndLog("ERROR: " + e.ToString(), ref loglist); }
                String debugstring = ByteArrayToHexViaStringBuilder(buffer);
                SuperDebugPrintAndLog("MC  : " + debugstring + Environment.NewLine, ref loglist);
            }
        }

        public static void Send_macro(Byte[] buffer, ref List<string> loglist) //Funzione per salvare il buffer e poi inviarlo
        {
            // The copy matters because the caller's array may be reused. The copy is what REPEAT
            // later resends.
            Array.Resize<Byte>(ref lastsentbuffer, buffer.Length); Array.Copy(buffer, lastsentbuffer, buffer.Length);
            SendBufferToAusy(buffer, ref loglist);
        }

        /// <summary>
        /// Bypasses lastsentbuffer, so acknowledgments are never what a REPEAT resends.
        /// </summary>
        public static void MC_Send_Acknowledgment(byte[] buffer, ref List<string> loglist)
        {
            SendBufferToAusy(buffer, ref loglist);
        }

        public static void ReSend_Last_Telegram(ref List<string> loglist)
        {
            SendBufferToAusy(lastsentbuffer, ref loglist);
        }

        /// <summary>
        /// Sends a REPEAT-coded acknowledgment with a fixed status word. ParseCommand does not call
        /// it.
        /// </summary>
        public static void MC_Says_Repeat_Please(ref List<string> loglist)
        {
            MC_Send_Acknowledgment(GetAcknwoledgmentBuffer(REPEAT_COMMAND, 61166), ref loglist);
        }

        public static void SuperDebugPrintAndLog(String messagestring, ref List<string> loglist)
        {
            // Each log line is prefixed with the local time to the millisecond, for example
            // "14:03:07.512 unknown command!".
            String toto = DateTime.Now.ToString("HH:mm:ss.fff") + " " + messagestring;
            loglist.Add(toto);
        }

        public static void ClearAllData()
        {
            // Resets the LUN list, client name, map registry and counter, and all four channel and
            // calibration lists. serverName, the transport settings and lastsentbuffer are kept.
            emulatorLuns = new List<Asap3EmulatorLUN>(); ausyName = ""; mapRegistry = new List<ChannelRecord>(); lastMapIndex = 0; LoopReadingAsapChannels.Clear(); WriteAsapChannels.Clear(); LoopReadingAsapCalibrationItems.Clear(); WriteAsapCalibrationItems.Clear();
        }

        /// <summary>
        /// Map indices start at 1; names are trimmed before lookup so padded names match.
        /// </summary>
        private static Int16 GetOrCreateMapIndex(Int16 emulator_lun, String variablename)
        {
            // The same name on a different LUN gets its own index. For example, the first new pair
            // gets 1, the next new pair 2, and repeating the first pair returns 1 again.
            variablename = variablename.Trim();
            Int16 answer;
            foreach (ChannelRecord existingmap in mapRegistry) { if (existingmap.EmulatorLun == emulator_lun && existingmap.VariableName == variablename) { return existingmap.MapIndex; } }
            answer = lastMapIndex = (Int16)(lastMapIndex + 1);
            mapRegistry.Add(new ChannelRecord(emulator_lun, variablename, answer));
            return answer;
        }

        /// <summary>
        /// Returns the first record with that index. On a miss it returns false and leaves both ref
        /// values unchanged.
        /// </summary>
        public static bool GetMapVariableCoordinates(Int16 mapnumber, ref Int16 emulatorLun, ref String variableName)
        {
            foreach (ChannelRecord map in mapRegistry)
            {
                if (map.MapIndex == mapnumber)
                {
                    emulatorLun = map.EmulatorLun;
                    variableName = map.VariableName;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Reads a big-endian length word at index, reversing it in place, and then that many UTF-8
        /// bytes, trimmed. stringLength returns the raw length, and dumstringlength the length
        /// rounded up to even, which is how far past the length word the next field starts. A
        /// length of 5 gives 6. It returns false when the word or the string runs past the buffer,
        /// and a zero or negative length yields an empty string.
        /// </summary>
        private static bool CaricaStringaDaBufferASAP3(byte[] data, Int16 index, ref Int16 stringLength, ref Int16 dumstringlength, ref String stringatornata)
        {
            bool answer = true;
            if (!HasBytes(data, index, 2))
            {
                stringLength = 0;
                dumstringlength = 0;
                return false;
            }
            Array.Reverse(data, index, 2); stringLength = BitConverter.ToInt16(data, index);
            if (stringLength > 0)
            {
                int last_index = index + 2;
                if (last_index < data.Length)
                {
                    if (last_index + stringLength <= data.Length)
                    {
                        stringatornata = (Encoding.UTF8.GetString(data, last_index, stringLength)).Trim();
                    }
                    else
                    {
                        answer = false;
                    }
                }
                else
                {
                    answer = false;
                }
            }
            else
            {
                stringatornata = "";
            }
            dumstringlength = stringLength;
            if ((dumstringlength % 2) == 1) { dumstringlength += 1; } //Sistemo la lunghezza del blocco perchč Ausy continua a saltare dietro leggendo le stringhe are se fossero a lunghezza pari
            return answer;
        }

        /// <summary>
        /// Pads odd-length text with one space. "Range error" (11 characters) becomes "Range error
        /// " (12).
        /// </summary>
        private static string AggiustaLunghezzaStringa(string input)
        {
            if ((input.Length % 2) == 1) { input = input + " "; }
            return input;
        }

        /// <summary>
        /// Translates a server code into the number sent to the client. Under ATI each defined code
        /// maps to its same-numbered ATI code, and anything else, such as 10001, passes through.
        /// </summary>
        private static UInt16 ConvertASAP3ServerStatusToASAP3ClientStatus(Asap3EFIErrorCode serverstatus)
        {
            if (ASAP3CurrentDialect == (Int16)Asap3Dialect.ATI)
            {
                switch ((UInt16)serverstatus)// Gestisco l'errore specifico
                {
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_MESSAGE_SYNTAX_ERROR;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_RANGE_ERROR: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_RANGE_ERROR;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_OPERATION_FAILED: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_OPERATION_FAILED;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_NOT_INITIALIZED: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_NOT_INITIALIZED;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_DEVICE_NOT_FOUND: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_DEVICE_NOT_FOUND;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_EMULATOR_NOT_FOUND: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_EMULATOR_NOT_FOUND;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_MAP_NOT_FOUND: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_MAP_NOT_FOUND;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_DATA_NOT_AVAILABLE;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_COULD_NOT_CHANGE: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_COULD_NOT_CHANGE;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_INVALID_ACCESS_MODE: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_INVALID_ACCESS_MODE;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_VALUE_NOT_FOUND;
                    case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_RECORDER_NOT_INITIALIZED: return (UInt16)Asap3ATIErrorCode.ATI_ASAP3_RECORDER_NOT_INITIALIZED;
                    default:
                        return (UInt16)serverstatus;
                }
            }
            else
            {
                return (UInt16)serverstatus;
            }
        }

        /// <summary>
        /// Gives the human-readable text placed in error replies, always padded to even length.
        /// Codes without an entry are spelled as "Error " plus the enum's string form.
        /// </summary>
        private static string ConvertASAP3ServerStatusToErrorString(Asap3EFIErrorCode serverstatus)
        { //The following errors have been defined
            string returnstring = "";
            switch ((UInt16)serverstatus)
            {
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_MESSAGE_SYNTAX_ERROR: returnstring = "Message syntax error"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_RANGE_ERROR: returnstring = "Range error"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_OPERATION_FAILED: returnstring = "Operation failed"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_NOT_INITIALIZED: returnstring = "Not initialized"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_DEVICE_NOT_FOUND: returnstring = "Device specified by the destination ID was not found"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_EMULATOR_NOT_FOUND: returnstring = "Emulator not found"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_MAP_NOT_FOUND: returnstring = "Map not found"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_DATA_NOT_AVAILABLE: returnstring = "Data value not currently available"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_COULD_NOT_CHANGE: returnstring = "Could not change"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_INVALID_ACCESS_MODE: returnstring = "Invalid access mode"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_VALUE_NOT_FOUND: returnstring = "Value name not found"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_ASAP3_RECORDER_NOT_INITIALIZED: returnstring = "Recorder not initialized"; break;
                case (UInt16)Asap3EFIErrorCode.EFI_UNAUTHORIZED_FEATURE: returnstring = "Unauthorized Feature"; break;
                default: returnstring = "Error " + serverstatus.ToString(); break;
            }
            return AggiustaLunghezzaStringa(returnstring);
        }

        /// <summary>
        /// Error payload: client code word, text length word, text. The reply status is 0xFFFF. It
        /// goes through Send_macro, so a REPEAT resends it. "Map not found" pads to 14 characters,
        /// giving an 18-byte payload and a 26-byte telegram.
        /// </summary>
        private static void SendAsapErrorMessage(Int16 asapcommand, Asap3EFIErrorCode serverstatus, ref List<string> loglist)
        {
            string stringaerrore = ConvertASAP3ServerStatusToErrorString(serverstatus);
            Int16 lunghezza_stringa = (Int16)stringaerrore.Length;
            byte[] datafobyte = new byte[4 + lunghezza_stringa];
            byte[] totodatabyte = BitConverter.GetBytes((Int16)ConvertASAP3ServerStatusToASAP3ClientStatus(serverstatus)); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 0, totodatabyte.Length);
            totodatabyte = BitConverter.GetBytes(lunghezza_stringa); Array.Reverse(totodatabyte); Array.Copy(totodatabyte, 0, datafobyte, 2, totodatabyte.Length);
            Array.Copy(Encoding.UTF8.GetBytes(stringaerrore), 0, datafobyte, 4, lunghezza_stringa);
            UInt16 messaggio_di_stato_ASAP = 0xFFFF;
            Send_macro(BuildAnswer(asapcommand, messaggio_di_stato_ASAP, datafobyte), ref loglist);
        }

        /// <summary>
        /// A value type, so any change to an element of the shared lists has to be written back
        /// through the indexer.
        /// </summary>
        public struct AsapChannelType
        {
            public string channelname;
            public Int16 emulatorLUN;
            public bool validValue;
            public float value;
            public DateTime readWriteTime;
        }

        public struct AsapCalibrationItemType
        {
            public string calibrationitemname;
            public Int16 emulatorLUN;
            public bool validValue;
            public float[] xValues;
            public float[] yValues;
            public float[] zValues;
            public string[,] FormattedStringValuesMatrix;
            public DateTime readWriteTime;
        }

        /// <summary>
        /// Picks the path in SendBufferToAusy. Only RS232 and TCPIP actually send anything.
        /// </summary>
        public enum transport
        {
            UNDEFINED = -1,
            RS232 = 0,
            TCPIP = 1,
            SYSTEMCALL = 2
        }
    }
}
