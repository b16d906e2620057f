/*
 * Carries the plugin path, constructor arguments and a wait handle shared by the loading caller
 * and the plugin thread.
 */
using System.Threading;

namespace JALBERIO.FXCommProBacNet.UI.PluginLoader
{
    class PluginArguments
    {
        object[] _args;
        AutoResetEvent _auto;
        string _pluginAssemblyPath;

        public PluginArguments(string pluginAssemblyPath, bool IsModal, params object[] args)
        {
            _pluginAssemblyPath = pluginAssemblyPath;
            _args = args;
            // A non-modal load starts signaled, so the caller's wait returns at once; a modal load
            // starts unsignaled and blocks until the plugin thread sets it.
            _auto = new AutoResetEvent(!IsModal); 
        }

        public object[] Arguments
        {
            get { return _args; }
        }

        public AutoResetEvent AutoResetEvent
        {
            get { return _auto; }
        }

        public string PluginAssemblyPath
        {
            get { return _pluginAssemblyPath; }
        }
    }
}
