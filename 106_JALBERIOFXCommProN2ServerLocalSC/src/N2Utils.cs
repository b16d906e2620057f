/*
 * Builds command frames for N2 devices and checks and decodes their replies. Nearly every field
 * byte travels as two uppercase hex characters between a one-character header and a carriage
 * return. Each Make method allocates an array sized for its fields and writes address, command and
 * payload at odd offsets through the Serialize helpers. It then calls DecorateMessageInPlace,
 * which must come last because it sums the characters already written. Each Parse method first
 * passes the reply through CheckReplyMsg, and only on success tests length and decodes fields with
 * the Deserialize helpers. The class holds no mutable state.
 */
using System;

using JALBERIO.FXCommProN2.Utils;

namespace JALBERIO.FXCommProN2.Server.LocalSCI
{
    /// <summary>
    /// Live format: [SOH]{N2addr:2}{N2cmd:2}{payload:...}{chksum:2}[EOH]
    /// Data format: (AMBIGUOUS - Murky Points vary in this)
    ///		BIENARY: {payload:2*n|4*n}
    ///		HEX: {length:2}{payload:2*n}
    ///	NOTES:
    ///	 SOH: Start of Header
    ///	 EOH: End of Header
    ///	 Live: Formatted ASCII
    ///	 Disk: Formatted from Flat (Binary) field
    /// </summary>
    public class N2Utils
    {
        #region Static Constants

        // Our HEX CODEC
        //
        private static readonly byte[] NIBBLE_TO_CHAR = new byte[] {
            (byte) '0', (byte) '1', (byte) '2', (byte) '3', (byte) '4', (byte) '5', (byte) '6', (byte) '7', 
            (byte) '8', (byte) '9', (byte) 'A', (byte) 'B', (byte) 'C', (byte) 'D', (byte) 'E', (byte) 'F'
        };

        // {Frame Mark (1), ..., Cksum (2), End Mark(1)}
        private const int HEADER_TRAILER_N_BYTES = 1 + 2 + 1;

        // N2 spec says that any unsolicited message MUST have a length byte, so the minimum
        // valid data length is 2 bytes.
        private const int MINIMUM_REPLY_SIZE = 2;

        /// <summary>
        /// Requests start with '&gt;', replies start with 'A' or 'N', and both end with carriage
        /// return 0x0d, which CheckReplyMsg requires as the last byte of every reply.
        /// </summary>
        private const byte BYTE_HEADER_REQUEST = (byte)'>';
        private const byte BYTE_HEADER_REPLY_ACK = (byte)'A';
        private const byte BYTE_HEADER_REPLY_NACK = (byte)'N';
        private const byte BYTE_END_OF_REQUEST = 0x0d;

        #endregion Static Constants 

        #region Static Factories - IdentifyDevice (Ping)

        // VERSION CHECK

