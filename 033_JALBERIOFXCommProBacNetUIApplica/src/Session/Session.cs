/*
 * Keeps the application's three settings sections (network interface, protocol and object) and
 * stores them together as one XML file under the user's application-data folder. The constructor
 * creates the folder if needed, builds default sections, then loads the file. Each section is
 * pushed into the engine as soon as it is read. If loading fails, the defaults are written and
 * read back, and the result of both steps is recorded in _isValid. The sections live in one list
 * at fixed slots, which the typed properties read and write. The finalizer writes the current
 * sections back to the same file.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Configuration;
using System.Reflection;

using System.Collections.Generic;
using System.IO;

using JALBERIO.FXCommProBacNet.UI.Application.Session.Settings;


using JALBERIO.Utilities.Tracer;
using JALBERIO.FXCommProBacNet.Engine;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
    public class Session
    {
        #region CONSTANTS

        /// <summary>
        /// _GetSettings accepts only types whose namespace equals this string exactly, including
        /// case.
        /// </summary>
        private const string SETTINGS_NAMESPACE = "JALBERIO.FXCommProBacNet.UI.Application.Session.Settings";

        /// <summary>
        /// Subfolder that _InitSession creates under the roaming application-data folder;
        /// SETTINGS_FILE is placed inside it.
        /// </summary>
        private const string SETTINGS_DIR = @"JALBERIO\FX CommPro BACnet\";
        private const string SETTINGS_FILE = "Settings.xml";

        #endregion

        #region MEMBERS

        /// <summary>
        /// Contains the path to the looking for saved settings
        /// </summary>
        private string _settingsPath;

        /// <summary>
        /// Contains TRUE if the session is valid, FALSE otherwise
        /// </summary>
        private bool _isValid;

        // ENGINE MANAGER
        private IEngineManager _engineManager;

        //Setting list
        private List<GenericSettings> _settings;

        #endregion

        #region CONSTRUCTOR & DESTRUCTOR

        public Session(IEngineManager EngineManager)
        {
            // This must be stored before _InitSession runs, because the default sections and each
            // loaded section's Update need the engine manager.
            _engineManager = EngineManager;
            _InitSession();
        }

        ~Session()
        {
            // Runs on the finalizer thread at an unpredictable time; a read-only or denied file is
            // logged here, the types _SaveLocalSettings catches are logged there.
            try
            {
                _SaveLocalSettings(_settingsPath);
            }
            catch (UnauthorizedAccessException ex)
            {
                LogTracer.WriteException("SaveLocalSettings->", ex);
            }
        }

        #endregion

        #region PROPERTIES

        public bool IsValid
        {
            get
            {
                // The slots are checked as well as the flag, because the public setters can put
                // null into any slot after construction.
                return _isValid &&
                (NetworkInterfaceSettings != null && ProtocolSettings != null && ObjectSettings != null);
            }
        }

        public NetworkInterfaceSettings NetworkInterfaceSettings
        {
            // Slot 0 holds the network section, 1 the protocol section and 2 the object section;
            // ResetSettingsToDefault must keep adding them in this order.
            get { return (_settings[0] as NetworkInterfaceSettings); }
            set { _settings[0] = value; }
        }

        public ProtocolSettings ProtocolSettings
        {
            get { return (_settings[1] as ProtocolSettings); }
            set { _settings[1] = value; }
        }

        public ObjectSettings ObjectSettings
        {
            get { return (_settings[2] as ObjectSettings); }
            set { _settings[2] = value; }
        }
        #endregion

        #region PUBLIC METHODS

        public void ResetSettingsToDefault()
        {

            // Force GenericSettings to reset default values
            _settings = new List<GenericSettings>();
            // The engine-manager constructors set default values and capture engine parameter
            // references. They do not call Update, so the engine keeps its current values until a
            // load or an explicit Update.
            _settings.Add(new NetworkInterfaceSettings(_engineManager));
            _settings.Add(new ProtocolSettings(_engineManager));
            _settings.Add(new ObjectSettings(_engineManager));

        }
        public void RestoreSettings()
        {
            // Only the in-memory sections are replaced; the file changes only when
            // _SaveLocalSettings runs.
            ResetSettingsToDefault();
        }

        #endregion

        #region PRIVATE METHODS

        /// <summary>
        /// Called internaly to initialise the Session
        /// </summary>
        private void _InitSession()
        {
            _isValid = true;
            // The full path becomes the application-data folder plus SETTINGS_DIR, and then
            // SETTINGS_FILE is appended below.
            _settingsPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), SETTINGS_DIR);

            if (!Directory.Exists(_settingsPath))
            {
                Directory.CreateDirectory(_settingsPath);
            }

            _settingsPath = Path.Combine(_settingsPath, SETTINGS_FILE);
            // Defaults must exist before loading. If a load stops part way, the sections not yet
            // read keep these values, and the save below writes them out.
            ResetSettingsToDefault();

            // On a first run the file is missing, so the reader throws FileNotFoundException, an
            // IOException, and this returns false. The defaults are then written and the reload
            // returns true, so _isValid stays true. A malformed file is overwritten in the same
            // way. Access denied raises UnauthorizedAccessException, which is not caught and
            // leaves the constructor.
            if (!_LoadLocalSettings(_settingsPath))
            {
                // file is missing, create it
                _isValid &= _SaveLocalSettings(_settingsPath);
                _isValid &= _LoadLocalSettings(_settingsPath);
            }
        }

        /// <summary>
        /// Called internaly to look for the Setting Class named "settingsName"
        /// </summary>
        /// <param name="settingsName">Reference to the Settings class you are looking for.</param>
        /// <returns>null if not found or a reference to the setting class.</returns>
        private Type _GetSettings(string settingsName)
        {
            Type result = null;

            // Only public types of this assembly are searched, and abstract types are skipped.
            // Names are compared case-sensitively, the first match wins, and null is returned if
            // nothing matches.
            Type[] exportedTypes = Assembly.GetExecutingAssembly().GetExportedTypes();

            foreach (Type realTypes in exportedTypes)
            {
                if (realTypes.Namespace == SETTINGS_NAMESPACE && !realTypes.IsAbstract && realTypes.Name == settingsName)
                {
                    result = realTypes;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Called internaly to load the xml local settings file and update the session values.
        /// </summary>
        /// <param name="filePath">Reference to the complete file path.</param>
        /// <returns>Return TRUE if the behaviour could work properly.</returns>
        private bool _LoadLocalSettings(string filePath)
        {
            bool needSave = false;

            try
            {
                XmlReaderSettings readerSettings = new System.Xml.XmlReaderSettings();
                // Comments in a hand-edited file would otherwise appear as nodes in front of the
                // section elements.
                readerSettings.IgnoreComments = true;

                using (System.Xml.XmlReader reader = System.Xml.XmlReader.Create(filePath, readerSettings))
                {
                    XmlReader subTree = null;
                    XmlSerializer xmlSer1 = new XmlSerializer(typeof(NetworkInterfaceSettings));
                    XmlSerializer xmlSer2 = new XmlSerializer(typeof(ProtocolSettings));
                    XmlSerializer xmlSer3 = new XmlSerializer(typeof(ObjectSettings));

                    // The reader only moves forward, so the sections must appear in this order,
                    // which is the order _SaveLocalSettings writes them.
                    reader.ReadToDescendant(typeof(NetworkInterfaceSettings).Name);
                    subTree = XmlReader.Create(reader, readerSettings);
                    NetworkInterfaceSettings = (NetworkInterfaceSettings)xmlSer1.Deserialize(subTree);
                    // Each section reaches the engine right after it is read, so earlier sections
                    // stay applied even if a later one throws. Update also fills the engine
                    // references, which deserialization leaves null.
                    NetworkInterfaceSettings.Update(_engineManager);

                    reader.ReadToDescendant(typeof(ProtocolSettings).Name);
                    subTree = XmlReader.Create(reader, readerSettings);
                    ProtocolSettings = (ProtocolSettings)xmlSer2.Deserialize(subTree);
                    ProtocolSettings.Update(_engineManager);

                    reader.ReadToDescendant(typeof(ObjectSettings).Name);
                    subTree = XmlReader.Create(reader, readerSettings);
                    ObjectSettings = (ObjectSettings)xmlSer3.Deserialize(subTree);
                    ObjectSettings.Update(_engineManager);

                    if (subTree != null)
                    {
                        subTree.Close();
                    }
                }

                // True only when all three slots hold a value after reading.
                if (NetworkInterfaceSettings != null && ProtocolSettings != null && ObjectSettings != null)
                {
                    needSave = true;
                }
            }
            catch (InvalidOperationException ex)
            {
                // XmlSerializer reports deserialization errors as InvalidOperationException and
                // puts the underlying cause in the inner exception, so that message is logged on
                // its own line.
                if (ex.InnerException != null)
                {
                    LogTracer.WriteMessage("SaveLocalSettings-> " + ex.InnerException.Message);

                }

                LogTracer.WriteException("SaveLocalSettings->", ex);
                needSave = false;

            }
            catch (XmlException ex)
            {
                LogTracer.WriteException("SaveLocalSettings->", ex);
                needSave = false;

            }
            catch (IOException ex)
            {
                // This covers a missing file or folder and other read errors, all of which make
                // the caller fall back to writing defaults.
                if (ex.InnerException != null)
                {
                    LogTracer.WriteMessage("SaveLocalSettings-> " + ex.InnerException.Message);
                }

                LogTracer.WriteException("SaveLocalSettings->", ex);
                needSave = false;

            }
            return needSave;
        }

        /// <summary>
        /// Called internaly to save the session settings into a local xml file.
        /// </summary>
        /// <param name="filePath">Reference to the complete file path.</param>
        /// <returns>Return TRUE if the behaviour could work properly.</returns>
        private bool _SaveLocalSettings(string filePath)
        {
            bool outVal = true;

            try
            {
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.IndentChars = "    ";

                // The file is created or overwritten, and the using block closes it even when
                // serialization throws.
                using (System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(filePath, settings))
                {
                    XmlSerializer xmlSer = null;

                    writer.WriteStartDocument();
                    // The root element wraps the three sections, which the loader finds by their
                    // type names.
                    writer.WriteStartElement("Settings");

                    // Each serializer writes its section as a child element named by the class's
                    // XmlRoot. The order here must match the order of the reads in
                    // _LoadLocalSettings.
                    xmlSer = new XmlSerializer(typeof(NetworkInterfaceSettings));
                    xmlSer.Serialize(writer, NetworkInterfaceSettings);

                    xmlSer = new XmlSerializer(typeof(ProtocolSettings));
                    xmlSer.Serialize(writer, ProtocolSettings);

                    xmlSer = new XmlSerializer(typeof(ObjectSettings));
                    xmlSer.Serialize(writer, ObjectSettings);

                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
            }
            catch (InvalidOperationException ex)
            {
                if (ex.InnerException != null)
                {
                    LogTracer.WriteMessage("SaveLocalSettings-> " + ex.InnerException.Message);
                }

                LogTracer.WriteException("SaveLocalSettings->", ex);

                // Serialization errors, such as an unserializable member, make the method return
                // false instead of throwing.
                outVal = false;
            }
            catch (IOException ex)
            {
                if (ex.InnerException != null)
                {
                    LogTracer.WriteMessage("SaveLocalSettings-> " + ex.InnerException.Message);
                }

                LogTracer.WriteException("SaveLocalSettings->", ex);

                outVal = false;
            }
            return outVal;
        }

        #endregion
    }
}
