/*
 * Builds the LON cross reference table, which maps each network variable (NV) slot and each CP
 * slot of a LON profile to an application item's export index. The device capabilities choose
 * between a standard layout with one-byte entries and a six-byte header, and an extended layout
 * with two-byte entries and an eight-byte header. Both layouts start with the total table length
 * and a 16-bit checksum, and fill with 0xFF any slot that has no profile item, no linked item, or
 * an export index of -1.
 */
namespace JALBERIO.FX.Compilers.Translators{
	using System;
	using System.Collections.Generic;
    using JALBERIO.FX.Common.Database;
    using JALBERIO.Utilities.Converters;
	using JALBERIO.Common.Network.LON;
	using JALBERIO.Common.Network;
    using JALBERIO.Common.Application;
    using JALBERIO.Common.Items;
    using JALBERIO.Common.Application.Compiler;

	/// <summary>
	/// This class provides the functionality to compile an <see cref="ILONProfile"/> instance into an array of bytes representing the LON table.
	/// </summary>
	public class LONTranslator : TableTranslator {

		#region Constants
		private const String LON_TABLE = "Cross reference table";
		
		/// <summary>
		/// Standard header: two length bytes, two checksum bytes and two 0xFF bytes.
		/// </summary>
		private const Int32 LON_HEADER_STANDARD	= 6;
		
		/// <summary>
		/// Extended header: two length bytes, two checksum bytes and four 0xFF bytes.
		/// </summary>
		private const Int32 LON_HEADER_EXTENDED	= 8;
		#endregion

		#region Construction

		/// <summary>
        /// Creates a new instance of this class using the provided database
        /// </summary>
        /// <param name="db">A valid instance of <see cref="FwDatabase"/>.</param>
		public LONTranslator(FwDatabase db):base(db) {
            // Nothing todo
		}
		#endregion

        #region Public methods
        /// <summary>
        /// Translates the provided source into a TableTranslator
        /// </summary>
        /// <param name="source">A valid instance object containing the structure. The source must be a <see cref="IApplication"/>.</param>
        /// <returns>An instance of <see cref="DBTable"/> class representing the LON cross reference table, or null when the device has no LON capabilities.</returns>
		public override DBTable Translate(object source) {
            DBTable Table = null;
            IApplication application = source as IApplication;
            ILONProfile profile = application.NetworkProfile.GetProtocolProfile(eProtocolProfiles.LON) as ILONProfile;
            ILONDeviceCaps caps = profile.DeviceCapabilities;
            // Without device capabilities, null is returned and no LON table is produced.
            if (caps != null) {
                if (caps.CrossTableType == eCrossTable.Standard) {
                    Table = this.pCompileTableStandard(profile, caps.MaxCPCount, caps.MaxNVCount);
                }
                else {
                    Table = this.pCompileTableExtended(profile, caps.MaxCPCount, caps.MaxNVCount);
                }
            }
            return Table;
		}

        #endregion

        #region Private methods

