/*
 * Descriptor for a LON plug-in kind: whether it handles a program ID or can find a device by
 * Neuron ID, launching an instance either way, plus catalog and download settings.
 */
using System;

namespace JALBERIO.PlugIns.LON
{
    public interface ILonPlugInInfo : IPlugInInfo
    {
        bool canHandlePID(string programID);
        bool canSearchByNID { get; }
        bool searchByNID(string neuronID, bool scanIfRequired);
        ILonPlugIn launchByPID(string neuronID, string programID);
        bool ApplicationDownloadSupported { get; }
        bool AutoUpdateCatalogSupported { get; }
        bool VariableProfileSupported { get; }
        String CatalogPath { get; set; }
        bool AutoUpdateCatalog { get; set; }
        ILonPlugIn launchByNID(string neuronID);
        string[] supportedApplicationExtensions { get; }
        bool invalidateCachedDevice(string neuronID);
    }
}
