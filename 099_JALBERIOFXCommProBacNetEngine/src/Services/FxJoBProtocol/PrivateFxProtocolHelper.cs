/*
 * Builds and parses the byte payloads of a private job protocol carried inside BACnet private
 * transfers. The Make methods write a fixed six-byte header and then the fields each request
 * needs. The header is a service type byte, an invoke id byte and a four-byte object id,
 * byte-reversed from BitConverter order, so most significant first on a little-endian host. The
 * Decode methods read the same header from a reply and wrap the remaining fields in one of the
 * DecodeJoBPacket classes. Each decoder turns any failure, including a buffer that is too short,
 * into FxJobProtocolException, so a caller gets either a filled packet or that exception.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol
{
    /// <summary>
    /// Header fields shared by every decoded reply; the derived classes add the fields that follow
    /// offset 6 in each reply layout.
    /// </summary>
    class DecodeJoBPacket
    {
        protected byte _invokeId;
        /// <summary>
        /// The only constructor overwrites both defaults, so a constructed packet never shows them.
        /// </summary>
        protected eJALBERIOFxServiceType _fxServiceType = eJALBERIOFxServiceType.eINVALID;
        protected int _objId = -1;

        internal DecodeJoBPacket(eJALBERIOFxServiceType t, byte invokeid, int objId)
        {
            _fxServiceType = t;
            _invokeId = invokeid;
            _objId = objId;
        }
        internal int ObjId
        {
            get
            {
                return _objId;
            }
        }
        internal byte InvokeId
        {
            get
            {
                return _invokeId;
            }
        }
        internal eJALBERIOFxServiceType FxServiceType
        {
            get
            {
                return _fxServiceType;
            }
        }
    }


    /// <summary>
    /// Reply to a raw data read: the three data-type bytes found at offset 6 and the raw bytes
    /// whose count was given at offset 9.
    /// </summary>
    class ReadCPDecodeJoBPacket : DecodeJoBPacket
    {
        protected byte[] _cpRawData;
        /// <summary>
        /// This three-byte array is replaced by the constructor argument, so the stored length is
        /// whatever the caller passed.
        /// </summary>
        protected byte[] _dataType = new byte[3];
        internal ReadCPDecodeJoBPacket(eJALBERIOFxServiceType t, byte invokeid, int objId, byte[] dataType, byte[] cpRawData)
            : base(t, invokeid, objId)
        {
            _dataType = dataType;
            _cpRawData = cpRawData;
        }

        internal byte[] DataType
        {
            get
            {
                return _dataType;
            }
        }
        internal byte[] CpRawData
        {
            get
            {
                return _cpRawData;
            }
        }

    }

    /// <summary>
    /// Reply to a reference-info read: the data-type bytes and the list of non-zero three-byte
    /// references split out of the data area.
    /// </summary>
    class ReadCPInfoDecodeJoBPacket : DecodeJoBPacket
    {
        protected byte[] _dataType = new byte[3];
        protected List<byte[]> _cpReferanceList = new List<byte[]>();
        internal ReadCPInfoDecodeJoBPacket(eJALBERIOFxServiceType t, byte invokeid, int objId, byte[] dataType, List<byte[]> listCp)
            : base(t, invokeid, objId)
        {
            _dataType = dataType;
            _cpReferanceList = listCp;
        }

        internal byte[] DataType
        {
            get
            {
                return _dataType;
            }
        }
        internal List<byte[]> CpReferanceList
        {
            get
            {
                return _cpReferanceList;
            }
        }

    }

    /// <summary>
    /// Reply carrying a one-byte result code. PrivateTransfertWrapper decodes write, start-file,
    /// end-file and sequential-download replies into this type.
    /// </summary>
    class ResultDecodeJoBPacket : DecodeJoBPacket
    {
        protected byte _result;
        protected byte[] _dataType = new byte[3];
        internal ResultDecodeJoBPacket(eJALBERIOFxServiceType t, byte invokeid, int objId, byte[] dataType, byte result)
            : base(t, invokeid, objId)
        {
            _dataType = dataType;
            _result = result;
        }

        internal byte[] DataType
        {
            get
            {
                return _dataType;
            }
        }

        internal byte Result
        {
            get
            {
                return _result;
            }
        }
    }
    /// <summary>
    /// Reply to one sequential upload request. It holds the result, the last-sequence flag, four
    /// offset bytes as received, two size bytes already reversed by DecodeUploadPacket, and the
    /// chunk data.
    /// </summary>
    class UploadDecodeJoBPacket : DecodeJoBPacket
    {
        protected byte _result;
        protected byte _lastSeq;
        protected byte[] _dataOffSet;
        /// <summary>
        /// Stored reversed from wire order, so BitConverter.ToInt16 on a little-endian host reads
        /// the chunk size directly; SequentialUpload relies on this.
        /// </summary>
        protected byte[] _dataSize;
        protected byte[] _realData;
        internal UploadDecodeJoBPacket(eJALBERIOFxServiceType t, byte invokeid, int objId, byte result, byte lastSeq, byte[] dataOffSet, byte[] datasize, byte[] realData)
            : base(t, invokeid, objId)
        {
            _result = result;
            _lastSeq = lastSeq;
            _dataOffSet = dataOffSet;
            _dataSize = datasize;
            _realData = realData;
        }
        #region "BaseClass properties"
        internal byte Result
        {
            get
            {
                return _result;
            }
        }

        internal byte LastSeq
        {
            get
            {
                return _lastSeq;
            }
        }

        internal byte[] DataOffSet
        {
            get
            {
                return _dataOffSet;
            }
        }

        internal byte[] DataSize
        {
            get
            {
                return _dataSize;
            }
        }

        internal byte[] RealData
        {
            get
            {
                return _realData;
            }
        }
        #endregion
    }

    /// <summary>
    /// Stateless static encoder and decoder for the job payloads, used by PrivateTransfertWrapper
    /// for every exchange.
    /// </summary>
    sealed class PrivateFxProtocolHelper
    {
        /// <summary>
        /// Byte offsets inside a payload. Several layouts reuse the same region, so values repeat.
        /// Offset 6 is the data type in CP requests and the data offset in sequential transfers,
        /// and offset 7 is the result in write replies.
        /// </summary>
        private enum eProtocolPosition
        {
            eFxServicetype = 0,
            eInvokeID = 1,
            /// <summary>
            /// Object id occupies offsets 2 to 5.
            /// </summary>
            eObjId = 2, //unisgn32
            /// <summary>
            /// Three bytes, offsets 6 to 8, followed by the one-byte data length at 9.
            /// </summary>
            eDatatype = 6, //unisgn24-char24
            eDataSize = 9,
            eDataRaw = 10,
            eResult = 7,
            eLastSeq = 8,
            eDownloadedDataSize = 7,
            eDownloadedDataCheckSum = 12,
            eDataOffSet = 6, //unisgn32
            /// <summary>
            /// Two-byte chunk length at offsets 10 and 11, followed by chunk data from 12.
            /// </summary>
            eSeqDataSize = 10,//unisgn16
            eSeqData = 12 //uint8 array data
        }
        #region MakePayloadMethods
        /// <summary>
        /// Nine bytes with the reference bytes at offsets 6 to 8 left at zero. Otherwise it matches
        /// MakeReadCpDataPayload, including the read service type.
        /// </summary>
        public static byte[] MakeReadReferenceInfoPayload(byte invokeId, int objId)
        {
            const int payloadSize = 9;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)eJALBERIOFxServiceType.eREAD_RAW_DATA;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            // BitConverter gives host order; the reverse puts the most significant byte first on a
            // little-endian host, e.g. objId 0x01020304 becomes bytes 01 02 03 04 at offsets 2 to
            // 5.
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);

            return payload;
        }

        /// <summary>
        /// Same nine-byte layout as the reference-info request, with the given reference copied
        /// into offsets 6 to 8.
        /// </summary>
        public static byte[] MakeReadCpDataPayload(byte invokeId, int objId, byte[] reference)
        {
            const int payloadSize = 9;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)eJALBERIOFxServiceType.eREAD_RAW_DATA;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);
            // A reference longer than three bytes does not fit the nine-byte buffer and makes
            // Array.Copy throw ArgumentException; a shorter one leaves the remaining bytes zero.
            Array.Copy(reference, 0, payload, (int)eProtocolPosition.eDatatype, reference.Length);
            return payload;
        }
        /// <summary>
        /// Layout is header, reference at 6 to 8, one length byte at 9, then data from 10. Example:
        /// 5 data bytes give a 15-byte payload with 5 at offset 9.
        /// </summary>
        public static byte[] MakeWriteCpDataPayload(byte invokeId, int objId, byte[] reference, byte[] rawData)
        {
            // Lengths from 256 to 400 pass this check, but the single length byte below cannot
            // hold them, so Convert.ToByte throws OverflowException.
            if (rawData.Length > 400)
            {
                throw new FxJobProtocolException("MakeWriteCpDataPayload stream is to large!!!");
            }
            int payloadSize = 10 + rawData.Length;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)eJALBERIOFxServiceType.eWRITE_RAW_DATA;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);
            Array.Copy(reference, 0, payload, (int)eProtocolPosition.eDatatype, reference.Length);
            payload[(int)eProtocolPosition.eDataSize] = Convert.ToByte(rawData.Length);
            Array.Copy(rawData, 0, payload, (int)eProtocolPosition.eDataRaw, rawData.Length);

            return payload;
        }

        /// <summary>
        /// Six-byte header only. The service type comes from the caller, so the same builder serves
        /// download and upload starts.
        /// </summary>
        public static byte[] MakeStartFilePayload(byte invokeId, int objId, eJALBERIOFxServiceType transfertType)
        {
            const int payloadSize = 6;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)transfertType;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);

            return payload;
        }
        /// <summary>
        /// Six-byte header only, with the caller's service type, used to close both downloads and
        /// uploads.
        /// </summary>
        public static byte[] MakeEndFilePayload(byte invokeId, int objId, eJALBERIOFxServiceType transfertType)
        {
            const int payloadSize = 6;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)transfertType;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);

            return payload;
        }

        /// <summary>
        /// Layout is the header, a four-byte offset at 6 to 9 and a two-byte length at 10 to 11,
        /// both most significant byte first, then data from 12. Example: offset 800 with 150 bytes
        /// gives 00 00 03 20, then 00 96, in a 162-byte payload.
        /// </summary>
        public static byte[] MakeSequentialDownloadPayload(byte invokeId, int objId, int dataOffSet, byte[] stream)
        {
            if (stream.Length > 400)
            {
                throw new FxJobProtocolException("MakeSequentialDownloadPayload stream is to large!!!");
            }
            const int payloadSizeWithoutVariabelStream = 12;
            int payloadSize = payloadSizeWithoutVariabelStream + stream.Length;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)eJALBERIOFxServiceType.eSEQ_DOWNLOAD;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);
            objBytes = BitConverter.GetBytes(dataOffSet);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eDataOffSet, objBytes.Length);
            // The stream length is at most 400 here, so the 16-bit conversion cannot overflow.
            Int16 seqDataSize = Convert.ToInt16(stream.Length);
            objBytes = BitConverter.GetBytes(seqDataSize);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eSeqDataSize, objBytes.Length);
            Array.Copy(stream, 0, payload, (int)eProtocolPosition.eSeqData, stream.Length);
            return payload;
        }


        /// <summary>
        /// Ten bytes: the header plus the requested offset at 6 to 9, most significant byte first;
        /// no length field is sent.
        /// </summary>
        public static byte[] MakeSequentialUploadPayload(byte invokeId, int objId, int dataOffSet)
        {
            const int payloadSize = 10;
            byte[] payload = new byte[payloadSize];
            payload[(int)eProtocolPosition.eFxServicetype] = (byte)eJALBERIOFxServiceType.eSEQ_UPLOAD;
            payload[(int)eProtocolPosition.eInvokeID] = invokeId;
            byte[] objBytes = BitConverter.GetBytes(objId);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eObjId, objBytes.Length);
            objBytes = BitConverter.GetBytes(dataOffSet);
            Array.Reverse(objBytes);
            Array.Copy(objBytes, 0, payload, (int)eProtocolPosition.eDataOffSet, objBytes.Length);

            return payload;
        }
        #endregion

        #region DecodePayloadMethods

        /// <summary>
        /// Reads only the six header bytes, so it works on requests and replies of any service; the
        /// wrapper uses it to match a reply to its request. A null buffer or one shorter than six
        /// bytes throws, and the exception is rethrown as FxJobProtocolException.
        /// </summary>
        public static DecodeJoBPacket DecodePacketHeader(byte[] buffer)
        {
            DecodeJoBPacket retObj = null;
            try
            {
                eJALBERIOFxServiceType fxServiceType = (eJALBERIOFxServiceType)buffer[(int)eProtocolPosition.eFxServicetype];
                byte invokeId = buffer[(int)eProtocolPosition.eInvokeID];
                byte[] objIdBytes = new byte[4];
                Array.Copy(buffer, (int)eProtocolPosition.eObjId, objIdBytes, 0, 4);
                Array.Reverse(objIdBytes);
                int objId = BitConverter.ToInt32(objIdBytes, 0);
                retObj = new DecodeJoBPacket(fxServiceType, invokeId, objId);
            }
            catch (Exception ex)
            {
                retObj = null;
                throw new FxJobProtocolException("Error Decoding Header info", ex);
            }
            return retObj;
        }

        /// <summary>
        /// Decodes a reference-info reply: header, data type at 6 to 8, a one-byte data length at 9
        /// and the reference bytes from 10.
        /// </summary>
        public static ReadCPInfoDecodeJoBPacket DecodeReadCPsInfo(byte[] buffer)
        {
            ReadCPInfoDecodeJoBPacket retObj = null;
            try
            {
                eJALBERIOFxServiceType fxServiceType = (eJALBERIOFxServiceType)buffer[(int)eProtocolPosition.eFxServicetype];
                byte invokeId = buffer[(int)eProtocolPosition.eInvokeID];
                byte[] objIdBytes = new byte[4];
                Array.Copy(buffer, (int)eProtocolPosition.eObjId, objIdBytes, 0, 4);
                Array.Reverse(objIdBytes);
                int objId = BitConverter.ToInt32(objIdBytes, 0);

                byte[] dataType = new byte[3];
                Array.Copy(buffer, (int)eProtocolPosition.eDatatype, dataType, 0, dataType.Length);

                byte[] dataSize = new byte[1];
                Array.Copy(buffer, (int)eProtocolPosition.eDataSize, dataSize, 0, dataSize.Length);
                // Reversing a one-byte array changes nothing; the length is simply buffer[9], from
                // 0 to 255.
                Array.Reverse(dataSize);
                int dataReferenceSize = Convert.ToInt32(dataSize[0]);
                // Rejects a length larger than the bytes actually present from offset 10 on, so
                // the copy below stays inside the buffer.
                if (buffer.Length - (int)eProtocolPosition.eDataRaw < dataReferenceSize)
                {
                    throw new FxJobProtocolException("ReadCPsInfo data size exceeds received buffer");
                }


                byte[] cpReference = new byte[dataReferenceSize];
                Array.Copy(buffer, (int)eProtocolPosition.eDataRaw, cpReference, 0, cpReference.Length);

                // The data area is cut into three-byte references, and bytes left over beyond a
                // multiple of three are ignored. Example: length 7 yields two references and drops
                // the last byte.
                int trunkSize = dataReferenceSize / 3;
                List<byte[]> cpRefLits = new List<byte[]>(trunkSize);

                for (int cntr = 0; cntr < trunkSize; cntr++)
                {
                    byte[] refs = new byte[3];
                    int refIndex = cntr * 3;
                    Array.Copy(cpReference, refIndex, refs, 0, refs.Length);
                    // All-zero references are skipped, so the list can be shorter than trunkSize
                    // or even empty.
                    bool empty = Array.TrueForAll(refs, delegate(byte by) { return by == 0x00; });
                    if ((!empty))
                    {
                        cpRefLits.Add(refs);
                    }
                }
                retObj = new ReadCPInfoDecodeJoBPacket(fxServiceType, invokeId, objId, dataType, cpRefLits);
                objIdBytes = null;
                cpReference = null;
                dataSize = null;
                dataType = null;
            }
            catch (Exception ex)
            {
                retObj = null;
                throw new FxJobProtocolException("Error Decoding ReadCPsInfo", ex);
            }
            return retObj;
        }

        /// <summary>
        /// Decodes a raw data reply with the same layout as the reference-info reply, returning the
        /// data area without splitting it.
        /// </summary>
        public static ReadCPDecodeJoBPacket DecodeReadCP(byte[] buffer)
        {
            ReadCPDecodeJoBPacket retObj = null;
            try
            {
                eJALBERIOFxServiceType fxServiceType = (eJALBERIOFxServiceType)buffer[(int)eProtocolPosition.eFxServicetype];
                byte invokeId = buffer[(int)eProtocolPosition.eInvokeID];
                byte[] objIdBytes = new byte[4];
                Array.Copy(buffer, (int)eProtocolPosition.eObjId, objIdBytes, 0, 4);
                Array.Reverse(objIdBytes);
                int objId = BitConverter.ToInt32(objIdBytes, 0);

                byte[] dataType = new byte[3];
                Array.Copy(buffer, (int)eProtocolPosition.eDatatype, dataType, 0, dataType.Length);

                byte[] dataSize = new byte[1];
                Array.Copy(buffer, (int)eProtocolPosition.eDataSize, dataSize, 0, dataSize.Length);
                Array.Reverse(dataSize);
                // One-byte length from 0 to 255, checked against the bytes present from offset 10
                // on.
                int dataRawSize = Convert.ToInt32(dataSize[0]);
                if (buffer.Length - (int)eProtocolPosition.eDataRaw < dataRawSize)
                {
                    throw new FxJobProtocolException("ReadCP data size exceeds received buffer");
                }
                byte[] rawData = new byte[dataRawSize];
                Array.Copy(buffer, (int)eProtocolPosition.eDataRaw, rawData, 0, rawData.Length);
                retObj = new ReadCPDecodeJoBPacket(fxServiceType, invokeId, objId, dataType, rawData);

            }
            catch (Exception ex)
            {
                retObj = null;
                throw new FxJobProtocolException("Error Decoding ReadCP", ex);
            }
            return retObj;
        }

        /// <summary>
        /// Decodes a one-byte result reply. The data-type and length reads need at least ten bytes,
        /// so shorter buffers throw and come back as FxJobProtocolException. The result is taken
        /// from offset 7, which lies inside the data-type bytes.
        /// </summary>
        public static ResultDecodeJoBPacket DecodeWriteCP(byte[] buffer)
        {
            ResultDecodeJoBPacket retObj = null;
            try
            {
                eJALBERIOFxServiceType fxServiceType = (eJALBERIOFxServiceType)buffer[(int)eProtocolPosition.eFxServicetype];
                byte invokeId = buffer[(int)eProtocolPosition.eInvokeID];
                byte[] objIdBytes = new byte[4];
                Array.Copy(buffer, (int)eProtocolPosition.eObjId, objIdBytes, 0, 4);
                Array.Reverse(objIdBytes);
                int objId = BitConverter.ToInt32(objIdBytes, 0);

                byte[] dataType = new byte[3];
                Array.Copy(buffer, (int)eProtocolPosition.eDatatype, dataType, 0, dataType.Length);

                byte[] dataSize = new byte[1];
                Array.Copy(buffer, (int)eProtocolPosition.eDataSize, dataSize, 0, dataSize.Length);
                Array.Reverse(dataSize);
                int dataRawSize = Convert.ToInt32(dataSize[0]);

                byte result = 0x01;
                if (buffer.Length >= 7)
                {
                    result = buffer[(int)eProtocolPosition.eResult];
                }
                retObj = new ResultDecodeJoBPacket(fxServiceType, invokeId, objId, dataType, result);

            }
            catch (Exception ex)
            {
                retObj = null;
                throw new FxJobProtocolException("Error Decoding WriteCP", ex);
            }
            return retObj;
        }

        /// <summary>
        /// Decodes a sequential upload reply: result at 6, last-sequence flag at 7, offset at 8 to
        /// 11, a two-byte chunk length at 12 and 13, and chunk data from 14.
        /// </summary>
        public static UploadDecodeJoBPacket DecodeUploadPacket(byte[] buffer)
        {
            UploadDecodeJoBPacket retObj = null;
            try
            {
                eJALBERIOFxServiceType fxServiceType = (eJALBERIOFxServiceType)buffer[(int)eProtocolPosition.eFxServicetype];
                byte invokeId = buffer[(int)eProtocolPosition.eInvokeID];
                byte[] objIdBytes = new byte[4];
                Array.Copy(buffer, (int)eProtocolPosition.eObjId, objIdBytes, 0, 4);
                Array.Reverse(objIdBytes);
                int objId = BitConverter.ToInt32(objIdBytes, 0);
                // These guards default result and flag to zero for short buffers, but the offset
                // copy below still needs at least 12 bytes and throws otherwise.
                byte result = 0x00;
                if (buffer.Length >= 7)
                {
                    result = buffer[6];
                }
                byte lastSeq = 0x00;
                if (buffer.Length >= 8)
                {
                    lastSeq = buffer[7];
                }
                // The offset bytes are kept in wire order, not reversed.
                byte[] dataOffSet = new byte[4];
                Array.Copy(buffer, 8, dataOffSet, 0, dataOffSet.Length);

                byte[] dataSize = new byte[2];
                Array.Copy(buffer, 12, dataSize, 0, dataSize.Length);
                // Reversed in place so BitConverter reads the length on a little-endian host; the
                // reversed array is also what the packet stores. Example: bytes 01 90 become 90 01
                // and read as 400.
                Array.Reverse(dataSize);
                Int16 seqSize = BitConverter.ToInt16(dataSize, 0);
                // Lengths above 32767 read as negative and are rejected, as is any length larger
                // than the bytes present from offset 14 on.
                if ((seqSize < 0) || (buffer.Length - 14 < seqSize))
                {
                    throw new FxJobProtocolException("UploadPacket data size exceeds received buffer");
                }
                byte[] realData = new byte[seqSize];
                Array.Copy(buffer, 14, realData, 0, realData.Length);

                retObj = new UploadDecodeJoBPacket(fxServiceType, invokeId, objId, result, lastSeq, dataOffSet, dataSize, realData);

            }
            catch (Exception ex)
            {
                retObj = null;
                throw new FxJobProtocolException("Error Decoding UploadPacket", ex);
            }
            return retObj;
        }
        #endregion
    }
}
