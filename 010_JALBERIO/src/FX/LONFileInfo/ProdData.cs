using System;
using JALBERIO.Common;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FX.LONFileInfo
{
    /// <summary>
    /// This struct contains family id, customer id and unique id of the device. It is readily stored
    /// in network device memory and getting these info does not require data structures decoding. 
    /// </summary>
    
    public struct ProdData
    {
        public String familyID;
        public String customerID;
        public String msControllerUniqueID;

        /// <summary>
        /// Layout of fileContent: bytes 0-5 unique ID, 6-7 family ID, 8-9 customer ID. An array
        /// shorter than 10 bytes makes Array.Copy throw.
        /// </summary>
        public ProdData(byte[] fileContent)
        {
            byte[] fId = new byte[2];
            Array.Copy(fileContent, 6, fId, 0, 2);
            familyID = AsciiByteConverter.bytes2HexAscii(fId);

            byte[] custId = new byte[2];
            Array.Copy(fileContent, 8, custId, 0, 2);
            customerID = AsciiByteConverter.bytes2HexAscii(custId);

            byte[] uId = new byte[6];
            Array.Copy(fileContent, 0, uId, 0, 6);
            msControllerUniqueID = AsciiByteConverter.bytes2HexAscii(uId);
        }
    }
}
