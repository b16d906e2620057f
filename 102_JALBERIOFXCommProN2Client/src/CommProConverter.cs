using System;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Use to convert values from/to CommPro
    /// </summary>
	public class CommProConverter
	{
        /// <summary>
        /// Convert an integer baud rate to a CommPro baud rate value
        /// </summary>
        /// <param name="intBaudRate">Baud rate</param>
        /// <returns>CommPro baud rate value</returns>
		public static eBaudRate BaudRateFromInt (int intBaudRate)
        {
            // MaxCount is the result when no enumeration name matches.
            eBaudRate commProBaudRate = eBaudRate.Unknown;

            try
            {
                // The loop tries one value per defined name.
                for (int i = 0; i < System.Enum.GetNames(typeof(eBaudRate)).Length; i++)
                {
                    // Assumes the names carry a 9-character prefix before the number. A shorter
                    // name is skipped.
                    string name = ((eBaudRate)i).ToString();
                    if (name.Length >= 9 && name.Substring(9).Equals(intBaudRate.ToString()))
                    {
                        commProBaudRate = (eBaudRate)i;
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new InvalidCastException("", ex);
            }

            return commProBaudRate;
        }

        /// <summary>
        /// Convert a CommPro baud rate value to an integer baud rate
        /// </summary>
        /// <param name="baudRate">CommPro baud rate value</param>
        /// <returns>Baud rate</returns>
        public static int BaudRateToInt (eBaudRate baudRate)
        {
            try
            {
                // An undefined value converts to its digits, which makes Substring or the
                // conversion throw, giving InvalidCastException.
                return Convert.ToInt32(((eBaudRate)baudRate).ToString().Substring(9));
            }
            catch (Exception ex)
            {
                throw new InvalidCastException ("", ex);
            }
        } 
	}
}
