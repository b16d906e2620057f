/*
 * Builds the byte images an MD download needs from the network profile held by the base builder.
 * These are an NV configuration table, a 20-byte table of file sizes, and a combined helper stream
 * that packs NV, SCPT1, SCPT2 and SISD data behind a 20-byte header carrying a checksum. The NV
 * table and the size table are kept in fields. clearCachedData resets them together with
 * ApplicationByteStream, which must be set before getFileSizesByteStream is called. writeWord
 * writes every header value as a big-endian 16-bit word.
 */
using System;
using JALBERIO.FX.LONFileInfo;
using JALBERIO.FX.Profiles;
using JALBERIO.Common;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    public class MDLonStructuresBuilder : LonStructuresBuilder
    {
        /// <summary>
        /// Both the size table and the helper stream header consist of ten 16-bit words.
        /// </summary>
        private const int HEADER_SIZE = 20;

        private byte[] _nvConfigBytes = null;

        private byte[] _fileSizesBytes = null;

		private byte[] applicationByteStream = null;

		public byte[] ApplicationByteStream 
		{
			get { return applicationByteStream; }
			set { applicationByteStream = value; }
		}

		/// <summary>
		/// After the first build, the cached table is returned, so later profile changes show up
		/// only after clearCachedData. The application length is split into 16-bit halves; for
		/// example, 70000 bytes gives a high word of 1 and a low word of 4464. The other sizes are
		/// truncated to 16 bits by the casts.
		/// </summary>
		public byte[] getFileSizesByteStream()
		{
			if (_fileSizesBytes == null)
			{
				int totalNVConfigSize = this.getNVConfigByteStream().Length;
				int totalSCPT1Size = base.getSCPT1ByteStream().Length;
				// SCPT2 is built here with false and 4 bytes are added; the helper stream uses the
				// true variant and adds nothing.
				int totalSCPT2Size = base.getSCPT2ByteStream(false).Length + 4;
				int totalSISDSize = base.getSISDByteStream().Length;
				int filesInfoFileSize = 0;
				int errorLogFileSize = 0;
				int generalInfoFileSize = 0;
				int apdFileSize = 0;

				if (this.applicationByteStream == null)
					throw new ApplicationException("You must first set ApplicationByteStream before calling this method");

				_fileSizesBytes = new byte[HEADER_SIZE];
				ushort appSizeWordHigh = (ushort)(this.applicationByteStream.Length/65536);
				ushort appSizeWordLow = (ushort)(this.applicationByteStream.Length%65536);

				writeWord(_fileSizesBytes, 0, appSizeWordHigh);
				writeWord(_fileSizesBytes, 2, appSizeWordLow);
				writeWord(_fileSizesBytes, 4, (ushort)filesInfoFileSize);
				writeWord(_fileSizesBytes, 6, (ushort)totalNVConfigSize);
				writeWord(_fileSizesBytes, 8, (ushort)errorLogFileSize);
				writeWord(_fileSizesBytes, 10, (ushort)totalSCPT1Size);
				writeWord(_fileSizesBytes, 12, (ushort)generalInfoFileSize);
				writeWord(_fileSizesBytes, 14, (ushort)totalSCPT2Size);
				writeWord(_fileSizesBytes, 16, (ushort)apdFileSize);
				writeWord(_fileSizesBytes, 18, (ushort)totalSISDSize);
			}
			return _fileSizesBytes;
		}

		/// <summary>
		/// Nothing is cached: each call rebuilds the stream and calls every source getter twice,
		/// once for sizes and once for copying. Word 0 holds the checksum and word 1 the total
		/// length. Then come offset and length pairs for NV, SCPT1, SCPT2 and SISD, with data
		/// starting at byte 20.
		/// </summary>
		public byte[] getDownloadThroughN2HelperBytesStream()
		{
			int totalNVConfigSize = this.getNVConfigByteStream().Length;
			int totalSCPT1Size = base.getSCPT1ByteStream().Length;
			int totalSCPT2Size = base.getSCPT2ByteStream(true).Length;
			int totalSISDSize = base.getSISDByteStream().Length;
			int nvStart = HEADER_SIZE;
			int scpt1Start = nvStart + totalNVConfigSize;
			int scpt2Start = scpt1Start + totalSCPT1Size;
			int sisdStart = scpt2Start + totalSCPT2Size;

			// The buffer has four bytes more than the header plus data. Those trailing bytes stay
			// zero but are counted in the length word and the checksum.
			byte[] downloadThroughN2HelperByteStream = 
			new byte[HEADER_SIZE + 4 + totalNVConfigSize + totalSCPT1Size + totalSCPT2Size + totalSISDSize];

			writeWord(downloadThroughN2HelperByteStream, 2, (ushort)downloadThroughN2HelperByteStream.Length);
			writeWord(downloadThroughN2HelperByteStream, 4, (ushort)nvStart);
			writeWord(downloadThroughN2HelperByteStream, 6, (ushort)totalNVConfigSize);
			writeWord(downloadThroughN2HelperByteStream, 8, (ushort)scpt1Start);
			writeWord(downloadThroughN2HelperByteStream, 10, (ushort)totalSCPT1Size);
			writeWord(downloadThroughN2HelperByteStream, 12, (ushort)scpt2Start);
			writeWord(downloadThroughN2HelperByteStream, 14, (ushort)totalSCPT2Size);
			writeWord(downloadThroughN2HelperByteStream, 16, (ushort)sisdStart);
			writeWord(downloadThroughN2HelperByteStream, 18, (ushort)totalSISDSize);
			
			Array.Copy(this.getNVConfigByteStream(), 0, downloadThroughN2HelperByteStream, nvStart, totalNVConfigSize);
			Array.Copy(base.getSCPT1ByteStream(), 0, downloadThroughN2HelperByteStream, scpt1Start, totalSCPT1Size);
			Array.Copy(base.getSCPT2ByteStream(true), 0, downloadThroughN2HelperByteStream, scpt2Start, totalSCPT2Size);
			Array.Copy(base.getSISDByteStream(), 0, downloadThroughN2HelperByteStream, sisdStart, totalSISDSize);

			// Bytes from index 2 onward are summed, wrapping modulo 65536, so the checksum word
			// itself is left out. It is written last because it covers every other header word.
			ushort checkSum = 0;
			for (int index = 2; index < downloadThroughN2HelperByteStream.Length; index++)
				checkSum += downloadThroughN2HelperByteStream[index];

			writeWord(downloadThroughN2HelperByteStream, 0, checkSum);

			return downloadThroughN2HelperByteStream;
		}

		/// <summary>
		/// Always rebuilds _nvConfigBytes with four bytes per slot. There is one slot per profile
		/// NV when LastNVIndex is -1, otherwise LastNVIndex slots. Each NV fills the first three
		/// bytes of its slot from its hex ConfigTable, and the fourth byte stays zero. For example,
		/// 3 NVs with LastNVIndex 5 give 20 bytes, and slots 3 and 4 get invalid-config entries.
		/// </summary>
		public byte[] getNVConfigByteStream()
		{
			int startingIndexToCreate;
			if (this.LastNVIndex == -1)
				startingIndexToCreate = base.networkProfile.NVs.Count;
			else
				startingIndexToCreate = this.LastNVIndex;

			// A LastNVIndex below the NV count would leave the table too small to hold every
			// profile NV.
			if (startingIndexToCreate < base.networkProfile.NVs.Count)
				throw new Exception("LastNVIndex has to be bigger than NVs count or equal to -1");

			_nvConfigBytes = new byte[startingIndexToCreate*4];
			int index = 0;
			byte[] b;
			foreach (NetworkNV nv in base.networkProfile.NVs)
			{
				b = this._getConfigStructBytesFromNV(nv);
				Array.Copy(b, 0, _nvConfigBytes, index * 4, 3);
				index++;
			}

			// Fills the remaining slots up to LastNVIndex; when LastNVIndex is -1 this loop does
			// not run.
			for (int j = index; j < this.LastNVIndex; j++)
			{
				b = AsciiByteConverter.convertAsciiHex2Bytes(NetworkProfileBuilder.InvalidConfigTable((short)j));
				Array.Copy(b, 0, _nvConfigBytes, index * 4, 3);
				index++;
			}

			return _nvConfigBytes;
		}

		#region ILonStructresBuilder Members

		/// <summary>
		/// Also drops ApplicationByteStream, so it must be set again before getFileSizesByteStream
		/// is called.
		/// </summary>
		public override void clearCachedData()
		{
			base.clearCachedData();
			_nvConfigBytes = null;
			_fileSizesBytes = null;
			applicationByteStream = null;
		}

		#endregion

		private byte[] _getConfigStructBytesFromNV(NetworkNV nv)
		{
			string nvConfigTable = nv.ConfigTable;
			byte[] result = AsciiByteConverter.convertAsciiHex2Bytes(nvConfigTable);
			return result;
		}

		/// <summary>
		/// Writes the high byte first: 0x1234 at offset 4 sets dest[4] to 0x12 and dest[5] to 0x34.
		/// </summary>
		private void writeWord(byte[] dest, long offset, ushort word)
		{
			byte high = (byte)(word / 256);
			byte low = (byte)(word % 256);

			dest[offset] = high;
			dest[offset+1] = low;
		}
	}
}