        public static byte[] MakeIdentifyDeviceRequest(byte n2Address)
        {
            // NOTES
            //	0x46 (70) is the ascii code for 'F'.
            //	0x3f (63) is the ascii code for '?'.
            //	Using the '?' with a device that does not support it
            //		results in the device sending a 'N' in response.
            //	Using the 'F' with a device that does not support it
            //		results in the device sending nothing in response.
            byte[] request = new byte[7];
            // The frame is seven bytes: '>' at 0, address at 1-2, the raw character 'F' at 3 (not
            // hex-encoded, unlike other commands), checksum at 4-5 and CR at 6. The checksum
            // therefore includes the code 0x46 of 'F'.
            SerializeByte(request, 1, n2Address);
            request[3] = (byte)'F'; // or use '?'.
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseIdentifyDeviceReply(byte[] msg, out int model)
        {
            // CheckReplyMsg runs before the length test, so an 'N' or malformed reply returns its
            // own status first. A valid reply is 'A', the model as two hex characters at 1-2,
            // checksum at 3-4 and CR; model stays 0 on every failure path.
            int status = CheckReplyMsg(msg, true);
            model = 0;
            if (status != 0) return status;
            if (msg.Length != 6)
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;
            model = DeserializeByte(msg, 1);
            return status;
        }

        /// <summary>
        /// reference: Revision Ver: 4700xF0 of e:Spec_N2_Open_4.07 / 7.4.6
        /// </summary>
        public static byte[] MakeHasPointRequest(byte n2Address, byte n2Region, byte n2Point)
        {
            // A has-point probe is a plain read of attribute 2 of the point, and
            // ParseHasPointReply interprets the read reply.
            return MakeReadPointRequest(n2Address, n2Region, n2Point, 2);
        }

        public static int ParseHasPointReply(byte[] msg, out bool bHasPoint)
        {
            bHasPoint = false;
            byte[] data;
            int status = ParseReadPointReply(msg, out data);
            if (status != N2Status.NM_NO_ERROR)
            {
                // Only a status with the top bit set and low byte 0x10 under mask 0x800000FF
                // becomes status 0 with bHasPoint left false. For example, 0x80000010 gives 0 and
                // false, while any other failure is returned unchanged, also with false.
                if ((status & unchecked((int)0x800000FF)) == unchecked((int)0x80000010))
                {
                    status = 0;
                }
            }
            else
            {
                bHasPoint = true;
            }
            return status;
        }

        #endregion Static Factories - IdentifyDevice (Ping)

        #region Static Factories - StatusUpdate

        public static byte[] MakeStatusUpdateRequest(byte n2Address)
        {
            // Eight bytes: address at 1-2, command 0x09 at 3-4, checksum at 5-6, CR at 7. With
            // address 0x01 the summed characters are '0','1','0','9' (0x30+0x31+0x30+0x39 = 0xCA),
            // so the frame reads '>0109CA' then CR.
            byte[] request = new byte[8];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, 0x09);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseStatusUpdateReply(byte[] msg, out byte[] statusBytes)
        {
            int status = CheckReplyMsg(msg, true);
            statusBytes = null;
            if (status != 0) return status;
            // Exactly twelve data bytes are required: 4 framing bytes plus 24 hex characters gives
            // 28, and the bytes are decoded from positions 1 through 24.
            if (msg.Length != N2Utils.HEADER_TRAILER_N_BYTES + 12 * 2) 
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;
            statusBytes = DeserializeBytes(msg, 1, 6 * 2);
            return status;
        }

        #endregion Static Factories - StatusUpdate

        #region UploadRecord - (0x83)

        public static byte[] MakeUploadRecordRequest(byte n2Address, int recordID)
        {
            // Twelve bytes with recordID as a big-endian ushort in four characters at 5-8. The
            // cast keeps only the low 16 bits, so 0x12345 is sent as '2345'.
            byte[] request = new byte[12];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, 0x83);
            SerializeUshort(request, 5, (ushort) recordID);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseUploadRecordReply(byte[] msg, out byte[] rawValue, out bool bLastRecord)
        {
            int status = CheckReplyMsg(msg, true);
            bLastRecord = false;
            rawValue = null;
            if (status != 0) return status;
            // Reply layout after 'A': last-record flag at 1-2 (only the value 1 counts as last), a
            // total length at 3-6, a data length at 7-10 and data from 11.
            bLastRecord = (DeserializeByte(msg, 1) == 1);
            // discard totalLength in this case, since it is given by the data length in the reply.
            ushort totalLength = DeserializeUshort(msg, 3);

            // The length field counts hex characters, so halving gives bytes: a field of 0x0006
            // yields 3 bytes decoded from positions 11 to 16. If the field points past the end of
            // msg, DeserializeByte throws WrongParseException.
            ushort nBytes = (ushort) (DeserializeUshort(msg, 7) / 2);
            rawValue = new byte[nBytes];
            rawValue = DeserializeBytes(msg, 11, nBytes);
            return status;
        }

        #endregion UploadRecord - (0x83)

        #region DownloadRecord - (0x93)

        public static byte[] MakeDownloadRecordRequestEx(byte n2Address, byte N2CMD, int recordID,
            byte[] record, int offset, int nBytes, bool bLast)
        {
            // Size is 18 + 2*nBytes: header 1, address 2, command 2, last flag 2, recordID 4, data
            // length 4, data 2*nBytes, checksum 2 and CR 1. The fields land at offsets 1, 3, 5, 7,
            // 11 and 15.
            byte[] request = new byte[
                1 + 2 + 2 + 2 + 4 + 4 + 2 * nBytes + 2 + 1];

            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, N2CMD);
            SerializeByte(request, 5, (byte)((bLast) ? 1 : 0));
            SerializeUshort(request, 7, (ushort)recordID);
            // The length written is the count of hex characters, not bytes: nBytes 3 is sent as
            // '0006'.
            SerializeUshort(request, 11, (ushort)(2 * nBytes));
            // Copies record[offset] through record[offset + nBytes - 1], so that range must lie
            // inside record.
            SerializeBytes(request, 15, record, offset, nBytes);

            DecorateMessageInPlace(request);
            return request;
        }

