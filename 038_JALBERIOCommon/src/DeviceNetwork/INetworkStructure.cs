/*
 * A tree of network devices under one root FX device. It can look up an FX device by device
 * application key, bind to an application and make addresses consistent.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.DeviceNetwork
{
    public interface INetworkStructure
    {
        INetworkFXDevice RootDevice { get;}
        IEnumerable<INetworkFXDevice> AllNetworkFxDevices { get;}
        IEnumerable<INetworkDevice> AllNetworkDevices { get;}

        INetworkFXDevice GetNetworkFxDevice(String strDevAppKey);

        void Bind(IApplication oApplication);

        void MakeAddressesConsistent();
    }
}
