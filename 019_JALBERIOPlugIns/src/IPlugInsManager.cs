/*
 * Contract for a manager that finds, lists, queries and unloads plug-ins. It raises newPlugInFound
 * for a new descriptor, and plugInChanged with both the old and the new descriptor.
 */
using System;
using JALBERIO.Common;

namespace JALBERIO.PlugIns
{
    public delegate void NewPlugInAvailable(IPlugInInfo plugInDescr);
    public delegate void PlugInChanged(IPlugInInfo oldPlugInDescr, IPlugInInfo newPlugInDescr);
    public interface IPlugInsManager : IDisposable
    {
        event NewPlugInAvailable newPlugInFound;
        event PlugInChanged plugInChanged;
        void unloadPlugIn(IPlugInInfo plugInManager);
        void rescanAllPlugIn();
        void unloadAllPlugIns();
        IPlugInInfo[] availablePlugIns { get; }
        IPlugInInfo[] getPlugInsForFamily(string familyName);
        IPlugInInfo[] queryForPlugIns(PlugInQuery query);
        void dump();
    }
}
