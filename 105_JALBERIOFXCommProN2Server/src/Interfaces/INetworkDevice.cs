/*
 * Declares the addresses, the application name and a settable Name that every network device
 * exposes, with disposal through IDisposable.
 */
using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    public interface INetworkDevice : IDisposable
    {
        string PhysicalAddress
        {
            get;
        }

        string LogicalAddress
        {
            get;
        }

        string Name
        {
            get;set;
        }

        string ApplicationName
        {
            get;
        }
    }
}
