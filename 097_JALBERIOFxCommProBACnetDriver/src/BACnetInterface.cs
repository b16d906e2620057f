using System;
using System.IO.Ports;

namespace JALBERIO.FxCommProBACnet.Driver
{
    /// <summary>
    /// Serializa mode
    /// </summary>
    public enum SerializeMode
    {
        /// <summary>
        /// Selects whether SerializeData reads settings from the file or writes them to it.
        /// </summary>
        eLoad,
        eSave,
    }

    public interface ISettings: ICloneable
    {
        /// <summary>
        /// Returns false when loading or saving fails.
        /// </summary>
        bool SerializeData(string filename, SerializeMode mode);
    }

    public interface IGeneralSettings : ISettings, ICloneable
    {
        /// <summary>
        /// The value is in units of 10 ms, so 300 means 3 seconds.
        /// </summary>
        int SegmentTimeout { get; set; }    //BACnet timeout value configuration in 10 milliseconde
        int Nretry { get; set; }		    //The number of auto reissues to control the parameter.
        int ConfirmRequestTimeout { get; set; } //The timeout of confirmed service timeout
        int OurInstance { get; set; }		//Device instance
    }

    public enum ConnectionType
    {
        EthernetConnection,
        IPConnection,
        MSTPConnection,
        DialUpConnection
    }

    /// <summary>
    /// Serial settings for an MS/TP bus, with Parity taken from System.IO.Ports.
    /// </summary>
    public interface IMSTPSettings : ISettings, ICloneable
    {
        int ComPort { get; set; }
        int BaudRate { get; set; }
        int DataBit { get; set; }
        int StopBit { get; set; }
        Parity  Parity { get; set; }
        int MSTPmaxmaster { get; set; }	    //The request max Master parameter value.
        int MSTPmaxinfoframes { get; set; }	//The request infomation parameter value.
    }

    public interface IIPSettings : ISettings, ICloneable
    {
        string IPAddress { get; set; }		//It is the IP address at the time of the IP mode.
        string IPSubNet { get; set; }		//It is the Subnet parameter at the time of the IP mode.
        int UDPPort { get; set; }
    }

    /// <summary>
    /// Holds no members yet, so point-to-point settings can only be serialized and cloned.
    /// </summary>
    public interface IPTPSettings : ISettings, ICloneable
    {
    }

    /// <summary>
    /// Aggregates the settings for every link type; the type passed to Open decides which group is
    /// used.
    /// </summary>
    public interface IBACnetDriverSettings : ISettings, ICloneable
    {
        IMSTPSettings MSTPSettings { get; set; }
        IIPSettings IPSettings { get; set; }
        IPTPSettings PTPSettings { get; set; }
        IGeneralSettings GeneralSettings { get; set; }
    }
}