        public static byte[] MakeDownloadCustomRecordRequest_3ByteRecordID(byte n2Address, byte N2CMD,
            byte[] recordID, byte[] record, int offset, int nBytes, bool bLast, int lengthType)
        {
            // Size is 16 + 2*lengthType + 2*nBytes: header, address, command, a two-character flag
            // (written as 1 + 1), six characters of record ID at 7-12, then the data length, data,
            // checksum and CR.
            byte[] request = new byte[
                1 + 2 + 2 + 1 + 1 + 6 + lengthType * 2 + 2 * nBytes + 2 + 1];

            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, N2CMD);
            SerializeByte(request, 5, (byte)((bLast) ? 1 : 0));
            // Exactly three bytes are taken from recordID starting at index 0, so it needs at
            // least three elements.
            SerializeBytes(request, 7, recordID, 0, 3);

            // lengthType 1 writes the character count as one byte at 13-14 with data from 15, and
            // it holds 2*nBytes exactly only for nBytes up to 127. Any other value writes a
            // four-character ushort at 13-16. The data offset 13 + 2*lengthType and the allocated
            // size match that only for 2, so lengthType must be 1 or 2.
            if (1 == lengthType)
            {
                SerializeByte(request, 13, (byte)(2 * nBytes));
            }
            else
            {
                SerializeUshort(request, 13, (ushort)(2 * nBytes));
            }
            SerializeBytes(request, 13 + (lengthType * 2), record, offset, nBytes);

            DecorateMessageInPlace(request);
            return request;
        }
        public static byte[] MakeDownloadRecordRequest(byte n2Address, int recordID,
            byte[] record, int offset, int nBytes, bool bLast)
        {
            // Same layout as MakeDownloadRecordRequestEx with the command fixed at 0x93. For
            // nBytes 2 the frame is 22 bytes, with data at 15-18, checksum at 19-20 and CR at 21.
            byte[] request = new byte[
                1 + 2 + 2 + 2 + 4 + 4 + 2 * nBytes + 2 + 1];

            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, 0x93);
            SerializeByte(request, 5, (byte)((bLast) ? 1 : 0));
            SerializeUshort(request, 7, (ushort)recordID);
            SerializeUshort(request, 11, (ushort)(2 * nBytes));
            SerializeBytes(request, 15, record, offset, nBytes);

            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseDownloadRecordReply(byte[] msg)
        {
            // Checks characters, CR and header only: bChecksum is false, and no length or data is
            // examined.
            int status = CheckReplyMsg(msg, false);
            return status;
        }

        #endregion DownloadRecord - (0x93)

        #region BeginDownload - 0x90

        public static byte[] MakeBeginDownloadRequest(byte n2Address, byte subCommand)
        {
            byte[] request = new byte[8];
            // The sub-command is OR-ed into 0x90, so 0x01 sends 0x91; bits above the low nibble
            // also change the command, e.g. 0x20 gives 0xB0.
            byte cmd = (byte)(0x90 | subCommand);
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, cmd);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseBeginDownloadReply(byte[] msg, out bool bReady)
        {
            int status = CheckReplyMsg(msg, true);
            bReady = false;
            if (status != 0) return status;
            if (msg.Length != 6)
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;
            // bReady is true only when the flag at 1-2 decodes to exactly 1; any other value, such
            // as 2, gives false with a success status.
            bReady = (DeserializeByte(msg, 1) == 1);
            return status;
        }

        #endregion BeginDownload - 0x90

        #region EndDownload - 0x94

        public static byte[] MakeEndDownloadRequest(byte n2Address)
        {
            // Command-only frame of eight bytes like the status update, with command 0x94.
            byte[] request = new byte[8];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, 0x94);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseEndDownloadReply(byte[] msg)
        {
            return (CheckReplyMsg(msg, false));
        }

