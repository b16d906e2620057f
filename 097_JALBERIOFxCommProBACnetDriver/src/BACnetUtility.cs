using System;

namespace JALBERIO.FxCommProBACnet.Driver
{
    /// <summary>
    /// Utility class
    /// </summary>
    public class BACnetUtility
    {
        /// <summary>
        /// Result of a service call that succeeded.
        /// </summary>
        public const int kNoError = 0;

        /// <summary>
        /// The highest device instance (2^22 - 1), which every device answers for its own device object.
        /// </summary>
        public const int kDEVMAXInstance = 4194303;

        /// <summary>
        /// Properties read while identifying a device.
        /// </summary>
        public enum eBACnetPropertyIdentifier
        {
            kOBJMaxAPDULength = 62,
            kOBJIDProperty = 75,
            kOBJSegmentation = 107
        }

        /// <summary>
        /// Get the BACnet object type from object indentifier
        /// </summary>
        public static int GetObjTypeFromObjIdentifier(int objId)
        {
            // The type is the top 10 bits of the 32-bit identifier; with an int, a type of 512 or
            // more gives a negative result because of the sign-extending shift.
            return objId >> 22;
        }

        /// <summary>
        /// Get the BACnet object instance from object indentifier
        /// </summary>
        public static int GetObjInstanceFromObjIdentifier(int objId)
        {
            // 4194303 is 2^22 - 1, keeping the low 22 instance bits.
            return objId & 4194303;
        }

        /// <summary>
        /// Get the BACnet object instance from object indentifier
        /// </summary>
        public static int GetObjInstanceFromObjIdentifier(string objId)
        {
            // Throws FormatException or OverflowException when the text is not a decimal int.
            return GetObjInstanceFromObjIdentifier(Convert.ToInt32(objId));
        }

        /// <summary>
        /// Make the BACnet object indentifier from object type and  object instance 
        /// </summary>
        public static int MakeObjIdentifier(int objtype, int objIns)
        {
            // Example: type 8 with instance 1234 gives 8 * 4194304 + 1234 = 33555666; the instance
            // is masked to 22 bits, but the type is not.
            return (objtype << 22) + (objIns & 4194303);
        }
    }
}
