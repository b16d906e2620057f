/*
 * Plug-in manager that picks and launches LON plug-ins for a device, by program ID or by Neuron
 * ID.
 */
using System;

namespace JALBERIO.PlugIns.LON
{
    public interface ILonPlugInsManager : IPlugInsManager
    {
        bool searchByPID(string programID);
        bool searchByNID(string neuronID);
        ILonPlugIn launchPlugInFor(string programID, string neuronID);
        IPlugInInfo getPlugInManagerByNID(string neuronID);
        IPlugInInfo getPlugInManagerByPID(string programID);
        void networkDeviceChanged(String neuronID);
    }
}
