/*
 * Turns a NetworkProfile into three byte images: the CP raw values (SCPT1), the CP
 * self-documentation strings (SCPT2) and the SISD block of NV descriptors and self-documentation.
 * Each image is built as hex text or with an SCPT2File, converted to bytes, and cached until the
 * profile is replaced or clearCachedData runs. SISDVersion and LastNVIndex must be set before
 * getSISDByteStream is called, because changing them later does not clear the cache.
 */
using System;
using System.Diagnostics;

using JALBERIO.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.LONFileInfo;
using JALBERIO.Network.LON;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    public class LonStructuresBuilder
    {
        /// <summary>
        /// Selects the header layout in calculateSNVTHeader. Only 0 and 1 are accepted, and any
        /// other value throws when the SISD image is built.
        /// </summary>
        public int SISDVersion  = 1;

        /// <summary>
        /// With -1 the NV tables are sized to the profile's NV count. A larger value pads them with
        /// invalid entries up to that total.
        /// </summary>
        public int LastNVIndex  = -1;

        private int _totalNV;

		private JALBERIO.FX.Profiles.NetworkProfile _networkProfile;

        private byte[] _scpt1Bytes;

        private byte[] _scpt2Bytes;

        private byte[] _sisdBytes;

        private bool   _bCustomTail;

        #region Initialization

		public JALBERIO.FX.Profiles.NetworkProfile networkProfile
		{
			get	{ return _networkProfile; }
			set { _networkProfile = value; clearCachedData(); }
		}
        #endregion

        #region Public methods
        public byte[] getSCPT1ByteStream()
        {
            if (_scpt1Bytes == null)
            {
                string scpt1Data = "";
                
                // Each ApdRawValue is hex text. The values are joined in CP order and converted to
                // bytes in one step.
                foreach (NetworkCP cp in networkProfile.CPs)
                {
                    scpt1Data += cp.ApdRawValue;
                }
                _scpt1Bytes = AsciiByteConverter.convertAsciiHex2Bytes(scpt1Data);
            }
            return _scpt1Bytes;
        }

        public byte[] getSCPT2ByteStream(bool addCustomTail)
        {
            // The cache is also rebuilt when the requested tail setting differs from the one used
            // for the cached image.
            if ((_scpt2Bytes == null) || (addCustomTail != _bCustomTail))
            {
                SCPT2File currentSCPT2File = new SCPT2File();

                foreach (NetworkCP cp in networkProfile.CPs)
                {
                    string selfDocString = cp.SelfDoc;

                    currentSCPT2File.addString(";");       // always initial ";"
                    // SelfDoc is expected as text, a backslash, one skipped character, two hex
                    // digits and the rest. For example, "abc\x1Fxyz" gives ";", "abc", byte 0x1F,
                    // then "xyz". A string without a backslash makes Substring throw.
                    int indexSlash = selfDocString.IndexOf('\\');   
                    currentSCPT2File.addString(selfDocString.Substring(0, indexSlash));
                    string htmlByteLengthStr = selfDocString.Substring(indexSlash + 2, 2);
                    byte[] htmlLength   = AsciiByteConverter.convertAsciiHex2Bytes(htmlByteLengthStr);
                    currentSCPT2File.addByte(htmlLength[0]);
                    currentSCPT2File.addString(selfDocString.Substring(indexSlash + 4));
                }

                if (addCustomTail)
                    currentSCPT2File.addString(";*;*");

                _scpt2Bytes = currentSCPT2File.dataBytes;

                _bCustomTail = addCustomTail;
            }

            return _scpt2Bytes;
        }

        public byte[] getSISDByteStream()
        {
            if (_sisdBytes == null)
            {
                if (LastNVIndex == -1)
                    _totalNV = networkProfile.NVs.Count;
                else
                    _totalNV = LastNVIndex;

                // LastNVIndex below the NV count would cut off real NVs, so the build stops.
                if (_totalNV < networkProfile.NVs.Count)
                    throw new Exception("LastNVIndex has to be bigger than NVs count or equal to -1");

                string sisdData = "";
                sisdData    += calculateSNVTHeader();
                sisdData    += calculateSNVTDesc();
                sisdData    += AsciiByteConverter.convertAsciiStringTo2HexAscii(networkProfile.NodeSelfDoc) + "00";
                sisdData    += calculateSNVTSISD();

                // The hex text holds two characters per byte, and 2 more bytes are added for the
                // prefix itself. For example, 100 hex characters are 50 bytes, giving a prefix
                // value of 52.
                sisdData     = AsciiByteConverter.ushort2HexAscii((ushort) (2 + sisdData.Length / 2)) + sisdData;

                _sisdBytes   = AsciiByteConverter.convertAsciiHex2Bytes(sisdData);
            }
            return _sisdBytes;
        }

        public virtual void clearCachedData()
        {
            _scpt1Bytes = null;
            _scpt2Bytes = null;
            _sisdBytes  = null;
        }
        #endregion

        #region Private methods
        private string calculateSNVTHeader()
        {
            string hdrData = null;
            switch (SISDVersion)
            {
                case 0:
                    {
                        // Version 0 stores the NV count in a single byte, so totals above 255
                        // cannot be written.
                        if (_totalNV > 255)
                            throw new Exception("version 0 is only for less than 62 or 255 nv");
                        hdrData = AsciiByteConverter.byte2HexAscii((byte)_totalNV) + "0000";
                        break;
                    }
                case 1:
                    {
                        // Version 1 writes the low count byte, 0x01, the high count byte, then
                        // 0x00. For example, 300 NVs give bytes 44, 0x01, 1, 0x00.
                        hdrData 	= AsciiByteConverter.byte2HexAscii((byte)(_totalNV % 256));
                        hdrData    += "01" + AsciiByteConverter.byte2HexAscii((byte)(_totalNV / 256)) + "00";
                        break;
                    }
                default: throw new Exception("Unsupported SISD version");
            }
            return hdrData;
        }

        private string calculateSNVTDesc()
        {
            string sNVTDescData = "";

            foreach (NetworkNV nv in networkProfile.NVs)
                sNVTDescData += nv.SNVTDescTable;

            // Padding entries fill the gap from the real NV count up to _totalNV.
            for (int i = networkProfile.NVs.Count; i < _totalNV; i++)
                sNVTDescData += NetworkProfileBuilder.InvalidDescTable();

            return sNVTDescData;
        }

        private string calculateSNVTSISD()
        {
            string sNVTSISDData = "";
        
            foreach (NetworkNV nv in networkProfile.NVs)
                sNVTSISDData += nv.SelfDocTable;

            for (int i = networkProfile.NVs.Count; i < _totalNV; i++)
            {
                Debug.Assert(false, "verificare se OK InvalidSelfDocTable");
				// One fixed hex entry per padding NV, matching the count added in
				// calculateSNVTDesc.
				sNVTSISDData += "20756E7573656400";
            }

            return sNVTSISDData;
        }
        #endregion
    }
}
