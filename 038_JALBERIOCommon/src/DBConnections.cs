using System;
using System.Configuration;
using System.IO;
using JALBERIO.Common;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common
{
    /// <summary>
    /// Database a host works on.
    /// </summary>
    public enum DBTypeEnum
    {
        DBFXBUILDER,
        DBFXTool,
        DBTest
    }

    /// <summary>
    /// Process-wide singleton holding every database folder and file path, all built from one root
    /// folder.
    /// </summary>
    [Serializable]
    public class DBConnections
    {
        private String _rootPath;
        private String _SNVTPath;
        private String _ObjectsPath;
        private String _DevicesPath;
        private String _ProfilesPath;
        private String _OEMTablePath;
        private String _MCTablePath;
        private String _LONTypesPath;
        private String _gatewayConfigPath;
        private String _displayPath;
        private String _displayTemplatesPath;
        private String _externalDeviceTypesPath;
        private String _LocalBusDevicesPath;
        private String _IOMDevicesPath;

        private String _SNVTFile;
        private String _TypeDefaultFile;
        private String _OEMTableFile;
        private String _MCTableFile;
        private String _externalDeviceTypesFile;
        private String _N2ConfigurationFile;
        private String _LONConfigurationFile;
        private String _BACnetConfigurationFile;
        private String _ApplicationModelFile;
        private String _IOMDevicesConfiguraionFile;

        private static DBConnections _instance = null;

        /// <summary>
        /// Initializes all database paths. Every other path is a subpath of this one. The first
        /// instance built becomes the one GetInstance returns.
        /// </summary>
        /// <param name="sDBRoot">Database root directory</param>
        public DBConnections(String sDBRoot)
        {
            // An empty or missing root throws at once, so an instance always has resolved paths.
            if (!String.IsNullOrEmpty(sDBRoot) && Directory.Exists(sDBRoot))
            {
                // Stored as an absolute path, so later relative working-directory changes do not
                // move the database.
                _rootPath = Path.GetFullPath(sDBRoot);
                if (Directory.Exists(_rootPath))
                {
                    // Paths must be set before files, because the file names are combined onto
                    // these folders.
                    this._setPaths();
                    this._setFiles();
                    _register(this);
                }
                else
                {
                    throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database, path " + _rootPath + " not found.");
                }
            }
            else
            {
                throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database");
            }
        }

        /// <summary>
        /// Picks the layout from the host's database type: the FX Builder's database has the
        /// old builder client layout.
        /// </summary>
        public DBConnections(String sDBRoot, DBTypeEnum dbType)
            : this(sDBRoot, dbType == DBTypeEnum.DBFXBUILDER)
        {
        }

        /// <summary>
        /// Code that builds its own instance and code that asks GetInstance share the first one.
        /// </summary>
        private static void _register(DBConnections connections)
        {
            if (_instance == null)
            {
                _instance = connections;
            }
        }

        /// <summary>
        /// Throws instead of creating lazily; a CreateInstance overload or a constructor must have
        /// run first.
        /// </summary>
        public static DBConnections GetInstance()
        {
            if (_instance == null)
            {
                throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database");
            }
            return _instance;
        }

        /// <summary>
        /// Only the first call builds the instance; later calls ignore path and return the existing
        /// one.
        /// </summary>
        public static DBConnections CreateInstance(string path)
        {
            if (_instance == null)
            {
                _instance = new DBConnections(path);
            }
            return _instance;
        }

        /// <summary>
        /// Reads the root from the "XMLDB" app setting; a missing key yields null, which the
        /// constructor then rejects.
        /// </summary>
        public static DBConnections CreateInstance()
        {
            if (_instance == null)
            {
                // trova il path dal file di configurazione
                String DBRoot;
                try
                {
                    DBRoot = ConfigurationManager.AppSettings.Get(Constants.APPCONFIG_DB_KEY);
                }
                catch (Exception e)
                {
                    throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database", e);
                }
                // Goes through the path overload so the singleton is assigned in one place.
                _instance = CreateInstance(DBRoot);
            }

            return _instance;
        }

        /// <summary>
        /// Initializes all database paths. Every other path is a subpath of this one
        /// </summary>
        /// <param name="sDBRoot">Database root directory</param>
        [Obsolete("Method to be used by 2c-4a interoperablility procedure as Configurable Method")]
        public DBConnections(String sDBRoot, bool IsOldBuilderClient)
        {
            if (!String.IsNullOrEmpty(sDBRoot) && Directory.Exists(sDBRoot))
            {
                _rootPath = Path.GetFullPath(sDBRoot);
                if (Directory.Exists(_rootPath))
                {
                    this._setPaths();
                    this._setFiles();
                    // Paths are fully set first and then partly overwritten, so folders not reset
                    // keep the standard layout.
                    if (IsOldBuilderClient)
                    {
                        this._ResetPaths();
                        this._ResetFiles();
                    }
                    _register(this);
                }
                else
                {
                    throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database, path " + _rootPath + " not found.");
                }
            }
            else
            {
                throw new FrameworkNotInizializedException("DBConnections Not inizialized. Unable to find XML Database");
            }
        }

        /// <summary>
        /// </summary>
        /// <param name="path"></param>
        /// <param name="IsOldBuilderClient"></param>
        /// <returns></returns>
        [Obsolete("Method to be used by 2c-4a interoperablility procedure as Configurable Method")]
        public static DBConnections CreateInstance(string path, bool IsOldBuilderClient)
        {
            // As with the other overloads, the flag has no effect once an instance exists.
            if (_instance == null)
            {
                _instance = new DBConnections(path, IsOldBuilderClient);
            }
            return _instance;
        }

        /// <summary>
        /// Must run after _ResetPaths, since it rebuilds the type file paths from the relocated
        /// folders.
        /// </summary>
        private void _ResetFiles()
        {
            // Same file names as _setFiles; only the folders differ.
            _SNVTFile = Path.Combine(_SNVTPath, "SNVTs.xml");
            _OEMTableFile = Path.Combine(_OEMTablePath, "DBOEMTable.xml");
            _MCTableFile = Path.Combine(_MCTablePath, "DBMCTable.xml");
            _TypeDefaultFile = Path.Combine(_SNVTPath, "TypeDefaults.xml");
        }


        /// <summary>
        /// Resetta i path delle tabelle dal db dei file 
        /// alla posizione nel db dei progetti
        /// per "Vista A"
        /// </summary>
        private void _ResetPaths()
        {
            // For the alternate layout, SNVT and type defaults come from Profiles, and OEM and MC
            // tables come from separate Devices\bin folders.
            _SNVTPath = Path.Combine(_rootPath, "Profiles");
            _OEMTablePath = Path.Combine(_rootPath, "Devices\\bin\\oem");
            _MCTablePath = Path.Combine(_rootPath, "Devices\\bin\\mc");

            _displayPath = Path.Combine(_rootPath, "Display\\Displays");
            _displayTemplatesPath = Path.Combine(_displayPath, "DisplayTemplates");
        }

        public string IOMDevicesConfigurationFile
        {
            get { return _IOMDevicesConfiguraionFile; }
        }

        /// <summary>
        /// Ritorna il file XML di configurazione di un oggetto
        /// </summary>
        /// <param name="objSwId">ID dell'oggetto (7 cifre)</param>
        /// <returns>Il path del file .xml</returns>
        public String GetObjectConfigFile(String objSwId)
        {
            // Each object lives in its own folder named after its ID, with an XML file of the same
            // name, for example Objects\1234567\1234567.xml.
            String Dir = Path.Combine(_ObjectsPath, objSwId);
            return Path.Combine(Dir, objSwId + ".xml");
        }

        /// <summary>
        /// The complete path of the database's root
        /// </summary>
        public String DBRootPath
        {
            get { return _rootPath; }
        }

        /// <summary>
        /// The path to the templates directory
        /// </summary>
        public String DisplayTemplatesPath
        {
            get { return _displayTemplatesPath; }
        }

        /// <summary>
        /// The path to the SNVT files directory
        /// </summary>
        public String SnvtPath
        {
            get { return _SNVTPath; }
        }

        /// <summary>
        /// The path to the Objects
        /// </summary>
        public String ObjectsPath
        {
            get { return _ObjectsPath; }
        }

        /// <summary>
        /// The path to the Displays
        /// </summary>
        public String DisplayPath
        {
            get { return _displayPath; }
        }

        /// <summary>
        /// The path to the Devices
        /// </summary>
        public String DevicesPath
        {
            get { return _DevicesPath; }
        }

        /// <summary>
        /// The path to the OEM data table file
        /// </summary>
        public String OemTablePath
        {
            get { return _OEMTablePath; }
        }

        /// <summary>
        /// The path to the Micro code data table file
        /// </summary>
        public String MCTablePath
        {
            get { return _MCTablePath; }
        }

        /// <summary>
        /// The path to the profiles directory
        /// </summary>
        public String ProfilesPath
        {
            get { return _ProfilesPath; }
        }

        /// <summary>
        /// The path to the SNVT attributes file
        /// </summary>
        public String SNVTFile
        {
            get { return _SNVTFile; }
        }
        /// <summary>
        /// The complete path to the OEM data table file
        /// </summary>
        public String OemTableFile
        {
            get { return _OEMTableFile; }
        }

        public String MCTableFile
        {
            get { return _MCTableFile; }
        }

        public String LonTypesPath
        {
            get { return this._LONTypesPath; }
        }

        public String GatewayConfigPath
        {
            get { return this._gatewayConfigPath; }
        }
        /// <summary>
        /// The Complete path to the TypeDefaults.xml file for Read/Write defaults of the SNVTs
        /// </summary>
        public String TypeDefaultsFile
        {
            get { return _TypeDefaultFile; }
        }

        public String ExternalDeviceTypesPath
        {
            get { return _externalDeviceTypesPath; }
        }
        public String ExternalDeviceTypesFile
        {
            get { return _externalDeviceTypesFile; }
        }

        public String N2ConfigurationFileFile
        {
            get { return this._N2ConfigurationFile; }
        }

        public String LONConfiguratuonFile
        {
            get { return this._LONConfigurationFile; }
        }

        /// <summary>
        /// Get the BACnet configuration file path.
        /// </summary>
        public String BACnetConfigurationFile
        {
            get { return this._BACnetConfigurationFile; }
        }

        /// <summary>
        /// Get the Application Model file path.
        /// </summary>
        public String ApplicationModelFile
        {
            get { return this._ApplicationModelFile; }
        }

        /// <summary>
        /// Calcola tutti i percorsi a partire dal DB root
        /// </summary>
        private void _setPaths()
        {
            _ObjectsPath = Path.Combine(_rootPath, "Objects");
            _DevicesPath = Path.Combine(_rootPath, "Devices");

            _ProfilesPath = Path.Combine(_rootPath, "Profiles");
            _LONTypesPath = Path.Combine(_ProfilesPath, "LONTypes");
            _gatewayConfigPath = Path.Combine(_ObjectsPath, "Gateway");

            // SNVT, OEM and MC tables all share the Types folder in the standard layout.
            _SNVTPath = Path.Combine(_rootPath, "Types");
            _OEMTablePath = Path.Combine(_rootPath, "Types");
            _MCTablePath = Path.Combine(_rootPath, "Types");

            _displayPath = Path.Combine(_rootPath, "Displays");

            _externalDeviceTypesPath = Path.Combine(_rootPath, "ExternalDevices");

            // Built from the root, not from _displayPath, so _ResetPaths must set both of these
            // paths itself.
            _displayTemplatesPath = Path.Combine(_rootPath, "Displays\\DisplayTemplates");

            _LocalBusDevicesPath = Path.Combine(_rootPath, "Configurations\\LocalBusDevices");
            // The IOM folder nests under LocalBusDevices, so it must be assigned after that
            // folder.
            _IOMDevicesPath = Path.Combine(_LocalBusDevicesPath, "IOMs");
           
        }

        /// <summary>
        /// Crea tutti i path completi dei file di tipi partendo dal DB root
        /// </summary>
        private void _setFiles()
        {
            _SNVTFile = Path.Combine(_SNVTPath, "SNVTs.xml");
            _OEMTableFile = Path.Combine(_OEMTablePath, "DBOEMTable.xml");
            _MCTableFile = Path.Combine(_MCTablePath, "DBMCTable.xml");
            _TypeDefaultFile = Path.Combine(_SNVTPath, "TypeDefaults.xml");
            _externalDeviceTypesFile = Path.Combine(_externalDeviceTypesPath, "ExternalDevicesTypes.xml");


            _N2ConfigurationFile = Path.Combine(_rootPath, "Configurations\\NetworkPlugins\\N2\\ConfigurationPlugInN2.xml");
            _LONConfigurationFile = Path.Combine(_rootPath, "Configurations\\NetworkPlugins\\LON\\LONCapability.xml");
            _BACnetConfigurationFile = Path.Combine(_rootPath, "Configurations\\NetworkPlugins\\BACnet\\BACnetConfiguration.xml");


            _ApplicationModelFile = Path.Combine(_rootPath, "Configurations\\ApplicationModels.xml");

            _IOMDevicesConfiguraionFile = Path.Combine(_IOMDevicesPath, "IOMDevices.xml");
           
        }

    }
}
