using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using JALBERIO.BACnet.Core;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Helpers of the BACnet tool: object identifiers, property lookup, the application header and
    /// the zipped application database.
    /// </summary>
    public class CommProUtility
    {
        /// <summary>
        /// The router must sit in the class C subnet (255.255.255.0) of the network card.
        /// </summary>
        private static readonly byte[] SUBNET_MASK = new byte[] { 255, 255, 255, 0 };

        public static int GetObjInstanceFromObjIdentifier(int objId)
        {
            return BACnetUtility.GetObjInstanceFromObjIdentifier(objId);
        }

        public static int GetObjTypeFromObjIdentifier(int objId)
        {
            return BACnetUtility.GetObjTypeFromObjIdentifier(objId);
        }

        /// <summary>
        /// True when both addresses parse and lie in the same subnet.
        /// </summary>
        public static bool CheckSubNetCompatibility(string ipAddress1, string ipAddress2)
        {
            IPAddress ip1;
            IPAddress ip2;
            if (!IPAddress.TryParse(ipAddress1, out ip1) || !IPAddress.TryParse(ipAddress2, out ip2))
            {
                return false;
            }
            byte[] b1 = ip1.GetAddressBytes();
            byte[] b2 = ip2.GetAddressBytes();
            if (b1.Length != SUBNET_MASK.Length || b2.Length != SUBNET_MASK.Length)
            {
                return false;
            }
            for (int i = 0; i < SUBNET_MASK.Length; i++)
            {
                if ((b1[i] & SUBNET_MASK[i]) != (b2[i] & SUBNET_MASK[i]))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Null when the list holds no property with this identifier.
        /// </summary>
        public static BACnetProperty FindBACnetPropertyById(int id, IEnumerable<BACnetProperty> properties)
        {
            foreach (BACnetProperty prop in properties)
            {
                if (prop.BACnetPropertyIdentifier == id)
                {
                    return prop;
                }
            }
            return null;
        }

        /// <summary>
        /// Sorts in place by the UI order of the properties, keeping the order of equal ones.
        /// </summary>
        public static void SortByUIOrder(VisitableList<BACnetProperty> properties)
        {
            List<BACnetProperty> sorted = properties.OrderBy(p => p.GenericQualifiers.UIOrder).ToList();
            properties.Clear();
            properties.AddRange(sorted);
        }

        /// <summary>
        /// Family id: big-endian 16 bits at bytes 4 and 5 of the application stream.
        /// </summary>
        public static ushort GetApplicationFamilyID(ref byte[] applicationByteStream)
        {
            return (ushort)(applicationByteStream[4] * 256 + applicationByteStream[5]);
        }

        /// <summary>
        /// Customer id: big-endian 16 bits at bytes 6 and 7 of the application stream.
        /// </summary>
        public static ushort GetApplicationCustomerID(ref byte[] applicationByteStream)
        {
            return (ushort)(applicationByteStream[6] * 256 + applicationByteStream[7]);
        }

        /// <summary>
        /// Application id: big-endian 32 bits at bytes 8 to 11 of the application stream.
        /// </summary>
        public static uint GetApplicationID(ref byte[] applicationByteStream)
        {
            return ((uint)applicationByteStream[8] << 24) | ((uint)applicationByteStream[9] << 16) |
                   ((uint)applicationByteStream[10] << 8) | applicationByteStream[11];
        }

        public static void SaveByteArrayToDisk(string fileName, byte[] data)
        {
            System.IO.File.WriteAllBytes(fileName, data);
        }

        /// <summary>
        /// The file zipped in memory; null when the file name is null or zipping fails.
        /// </summary>
        public static byte[] ZIP_Compress(string fileName)
        {
            if (fileName != null)
            {
                try
                {
                    return ZetaCompressionLibrary.CompressionHelper.CompressFile(fileName);
                }
                catch
                {
                }
            }
            return null;
        }

        /// <summary>
        /// Unzips the stream into the file; false when the file name is null or unzipping fails.
        /// </summary>
        public static bool ZIP_Decompress(byte[] zippedByteStream, string fileName)
        {
            if (fileName != null)
            {
                try
                {
                    ZetaCompressionLibrary.CompressionHelper.DecompressFile(zippedByteStream, fileName);
                    return true;
                }
                catch
                {
                }
            }
            return false;
        }

        public static byte[] ZIP_Decompress(byte[] zippedByteStream)
        {
            return ZetaCompressionLibrary.CompressionHelper.DecompressBytes(zippedByteStream);
        }
    }
}
