/*
 * Channel describes one I/O channel of a device: its number, pin, analog/digital/universal type,
 * direction, circuit type and the external device types it can drive. Its identity is fixed in the
 * constructor; only InUse can change afterwards. The static Get* helpers turn short text codes
 * into the enum values the constructor takes, so a parser can map each text field before building
 * the channel. Equality, hashing and ToString all build the same kind of string from number, type,
 * direction and pin, so channels that agree on those compare equal even when their Id, description
 * or circuit type differ.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Cloning;
namespace JALBERIO.FX.Devices
{
    [Serializable]
    public class Channel : IChannel, ICloneable
    {
        #region priate data members

        private eChannelDirection m_ChannelDirection;
        private int m_ChannelNumber;
        private eChannelType m_ChannelType;
        private eCircuitType m_CircuitType;
        private string m_Description;
        private int m_Id;
        private int m_PinNumber;
        /// <summary>
        /// This is the only mutable state of a channel; Equals and GetHashCode ignore it, so
        /// marking a channel in use never changes how it is found in a set or dictionary.
        /// </summary>
        private bool m_inUse = false;
        private IEnumerable<IExternalDeviceType> m_ExternalDeviceTypes;

        #endregion
        #region costructors

        /// <summary>
        /// costructor from ioChannel object
        /// </summary>
        /// <param name="iId">int id</param>
        /// <param name="sDescription">string description</param>
        /// <param name="oChannelDirection">eChannelDirection channelDirection</param>
        /// <param name="iChanelNumber">int channelNumber</param>
        /// <param name="oChannelType">eChannelType channelType</param>
        /// <param name="oCircuitType">eCircuitType circuitType</param>
        /// <param name="iPinNamber">int pinNumber</param>
        public Channel(
            int iId,
            string sDescription,
            eChannelDirection oChannelDirection,
            int iChanelNumber,
            eChannelType oChannelType,
            eCircuitType oCircuitType,
            int iPinNamber,
            IEnumerable<IExternalDeviceType> oExternalDeviceTypes
        )
        {
            // Arguments are stored as given, with no range checks, and the external device type
            // sequence is kept by reference rather than enumerated here.
            m_Id = iId;
            m_Description = sDescription;
            m_ChannelDirection = oChannelDirection;
            m_ChannelNumber = iChanelNumber;
            m_ChannelType = oChannelType;
            m_CircuitType = oCircuitType;
            m_PinNumber = iPinNamber;
            m_ExternalDeviceTypes = oExternalDeviceTypes;
            m_inUse = false;
        }




        #endregion

        #region public properties

        /// <summary>
        /// Matching is exact and case-sensitive: "I" gives Input, "O" gives Output, and anything
        /// else, including "i", an empty string or null, gives UNKNOWN without throwing.
        /// </summary>
        public  static eChannelDirection GetChannelDirection(string value) {
            eChannelDirection retVal = eChannelDirection.UNKNOWN;
            switch (value) {
                case "I":
                    retVal = eChannelDirection.Input;
                    break;
                case "O":
                    retVal = eChannelDirection.Output;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Same exact matching as GetChannelDirection: "A", "D" and "U" map to Analog, Digital and
        /// Universal, and every other value, null included, falls through to Unknown.
        /// </summary>
        public static eChannelType GetChannelType(string value) {
            eChannelType retVal = eChannelType.Unknown;
            switch (value) {
                case "A":
                    retVal = eChannelType.Analog;
                    break;
                case "D":
                    retVal = eChannelType.Digital;
                    break;
                case "U":
                    retVal = eChannelType.Universal;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Unlike the other two mappers, some codes here are whole words ("Switch", "Counter") and
        /// others are abbreviations. All of them must match exactly, or the result is UNKNOWN.
        /// </summary>
        public static eCircuitType GetCircuitType(string value) {
            eCircuitType retVal = eCircuitType.UNKNOWN;
            switch (value) {
                case "Switch":
                    retVal = eCircuitType.Switch;
                    break;
                case "Counter":
                    retVal = eCircuitType.Counter;
                    break;
                case "T":
                    retVal = eCircuitType.T;
                    break;
                case "R":
                    retVal = eCircuitType.R;
                    break;
                case "HPR":
                    retVal = eCircuitType.HPR;
                    break;
                case "IR":
                    retVal = eCircuitType.IR;
                    break;
                case "FSR":
                    retVal = eCircuitType.FSR;
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Property to retrieve the channel  direction
        /// </summary>
        public eChannelDirection ChannelDirection
        {
            get { return this.m_ChannelDirection; }
        }

        /// <summary>
        /// Property to retrieve the channel number
        /// </summary>
        public int ChannelNumber
        {
            get { return this.m_ChannelNumber; }
        }

        /// <summary>
        /// Property to retrieve the channel type
        /// </summary>
        public eChannelType ChannelType
        {
            get { return this.m_ChannelType; }
        }

        /// <summary>
        /// Property to retrieve the circuit type
        /// </summary>
        public eCircuitType CircuitType
        {
            get { return this.m_CircuitType; }
        }

        /// <summary>
        /// Property to retrieve the description of the ionchannel
        /// </summary>
        public string Description
        {
            get { return this.m_Description; }
        }

        /// <summary>
        /// Property to retrieve the id of the ionchannel
        /// </summary>
        public int Id
        {
            get { return this.m_Id; }
        }

        /// <summary>
        /// A caller can set and clear this flag freely. Nothing in this class sets it, and the
        /// constructor starts it at false.
        /// </summary>
        public bool InUse
        {
            get { return this.m_inUse; }
            set { this.m_inUse = value; }
        }

        /// <summary>
        /// Property to retrieve the pin number
        /// </summary>
        public int PINNumber
        {
            get { return this.m_PinNumber; }
        }

        /// <summary>
        /// Returns the same sequence passed to the constructor, which may be null. Enumerating it
        /// re-enumerates the caller's source each time.
        /// </summary>
        public IEnumerable<IExternalDeviceType> SupportedExternalDeviceTypes
        {
            get { return this.m_ExternalDeviceTypes; }
        }

        #endregion

        #region public functions
        
        /// <summary>
        /// funzione che restituisce la stringa che identifica il canale
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Enums are formatted by name, so channel number 3, Analog, Input and pin 12 give
            // "3-Analog Input pin:12 number:3". The channel number appears at both ends.
            return 
                m_ChannelNumber + "-" +
                m_ChannelType + " " +
                m_ChannelDirection + " pin:" +
                m_PinNumber +
                " number:" + m_ChannelNumber;
        }

        /// <summary>
        /// funzione che restituisce l'hash code del canale
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // The key is built exactly as in Equals, so equal channels always hash alike. For the
            // example above, the key is "3|Analog|Input|12|3".
            string sIdentificativo =
                m_ChannelNumber + "|" +
                m_ChannelType + "|" +
                m_ChannelDirection + "|" +
                m_PinNumber + "|" +
                m_ChannelNumber;
            return sIdentificativo.GetHashCode();
        }

        /// <summary>
        /// funzioen che torna true se il canale passato è lo stesso corrente
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            // Only Channel instances and subclasses can be equal; any other IChannel
            // implementation, or null, returns false before any key is built.
            Channel oChannelToCompare = (obj as Channel);
            if (oChannelToCompare == null)
                return false;
            // Id, description, circuit type, InUse and the supported external types are not part
            // of the key, so two channels differing only in those compare equal.
            string sIdentificativo =
                m_ChannelNumber + "|" +
                m_ChannelType + "|" +
                m_ChannelDirection + "|" +
                m_PinNumber + "|" +
                m_ChannelNumber;

            string sIdentificativo2 =
                oChannelToCompare.m_ChannelNumber + "|" +
                oChannelToCompare.m_ChannelType + "|" +
                oChannelToCompare.m_ChannelDirection + "|" +
                oChannelToCompare.m_PinNumber + "|" +
                oChannelToCompare.m_ChannelNumber;
            // The two keys are compared with ordinal string equality, so enum names must match
            // exactly, which holds whenever the enum values are equal.
            return sIdentificativo.Equals(sIdentificativo2);
        }
        #endregion

        #region cloning method

        /// <summary>
        /// Delegates to the generic serialization cloning. The result is a Channel boxed as object.
        /// </summary>
        public object Clone()
        {
            return CloningUtility.Clone<Channel>(this);
        }
        
        #endregion
    }
}
