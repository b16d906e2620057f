#region csUsing
#endregion

namespace JALBERIO.Network
{
    /// <summary>
    /// This base interface represents a net device
    /// </summary>
    public interface INetworkDevice
    {
        /// <summary>
        /// Read-only interface that returns the physical (unique) address of the net device
        /// </summary>
        string PhysicalAddress
        {
            get;
        }

        /// <summary>
        /// Read-only interface that returns the logical address of the net device
        /// </summary>
        string LogicalAddress
        {
            get;
        }

        /// <summary>
        /// Interface that provides access to the a textual identifier that uniquely identifies the
        /// instance of the device
        /// </summary>
        string Name
        {
            get;
            set;
        }

        /// <summary>
        /// Returns the name of the device application
        /// </summary>
        string ApplicationName
        {
            get;
        }

        /// <summary>
        /// Returns an instance of IValueProvider that can be used to get/set device measurements and configuration
        /// </summary>
        IValueProvider dataProvider
        {
            get;
        }
    }

}
