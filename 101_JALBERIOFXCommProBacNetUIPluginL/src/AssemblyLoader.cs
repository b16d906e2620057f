/*
 * Loads an assembly from a file path and creates the first exported type that implements an
 * interface of the given name, passing args to its constructor; it returns null when no type
 * matches or any step throws.
 */
using System;
using System.Reflection;

namespace JALBERIO.FXCommProBacNet.UI.PluginLoader
{
    internal class AssemblyLoader : MarshalByRefObject
    {
        public object CreateInstance(string assemblyName, string interfaceName, params object[] args)
        {
            try
            {
                Assembly asm = Assembly.LoadFrom(assemblyName);
                Type[] types = asm.GetExportedTypes();

                foreach (Type type in types)
                {
                    Type @interface = type.GetInterface(interfaceName);

                    if (@interface != null)
                        return Activator.CreateInstance(type, args);
                }

                return null;
            }
            catch (Exception)
            {
                return null;
            }

        }

        /// <summary>
        /// Returning null gives this object an unlimited lease, so a proxy to it from another app
        /// domain does not expire.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
