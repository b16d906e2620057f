using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.PluginLoader
{
    //Questa classe permette l'utilizzo dell'eventuale pluign che apre un form. si deve assicurare che la chiamata venga refatta da una singola istanza della classe al di fuori di questo progetto.
    //il plugin viene caricato in un appDomain distaccato dall'applicazione host e instanziato in un nuovo thread. se si richiede questo comportamento, occorre implementare la gestione del thread
    public class PluginProvider : MarshalByRefObject
    {
        #region Constants
        private const string IPLUGIN = "IPlugin";
        private const string P2P_PLUGIN_PATH = "P2P_Plugin_Path";       

        private const string LOADER = "JALBERIO.FXCommProBACnet.UI.PluginLoader.dll";
        #endregion

        #region Declarations

        private AppDomain _pluginAppDomain = null;
        private IPlugin _plugin = null;
        private Thread _pluginThread = null;
        private bool _flag = true;      
        private bool _pluginOpen = false;
        #endregion

        #region Ctor

        public PluginProvider()
        {
            this._flag = true;
            this._pluginOpen = false;

            if (String.IsNullOrEmpty(Thread.CurrentThread.Name))
                Thread.CurrentThread.Name = "Host Application";
        }
        #endregion

        #region EventHandling

        public event EventHandler<EventArgs> Unloaded;

        #endregion

        #region Properties

        public bool PluginOpen
        {
            get { return _pluginOpen; }
        }
        #endregion

        #region Methods

        /// <summary>
        /// carica in un thread dedicato il plugin dalla sua dindirizzo. possibilità di modale o no.
        /// </summary>
        /// <param name="pluginAssemblyPath">path del dll plugin</param>
        /// <param name="IsModal">si riferisce solo al thread che instanzia il plugin: nel caso di non-modal, il metodo load termina senza 
        /// attendere la chiamata close. cio' che termina è il thread del plugin, modal off il thread e thread a cantroller sono già separati.
        /// se invece a chiamare e plugin è lo stesso thread allora occorre per tenere comunque il modal appoggiarsi sul parametro args
        /// passato al plugin, tramite un oggetto condiviso tramite il quale è possibile conoscere lo stato del plugin, 
        /// esempio: un eventuale oggetto refernce del plugin</param>
        /// <param name="args">eventuali parametri da passare al plugin</param>
        public void Load(string pluginAssemblyPath, bool IsModal, params object[] args)
        {
            // Must be reset before the thread starts, or a flag cleared by an earlier close would
            // end the new loop immediately.
            _flag = true;
            // Both files are resolved against the host's base directory, so pluginAssemblyPath is
            // relative to it.
            string loaderAPath = AppDomain.CurrentDomain.BaseDirectory + LOADER;
            string pluginAPath = AppDomain.CurrentDomain.BaseDirectory + pluginAssemblyPath;

            if (!File.Exists(loaderAPath))
                throw new FileNotFoundException(loaderAPath);

            if (!File.Exists(pluginAPath))
                throw new FileNotFoundException(pluginAPath);
 
            ParameterizedThreadStart ptd = new ParameterizedThreadStart(this._Load);
            this._pluginThread = new Thread(ptd);
            this._pluginThread.Name = "Plugin Thread";
            this._pluginThread.IsBackground = true;
            // Windows Forms needs a single-threaded apartment for the plugin's form.
            this._pluginThread.SetApartmentState(ApartmentState.STA);

            PluginArguments pluginArgs = new PluginArguments(pluginAssemblyPath, IsModal, args);

            this._pluginThread.Start(pluginArgs);
            // For a non-modal load the event is already set and this returns immediately.
            pluginArgs.AutoResetEvent.WaitOne();
        }

        /// <summary>
        /// chiude il plugin e scarica i riferimenti.
        /// </summary>
        /// <param name="args">eventuale lista di valori di ritorno</param>
        public void Close(out object[] args)
        {
            // Throws if no plugin is loaded, because _plugin is null before load and after unload.
            this._plugin.Close(out args);
            this.Close();
        }

        /// <summary>
        /// chiude il plugin e scarica i riferimenti.
        /// </summary>
        public void Close()
        {
            // Clears the loop flag. A running plugin thread unloads after its loop ends, so it is
            // awaited here; otherwise the unload runs here.
            this._Synch();
            Thread pluginThread = this._pluginThread;
            if (pluginThread != null && pluginThread == Thread.CurrentThread)
                return;
            if (pluginThread != null && pluginThread.IsAlive)
                pluginThread.Join();
            else
                this._Unload();
        }

        void _Load(object args)
        {
            #region Initialize Loader
            PluginArguments pArgs = args as PluginArguments;
            // Calling InitializeLifetimeService on the domain does not change the domain's
            // lifetime.
            this._pluginAppDomain = AppDomain.CreateDomain("Plugin AppDomain");
            this._pluginAppDomain.InitializeLifetimeService();   
            
            string loaderAPath = AppDomain.CurrentDomain.BaseDirectory + LOADER;
            string pluginAPath = AppDomain.CurrentDomain.BaseDirectory + pArgs.PluginAssemblyPath;

            // Checked again because an exception here surfaces on the plugin thread, not in the
            // caller of Load.
            if(!File.Exists(loaderAPath))
                throw new FileNotFoundException(loaderAPath);

            if (!File.Exists(pluginAPath))
                throw new FileNotFoundException(pluginAPath);

            AssemblyLoader loaderAssembly = (AssemblyLoader)this._pluginAppDomain.CreateInstanceFromAndUnwrap(loaderAPath, typeof(AssemblyLoader).FullName);
            #endregion

            #region Initialize Plugin

            try
            {
                // A null from the loader is cast without error, so it is checked below.
                this._plugin = (IPlugin)loaderAssembly.CreateInstance(pluginAPath, IPLUGIN, pArgs.Arguments);
            }
            catch(Exception e)
            {
                throw new InvalidPlugInInizializationException("Failed load plugin assembly", e);
            }

            if (this._plugin == null)
            {
                this._fireUnloadEvent();
                pArgs.AutoResetEvent.Set();
                this._Unload();
                return;
            }
            
            #region thread-synch events mapping
            // Both failure and close go through the same path: the loop stops and Unloaded is
            // raised.
            this._plugin.PluginFailed += new PluginCallback(this._fireUnloadEvent); 
            this._plugin.PluginClosed += new PluginCallback(this._fireUnloadEvent);
            #endregion

            this._plugin.Show();
            this._pluginOpen = true;
            #endregion

            // Pumps messages so the plugin form stays responsive. The loop ends once a close or a
            // plugin callback clears the flag.
            while (this._flag)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }

            //evento 
            pArgs.AutoResetEvent.Set();
            
            this._Unload();
        }       

        void _fireUnloadEvent()
        {
            // Raised on whichever thread the plugin invokes the callback from, usually the plugin
            // thread, before the domain is unloaded.
            this._Synch();
            if (this.Unloaded != null)
                this.Unloaded(this, new EventArgs());
        }

        void _Synch()
        {
            this._flag = false;
        }

        void _Unload()
        {
            if (this._plugin != null)
                this._plugin = null;

            if (this._pluginAppDomain != null)
            {
                // The default domain can never be unloaded, so the check skips it.
                if (!this._pluginAppDomain.IsDefaultAppDomain())
                {
                    AppDomain.Unload(this._pluginAppDomain);
                    this._pluginAppDomain = null;
                }
            }

            this._pluginOpen = false;
        }

        /// <summary>
        /// Keeps the provider alive for remote callers without a lease timeout.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        #endregion
    }
}
