/*
 * Runs request-and-reply exchanges of the private job protocol over BACnet private transfer, one
 * retried request at a time. Instance builds one object from a driver's remote device management
 * service and its retry and timeout settings. It must be called before any static operation,
 * because each operation goes through that object. Each operation first drains stale received
 * messages and sends a payload built by PrivateFxProtocolHelper. It then polls for a reply whose
 * header matches, retries with a new invoke id up to the retry count, and decodes the reply.
 * Timeout, retry count, the timer and its elapsed flag are static and shared by all callers.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Tracer;
using System.Threading;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using System.Timers;
using Timer = System.Timers.Timer;

namespace JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol
{
    class PrivateTransfertWrapper
    {
        /// <summary>
        /// The constructor and SetSpecialTimeoutForDownloadProcedure replace these defaults.
        /// _timeout is in seconds, since the timer interval is _timeout * 1000 ms.
        /// </summary>
        private static int _numRetry = 3;
        private static int _timeout = 6000;
        private static Timer _timer = null;
        /// <summary>
        /// Set by the timer's Elapsed handler and cleared at the start of each send; the reply wait
        /// loop stops once it is true.
        /// </summary>
        private static bool _elapsed = false;
        /// <summary>
        /// Checked by every retry loop and by the wait loop, which all exit as soon as it is true.
        /// </summary>
        private static bool _abort = false;
        private IRemoteDeviceManagementService _remoteService;
        private static PrivateTransfertWrapper _instance = null;

        /// <summary>
        /// Also overwrites the static retry count and timeout and creates the shared timer with the
        /// given timeout in seconds.
        /// </summary>
        protected PrivateTransfertWrapper(IRemoteDeviceManagementService remoteService, int numRetry, int timeout)
        {
            _remoteService = remoteService;
            _numRetry = numRetry;
            _timeout = timeout;
            _elapsed = false;
            _timer = new Timer(timeout * 1000);
            _timer.Elapsed += new ElapsedEventHandler(_timerTick);
        }
        /// <summary>
        /// Creates the instance on the first call only; later calls return it and ignore the driver
        /// passed, so a later driver's service and settings are not picked up.
        /// </summary>
        public static PrivateTransfertWrapper Instance(IBACnetDriver d)
        {
            if (_instance == null)
            {
                _instance = new PrivateTransfertWrapper(d.GetService(ServiceTypeEnum.RemoteDeviceManagement) as IRemoteDeviceManagementService, d.DriverSettings().GeneralSettings.Nretry, d.DriverSettings().GeneralSettings.ConfirmRequestTimeout);
            }
            return _instance;
        }

        /// <summary>
        /// Asks for the list of three-byte references of an object and returns 0 with the non-empty
        /// references when a reply is decoded. Otherwise it returns the last send result, -1 when
        /// the wait ended without a match, and refLists stays null.
        /// </summary>
        public static int RetrieveCpsReference(int deviceid, int objId, out List<byte[]> refLists)
        {
            int ret = -1;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            refLists = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                // The try number doubles as the invoke id, so tries are numbered 1, 2, 3 and a
                // late reply to an earlier try does not match a later one. A retry count above 255
                // makes Convert.ToByte throw.
                byte[] payload = PrivateFxProtocolHelper.MakeReadReferenceInfoPayload(Convert.ToByte(numTry), objId);
                // Service number 9000 is used by every exchange in this class.
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if (ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                // The decoder throws rather than return null, so a malformed reply leaves this
                // method as an FxJobProtocolException.
                ReadCPInfoDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeReadCPsInfo(cpReturnBuffer);
                if (decodeInfo != null)
                {
                    ret = 0;
                    refLists = decodeInfo.CpReferanceList;
                }
                else
                {
                    ret = -1;
                }
            }
            return ret;
        }

        /// <summary>
        /// Reads the raw data behind one reference. On success cpRawData holds the data area and
        /// the return value is the positive receive result, not 0. A malformed reply throws.
        /// </summary>
        public static int ReadCpData(int deviceid, int objId, byte[] reference, out byte[] cpRawData)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            cpRawData = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeReadCpDataPayload(Convert.ToByte(numTry), objId, reference);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if (ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ReadCPDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeReadCP(cpReturnBuffer);
                cpRawData = decodeInfo.CpRawData;
            }
            return ret;
        }

        #region protected method
        /// <summary>
        /// Fetches one upload chunk starting at dataOffset. It returns null when no matching reply
        /// arrived in any try, and otherwise the decoded packet.
        /// </summary>
        protected UploadDecodeJoBPacket UploadTrunk(int deviceid, int objId, int dataOffset)
        {
            UploadDecodeJoBPacket ret = null;
            int wrapRet = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeSequentialUploadPayload(Convert.ToByte(numTry), objId, dataOffset);
                wrapRet = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if (wrapRet > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ret = PrivateFxProtocolHelper.DecodeUploadPacket(cpReturnBuffer);
                wrapRet = Convert.ToInt32(ret.Result);
            }
            return ret;
        }

        #endregion
        #region work methods
        /// <summary>
        /// Writes raw data to one reference and returns the device's result byte from the reply; if
        /// no reply matched, it returns the last send result instead.
        /// </summary>
        public static int WriteCpData(int deviceid, int objId, byte[] reference, byte[] cpRawData)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeWriteCpDataPayload(Convert.ToByte(numTry), objId, reference, cpRawData);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if (ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                ret = Convert.ToInt32(decodeInfo.Result);
            }
            return ret;
        }

        /// <summary>
        /// Announces the start of a file download and returns the reply's result byte, or the last
        /// send result when no reply matched.
        /// </summary>
        public static int StartFileDownload(int deviceid, int objId)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeStartFilePayload(Convert.ToByte(numTry), objId, eJALBERIOFxServiceType.eSTART_FILE_DOWNLOAD);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if( ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (ret > 0)
            {
                if (finish && cpReturnBuffer != null)
                {
                    ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                    ret = Convert.ToInt32(decodeInfo.Result);
                }
            }
            return ret;
        }

        /// <summary>
        /// Closes a file download with the end-file payload; returns the reply's result byte or the
        /// last send result.
        /// </summary>
        public static int EndFileDownload(int deviceid, int objId)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = null;
                    payload = PrivateFxProtocolHelper.MakeEndFilePayload(Convert.ToByte(numTry), objId, eJALBERIOFxServiceType.eEND_FILE_DOWNLOAD);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if (ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                ret = Convert.ToInt32(decodeInfo.Result);
            }
            return ret;
        }

        /// <summary>
        /// Announces the start of a file upload, using the same start payload as downloads with a
        /// different service type.
        /// </summary>
        public static int StartFileUpload(int deviceid, int objId)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeStartFilePayload(Convert.ToByte(numTry), objId, eJALBERIOFxServiceType.eSTART_FILE_UPLOAD);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if( ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                ret = Convert.ToInt32(decodeInfo.Result);
            }
            return ret;
        }

        /// <summary>
        /// Closes a file upload; returns the reply's result byte or the last send result.
        /// </summary>
        public static int EndFileUpload(int deviceid, int objId)
        {
            int ret = 0;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = null;

                    payload = PrivateFxProtocolHelper.MakeEndFilePayload(Convert.ToByte(numTry), objId, eJALBERIOFxServiceType.eEND_FILE_UPLOAD);

                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if( ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                ret = Convert.ToInt32(decodeInfo.Result);
            }
            return ret;
        }

        /// <summary>
        /// Sends one chunk of at most 400 bytes at dataOffset; the caller advances the offset
        /// between calls. Returns the reply's result byte, or the last send result when no reply
        /// matched.
        /// </summary>
        public static int SequentialDownload(int deviceid, int objId, int dataOffset, byte[] stream)
        {
            // Mirrors the 400-byte limit that MakeSequentialDownloadPayload enforces by throwing.
            Check.Ensure(stream.Length <= 400);
            int ret = -1;
            int numTry = 1;
            bool finish = false;
            byte[] cpReturnBuffer = null;
            _instance.ClearPrivateTransfertBuffer();
            while ((!finish) && (!_abort) && (numTry <= _numRetry))
            {
                byte[] payload = PrivateFxProtocolHelper.MakeSequentialDownloadPayload(Convert.ToByte(numTry), objId, dataOffset, stream);
                ret = _instance.SendPrivateTransfertService(deviceid, 9000, payload, ref cpReturnBuffer);
                if( ret > 0)
                {
                    finish = true;
                    break;
                }
                numTry++;
            }
            if (finish && cpReturnBuffer != null)
            {
                ResultDecodeJoBPacket decodeInfo = PrivateFxProtocolHelper.DecodeWriteCP(cpReturnBuffer);
                ret = Convert.ToInt32(decodeInfo.Result);
            }
            return ret;
        }
        /// <summary>
        /// Pulls a whole object by requesting chunks from offset 0, advancing by each reply's chunk
        /// size until a reply carries last-sequence flag 1, then joins the chunks. Example: chunks
        /// of 400, 400 and 150 bytes are requested at offsets 0, 400 and 800 and give a 950-byte
        /// stream. Returns 0, or -1 with a null stream on any exception.
        /// </summary>
        public static int SequentialUpload(int deviceid, int objId, out byte[] stream)
        {
            int ret = -1;
            int dataOffset = 0;
            try
            {
                UploadDecodeJoBPacket packet = _instance.UploadTrunk(deviceid, objId, dataOffset);
                List<byte[]> rawStreams = new List<byte[]>();
                // A missing first reply leads to the else branch, where reading RealData of the
                // null packet throws and the catch returns -1. The same happens if a later chunk
                // gets no reply.
                if ((packet != null) && (packet.LastSeq == 0x01))
                {
                    rawStreams.Add(packet.RealData);
                }
                else
                {
                    dataOffset = 0;
                    rawStreams.Add(packet.RealData);
                    while ((packet != null) && (packet.LastSeq != 0x01))
                    {
                        // DataSize was reversed during decoding, so this reads the chunk length as
                        // the device sent it.
                        Int16 dataSizeRet = BitConverter.ToInt16(packet.DataSize, 0);
                        dataOffset = dataOffset + dataSizeRet;
                        packet = _instance.UploadTrunk(deviceid, objId, dataOffset);
                        rawStreams.Add(packet.RealData);
                    }
                }
                //calculate full size
                int fullSize = 0;
                // The join takes two passes: the first sums the chunk lengths to size the result,
                // and the second copies each chunk after the previous one.
                foreach (byte[] streamsize in rawStreams)
                {
                    fullSize = fullSize + streamsize.Length;
                }
                stream = new byte[fullSize];
                int offset = 0;
                foreach (byte[] streamsize in rawStreams)
                {
                    Array.Copy(streamsize, 0, stream, offset, streamsize.Length);
                    offset = offset + streamsize.Length;
                }
                ret = 0;
            }
            catch (Exception)
            {
                ret = -1;
                stream = null;
            }
            return ret;
        }
        #endregion
        #region handler part
        /// <summary>
        /// Timeout is in seconds. Because the fields are static, the change applies to every later
        /// exchange by all callers. The instance must already exist, because the timer is created
        /// in its constructor.
        /// </summary>
        public static void SetSpecialTimeoutForDownloadProcedure(int timeout, int numRetry)
        {
            _timeout = timeout;
            _timer.Interval = _timeout * 1000;
            _numRetry = numRetry;
        }

        public static int GetCurrentTimeout()
        {
            return _timeout;
        }

        public static int GetCurrentNumberOfRetry()
        {
            return _numRetry;
        }
        #endregion
        #region handlers private transfert
        /// <summary>
        /// Sends one payload and, if the send returns 0, polls the received queue every 20 ms.
        /// Polling stops when a reply from the same device passes _isCorrectResponse, when the
        /// timer elapses or when abort is set. Messages that do not match are consumed and logged,
        /// not kept. Returns the positive receive result on a match, -1 on timeout, or the nonzero
        /// send result unchanged.
        /// </summary>
        protected virtual int SendPrivateTransfertService(int deviceid, int serviceNumber, byte[] buf, ref byte[] receivedPayload)
        {
            _elapsed = false;
            // The timer starts before sending, so the wait covers the send itself; it is stopped
            // before returning.
            _timer.Start();
            int ret = _remoteService.PrivateTransfer(deviceid, serviceNumber, buf);
            bool receivedPrivateTransfert = false;
            const int delay = 20;
            if (ret == 0)
            {
                //now waith request for the matching response
                while ((!receivedPrivateTransfert) && (!_elapsed) && (!_abort))
                {
                    Thread.Sleep(delay);
                    IBACnetPrivateTransfertInfo receivedMessage;

                    ret = _remoteService.GetReceivedPrivateTransfer(out receivedMessage);
                    if (ret > 0)
                    {
                        if ((receivedMessage != null) && (receivedMessage.DeviceId == deviceid) && (_isCorrectResponse(buf, receivedMessage.Buffer)))
                        {
                            receivedPayload = receivedMessage.Buffer;
                            receivedPrivateTransfert = true;
                        }
                        else //dump the content of the receivedPrivateTransfert....
                        {
                            if (receivedMessage != null)
                            {
                                LogTracer.WriteWarning("Received unexpected unconfirm message from device " + receivedMessage.DeviceId);
                            }
                        }
                    }
                }
                if (!receivedPrivateTransfert)
                {
                    ret = -1;
                }
            }
            _timer.Stop();
            return ret;
        }

        /// <summary>
        /// Drains every message waiting in the received queue and logs each, so replies left over
        /// from earlier exchanges are not seen by the next wait loop.
        /// </summary>
        protected void ClearPrivateTransfertBuffer()
        {
            int wrapRet = -1;
            IBACnetPrivateTransfertInfo lastMessage = null;
            do
            {
                wrapRet = _remoteService.GetReceivedPrivateTransfer(out lastMessage);
                if (wrapRet > 0)
                {
                    LogTracer.WriteMessage("Device Id: " + lastMessage.DeviceId.ToString() + " Service Num: " + lastMessage.ServiceNumber.ToString() + " Buffer: " + _bufferToString(lastMessage.Buffer));
                    Thread.Sleep(5);
                }
            } while (wrapRet > 0);
        }

        private void _timerTick(object sender, ElapsedEventArgs e)
        {
            _elapsed = true;
        }

        /// <summary>
        /// A reply matches when its invoke id and object id equal the request's and its service
        /// type byte equals the request's with bit 0x80 set, e.g. request type 0x05 expects reply
        /// type 0x85. A reply too short to decode counts as no match, while the request itself must
        /// decode.
        /// </summary>
        private bool _isCorrectResponse(byte[] payload, byte[] receivedPayload)
        {
            bool ret = false;
            DecodeJoBPacket decode = null;
            DecodeJoBPacket received = null;
            decode = PrivateFxProtocolHelper.DecodePacketHeader(payload);
            try
            {
                received = PrivateFxProtocolHelper.DecodePacketHeader(receivedPayload);
            }
            catch (FxJobProtocolException)
            {
                return false;
            }

            if ((decode.InvokeId == received.InvokeId) && (decode.ObjId == received.ObjId) && ((((byte)decode.FxServiceType) | (byte)0x80) == (int)received.FxServiceType))
            {
                ret = true;
            }
            return ret;
        }

        /// <summary>
        /// Concatenates the decimal value of each byte without separators, e.g. bytes 1 and 23 give
        /// "123"; a null buffer gives an empty string.
        /// </summary>
        private string _bufferToString(byte[] buffer)
        {
            string retStr = String.Empty;
            if (buffer != null)
            {
                for (int cntr = 0; cntr < buffer.Length; cntr++)
                {
                    retStr = retStr + buffer[cntr].ToString();
                }
            }
            return retStr;
        }
        #endregion
    }
}
