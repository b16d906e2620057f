namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Interface that represents a Lon Device Profile.
    /// </summary>
    public interface ILonProfile
    {
        /// <summary>
		/// Gets the Program ID of a profile
		/// It specifies the configuration of the Device.
        /// If the device does not belong to a profile returns string.empty
		/// </summary>
		string ProgramID
        {
            get;
        }

        /// <summary>
		/// Gets the Network Variables of the Lon Device Profile.
		/// </summary>
		ILonNVs NVs
        {
            get;
        }

        /// <summary>
		/// Gets the Configuration Properties of the Lon Device Profile.
		/// </summary>
		ILonCPs CPs
        {
            get;
        }
    }
}