		/// <summary>
		/// Entry arrays are sized by the capability counts, not by how many items the profile
		/// holds.
		/// </summary>
		private DBTable pCompileTableStandard(ILONProfile profile, int cpCount, int nvCount) {
			DBTable oLONTable;

			byte[] arrField = null;
			byte[] arrItemTable = null;
			byte[] arrItemNV = new Byte[0];
			byte[] arrItemCP = new Byte[0];
			arrField = new Byte[2];
			// A zero count leaves the array empty, so the checksum and copy loops skip it.
			if (nvCount > 0) {
				arrItemNV = new Byte[nvCount];
			}
			if (cpCount > 0) {
				arrItemCP = new Byte[cpCount];
			}

			for (Int32 i = 0; i < nvCount; i++) {
                // A profile item is stored at its own LONIndex; a slot past the item count is
                // padded with 0xFF at index i.
                if (i < profile.NVItems.Count) {

                    ILONNetworkNV item = profile.NVItems[i];
                    if (item.NetworkItem != null) {
                        // Only the low byte of the export index is kept, so an index of 300
                        // becomes 0x2C.
                        arrItemNV[item.LONIndex] = ((IApplicationItem)item.NetworkItem).ExportIndex != -1 ? (byte)((IApplicationItem)item.NetworkItem).ExportIndex : (byte)0xFF;
                    }
                    else {
                        arrItemNV[item.LONIndex] = (byte)0xFF;
                    }
                } 
                else {
                    arrItemNV[i] = (byte)0xFF;
                }
			}

			for (Int32 i = 0; i < cpCount; i++) {
                if (i < profile.CPItems.Count) {

                    ILONNetworkCP item = profile.CPItems[i];
                    if (item.NetworkItem != null) {
                        arrItemCP[item.LONIndex] = ((IApplicationItem)item.NetworkItem).ExportIndex != -1 ? (byte)((IApplicationItem)item.NetworkItem).ExportIndex : (byte)0xFF;
                    }
                    else {
                        arrItemCP[item.LONIndex] = (byte)0xFF;
                    }
                }
                else {
                    arrItemCP[i] = (byte)0xFF;
                }
			}

			// Example: nv 2, cp 1, entries 5, 0xFF and 7 give 2+1+5+255+7 = 270 = 0x010E.
			Int32 iCkSum = pCalculateCheckSum(nvCount, cpCount, arrItemNV, arrItemCP);

			// Total length covers the header and every entry; 2 NV and 1 CP slots give 9, written
			// as bytes 0x00 0x09.
			arrItemTable = new Byte[LON_HEADER_STANDARD + nvCount + cpCount];
			arrField = BaseConverter.HexToByte(string.Format("{0:X4}", LON_HEADER_STANDARD + nvCount + cpCount));
			arrField.CopyTo(arrItemTable, 0);

			arrField = BaseConverter.HexToByte(string.Format("{0:X4}", iCkSum));
			arrField.CopyTo(arrItemTable, 2);

			// Bytes 4 and 5 complete the six-byte header.
			arrField = new Byte[2];
			arrField = BaseConverter.HexToByte("FF");
			arrField.CopyTo(arrItemTable, 4);
			arrField = BaseConverter.HexToByte("FF");
			arrField.CopyTo(arrItemTable, 5);

			// NV entries follow the header directly and CP entries follow the NV entries.
			for (Int32 i = 0; i < nvCount; i++) {
				arrField = BaseConverter.HexToByte(string.Format("{0:X2}", arrItemNV[i]));
				arrField.CopyTo(arrItemTable, LON_HEADER_STANDARD + i);
			}
			for (Int32 i = 0; i < cpCount; i++) {
				arrField = BaseConverter.HexToByte(string.Format("{0:X2}", arrItemCP[i]));
				arrField.CopyTo(arrItemTable, LON_HEADER_STANDARD + nvCount + i);
			}
			oLONTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.LON);
			oLONTable.AddBytes("LONTable", arrItemTable);

			return oLONTable;
		}

