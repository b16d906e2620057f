using System.Resources;
using System.Globalization;
using System.Threading;
using System.Reflection;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Retrieve the text to display (dependind on the culture info).
    /// </summary>
    public class BACnetResourcesManager : ResourceManager
    {
        #region Private fields

        private static BACnetResourcesManager _instance;
        private CultureInfo _ci;
        #endregion

        #region Public methods

        /// <summary>
        /// Returns the instance of the class.
        /// </summary>
        /// <returns>The instance of the class.</returns>
        public static BACnetResourcesManager Instance()
        {
            // Not synchronized; intended for use from the UI thread.
            if (_instance == null)
            {
                _instance = new BACnetResourcesManager("JALBERIO.FXCommProBACnet.UI.P2PPlugin.Resources.Resource", Assembly.GetExecutingAssembly());
            }
            return _instance;
        }

        /// <summary>
        /// Gets the text from resources depending on the defined culture info.
        /// </summary>
        /// <param name="loc">Resource Key.</param>
        /// <returns>Text from the resources.</returns>
        public string GetTextFromKey(eLocalization loc)
        {
            return GetTextFromKey(loc.ToString());
        }

        /// <summary>
        /// Gets the text from resources depending on the defined culture info.
        /// </summary>
        /// <param name="Key">Resource Key.</param>
        /// <returns>Text from the resources.</returns>
        public string GetTextFromKey(string Key)
        {
            try
            {
                // A missing key or resource falls back to the key text itself, so the UI shows the
                // key name instead of failing.
                return GetString(Key, _ci);
            }
            catch
            {
                return Key.ToString();
            }
        }

        #endregion
        #region Private methods

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="baseName">Resource name</param>
        /// <param name="assembly">Assembly name</param>
        protected BACnetResourcesManager(string baseName, Assembly assembly)
            : base(baseName, assembly)
        {
            // Later culture changes on the thread are not picked up by this instance.
            _ci = Thread.CurrentThread.CurrentUICulture;
        }

        #endregion
    }
}
