namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    using System.Diagnostics;

    using System;
    using JALBERIO.Network.LON;
	using System.IO;
    using System.Collections;
    using JALBERIO.FX.Profiles;
    using System.Windows.Forms;

    /// <summary>
    /// Class to handle the plug-ins for Product. This information should be stored in the catalog as a
    /// relation between the NeuronID, and the plugin to be used
    /// The CanHandle can also be implemented to dynamically check if a NeuronID is supported by the Plug-in
    /// </summary>
    public abstract class CommGalvoZoPlugInInfo : MarshalByRefObject
	{
		internal int activePlugInInstancesCounter=0;
        ArrayList knownDevices;
        ArrayList unknownDevices;
        bool bDisposed;
        string _catalogPath;
        string settingFilename;
        PlugInSettings settings;
        bool autoUpdateCatalog;
        NetworkEngine _networkEngine;

        /// <summary>
        /// Finalizer path only marks the object disposed; the network engine and the settings file
        /// are left alone because other managed objects may already be finalized.
        /// </summary>
        ~CommGalvoZoPlugInInfo( )
		{
			this.Dispose( false );
		}

        public CommGalvoZoPlugInInfo( )
        {
            settings = new PlugInSettings( );
            // The settings file sits next to the application's base directory, not the current
            // working directory.
            settingFilename = Path.Combine( AppDomain.CurrentDomain.BaseDirectory, "PlugInSettings.xml" );
            try
            {
                settings.Load( settingFilename );
            }
            catch( FileNotFoundException )
            {
                settings.Save( settingFilename );
            }
            _networkEngine = new NetworkEngine( );
            // Only a delegate to the derived override is created here, so it can be bound before
            // the derived constructor runs; the engine calls it later during
            // analyzeDeviceFromNetwork.
            _networkEngine.isManageableDevice = new CheckConditionOnDeviceFromNetwork(canWeHandleThisDevice);
        }

        protected abstract string getPlugInImageRootPath( ) ;

        /// <summary>
        /// This method returns the list of supported file extensions
        /// </summary>
        public abstract string[ ] supportedApplicationExtensions { get; }

        /// <summary>
        /// This method launches a plug-In for a device from its NID
        /// </summary>
        /// <param name="neuronID">Neuron ID of the device</param>
        /// <returns>
        /// The ILonPlugin that has been created and kept in memory.
        /// </returns>
        public abstract ILonPlugIn launchByNID( string neuronID );

        /// <summary>
        /// Return true if the searchByNID can be called on the cach plugIn. false if it cannot be expected to work.
        /// </summary>
        public abstract bool canSearchByNID
        {
            get;
        }

		/// <summary>
		/// This functions determines if the plug-in can handle a device found on the network
		/// </summary>
		/// <param name="device"></param>
		/// <returns>true if this device can be used with the plug-in</returns>
        protected abstract bool canWeHandleThisDevice( ILonNetworkDevice device );

        /// <summary>
        /// The list of PID supported by the plug-in
        /// </summary>
        protected abstract string[ ] supportedProgramID { get; }

		/// <summary>
		/// Dumps the configuration of the Plug-In for debugging purpose in txt file
		/// </summary>
        public void dump( )
        {
            // The relative name lands in the current working directory, and the append flag keeps
            // earlier dumps.
            TextWriter w = new StreamWriter( String.Format( "plugIn{0}Dump.txt", "TO BE IMPLEMENTED"), true);
            w.WriteLine( "Dumping Plug-in" );
            w.Write( "supported PID (count={0}):", supportedProgramID != null ? supportedProgramID.Length : 0 );
            if( supportedProgramID != null )
            {
                for( int i = 0; i < supportedProgramID.Length; i++ )
                {
                	w.Write( "  {0}" , supportedProgramID[i] );
                }
            }
            w.WriteLine( "" );
            w.Close( );
        }

        public virtual string getPlugInCustomImagePath( JALBERIO.PlugIns.ImageType imageType )
        {
            return null;
        }

        public string getImagePath( JALBERIO.PlugIns.ImageType imageType )
        {
            // A derived class can supply its own path; only a null return falls back to the
            // default res files.
            string path = getPlugInCustomImagePath( imageType );
            if( path == null )
            {
                string localName = null;
                string root = getPlugInImageRootPath( );
                switch( imageType )
                {
                    case JALBERIO.PlugIns.ImageType.ICON:
                        localName = @"res\plugInIcon.ico";
                        break;
                    case JALBERIO.PlugIns.ImageType.ICON_ACTIVE:
                        localName = @"res\plugInIconActive.ico";
                        break;
                    case JALBERIO.PlugIns.ImageType.BIG_IMAGE:
                        localName = @"res\plugInBigImage.jpg";
                        break;
                    case JALBERIO.PlugIns.ImageType.PREVIEW:
                        localName = @"res\plugInPreviewImage.jpg";
                        break;
                }
                // Image types outside these four leave localName null, so null is returned.
                if( localName != null )
                {
                    path = Path.Combine( root, localName );
                    // Strips a URI-style prefix from the root, e.g.
                    // "file:\C:\p\res\plugInIcon.ico" becomes "C:\p\res\plugInIcon.ico".
                    path = path.Replace( "file:\\", "" );
                }
            }
            return path;
        }

        public bool searchByNID( string neuronID, bool scanIfRequired )
        {
            if( !canSearchByNID )
                throw new Exception( "The plug-in does not support searchByNID!. Check canSearchByNID before calling searchByNID" );

            bool manageable = false;
            // The not-manageable list is checked first, so a cached negative answer wins.
            if( isKnownAsNotManageable( neuronID ) )
            {
                manageable = false;
            }
            else if( isKnownAsManageable( neuronID ) )
            {
                manageable = true;
            }
            else // this device is new!
            {
                // Without scanIfRequired a new device returns false and is not cached, so a later
                // call can still scan it.
                if( scanIfRequired )
                {
                    Trace.WriteLine( "check if neuronID=" + neuronID + " is a " + ((IPlugInInfo)this).getShortDescription () );

                    manageable = _networkEngine.analyzeDeviceFromNetwork( neuronID );
                    // Clears any earlier entry so the device ends up in exactly one list, once.
                    invalidateCachedDevice( neuronID );

                    if( manageable )
                    {
                        Trace.WriteLine( "YES neuronID=" + neuronID + "is a " + ((IPlugInInfo)this).getShortDescription () );
                        addToKnownAndManagebleDevices( neuronID );
                    }
                    else
                    {
                        Trace.WriteLine( "NO neuronID=" + neuronID + "isn't a " + ((IPlugInInfo)this).getShortDescription () );
                        addToNotManagebleDevices( neuronID );
                    }
                }
            }
            return manageable;
        }

        public bool invalidateCachedDevice( string neuronID )
        {
            if( knownDevices != null )
                knownDevices.Remove( neuronID );
            if( unknownDevices != null )
                unknownDevices.Remove( neuronID );

            return true;
        }

        /// <summary>
        /// This method launches a Plug-In for a device if its PID is supported
        /// </summary>
        /// <param name="neuronID">Neuron ID of the device</param>
        /// <param name="programID">Program ID of the device</param>
        /// <returns>
        /// The ILonPlugin that has been created and kept in memory.
        /// </returns>
        public ILonPlugIn launchByPID( string neuronID, string programID )
        {
			// An unsupported program ID returns null without launching anything.
			if (canHandlePID(programID))
                return launchByNID( neuronID );
            else
				return null;
        }

        #region IPlugInInfo Members

        public virtual bool AutoUpdateCatalogSupported
        {
            get
            {
                return false;
            }
        }

        public bool AutoUpdateCatalog
        {
            get
            {
                return autoUpdateCatalog;
            }
            set
            {
                // Setting false also throws when auto-update is not supported.
                if( AutoUpdateCatalogSupported )
                    autoUpdateCatalog = value;
                else
                    throw new InvalidOperationException( "The plug-in does not support Auto-updating of the catalog" );
            }
        }

        public PlugInSettings Settings
        {
            get
            {
                return settings;
            }
        }

        public bool canHandlePID( string programID )
        {
			foreach( string s in supportedProgramID )
            {
                // Comparison is ordinal and case-sensitive.
                if (s.Equals(programID))
					return true;
            }
            return false;
        }

        public string CatalogPath
        {
            get
            {
                return _catalogPath;
            }
            set
            {
                _catalogPath = value;
            }
        }

        public virtual bool ApplicationDownloadSupported
        {
            get
            {
                return true;
            }
        }

        public virtual bool VariableProfileSupported
        {
            get
            {
                return true;
            }
        }

        #endregion

        public override object InitializeLifetimeService( )
        {
            // A null lease means this remoted object never expires while the AppDomain lives.
            return null;
        }

        #region ILonPlugInInfo interface implementation

		public int nActiveInstances
		{
			get
			{
				// This class only reads the counter; the instances that are launched keep it up to
				// date.
				return activePlugInInstancesCounter;
			}
		}

        public Form AboutForm
        {
            get
            {
                ILonPlugInInfo ilpi = this as ILonPlugInInfo;
                // Returns null unless the derived class also implements ILonPlugInInfo.
                if (ilpi == null)
                    return null;
                // A new form is built on every get, and the caller owns and disposes it.
                CommGalvoZoAboutForm form = new CommGalvoZoAboutForm( );
                form.plugInInfo = ilpi;
                return form;
            }
        }

        #endregion

        #region private methods

        bool isKnownAsManageable( string neuronID )
        {
            // A null list means no device has been found manageable yet.
            if( knownDevices == null )
                return false;
            if( knownDevices.Contains( neuronID ) )
                return true;
            return false;
        }

        bool isKnownAsNotManageable( string neuronID )
        {
            if( unknownDevices == null )
                return false;

            if( unknownDevices.Contains( neuronID ) )
                return true;
            return false;
        }

        void addToKnownAndManagebleDevices( string neuronID )
        {
            // Lists are created lazily on the first result.
            if( knownDevices == null )
                knownDevices = new ArrayList( );

            knownDevices.Add( neuronID );
        }

        void addToNotManagebleDevices( string neuronID )
        {
            if( unknownDevices == null )
                unknownDevices = new ArrayList( );

            unknownDevices.Add( neuronID );
        }

		#endregion

        #region IDisposable Members

        public void Dispose( )
        {
            Dispose( true );
        }

        protected virtual void Dispose( bool bDisposing )
        {
            // Repeated calls, including the finalizer after Dispose(), do nothing.
            if( bDisposed )
                return;

            bDisposed = true;

            if( bDisposing )
            {
                if( _networkEngine != null )
                {
                    _networkEngine.Dispose( );
                    _networkEngine = null;
                }

                // Writing here keeps changes made through Settings, and it runs only on an
                // explicit Dispose().
                settings.Save(settingFilename);
            }		
        }

        #endregion
    }
}
