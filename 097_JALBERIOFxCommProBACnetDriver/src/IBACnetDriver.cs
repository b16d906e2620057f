using System.Collections.Generic;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.FxCommProBACnet.Driver
{
    /// <summary>
    /// Driver entry point; the settings must be in place before Open, and services come from
    /// GetService rather than direct construction.
    /// </summary>
    public interface IBACnetDriver
    {
        IBACnetDriverSettings DriverSettings();
        void DriverSettings(IBACnetDriverSettings d);

        //Open the the connection with the device
        int Open(ConnectionType c);

        //Close the the connection with the device
        void Close();

        //return true if the connection is opened
        bool IsOpened();

        //return services supported
        List<ServiceTypeEnum> SupportedService();

        //Return a specific service
        IBACnetService GetService(ServiceTypeEnum s);
    }
}