        #endregion EndDownload - 0x94

        #region Time Synch

        public static byte[] MakeTimeSynchRequest(byte n2Address)
        {
            // Twenty-four bytes: address at 1-2 and command 0x00 at 3-4. Eight one-byte time
            // fields follow at 5, 7, …, 19, then the checksum at 21-22 and CR at 23. i advances by
            // two after each field because every byte takes two characters.
            byte[] request = new byte[24];
            int i = 1;
            SerializeByte(request, i, n2Address);
            i += 2;
            SerializeByte(request, i, 0x00);
            i += 2;
            // Reads local time once, so every field comes from the same instant.
            DateTime now = DateTime.Now;
            // in the Revision: Ver: 4700xF0 of e:Spec_N2_Open_4.07   / 7.11.6 the data field order is 
            //
            //PK (N/A)    S1    ?           N2 index 00, data bytes 1 2(MSB), Resrv'd, 0x00 for PC's or BAS
            //1 NIU   200   UI2            N2 index 01-02, data bytes    3(MSB) 4(LSB), Year             0-9999
            //2 NIU    21   B1             N2 index    03, data bytes          5, Month            1-12
            //3 NIU    22   B1             N2 index    04, data bytes          6, Day              1-31
            //4 NIU    20   B1             N2 index    05, data bytes          7, Day of week (n/a)    1-7
            //5 NIU    23   B1             N2 index    06, data bytes          8, Hour             0-24
            //6 NIU    24   B1             N2 index    07, data bytes          9, Minute           0-59
            //7 NIU    25   B1             N2 index    08, data bytes         10, Second           0-59
            
            ushort year = (ushort) now.Year;
            // The year goes out big-endian across two fields: a year of 0x1234 gives MSB 0x12 as
            // '12' and LSB 0x34 as '34'.
            byte yearLSB = (byte)(year & 0x00ff);
            byte yearMSB = (byte)((year & 0xff00) >> 8);
            SerializeByte(request, i, yearMSB);
            i += 2;
            SerializeByte(request, i, yearLSB);
            i += 2;
            SerializeByte(request, i, (byte)now.Month);
            i += 2;
            SerializeByte(request, i, (byte)now.Day);
            i += 2;
            byte toN2DOW;
            // Maps DayOfWeek's Sunday-based 0-6 to 1-7 with Sunday as 1, so Wednesday (3) is sent
            // as 4. The default branch is taken only for values outside the enum.
            switch (now.DayOfWeek)
            {
                case DayOfWeek.Sunday:
                    toN2DOW = 1;
                    break;
                case DayOfWeek.Monday:
                    toN2DOW = 2;
                    break;
                case DayOfWeek.Tuesday:
                    toN2DOW = 3;
                    break;
                case DayOfWeek.Wednesday:
                    toN2DOW = 4;
                    break;
                case DayOfWeek.Thursday:
                    toN2DOW = 5;
                    break;
                case DayOfWeek.Friday:
                    toN2DOW = 6;
                    break;
                case DayOfWeek.Saturday:
                    toN2DOW = 7;
                    break;
                default:
                    toN2DOW = 1;
                    break;
            }
            SerializeByte(request, i, toN2DOW);
            i += 2;
            SerializeByte(request, i, (byte)now.Hour);
            i += 2;
            SerializeByte(request, i, (byte)now.Minute);
            i += 2;
            // No increment follows the last field: seconds fill 19-20 and DecorateMessageInPlace
            // fills 21-23.
            SerializeByte(request, i, (byte)now.Second);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseTimeSynchReply(byte[] msg)
        {
            return (CheckReplyMsg(msg, false));
        }

        #endregion Time Synch

        #region WritePoint - (0x20 + regionIndex)

        public static byte[] MakeWritePointRequest(byte n2Address, byte regionIndex, byte pointIndex, byte attributeIndex, byte[] rawValue)
        {
            // Please infer *regionIndex* from "region of a point" in the KMCNetworkConfigurationN2, and hence in the LayoutGeneric.
            byte regionCmd = (byte)(0x20 | (regionIndex & 0x0f));
            byte[] request = null;
            // Only the low nibble of regionIndex enters the command (region 3 gives 0x23, region 6
            // gives 0x26), while this test compares the whole byte. Regions 5 and above get no
            // attribute field.
            if (regionIndex >= 5)
            {
                // 0x25 and above, or [5 and above]: No attribute field
                request = new byte[10 + 2 * rawValue.Length];
                // Size is 10 + 2*len with the value from 7. A two-byte value makes a 14-byte frame
                // with the checksum at 11-12 and CR at 13.
                SerializeByte(request, 1, n2Address);
                SerializeByte(request, 3, regionCmd);
                SerializeByte(request, 5, pointIndex);
                SerializeBytes(request, 7, rawValue);
            }
            else
            {
                // Before 0x25: have attribute field
                request = new byte[12 + 2 * rawValue.Length];
                // Size is 12 + 2*len with the attribute at 7-8 and the value from 9. An empty
                // rawValue still yields a 12-byte frame.
                SerializeByte(request, 1, n2Address);
                SerializeByte(request, 3, regionCmd);
                SerializeByte(request, 5, pointIndex);
                SerializeByte(request, 7, attributeIndex);
                SerializeBytes(request, 9, rawValue);
            }
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseWritePointReply(byte[] reply)
        {
            return (CheckReplyMsg(reply, false));
        }

        #endregion WritePoint - (0x20 + n)

        #region ReadPoint - (0x10 + regionIndex)

        public static byte[] MakeReadPointRequest(byte n2Address, byte regionIndex, byte pointIndex, byte attributeIndex)
        {
            // Please infer *regionIndex* from "region of a point" in the KMCNetworkConfigurationN2, and hence in the LayoutGeneric.
            byte regionCmd = (byte)(0x10 | (regionIndex & 0x0f));
            // Fixed twelve bytes: command 0x10 OR the region's low nibble (region 2 gives 0x12),
            // point at 5-6, attribute at 7-8, checksum at 9-10, CR at 11.
            byte[] request = new byte[12];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, regionCmd);
            SerializeByte(request, 5, pointIndex);
            SerializeByte(request, 7, attributeIndex);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseReadPointReply(byte[] msg, out byte[] rawValue)
        {
            int status = CheckReplyMsg(msg, true);
            rawValue = null;
            if (status != 0) return status;
            // Accepts 6 to 14 bytes, which is one to five data bytes between 'A' and the checksum.
            // A 10-byte reply gives (10 - 4) / 2 = 3 bytes; an odd length such as 11 also gives 3.
            if (msg.Length < HEADER_TRAILER_N_BYTES + 2 || msg.Length > HEADER_TRAILER_N_BYTES + 5 * 2)
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;
            int nBytes = (msg.Length - HEADER_TRAILER_N_BYTES) / 2;
            rawValue = DeserializeBytes(msg, 1, nBytes);
            return status;
        }

        #endregion ReadPoint - (0x10 + n)

        #region Overrides
        public static byte[] MakeOverrideRequest(byte n2Address, byte regionIndex, byte pointIndex, byte[] rawValue)
        {
            // Size is 12 + 2*len. The character 'r' passes through SerializeByte, so it travels as
            // the pair '72', unlike the raw 'F' of the identify request. Region and point go
            // whole, unmasked, at 5-6 and 7-8, with the value from 9.
            byte[] request = new byte[ 12 + 2 * rawValue.Length];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, (byte)'r');
            SerializeByte(request, 5, regionIndex);
            SerializeByte(request, 7, pointIndex);
            SerializeBytes(request, 9, rawValue);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseOverrideReply(byte[] msg)
        {
            return (CheckReplyMsg(msg, false));
        }

        public static byte[] MakeOverrideReleaseRequest(byte n2Address, byte regionIndex, byte pointIndex)
        {
            byte[] request = new byte[12];
            SerializeByte(request, 1, n2Address);
            // 's' is sent as '73', with the same region and point fields as an override and no
            // value.
            SerializeByte(request, 3, (byte)'s');
            SerializeByte(request, 5, regionIndex);
            SerializeByte(request, 7, pointIndex);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseOverrideReleaseReply(byte[] msg)
        {
            return (CheckReplyMsg(msg, false));
        }
        #endregion

        #region UploadRequest - 0x80

        public static byte[] MakeUploadRequestRequest(byte n2Address, byte subCommand)
        {
            byte[] request = new byte[8];
            // As with BeginDownload, subCommand is OR-ed into the base, here 0x80: 0x01 gives
            // 0x81.
            byte cmd = (byte)(0x80 | subCommand);
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, cmd);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseUploadRequestReply(byte[] msg, out bool bReady)
        {
            int status = CheckReplyMsg(msg, true);
            bReady = false;
            if (status != 0) return status;
            if (msg.Length != 6)
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;
            bReady = (DeserializeByte(msg, 1) == 1);
            return status;
        }

        #endregion UploadRequest - 0x80

        #region Upload Complete - 0x84

        public static byte[] MakeUploadCompleteRequest(byte n2Address)
        {
            byte[] request = new byte[8];
            SerializeByte(request, 1, n2Address);
            SerializeByte(request, 3, 0x84);
            DecorateMessageInPlace(request);
            return request;
        }

        public static int ParseUploadCompleteReply(byte[] msg)
        {
            return (CheckReplyMsg(msg, false));
        }

        #endregion Upload Complete - 0x84

        #region Checksum:  Compute & Decorate

        /// <summary>
        /// Sum of all but begin and end markers and the checksum 
        /// itself.
        /// </summary>
        /// <param name="buffer">tag data between markers and chksum</param>
        /// <returns>message checkum</returns>
        private static byte ComputeChecksum(byte[] buffer)
        {
            byte checksum = 0;
            // Adds the ASCII codes of the characters from index 1 up to but not including
            // Length-3. The sum wraps modulo 256 in C#'s default unchecked context, so it covers
            // encoded characters, not decoded values. A buffer of three bytes or fewer sums
            // nothing and gives 0.
            for (int i = 1; i < buffer.Length - 3; i++)
            {
                checksum += buffer[i];
            }
            return checksum;
        }

        /// <summary>
        /// Sets the start marker, computes and writes the checksum
        /// and sets the end marker.
        /// </summary>
        /// <param name="message">skeletal message whose payload and location of dest and n2Addr are known</param>
        public static void DecorateMessageInPlace(byte[] message)
        {
            // The header at 0 and the checksum and CR slots lie outside the summed range, so every
            // payload write must happen before this call. Any later write to positions 1 through
            // Length-4 leaves the checksum stale.
            message[0] = BYTE_HEADER_REQUEST;
            byte checksum = ComputeChecksum(message);
            SerializeByte(message, message.Length - 3, checksum);
            message[message.Length - 1] = BYTE_END_OF_REQUEST;
        }

        #endregion Checksum:  Compute & Decorate

        #region HEX Encode/Decode

        static void SerializeByte(byte[] buffer, int offset, byte val)
        {
            // Puts the high nibble first and uses uppercase only: 0xE8 becomes 'E' then '8'. It
            // writes two slots, so offset + 1 must be in range.
            buffer[offset] = NIBBLE_TO_CHAR[((val & 0xf0) >> 4)];
            buffer[offset + 1] = NIBBLE_TO_CHAR[(val & 0x0f)];
        }

        static void SerializeBytes(byte[] buffer, int offset, byte[] bytes2BeSerialized, int sourceOffset, int sourceLength)
        {
            for (int i = 0; i < sourceLength; i++)
            {
                // Source byte i lands at offset + 2*i, so nBytes source bytes fill 2*nBytes
                // characters.
                SerializeByte(buffer, offset + 2 * i, (byte)(bytes2BeSerialized[i + sourceOffset]));
            }
        }

        static void SerializeBytes(byte[] buffer, int offset, byte[] bytes2BeSerialized)
        {
            SerializeBytes(buffer, offset, bytes2BeSerialized, 0, bytes2BeSerialized.Length);
        }

        static void SerializeUshort(byte[] buffer, int offset, ushort val)
        {
            // High byte first, four characters in all: 0x1234 writes '1','2','3','4'.
            SerializeByte(buffer, offset, (byte)((val & 0xff00) >> 8));
            SerializeByte(buffer, offset + 2, (byte)(val & 0x00ff));
        }

        static byte DeserializeByte(byte[] buffer, int offset)
        {
            byte n0;
            byte n1;
            // Any exception while decoding, such as an index outside buffer, is rethrown as
            // WrongParseException. Non-hex characters raise nothing here and decode to values
            // outside 0-15, e.g. 'a' gives 42.
            try
            {
                n0 = MakeNibble(buffer[offset]);
                n1 = MakeNibble(buffer[offset + 1]);
            }
            catch (Exception)
            {
                throw new WrongParseException();
            }
            // '7E' gives 7*16 + 14 = 126.
            return (byte)((n0 * 16) + n1);
        }

        static ushort DeserializeUshort(byte[] buffer, int offset)
        {
            // '1234' gives 0x12*256 + 0x34 = 4660.
            byte max = (byte)DeserializeByte(buffer, offset);
            byte min = (byte)DeserializeByte(buffer, offset + 2);
            return (ushort)((max * 256) + min);
        }

        static byte[] DeserializeBytes(byte[] buffer, int offset, int nBytes)
        {
            // Reads nBytes pairs starting at offset; nBytes 0 returns an empty array.
            byte[] pointValue = new byte[nBytes];
            for (int k = 0; k < pointValue.Length; k++)
            {
                pointValue[k] = DeserializeByte(buffer, offset + 2 * k);
            }
            return pointValue;
        }

        static byte MakeNibble(byte byteVal)
        {
            // Anything at or above 'A' is treated as a letter digit, so 'C' gives 12, while '0'
            // through '9' give 0 through 9.
            if (byteVal >= 'A') return (byte)((byteVal - 'A') + 10);
            return (byte)(byteVal - '0');
        }

        static bool IsNibble(byte byteVal)
        {
            // Accepts codes 0x30 to 0x46 except '@', so ':' through '?' also pass while lowercase
            // letters fail.
            if (byteVal >= '0' && byteVal <= 'F'
                && byteVal != '@')
                return true;
            return false;
        }
        #endregion HEX Encode/Decode

        #region Validation and utility

        static int CheckReplyMsg(byte[] msg, bool bChecksum)
        {
            if (msg.Length < MINIMUM_REPLY_SIZE)
                return N2Status.NM_UNEXPECTED_N2_MSG_LENGTH;

            // check data field
            for (int i = 1; i < msg.Length - 1; i++)
            {
                // Every character between header and CR must pass IsNibble. This runs before the
                // trailer and header tests, so an 'N' reply with a bad character reports the
                // character error rather than its echoed code.
                if (!IsNibble(msg[i]))
                    return N2Status.NM_BYTE_IN_LENGTH_FIELD;
            }
            // check Trailer
            if (msg[msg.Length - 1] != BYTE_END_OF_REQUEST)
                return N2Status.NM_INVALID_N2_END_OF_E;
            // check header
            if (msg[0] == BYTE_HEADER_REPLY_NACK)
            {
                // The error code is the pair just before the CR and is OR-ed into NM_ECHOED_ERROR
                // without checksum verification. A two-byte reply makes this read start at index
                // -1, which DeserializeByte turns into WrongParseException.
                byte errorCode = DeserializeByte(msg, msg.Length - 3);
                return N2Status.NM_ECHOED_ERROR | errorCode;
            }
            else if (msg[0] == BYTE_HEADER_REPLY_ACK)
            {
                // all is well as far as header type goes.
                // check checksum
                if (bChecksum)
                {
                    // Only 'A' replies are checksum-checked, and only when bChecksum is true. The
                    // parsers of bare acknowledgements pass false.
                    if (!VerifyChk(msg)) return N2Status.NM_CHECKSUM_ERROR;
                }
            }
            else
            {
                return N2Status.NM_INVALID_N2_START_OF_E;
            }
            return N2Status.NM_NO_ERROR;
        }

        static bool VerifyChk(byte[] msg)
        {
            // Recomputes the sum over the received characters exactly as for requests, excluding
            // the 'A' header as '>' is excluded. It then compares the result with the pair decoded
            // at Length-3.
            int computedChecksum = ComputeChecksum(msg);
            int readChecksum = DeserializeByte(msg, msg.Length - 3);
            return (
                computedChecksum == readChecksum);
        }

        #endregion Validation and utility
    }
}