		/// <summary>
		/// The same mapping as the standard layout, with each entry two bytes wide, placed at slot
		/// i rather than at LONIndex.
		/// </summary>
		private DBTable pCompileTableExtended(ILONProfile profile, int cpCount, int nvCount) {
			DBTable oLONTable;

			byte[] arrField = null;
			byte[] arrItemTable = null;
			byte[] arrItemNV = new Byte[0];
			byte[] arrItemCP = new Byte[0];
			arrField = new Byte[2];
			if (nvCount > 0) {
				arrItemNV = new Byte[nvCount * 2];
			}
			if (cpCount > 0) {
				arrItemCP = new Byte[cpCount * 2];
			}

			for (Int32 i = 0; i <= nvCount - 1; i++) {
                if (i <= profile.NVItems.Count-1) {
                    ILONNetworkNV item = profile.NVItems[i];
                    if (item.NetworkItem != null) {
                        if (((IApplicationItem)item.NetworkItem).ExportIndex != -1) {
                            // The export index is written as four hex digits, high byte first: 300
                            // becomes "012C", giving bytes 0x01 and 0x2C.
                            arrField = BaseConverter.HexToByte(string.Format("{0:X4}", ((IApplicationItem)item.NetworkItem).ExportIndex));
                        }
                        else {
                            arrField = BaseConverter.HexToByte("FFFF");
                        }
                    }
                    else {
                        arrField = BaseConverter.HexToByte("FFFF");
                    }
                }
                else {
                    arrField = BaseConverter.HexToByte("FFFF");
                }
				arrField.CopyTo(arrItemNV, i * 2);
			}

			for (Int32 i = 0; i <= cpCount - 1; i++) {
                if (i <= profile.CPItems.Count-1) {
                    ILONNetworkCP item = profile.CPItems[i];
                    if (item.NetworkItem != null) {
                        if (((IApplicationItem)item.NetworkItem).ExportIndex != -1) {
                            arrField = BaseConverter.HexToByte(string.Format("{0:X4}", ((IApplicationItem)item.NetworkItem).ExportIndex));
                        }
                        else {
                            arrField = BaseConverter.HexToByte("FFFF");
                        }
                    }
                    else {
                        arrField = BaseConverter.HexToByte("FFFF");
                    }
                }
                else {
                    arrField = BaseConverter.HexToByte("FFFF");
                }
				arrField.CopyTo(arrItemCP, i * 2);
			}

			// The checksum adds the counts once, then each entry byte, so a two-byte entry adds
			// both of its bytes.
			Int32 iCkSum = pCalculateCheckSum(nvCount, cpCount, arrItemNV, arrItemCP);

			// Two bytes per entry: 2 NV and 1 CP slots give 8 + 4 + 2 = 14.
			arrItemTable = new Byte[LON_HEADER_EXTENDED + nvCount * 2 + cpCount * 2];
			arrField = BaseConverter.HexToByte(string.Format("{0:X4}", LON_HEADER_EXTENDED + nvCount * 2 + cpCount * 2));
			arrField.CopyTo(arrItemTable, 0);

			arrField = BaseConverter.HexToByte(string.Format("{0:X4}", iCkSum));
			arrField.CopyTo(arrItemTable, 2);

			arrField = BaseConverter.HexToByte("FFFF");
			arrField.CopyTo(arrItemTable, 4);
			arrField = BaseConverter.HexToByte("FFFF");
			arrField.CopyTo(arrItemTable, 6);

			for (Int32 i = 0; i <= arrItemNV.Length - 1; i++) {
				arrField = BaseConverter.HexToByte(string.Format("{0:X2}", arrItemNV[i]));
				arrField.CopyTo(arrItemTable, LON_HEADER_EXTENDED + i);
			}

			for (Int32 i = 0; i <= arrItemCP.Length - 1; i++) {
				arrField = BaseConverter.HexToByte(string.Format("{0:X2}", arrItemCP[i]));
				// CP entries start after all nvCount×2 NV bytes.
				arrField.CopyTo(arrItemTable, LON_HEADER_EXTENDED + nvCount * 2 + i);
			}
			oLONTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.LON);
			oLONTable.AddBytes("LONTable", arrItemTable);

			return oLONTable;
		}

		/// <summary>
		/// Sums the two counts and every entry byte, reducing modulo 65536 after each addition so
		/// the result fits the two-byte checksum field.
		/// </summary>
		private Int32 pCalculateCheckSum(Int32 nvCount, Int32 cpCount, byte[] aItemNV, byte[] aItemCP) {
			Int32 iCkSum = nvCount % 65536;
			iCkSum += cpCount;
			iCkSum %= 65536;
			if (aItemNV.Length > 0) {
				for (Int32 i = 0; i <= aItemNV.Length - 1; i++) {
					iCkSum += aItemNV[i];
					iCkSum %= 65536;
				}
			}
			if (aItemCP.Length > 0) {
				for (Int32 i = 0; i <= aItemCP.Length - 1; i++) {
					iCkSum += aItemCP[i];
					iCkSum %= 65536;
				}
			}
			return iCkSum;
		}
        #endregion
    }
}
