/*
 * Static helpers that read and write numbered records on an IN2NetworkDevice. Board, application
 * and file-system information are fetched with UploadRecord and decoded from fixed byte offsets,
 * with two- and four-byte IDs read high byte first and returned as "0x" hex strings. Mode changes
 * are two-byte writes to the operation-mode record that retry once after pinging the device. The
 * reading helpers catch every exception and return false.
 */
using System;
using JALBERIO.FXCommProN2.Server.Interfaces;

using JALBERIO.CommPro;
using System.Windows.Forms;
using System.Timers;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
	public class NetworkUtils
	{
		#region Constants

		/// <summary>
		/// Every mode write sends a two-byte query to this record: byte 0 is the device number
		/// argument, or 0, and byte 1 is the mode or command value.
		/// </summary>
		private const UInt16 RECNUM_OPERATION_MODE = 0xfff8;

		// FamilyID
		private const int FAMILY_ID_STARTPOS = 6;
		/// <summary>
		/// The board-ID record holds two-byte big-endian fields: the family ID at bytes 6–7 and the
		/// customer ID at bytes 8–9.
		/// </summary>
		private const int CUSTOMER_ID_STARTPOS = 8;

		// Application ID
		private const UInt16 RECNUM_APPLICATION_ID = 0xffff;
		/// <summary>
		/// The application ID is four bytes, high byte first, at bytes 8–11 of the application-ID
		/// record.
		/// </summary>
		private const int APPLICATION_ID_STARTPOS = 8;

		// Board ID
		private const UInt16 RECNUM_BOARD_ID = 0xfffe;

		// Get File Information
		private const UInt16 RECNUM_GET_FILE_INFO = 0xa006;
		private const int GET_FILE_INFO_STATUS_POS = 0;
		/// <summary>
		/// GetFileSystem accepts the file system only when busy, upload-not-allowed and
		/// space-corrupted are clear and file-present is set: status 0x01 passes, while 0x09 fails
		/// on the busy bit.
		/// </summary>
		private const byte STATUS_BUSY_MASK = (byte)0x08;
		private const byte STATUS_UPLOAD_NOT_ALLOWED_MASK = (byte)0x04;
		private const byte STATUS_SPACE_CORRUPTED_MASK = (byte)0x02;
		private const byte STATUS_FILE_PRESENT_MASK = (byte)0x01;
		private const int GET_FILE_INFO_FS_VER_POS = 1;
		private const int GET_FILE_INFO_NUM_FILES_POS = 2;
		private const int GET_FILE_INFO_FS_SIZE_POS = 4;
		private const int GET_FILE_INFO_APPID_POS = 8;
		private const int GET_FILE_INFO_APPID_SIZE = 4;

		// Get Additional Device Information
		private const UInt16 RECNUM_GET_ADD_INFO = 0xa007;
		/// <summary>
		/// Layout of the additional-info record: byte 1 holds the file count and descriptors start
		/// at byte 2, six bytes each, with the file ID at offset 0 and the size at offset 2, so the
		/// second descriptor starts at byte 8 and its size at byte 10.
		/// </summary>
		private const int GET_ADD_INFO_FS_VER_POS = 0;
		private const int GET_ADD_INFO_NUM_FILES_POS = 1;
		private const int GET_ADD_INFO_DESCR_START_POS = 2;

		private const int GET_ADD_INFO_DESCR_SIZE = 6;
		private const int GET_ADD_INFO_DESCR_FILE_ID_POS = 0;
		private const int GET_ADD_INFO_DESCR_FILE_SIZE_POS = 2;

		#endregion

		/// <summary>
		/// Writes { 0, OperationMode } and, if that throws, pings the device and tries once more;
		/// it returns false only when the second write also throws.
		/// </summary>
		public static bool SendChangeOperationMode(IN2NetworkDevice Device, eOperationMode OperationMode)
		{
			byte[] query = new byte[2];

			query[0] = 0;
			query[1] = Convert.ToByte(OperationMode);
            try
            {
                Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                return true;
            }
            catch(Exception)
            {
                // An exception thrown by this Ping is not caught and reaches the caller.
                Device.Ping(250);
                try
                {
                    Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                    return true;
                }
                catch(Exception)
                {
                    return false;
                }
            }
		}

		/// <summary>
		/// FamilyID is left unchanged unless the method returns true: bytes 0x01, 0x2A at positions
		/// 6–7 give 298, written as "0x012A". A null record returns false, and a record too short
		/// to index is caught and also returns false.
		/// </summary>
		public static bool GetFamilyIDfromDevice(IN2NetworkDevice Device, ref string FamilyID)
		{
			byte[] TempQuery = null;
			bool found = false;

			try
			{
				TempQuery = Device.UploadRecord(RECNUM_BOARD_ID);
				if (TempQuery != null)
				{
					found = true;
					UInt16 value = (UInt16) ((TempQuery[FAMILY_ID_STARTPOS] * 256) + TempQuery[FAMILY_ID_STARTPOS + 1]);
					FamilyID = @"0x" + value.ToString("X4");
				}
			}
			catch(Exception)
			{
			}

			return found;
		}

        /// <summary>
        /// FamilyID and CustomerID are set before the second upload, so they can be filled even
        /// when the method returns false; application bytes 00 01 02 03 give "0x00010203".
        /// </summary>
        public static bool GetApplicationIDfromDevice(IN2NetworkDevice Device, ref string FamilyID, ref string CustomerID, ref string AppID)
        {
            byte[] TempQuery = null;

            try
            {
                TempQuery = Device.UploadRecord(RECNUM_BOARD_ID);
                UInt16 value1 = (UInt16)((TempQuery[FAMILY_ID_STARTPOS] * 256) + TempQuery[FAMILY_ID_STARTPOS + 1]);
                FamilyID = @"0x" + value1.ToString("X4");
                UInt16 value2 = (UInt16)((TempQuery[CUSTOMER_ID_STARTPOS] * 256) + TempQuery[CUSTOMER_ID_STARTPOS + 1]);
                CustomerID = @"0x" + value2.ToString("X4");

                TempQuery = Device.UploadRecord(RECNUM_APPLICATION_ID);
                if (TempQuery != null)
                {
                    UInt32 value = (UInt32)((TempQuery[APPLICATION_ID_STARTPOS + 0] << 24) + (TempQuery[APPLICATION_ID_STARTPOS + 1] << 16) +
                        (TempQuery[APPLICATION_ID_STARTPOS + 2] << 8) + (TempQuery[APPLICATION_ID_STARTPOS + 3]));
                    AppID = @"0x" + value.ToString("X8");
                    return true;
                }
            }
            catch (Exception)
            {
            }

            return false;
            }

		/// <summary>
		/// Sets JalberioFs to null first so callers see null whenever the status bits reject the
		/// file system or a read fails.
		/// </summary>
		internal static bool GetFileSystem(IN2NetworkDevice Device, ref JalberioFileSystemInfo JalberioFs)
		{
			JalberioFs = null;
			try
			{
				byte[] Records = Device.UploadRecord(RECNUM_GET_FILE_INFO);
				byte Status = Records[GET_FILE_INFO_STATUS_POS];

				// All four status conditions must hold; otherwise the method falls through to
				// return false with JalberioFs still null.
				if (((Status & STATUS_BUSY_MASK) == 0) &&
					((Status & STATUS_UPLOAD_NOT_ALLOWED_MASK) == 0) &&
					((Status & STATUS_SPACE_CORRUPTED_MASK) == 0) &&
					((Status & STATUS_FILE_PRESENT_MASK) == STATUS_FILE_PRESENT_MASK))
				{
					// Bytes 4–7 of the file-info record become the JalberioFileSystemInfo size and
					// bytes 8–11 are copied as its application ID.
					UInt32 FsFreeSize = Utils.ConvertByteArrayToUInt32(ref Records, GET_FILE_INFO_FS_SIZE_POS);
					byte[] AppId = new byte[GET_FILE_INFO_APPID_SIZE];
					for (int j = 0; j < GET_FILE_INFO_APPID_SIZE; j++)
					{
						AppId[j] = Records[GET_FILE_INFO_APPID_POS + j];
					}

					JalberioFs = new JalberioFileSystemInfo(Records[GET_FILE_INFO_FS_VER_POS], FsFreeSize, AppId);

					// The additional-info record is read only for a nonzero file count, and its
					// descriptors are used only when its own count agrees; on disagreement the
					// method still returns true, with a file system that lists no files.
					byte NumOfFs = Records[GET_FILE_INFO_NUM_FILES_POS];
					if (NumOfFs != 0)
					{
						Records = Device.UploadRecord(RECNUM_GET_ADD_INFO);
						if (Records[GET_ADD_INFO_NUM_FILES_POS] == NumOfFs)
						{
							int Pos = GET_ADD_INFO_DESCR_START_POS;
							for (int k = 0; k < NumOfFs; k++)
							{
								eJalberioFileTypeID FileId = (eJalberioFileTypeID)Records[Pos + GET_ADD_INFO_DESCR_FILE_ID_POS];
								UInt32 FileSize = Utils.ConvertByteArrayToUInt32(ref Records, Pos + GET_ADD_INFO_DESCR_FILE_SIZE_POS);
								JalberioFs.AddFile(FileId, FileSize);
								Pos += GET_ADD_INFO_DESCR_SIZE;
							}
						}
					}
					return true;
				}
			}
			catch (Exception)
			{
				return false;
			}
			return false;
		}

		/// <summary>
		/// Read-modify-write of the whole board record: only bytes 8–9 change, high byte first, so
		/// 0x1234 writes 0x12 then 0x34, and the family ID is written back as it was read. It uses
		/// the two-argument DownloadRecord, unlike the mode writes.
		/// </summary>
		public static bool UpdateCustomerIDToDevice(IN2NetworkDevice Device, UInt16 CustomerID)
		{
			byte[] Records = null;

			try
			{
				Records = Device.UploadRecord(RECNUM_BOARD_ID);
				Records[CUSTOMER_ID_STARTPOS] = (Byte)((CustomerID & 0xFF00) >> 8);
				Records[CUSTOMER_ID_STARTPOS + 1] = (Byte)(CustomerID & 0x00FF);
				Device.DownloadRecord(RECNUM_BOARD_ID, Records);
				return true;
			}
			catch (Exception)
			{
			}

			return false;
		}

		/// <summary>
		/// Same write and single retry as SendChangeOperationMode, with byte 1 chosen by
		/// EnablePassThorugh instead of taken from an eOperationMode.
		/// </summary>
		internal static bool SetPassThroughMode(IN2NetworkDevice Device, bool EnablePassThorugh)
		{
			byte[] query = new byte[2] {0, 0 };

			query[0] = 0;

			if (EnablePassThorugh)
			{
				query[1] = 0x11;
			}
			else
			{
				query[1] = 0x10;
			}
            try
            {
                Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                return true;
            }
            catch (Exception)
            {
                Device.Ping(250);
                try
                {
                    Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
		}

		/// <summary>
		/// Attach, detach and disconnect differ only in byte 1 (0x21, 0x20, 0x22); byte 0 carries
		/// the device number and the ping-and-retry is the same.
		/// </summary>
		internal static bool AttachDevice(IN2NetworkDevice Device, byte DeviceToAttach)
		{
			byte[] query = new byte[2];

			query[0] = DeviceToAttach;
			query[1] = 0x21;
            try
			{
				Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
				return true;
			}
			catch (Exception)
            {
                Device.Ping(250);
                try
                {
                    Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

		/// <summary>
		/// Same as AttachDevice with command byte 0x20.
		/// </summary>
		internal static bool DetachDevice(IN2NetworkDevice Device, byte DeviceToDetach)
		{
			byte[] query = new byte[2];

			query[0] = DeviceToDetach;
			query[1] = 0x20;
            try
            {
                Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                return true;
            }
            catch (Exception)
            {
                Device.Ping(250);
                try
                {
                    Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

		/// <summary>
		/// Same as AttachDevice with command byte 0x22.
		/// </summary>
		internal static bool DisconnectDevice(IN2NetworkDevice Device, byte DeviceToDisconnect)
		{
			byte[] query = new byte[2];

			query[0] = DeviceToDisconnect;
			query[1] = 0x22;

            try
            {
                Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                return true;
            }
            catch (Exception)
            {
                Device.Ping(250);
                try
                {
                    Device.DownloadRecord(RECNUM_OPERATION_MODE, query, true);
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }
	}
}
