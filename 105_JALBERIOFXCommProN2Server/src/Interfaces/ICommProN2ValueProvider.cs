using JALBERIO.Common.Types;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    /// <summary>
    /// IN2NetworkDevice proxy interface as provided by NetworkInterface to Custom type objects
    /// </summary>
    public interface ICommProN2ValueProvider 
    {
        /// <summary>
        /// Get CommProN2 type
        /// </summary>
        /// <param name="RegionIndex">region index</param>
        /// <returns>the ItypeEx object</returns>
        ITypeEx GetTypeEx(byte RegionIndex);

        /// <summary>
        /// Read arbitrary 2 bytes value or from FX n2-addressable point
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RegionIndex">Reading either as FX n2-addressable point (regionIndex 0..3) or as an arbitrary 2 bytes value </param>
        /// <param name="ObjectNumber">In case of FX n2-addressable point, it is the analog input index, analog output index, integer index or digital input index. In the case of the other regions, it is the fixed value 0</param>
        /// <param name="status">If Overridden=0x01, if releasedOvr=0x00</param>
        /// <returns>The value read</returns>
        IValue ReadPointValue(byte DeviceAddress, byte RegionIndex, byte ObjectNumber, out byte status);

        /// <summary>
        /// Write arbitrary 2 bytes value or to FX n2-addressable point
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RegionIndex">identify precisely with ObjectNumber the type of object to write</param>
        /// <param name="ObjectNumber">identify precisely with regionId the type of object to write</param>
        /// <param name="newValue">new value of point</param>
        void WritePointValue( byte DeviceAddress, byte RegionIndex,byte ObjectNumber, IValue newValue);

        /// <summary>
        /// Write arbitrary 2 bytes value or to FX n2-addressable point
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RegionIndex">identify precisely with ObjectNumber the type of object to write</param>
        /// <param name="ObjectNumber">identify precisely with regionId the type of object to write</param>
        /// <param name="newValue">new value of point</param>
        void OverridePointValue(byte DeviceAddress, byte RegionIndex, byte ObjectNumber, IValue newValue);

        /// <summary>
        /// Write 2 bytes of arbitrary data or to FX n2-addressable point
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RegionIndex">point type of the DI, DO, AI, or AO</param>
        /// <param name="ObjectNumber">type index</param>
        void ReleasePointValue(byte DeviceAddress, byte RegionIndex, byte ObjectNumber);

        /// <summary>
        /// To read a 2 bytes value from a record attribute
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RecordID">the ID of the record to read, usually written in hexa</param>
        /// <returns>the value read</returns>
        IValue ReadCustomPointValue(byte DeviceAddress, string RecordID);

        /// <summary>
        /// To read any value from any record attribute
        /// </summary>
        /// <param name="DeviceAddress">device Address</param>
        /// <param name="RecordID">the ID of the record to read, usually written in hexa</param>
        /// <param name="snvtId">type of object in the record</param>
        IValue ReadRawMemory(byte DeviceAddress, string RecordID, string snvtId);

        /// <summary>
        /// To write a 2 bytes value to a record attribute
        /// </summary>
        /// <param name="DeviceAddress">device address</param>
        /// <param name="RecordID">the ID of the record to write, usually written in hexa</param>
        /// <param name="newValue">the new value to write</param>
        void WriteCustomPointValue(byte DeviceAddress, string RecordID, IValue newValue);
   
	}
}
