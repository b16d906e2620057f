using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Threading;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
    /// <summary>
    /// Description : This class provide localised resource value
    /// </summary>
    public class BACnetResourcesManager : ResourceManager
    {
        //keep the object that represent the localization resources
        private static BACnetResourcesManager _instance = null;
        /// <summary>
        /// The culture is captured once, when the instance is built. Later changes to the thread's
        /// UI culture do not affect lookups.
        /// </summary>
        private CultureInfo _ci;

        /// <summary>
        /// Description : This function returns current resource manager
        /// </summary>
        public static BACnetResourcesManager Instance()
        {
            // Created on the first call. Every later call returns the same instance.
            if (_instance == null)
                _instance = new BACnetResourcesManager("JALBERIO.FXCommProBacNet.UI.Application.Resources.Resource", Assembly.GetExecutingAssembly());

            return _instance;
        }

        /// <summary>
        /// Description : This function to convert resource key to string value
        /// </summary>
        public string GetTextFromKey(string Key)
        {
            // If the lookup throws, for example when no resource set exists for the culture, the
            // key name itself is returned as the text.
            try
            {
                return GetString(Key, _ci);
            }
            catch
            {
                return Key.ToString();
            }
        }

        /// <summary>
        /// Description : This function to convert resource key to string value
        /// </summary>
        public string GetTextFromKey(eLocalization loc)
        {
            // The enum member's name is the resource key, so renaming a member changes which
            // resource is looked up.
            return GetTextFromKey(loc.ToString());
        }

        /// <summary>
        /// Description : Constructor
        /// </summary>
        protected BACnetResourcesManager(string baseName, Assembly assembly) : base(baseName, assembly)
        {
            _ci = Thread.CurrentThread.CurrentUICulture;
        }
    }



}
