using System;
using System.Collections.Generic;
using System.Globalization;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    /// <summary>
    /// Converts the property texts the driver gives (enumerations as numbers, bit strings as "0101",
    /// the FX status in hex) to the BACnet types and back.
    /// </summary>
    public class CommProConverter
    {
        /// <summary>
        /// A value not read yet ("-") throws ApplicationException, which Controller.IsOperational takes as not operational.
        /// </summary>
        public static eBACnetSystemStatus ToBACnetSystemStatus(string value)
        {
            int status;
            if (!int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out status))
                throw new ApplicationException("System status not known: " + value);
            return (eBACnetSystemStatus)status;
        }

        public static string ToBACnetSystemStatus(eBACnetSystemStatus status)
        {
            return ((int)status).ToString(CultureInfo.InvariantCulture);
        }

        public static eBACnetSegmentation ToBACnetSegmenation(string value)
        {
            return (eBACnetSegmentation)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static eBACnetObjectTypes ToBACnetObjectType(string value)
        {
            return (eBACnetObjectTypes)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static int ToBACnetObjectIdentifier(string value)
        {
            return Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The FX status is given in hex, as FxController reads it.
        /// </summary>
        public static eBACnetFxStatus ToBACnetFxStatus(string value)
        {
            return (eBACnetFxStatus)Convert.ToUInt16(value, 16);
        }

        public static eBACnetFxCharSet ToBACnetFxCharSet(string value)
        {
            return (eBACnetFxCharSet)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static eBACnetEventState ToBACnetEventState(string value)
        {
            return (eBACnetEventState)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static eBACnetReliability ToBACnetReliability(string value)
        {
            return (eBACnetReliability)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static eBACnetEngineeringUnits ToBACnetUnits(string value)
        {
            return (eBACnetEngineeringUnits)Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }

        public static string ToString(object value)
        {
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// "1011" gives true, false, true, true: one entry per bit, in the order given.
        /// </summary>
        public static List<bool> BitStringArrayToList(string value)
        {
            List<bool> list = new List<bool>();
            foreach (char c in value)
            {
                list.Add(c == '1');
            }
            return list;
        }
    }
}
