using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities.Converters;

using System;

namespace JALBERIO.FX.Compilers.Translators
{
	public class CPTranslator : TableTranslator
	{
        public const Int32 DB_CPs_TABLE_HEADER_SIZE = 2;
        public const Byte CPS_DEF_TABLE_VERSION = 0x00;

        public CPTranslator(FwDatabase db) : base(db)
		{
		}

        /// <summary>
        /// Runs only when the table is written, so the count covers the connected CPs only.
        /// Example: 3 connected CPs give 00 03.
        /// </summary>
        private DBTable.ByteArray CalculateHeader(DBTable table)
        {
            DBTable.ByteArray oHeader = new DBTable.ByteArray(DB_CPs_TABLE_HEADER_SIZE);
            oHeader[0] = CPS_DEF_TABLE_VERSION;
            // The count is cast to a byte, so more than 255 CPs wraps.
            oHeader[1] = (byte)table.CountElements;

            return oHeader;
        }

        public override DBTable Translate(Object source)
        {
            DBTable.ByteArray oData;
            Int32 iNumberCPs = 0;

            // The cast gives null for anything that is not an IDeviceApplication, and reading
            // Profile then throws.
            IProfile<IDeviceItem> oProfile = (source as IDeviceApplication).Profile;
            if (oProfile != null && oProfile.PermanentItems != null)
            {
               iNumberCPs = oProfile.PermanentItems.Count;  
            }
            DBTable oTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.CP, DB_CPs_TABLE_HEADER_SIZE);           

            if(iNumberCPs != 0)
            {
                short shOffset = 0;
                short iCpCount = 0;
                foreach(IDeviceItem item in oProfile.PermanentItems)
                {
                    // Unconnected CPs get -1 so that the values table leaves them out. Connected
                    // ones are numbered 0, 1, 2 in descriptor order.
                    if(item.IsConnected)
                    {
                        oData = CompileSingleCP(item, shOffset);
                        oTable.AddBytes(item.Name, oData);
                        // The offset is a short, so once the summed lengths pass 32767 it wraps to
                        // a negative value.
                        shOffset += (short)item.Type.Length;
                        item.ExportIndex = iCpCount++;                       
                   }
                    else
                    {
                        item.ExportIndex = -1;
                    }
                }
            }

            //AttachHeader instead of AddFlag the header in order to take dependency between tables into account, since we have to know the number of CPs to compile the header
            //We attach the header and calculate it when WriteToFile is called
            oTable.AttachHeader(new DBTable.HeaderCalculator(CalculateHeader));
            return oTable;
        }

        /// <summary>
        /// Builds the information array to compile an CP item
        /// </summary>
        /// <param name="oDevCP">CP item to compile</param>
        /// <param name="shCPOffset">Place where the variable will be placed</param>
        /// <returns>The byte array of the variable</returns>
        private DBTable.ByteArray CompileSingleCP(IDeviceItem oDevCP, short shCPOffset)
        {
            // Layout is length, factor, and a byte-swapped 16-bit offset. Example: length 4,
            // offset 0x0010 gives 04 factor 00 10.
            DBTable.ByteArray oData = new DBTable.ByteArray(4);     // Size - Type - Offset (2)

            Byte[] baTypeOff = new Byte[2];
            oData[0] = (Byte)oDevCP.Type.Length;
            oData[1] = oDevCP.Type.TypeInfo.Factor;
            baTypeOff = BaseConverter.SwapBytes(BitConverter.GetBytes(shCPOffset));
            oData.CopyRange(2, baTypeOff);

            return oData;
        }
    }
}
