using System;
using System.Windows.Forms;
using System.Runtime.Remoting.Lifetime;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.UI.PluginLoader;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Start the P2P Plugin. Use remoting to stay sponsored if another isntance of this plugin is opened from the plugin manager.
    /// </summary>
    public class PluginProxy : MarshalByRefObject, IPlugin
    {
        #region Private Fields
        private const string HANDLE = "HANDLE";
        private PluginForm _form;
        private IServicesManager _manager;
		private PluginCallback _pluginFailedEvent;
		private PluginCallback _pluginClosedEvent;
        #endregion

        #region C'tors

		public PluginProxy() { }

        /// <summary>
        /// The first argument must be the host's IServicesManager.
        /// </summary>
        public PluginProxy(params object[] args)
        {
            _manager = (IServicesManager)args[0];
        }

        #endregion

        #region Public methods
        /// <summary>
        /// Overriden to report that the proxy should not be destroyed
        /// </summary>
        /// <returns>null</returns>
        public override object InitializeLifetimeService()
        {
            return null;
        }
        public void Show()
        {
            _form = new PluginForm(_manager);
            _form.InitializeLifetimeService();
            _form.PluginFailed += new FailedHandler(_form_PluginFailed);
            _form.FormClosing += new FormClosingEventHandler(_form_FormClosing);
            _form.FormClosed += new FormClosedEventHandler(_form_FormClosed);
            // Blocks until the form closes; _ClosePlugin then runs from FormClosed.
            _form.ShowDialog();
            // Mono hands the closed window's destruction to the X server only when messages are next
            // read: read them once, before the host unloads this domain with the window still shown.
            Application.DoEvents();
        }

        public void Close()
        {

        }

        public void Close(out object[] retArgs)
        {
            object[] tmp = { 1, 2, 3 };
            retArgs = tmp;
        }

        /// <summary>
        /// Fires when the plugin failed.
        /// </summary>
        public event PluginCallback PluginFailed
        {
            add { _pluginFailedEvent += value; }
            remove { _pluginFailedEvent -= value; }
        }

        /// <summary>
        /// Fires when the plugin closed.
        /// </summary>
        public event PluginCallback PluginClosed
        {
            add { _pluginClosedEvent += value; }
            remove { _pluginClosedEvent -= value; }
        }
        #endregion

        #region Events

        /// <summary>
        /// Closing while a transfer runs aborts the service first and waits in a modal dialog.
        /// </summary>
        void _form_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_form.NetworkOperationPending) // if file fransefer from caller to plugin or backward in progress
            {
                _manager.AbortCurrentService();
                FrmAborting fa = new FrmAborting(_manager);
                fa.ShowDialog();
            }
        }
        void _form_FormClosed(object sender, FormClosedEventArgs e)
        {
            _ClosePlugin();
        }
        /// <summary>
        /// Releases the form and manager resources before telling the host, the same order as a
        /// normal close.
        /// </summary>
        void _form_PluginFailed(object sender, object reason)
        {
            _form.FreeResources();
            _manager.P2PFreeResources();
            if (_pluginFailedEvent != null)
            {
                _pluginFailedEvent();
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Close the plugin proxy correctly, sending event to the plugin owner.
        /// </summary>
        private void _ClosePlugin()
        {
            _form.FreeResources();
            _manager.P2PFreeResources();
            if (_pluginClosedEvent != null)
            {
                _pluginClosedEvent();
            }
        }
        #endregion
    }
}
