/*
 * Extends the LON interface engine with a working device, switchable by neuron ID.
 */
namespace CommGalvoZoExpress
{
    public interface ILonNetworkInterfaceEngineEx :
        JALBERIO.Network.LON.ILonNetworkInterfaceEngine
    {
        JALBERIO.Network.LON.ILonNetworkDeviceEngine workingDevice { get; }
        bool ChangeWorkingDevice(string neuronID);
    }
}
