/*
 * Converts a pre-4.0 APD configuration XML file into the 4.0.0 layout. Convert loads the old file,
 * can copy it into a Backup subfolder, writes a new file, and raises Loading progress events along
 * the way. LoadApd parses the old document into shared fields. It keeps some sections as raw
 * XmlNodes and rebuilds the header, device, trends, events, slave events and network profile
 * through builder objects. SaveApd then reads those same fields back to assemble a new
 * Configuration element. Old-style point keys beginning with "P" are rewritten through _getNewKey
 * into point keys of the loaded network profile, in trends, user events and web pages.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections.Generic;

using JALBERIO.Common;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Trends;
using JALBERIO.FX.Types;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Events;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.Applications;

namespace ApdConverter
{
    /// <summary>
    /// Conversion error enumeration
    /// </summary>
    public enum ConversionErrors
    {
        /// <summary>
        /// There are no errors
        /// </summary>
        NO_ERRORS = 0,
        /// <summary>
        /// There where errors during loading the apd file.
        /// </summary>
        LOADING_APD,
        /// <summary>
        /// Unable to backup the original apd file.
        /// </summary>
        BACKUP_ADP,
        /// <summary>
        /// Unable to save the converted apd file.
        /// </summary>
        SAVE_APD
    };

    /// <summary>
    /// Save errors enumeration
    /// </summary>
    public enum SaveErrors
    {
        /// <summary>
        /// No errors.
        /// </summary>
        NO_ERRORS = 0,
        /// <summary>
        /// The loaded apd is a new apd(4.0 or higher).
        /// </summary>
        FILE_IS_NEW
    };

    /// <summary>
    /// Type of conversion enumeration
    /// </summary>
    public enum eConversionType
    {
        /// <summary>
        /// No protocol conversion.
        /// </summary>
        NO_PROTOCOL = 0,
        /// <summary>
        /// N2 protocol is selected.
        /// </summary>
        N2,
        /// <summary>
        /// LON protocol is selected.
        /// </summary>
        LON
    };

    /// <summary>
    /// Loading Handler
    /// <param setName="sender">Event sender object.</param>
    /// <param setName="e">Event parameters.</param>
    /// </summary>
    public delegate void LoadingHandler(object sender, LoadingEventArgs e);

    /// <summary>
    /// Class responsible for the conversion and saving.
    /// </summary>
    public class ApdConverterServer
    {
        #region Constants

        /// <summary>
        /// XPath expressions into the old document, all rooted at its Configuration element;
        /// LoadApd looks up the old sections with these.
        /// </summary>
        public const string OLD_APD_MEASUREMENT_SYSTEM = @"//Configuration/UnitSystem";
        public const string OLD_APD_ROOT = @"//Configuration";
        public const string OLD_APD_EXPORT = @"//Configuration/Export";
        public const string OLD_APD_EXPORT_SAVEONLY = @"//Configuration/ExportSaveOnly";
        public const string OLD_APD_DISPLAYS = @"//Configuration/Displays";
        public const string OLD_APD_DEVICE_PROFILE = @"//Configuration/AppObjects";
        public const string OLD_APD_CONNECTIONS = @"//Configuration/Connections";
        public const string OLD_APD_PROFILE = @"//Configuration/Profile";
        public const string OLD_APD_EVENTS = @"//Configuration/Events";
        /// <summary>
        /// TRENDEVENTS and TRENDPRIORITIES lie under this area and are read only when trends are
        /// built.
        /// </summary>
        public const string OLD_APD_TRENDS = @"//Configuration/Trends_Area";
        public const string OLD_APD_TRENDEVENTS = @"//Configuration/Trends_Area/TrendEvents";
        public const string OLD_APD_TRENDPRIORITIES = @"//Configuration/Trends_Area/Priorities";
        public const string OLD_APD_SERVICES = @"//Configuration/Services_Area";
        public const string OLD_APD_SLAVES = @"//Configuration/SlaveConfigurations";
        public const string OLD_APD_WEB = @"//Configuration/Web_Area";
        public const string OLD_APD_LABELS = @"//Configuration/Labels";
        #endregion
        
        #region Private Members

        /// <summary>
        /// Raw nodes owned by the loaded old document; SaveApd appends them to the new document as
        /// found, except that _slaves gets its Events children replaced and _web gets its keys
        /// rewritten in place first.
        /// </summary>
        private XmlNode     _export;
        /// <summary>
        /// Read only when no Export node exists, so at most one of the two export sections is set
        /// after loading.
        /// </summary>
        private XmlNode     _exportSaveOnly;
        private XmlNode     _display;
        private XmlNode     _services;
        private XmlNode     _deviceProfile;
        private XmlNode     _connections;
        private XmlNode     _slaves;
        private XmlNode     _web;
        private XmlNode     _labels;
        /// <summary>
        /// Source path; backupTheFile repoints it to the backup copy, which resoreFromBackup then
        /// uses as its source.
        /// </summary>
        private string      _oldFile;
        private string      _newFile;
        /// <summary>
        /// Passed to TypeBuilderEx.GetInstance each time the type builder is fetched.
        /// </summary>
        private string      _snvtFile;
        private string      _sObjFile;
        /// <summary>
        /// Device definitions path handed to XmlDeviceBuilder in LoadApd.
        /// </summary>
        private string      _sDevFile;
        /// <summary>
        /// Built from the master header's device name and firmware version; its trend settings,
        /// system event support and name steer later loading steps.
        /// </summary>
        private Device      _device;
        /// <summary>
        /// Set only when the device has trend settings and the old file has a trend area; SaveApd
        /// nests it inside the saved trends node.
        /// </summary>
        private TrendEvent  _trendEvent;
        /// <summary>
        /// Filled by GetTheEvents for the master only when its device supports system events.
        /// </summary>
        private SystemEvent _systemEvent;

        /// <summary>
        /// Stays null when GetInstance throws; the builders in LoadApd receive it as it is.
        /// </summary>
        private TypeBuilderEx _typeBuilder = null;
        /// <summary>
        /// SaveApd saves each protocol profile with the same builder object that created it, so the
        /// builders are kept in fields.
        /// </summary>
        private OldN2ProfileBuilder             _n2Builder;
        private OldLONProfileBuilder            _lonBuilder;
        /// <summary>
        /// Created in LoadApd before any GetTheEvents call, which uses it to build system events.
        /// </summary>
        private SysEventMngrNodeBase            _systemEventBuilder;
        private ApplicationHeader               _header;
        private NetworkProfile                  _netProfile;
        private IN2FXProfile                    _n2Profile;
        private ILONProfile                     _lonProfile;
        private EventsCollection                _events;
        /// <summary>
        /// Holds entries only for slaves that have an Events node, in slave order; SaveApd maps
        /// them back to slaves by that order.
        /// </summary>
        private List<EventsCollection>          _slaveEvents;
        private List<SystemEvent>               _slaveSystemEvents;
        private TrendsCollection                _trends;

        #endregion

        #region Public Events
        /// <summary>
        /// Progress notifications with a percentage and a text, raised through OnLoading while
        /// loading and saving.
        /// </summary>
        public event LoadingHandler Loading;
        #endregion

        #region Public Implementations

        /// <summary>
        /// Constructor.
        /// </summary>
        public ApdConverterServer(DBConnections db)
        {
            // The SNVT path can be replaced later through SNVTFile; the device and object paths
            // are fixed here.
            _snvtFile = db.SNVTFile;
            _sDevFile   = db.DevicesPath;
            _sObjFile   = db.ObjectsPath;

            //First attempt for getting the type builder
            getTypeBuilder();
        }
        #endregion

        #region Public Properties

        /// <summary>
        /// SNVT File.
        /// </summary>
        public string               SNVTFile
        {
            set
            {
                // Setting the SNVT file fetches the type builder again at once; if that fails,
                // _typeBuilder becomes null.
                _snvtFile = value;
                getTypeBuilder();
            }
        }
        /// <summary>
        /// String containing the old apd file path.
        /// </summary>
        public string               OldApdFile
        {
            set
            {
                // Must be set before Convert; backupTheFile later overwrites it with the backup
                // path.
                _oldFile = value;
            }
        }

        /// <summary>
        /// String containing the new apd filename
        /// </summary>
        public string               NewApdFile
        {
            set
            {
                // Destination of SaveApd and the file ConvertDevice edits; may be the same path as
                // the source.
                _newFile = value;
            }
        }

        /// <summary>
        /// Stays "SI" unless the old file has a UnitSystem node; only the LON branch of LoadApd
        /// reads it, as a MeasureSystem name.
        /// </summary>
        string               m_strUoM = "SI";

        #endregion

        #region Public Functions

        /// <summary>
        /// This function will convert ApdFile from the old format to the new format.
        /// </summary>
        /// <param setName="cType">The protocol name that is selected in the old apd file.</param>
        /// <param setName="backup">If true the original file will be backed up to the subfolder "Backup".</param>
        public void     Convert(eConversionType cType, bool backup, string strNewDeviceName)
        {
            // Without backup, a successful load alone permits saving; with backup, the flag stays
            // false until backupTheFile returns an empty message.
            bool    bConvert    = !backup;      // Assume the file conversion is successful unless the backup is successful.
            string  strMessage  = "";
            ConversionErrors    error   = ConversionErrors.NO_ERRORS;

            // LoadApd sets trends, events, slave events and protocol profiles only conditionally,
            // so values from an earlier Convert on this instance would otherwise be saved again.
            _ClearAll();
            try
            {
                // Loading comes before the backup, so a file that fails to load or is already 4.x
                // is never backed up; ApdFormatException from LoadApd lands in the catch below.
                LoadApd(cType, _oldFile, strNewDeviceName);
                if(backup)
                {
                    strMessage = backupTheFile();
                    if(strMessage == "")
                    {
                        bConvert    = true;
                    }
                    else
                    {
                        bConvert    = false;
                        error       = ConversionErrors.BACKUP_ADP;
                    }
                }
            }
            catch(Exception e)
            {
                // Every failure in loading or backup ends as a message that is rethrown below as
                // ApdConversionException.
                error       = ConversionErrors.LOADING_APD;
                strMessage  = "Error in loading Old Apd File :\n" + e.Message;
                bConvert    = false;
            }
            if(bConvert)
            {
                try
                {
                    // If saving fails with backup on, the backup copy at _oldFile is copied over
                    // _newFile and then deleted before the error is rethrown.
                    SaveApd(_newFile);
                }
                catch(Exception e)
                {
                    // Restore from backup
                    if(backup)
                        resoreFromBackup();
                    // Only the message of the original exception is kept in the new exception.
                    throw new ApdConversionException("Error in saving the new file :\n" + e.Message);
                }
           }
            else
                throw new ApdConversionException("The tool cannot convert the file :\n" + strMessage);
        }

        /// <summary>
        /// Sets a new device name if needed defaults to the one in the file.
        /// </summary>
        /// <param name="strNewDeviceName"></param>
        public void ConvertDevice(string strNewDeviceName)
        {
            // Reads the file at _newFile, so this is meant to run after Convert has written it.
            XmlDocument xDoc = new XmlDocument();
            // With no resolver, external resources such as a DTD are not fetched while loading.
            xDoc.XmlResolver = null;
            xDoc.Load(this._newFile);
            // The path is relative to the document node, so it matches the Device child of the
            // root Configuration element; if none exists, the result is null and the next line
            // throws NullReferenceException.
            XmlNode     xNodeDevice = xDoc.SelectSingleNode("Configuration/Device");

            // Unlike the LON branch of LoadApd, there is no fallback to the device name here; the
            // given name is written as it is.
            xNodeDevice.InnerText = strNewDeviceName;
            xDoc.Save(this._newFile);
        }
	
        #endregion

        #region Private Functions

        /// <summary>
        /// Helper function for clearing the variable
        /// </summary>
        private void    _ClearAll()
        {
            _export                 = null;
            _exportSaveOnly         = null;
            _display                = null;
            _services               = null;
            _deviceProfile          = null;
            _connections            = null;
            _slaves                 = null;
            _web                    = null;
            _device                 = null;
            _trendEvent             = null;
            _systemEvent            = null;
            _n2Builder              = null;
            _lonBuilder             = null;
            _systemEventBuilder     = null;
            _header                 = null;
            _netProfile             = null;
            _n2Profile              = null;
            _lonProfile             = null;
            _events                 = null;
            _slaveEvents            = null;
            _slaveSystemEvents      = null;
            _trends                 = null;
        }

        // Restore from backup
        private void    resoreFromBackup()
        {
            // After backupTheFile, _oldFile is the Backup copy, so this puts the original content
            // back at _newFile, overwriting the partly written file, and removes the copy.
            FileInfo    f   = new FileInfo(_oldFile);

            f.CopyTo(_newFile, true);
            f.Delete();
        }

        /// <summary>
        /// This function will backup the apd file in the Apdfile's subfolder named Backup
        /// </summary>
        /// <returns>Nothing if the file was backed up successfully, Error Message otherwise</returns>
        private string  backupTheFile()
        {
            // An empty string signals success; Convert tests for exactly "".
            string  strReturn   = "";

            try
            {
                FileInfo    fi  = new FileInfo(_oldFile);

                // Example: "C:\apps\plant.apd" gives strDir "C:\apps\Backup" and strName
                // "C:\apps\Backup\plant_old.apd"; the base name is cut by the Extension length.
                string strDir = fi.DirectoryName + "\\" + "Backup";
                string strExt = fi.Extension;
                string strName = fi.Name;
                strName = Path.Combine(strDir, strName.Substring(0, strName.Length - strExt.Length) + "_old" + strExt);
                // _oldFile points at the backup from here on, even if the copy below then fails.
                _oldFile = strName;
                if (!Directory.Exists(strDir))
                {
                    Directory.CreateDirectory(strDir);
                }
                // fi was created before _oldFile changed, so it still refers to the original file;
                // an earlier backup with the same name is overwritten.
                fi.CopyTo(strName, true);
                if(_oldFile == _newFile)    fi.Delete();
                strReturn   = "";
            }
            catch (Exception e)
            {
                // Exceptions are not rethrown; the message goes back to Convert, which reports
                // BACKUP_ADP.
                strReturn  = "Error during file backup procedure:\n" + e.Message;
            }
            return strReturn;
        }

        /// <summary>
        /// This function will load the old Apd File specified in the _oldFile memebr variable.
        /// </summary>
        /// <param setName="cType">The protocol type selected in the old apd file.</param>
        private void    LoadApd(eConversionType cType, string filename, string strNewDeviceName)
        {
            XmlDocument workDocument = new XmlDocument();
            // With no resolver, external resources referenced by the old file are not fetched.
            workDocument.XmlResolver = null;

            //Open The APD XML document
            OnLoading(new LoadingEventArgs(0, "Loading old apd file"));
            workDocument.Load(filename);

            //Get the Network profile node;
            XmlNode                         profileNode     = workDocument.SelectSingleNode(OLD_APD_PROFILE);
            // Both nodes are optional; a missing profile node leaves a null element for the
            // profile builder.
            XmlNode                         xUnitSystem     = workDocument.SelectSingleNode(OLD_APD_MEASUREMENT_SYSTEM);

            if(xUnitSystem != null)
                m_strUoM     = xUnitSystem.InnerText;
            _export = workDocument.SelectSingleNode(OLD_APD_EXPORT);
            if(_export == null)
                _exportSaveOnly = workDocument.SelectSingleNode(OLD_APD_EXPORT_SAVEONLY);
            // These sections are kept as nodes of workDocument, not as rebuilt objects.
            _display = workDocument.SelectSingleNode(OLD_APD_DISPLAYS);
            _connections = workDocument.SelectSingleNode(OLD_APD_CONNECTIONS);
            _deviceProfile = workDocument.SelectSingleNode(OLD_APD_DEVICE_PROFILE);
            _slaves = workDocument.SelectSingleNode(OLD_APD_SLAVES);
            _services = workDocument.SelectSingleNode(OLD_APD_SERVICES);
            _web = workDocument.SelectSingleNode(OLD_APD_WEB);
            _labels = workDocument.SelectSingleNode(OLD_APD_LABELS);
            XmlElement docElement = workDocument.DocumentElement;
            XmlNode eventNode = workDocument.SelectSingleNode(OLD_APD_EVENTS);
            XmlNode trendNode = workDocument.SelectSingleNode(OLD_APD_TRENDS);

            //Build the Application
            OnLoading(new LoadingEventArgs(20, "Building the application"));
            // The profile builder receives _typeBuilder, which may be null; the device builder
            // reads definitions from _sDevFile.
            ApdApplicationHeaderBuilder     headerBuilder   = new ApdApplicationHeaderBuilder();
            ApdNetworkProfileBuilder        profileBuilder  = new ApdNetworkProfileBuilder(_typeBuilder);
            XmlDeviceBuilder                deviceBuilder   = new XmlDeviceBuilder(_sDevFile);
            _systemEventBuilder     = new SysEventMngrNodeBase();

            OnLoading(new LoadingEventArgs(25, "Building the application: Trends"));

            // The header supplies the version, device name, firmware version and unit system used
            // below.
            _header = headerBuilder.Build((XmlElement)workDocument.SelectSingleNode(OLD_APD_ROOT));

 			// Since the file type is a 4.0.0, no need to convert
			if(_header.Version.Major >= 4)
				throw new ApdFormatException("The Apd file is in the 4.0.0 format yet.");

			// Only reached for files below major version 4; the device comes from the header's
			// device name and firmware version.
			_device = deviceBuilder.Build(_header.Device, _header.FWVersion);
            if(_device.TrendSettings != null && trendNode != null)
            {
                _trendEvent = _systemEventBuilder.BuildTrendEvent(_device.TrendSettings, _typeBuilder);
                // A missing TrendEvents or Priorities node gives a null SelectSingleNode result,
                // and the cast passes that null on.
                _systemEventBuilder.UpdateTrendEvent(_trendEvent, (XmlElement)workDocument.SelectSingleNode(OLD_APD_TRENDEVENTS), (XmlElement)workDocument.SelectSingleNode(OLD_APD_TRENDPRIORITIES));
                TrendMngrNodeBase   trendBuilder = new TrendMngrNodeBase();
                _trends = trendBuilder.Build((XmlElement)trendNode);
            }

            if(eventNode != null)
            {
                // The master's system event comes back through the out parameter into
                // _systemEvent.
                _events = GetTheEvents(_device, (XmlElement)eventNode, out _systemEvent);
            }
            
            // If there are slaves configurations build the events
            if(_slaves != null)
            {
                // Only direct Configuration children of the slave section count as slaves.
                XmlNodeList     slaveConfigs    = _slaves.SelectNodes("Configuration");
                _slaveEvents        = new List<EventsCollection>(slaveConfigs.Count);
                _slaveSystemEvents  = new List<SystemEvent>(slaveConfigs.Count);
                foreach(XmlNode xSlave in slaveConfigs)
                {
                    // Each slave is parsed with the same header and device builders as the master;
                    // the slave's version is not checked.
                    ApplicationHeader   slaveHeader = headerBuilder.Build((XmlElement)xSlave);
                    Device              dev         = deviceBuilder.Build(slaveHeader.Device, slaveHeader.FWVersion);
                    XmlNode             eventXml    = xSlave.SelectSingleNode("Events");
                    SystemEvent         se          = null;
                    // Slaves without Events add nothing to either list. Example: slaves A
                    // (events), B (none) and C (events) give two entries, for A and C.
                    if(eventXml != null)
                    {
                        EventsCollection    events = GetTheEvents(dev, (XmlElement)eventXml, out se);
                        _slaveEvents.Add(events);
                        _slaveSystemEvents.Add(se);
                    }
                }
            }
            OnLoading(new LoadingEventArgs(32, "Building the application: Network profile"));
            // The profile must exist before the remapping below, because _getNewKey indexes its
            // NVs and CPs lists.
            _netProfile     = profileBuilder.Build((XmlElement)profileNode);

            if(_netProfile != null && _trends != null)
                _remapTrendsOnNetworkProfile();

            if(_netProfile != null && _events != null)
                _remapEventsOnNetworkProfile();

            if(_netProfile != null)
            {
                // NO_PROTOCOL has no case, so no protocol profile is built and SaveApd writes no
                // NetworkProfiles element.
                switch(cType)
                {
                    case eConversionType.N2:
                        _n2Builder      = new OldN2ProfileBuilder();
                        // The N2 profile is built from the generic profile and the raw profile
                        // node, then attached to the generic profile.
                        _n2Profile      = _n2Builder.Build((INetworkProfile)_netProfile, (XmlElement)profileNode);
                        _netProfile.ProtocolProfile = _n2Profile;
                        break;
                    case eConversionType.LON:
                        // The LON builder takes its unit system from the header, while the device
                        // capabilities below use m_strUoM.
                        _lonBuilder     = new OldLONProfileBuilder(_typeBuilder, _header.UnitSystem);
                        _lonProfile     = _lonBuilder.Build((INetworkProfile)_netProfile, (XmlElement)profileNode);
                        (_lonProfile as LONProfile).Type    = eLONProfileType.BackwardCompatibility;
                        // An empty or null requested name falls back to the name of the device
                        // built from the header.
                        if(string.IsNullOrEmpty(strNewDeviceName))  strNewDeviceName    = _device.Name;
                        // Enum.Parse is case-sensitive and throws ArgumentException for text that
                        // is not a MeasureSystem member name; Convert reports that as a loading
                        // error.
                        MeasureSystem ms = (MeasureSystem)Enum.Parse(typeof(MeasureSystem), m_strUoM);
                        (_lonProfile as LONProfile).DeviceCapabilities = LONDeviceCaps.CreateInstance(_lonProfile as LONProfile, strNewDeviceName, _typeBuilder, ms);
                        _netProfile.ProtocolProfile = _lonProfile;
                        break;
                }
            }
        }

		/// <summary>
		/// This function will remove all the object instance down the object tree that are not 
		/// support by the device.
		/// </summary>
		private void    pFilterProfile()
		{
			if(_netProfile != null)
			{
				// Keys are collected first and removed in a second loop, so NetworkItems is not
				// changed while foreach enumerates it.
				List<string>	filter	= new List<string>();
				foreach(INetworkItem nItem in _netProfile.NetworkItems)
				{
					string	iType	= nItem.Type.NumericID.ToString();
					// An item is dropped when it has no export index (-1) or when the device does
					// not support its type, checked by the numeric type ID as a string.
					if(nItem.ExportIndex == -1 || !_device.IsTypeSupported(iType))
					{
						filter.Add(nItem.PointKey);
					}
				}
				for(int i = 0; i < filter.Count; i++)
				{
					_netProfile.RemoveItem(filter[i]);
				}
			}
		}

        /// <summary>
        /// This function will save the converted apd in the Apdfilename specified
        /// in the public member variable.
        /// </summary>
        /// <param setName="filename"></param>
        /// <returns></returns>
        private void    SaveApd(string filename)
        {
            if(_header.Version.Major >= 4)
                throw new ApdConversionException("The file is new.");
            // Only files below major version 4 get here; the header is stamped 4.0.0 before it is
            // saved, so the written file reads as new.
            _header.Version     = new Version(4, 0, 0);
            OnLoading(new LoadingEventArgs(50, "Saving the application"));

            XmlDocument workDocument = new XmlDocument();
            // The root element is never added to workDocument; it is written on its own at the
            // end.
            XmlNode     rootNode    = workDocument.CreateElement("Configuration");

            XmlNodeList     headerNodeList  = ApplicationHeaderBuilder.Save(workDocument, _header);

            // The count is read once and Item(0) is taken on each pass, so every header node
            // reaches rootNode only if appending a node drops it from the list.
            int    rows    = headerNodeList.Count;
            for(int i = 0; i < rows; i++)
            {
                rootNode.AppendChild(headerNodeList.Item(0));
            }

            // Save the export
            OnLoading(new LoadingEventArgs(52, "Saving the application: Export"));
            // The order of these calls fixes the section order of the new file: header, export,
            // profile, protocol profiles, connections, labels, device application, displays,
            // trends, events, slaves, web, services.
            XMLUtility.AppendNode(workDocument, rootNode, _export);

            // Save the Export Save Only
            OnLoading(new LoadingEventArgs(52, "Saving the application: Export"));
            XMLUtility.AppendNode(workDocument, rootNode, _exportSaveOnly);

            // Save the Network Profile
            if(_netProfile != null)
            {
                OnLoading(new LoadingEventArgs(56, "Saving the application: Profile"));
                XmlNode np	= ApdNewNetworkProfileBuilder.Save(workDocument, _netProfile);
				rootNode.AppendChild(np);
            }
            else
            {
                // Without a network profile, an empty ApplicationProfile element is written in its
                // place.
                XMLUtility.AddNode(workDocument, rootNode, "ApplicationProfile");
            }
            // Save the profiles
            if(_n2Profile != null || _lonProfile != null)
            {
                // The protocol profile nodes are saved by their builders outside workDocument, so
                // ImportNode makes deep copies owned by workDocument.
                XmlNode     profiles    = workDocument.CreateElement("NetworkProfiles");
                if(_n2Profile != null)
                {
                    XmlNode nP  = _n2Builder.Save(_n2Profile);
                    if(nP != null)  profiles.AppendChild(workDocument.ImportNode(nP, true));
                }
                rootNode.AppendChild(profiles);

                if(_lonProfile != null)
                {
                    XmlNode nP  = _lonBuilder.Save(_lonProfile as LONProfile);
                    if(nP != null)  profiles.AppendChild(workDocument.ImportNode(nP, true));
                }
                rootNode.AppendChild(profiles);
            }

            // Save the Connections
            OnLoading(new LoadingEventArgs(62, "Saving the application: Connection"));
            XMLUtility.AppendNode(workDocument, rootNode, _connections);


            // Save the labels
            if(_labels != null)
            {
                OnLoading(new LoadingEventArgs(62, "Saving the application: Labels"));
                XMLUtility.AppendNode(workDocument, rootNode, _labels);
            }

            // Save the Device Profile
            OnLoading(new LoadingEventArgs(64, "Saving the application: DeviceApplication"));
            XMLUtility.AppendNode(workDocument, rootNode, _deviceProfile);

            // Save the Displays
            OnLoading(new LoadingEventArgs(70, "Saving the application: Profile"));
            XMLUtility.AppendNode(workDocument, rootNode, _display);

            // Save the Trend
            OnLoading(new LoadingEventArgs(76, "Saving the application: Trends"));
            if(_trends != null)
            {
                TrendMngrAttrBase   trendSaver  = new TrendMngrAttrBase();
                // Trends are always saved with the unit string "SI", not with m_strUoM.
                XmlNode     xTrends     = trendSaver.SaveTrends(workDocument, _trends, "SI");
                SysEventMngrAttrBase    seSaver     = new SysEventMngrAttrBase();
                // _trends and _trendEvent are set in the same block of LoadApd, so the trend event
                // exists here and is nested inside the trends element.
                XmlNode     xTrendEvent = seSaver.SaveTrendEvent(workDocument, _trendEvent);
                XMLUtility.AppendNode(workDocument, xTrends, xTrendEvent);
                rootNode.AppendChild(xTrends);

            }

            // Save the Events
            OnLoading(new LoadingEventArgs(77, "Saving the application: Events"));
            if(_events != null)
            {
                EventMngrAttrBase   eventSaver  = new EventMngrAttrBase();
                XmlNode             xEvents     = eventSaver.SaveEventsArea(workDocument, _events);
                rootNode.AppendChild(xEvents);
            }

            // Save slave events
            OnLoading(new LoadingEventArgs(78, "Saving the application: Slave Events"));
            List<XmlNode>       slaveEvents = null;
            if(_slaveEvents != null && _slaveEvents.Count > 0)
            {
                slaveEvents     = new List<XmlNode>();
                for(int i = 0; i < _slaveEvents.Count; i++)
                {
                    // Each slave's events are saved into their own separate XmlDocument, then
                    // carried into the slave node below.
                    XmlDocument         eventDoc    = new XmlDocument();
                    EventsCollection    events      = _slaveEvents[i];
                    EventMngrAttrBase   eventSaver  = new EventMngrAttrBase();
                    XmlNode             xEvents     = eventSaver.SaveEventsArea(eventDoc, events);
                    slaveEvents.Add(xEvents);
                }

                int eventCount  = 0;
                if(_slaves != null)
                {
                    // Slaves are walked in the same order as in LoadApd, and eventCount advances
                    // only on slaves with an Events node; with A, B, C above, A gets entry 0 and C
                    // gets entry 1.
                    XmlNodeList slaveConfigs    = _slaves.SelectNodes("Configuration");
                    for(int i = 0; i < slaveConfigs.Count; i++)
                    {
                        XmlNode     xSlave      = slaveConfigs[i];
                        XmlNode     eventNode   = xSlave.SelectSingleNode("Events");
                        if(eventNode != null)
                        {
                            XmlNode     newEventSlaveNode   = slaveEvents[eventCount++];
                            // The old Events child is removed from the slave node in the loaded
                            // document, and the saved one is added through that node's own
                            // document.
                            xSlave.RemoveChild(eventNode);
                            XMLUtility.AppendNode(xSlave.OwnerDocument, xSlave, newEventSlaveNode);
                        }
                    }
                }
            }

            // Save the Slave Configuration
            OnLoading(new LoadingEventArgs(80, "Saving the application: Slaves"));
            // _slaves now carries the converted slave events.
            XMLUtility.AppendNode(workDocument, rootNode, _slaves);

            // Save the Web Area
            OnLoading(new LoadingEventArgs(84, "Saving the application: Web Area"));
            // Keys are rewritten in place on the loaded web nodes before they are copied; this
            // needs _netProfile, which _getNewKey reads.
            _remapTheWebKeys();
            XMLUtility.AppendNode(workDocument, rootNode, _web);

            // Save the Services
            OnLoading(new LoadingEventArgs(86, "Saving the application: Services"));
            XMLUtility.AppendNode(workDocument, rootNode, _services);

            // Now write the file down
            OnLoading(new LoadingEventArgs(95, "Creting the new file"));
            // File.CreateText creates or overwrites the file at the destination path.
            StreamWriter	output	= File.CreateText(filename);
            XmlTextWriter	tWrite	= new XmlTextWriter(output);
            // Only the root element is written; nothing calls WriteStartDocument, so the file has
            // no XML declaration.
            rootNode.WriteTo(tWrite);
            OnLoading(new LoadingEventArgs(100, ""));
            output.Close();
        }


		/// <summary>
		/// This function will remap the display keys
		/// </summary>
		private void    _remapDisplayKeys()
		{
			if(_display == null)
			{
			}
		}

		/// <summary>
		/// This function will remap the web keys
		/// </summary>
		private void	_remapTheWebKeys()
		{
			// Visits PAGE nodes at the top level and inside each FOLDER one level deep; pages in
			// deeper folders are not visited.
			if(_web == null)	return;
			XmlNodeList	pages	= _web.SelectNodes("PAGE");
			_remapKeysInWebPages(pages);
			XmlNodeList	folder	= _web.SelectNodes("FOLDER");
			if(folder != null)
			{
				foreach(XmlNode child in folder)
				{
					pages	= child.SelectNodes("PAGE");
					_remapKeysInWebPages(pages);
				}
			}
		}

		/// <summary>
		/// This function will remap the keys
		/// </summary>
		/// <param setName="pageList">The list of pages to modify.</param>
		private void	_remapKeysInWebPages(XmlNodeList pageList)
		{
            if (pageList == null) return;
            foreach (XmlNode page in pageList)
            {
                // The old-to-new key map is rebuilt for each page and used only for that page's
                // Code.
                Dictionary<string, string> dictKeys = new Dictionary<string, string>();
                XmlNodeList vars = page.SelectNodes("VARIABLE");
                foreach (XmlNode var in vars)
                {
                    string strOld = null;
                    // VARIABLE nodes without a GlobalKey are skipped and add nothing to the map.
                    XmlNode keyNode = var.SelectSingleNode("GlobalKey");
                    if (keyNode != null)
                        strOld = keyNode.InnerText;
                    else
                        continue;
                        
                    string strNew = _getNewKey(strOld);
                    keyNode.InnerText = strNew;
                    // A GlobalKey that occurs twice on one page maps to the same new key, so it is
                    // stored once.
                    dictKeys[strOld] = strNew;
                }
                XmlNode c = page.SelectSingleNode("Code");
                if (c != null && dictKeys.Count > 0)
                {
                    // The Code text is decoded before the replacements and encoded again after
                    // them; pages with no Code node or no keys are left untouched.
                    string str = WebUtility.DecodePage(c.InnerText);
                    foreach (string key in dictKeys.Keys)
                    {
                        // A key is replaced only where a quote, space or '>' follows it, so
                        // "P\NVS\NV1" followed by a quote does not match inside "P\NVS\NV12"
                        // followed by a quote. Only the first of these endings found for a key is
                        // used; if the key appears before a quote, its uses before a space or '>'
                        // stay unchanged.
                        string strOld = key + "\"";
                        string strNew = dictKeys[key] + "\"";
                        if(str.Contains(strOld) == true)
                        {
                            str = str.Replace(strOld, strNew);
                        }
                        else
                        {
                            strOld = key + " ";
                            strNew = dictKeys[key] + " ";
                            if (str.Contains(strOld) == true)
                            {
                                str = str.Replace(strOld, strNew);
                            }
                            else
                            {
                                strOld = key + ">";
                                strNew = dictKeys[key] + ">";
                                if (str.Contains(strOld) == true)
                                {
                                    str = str.Replace(strOld, strNew);
                                }
                            }
                        }
                    }
                    str = WebUtility.EncodePage(str);
                    c.InnerText = str;
                }
                
            }
		}

		/// <summary>
		/// Attempt to get the current type builder
		/// </summary>
		private void	getTypeBuilder()
		{
            try
            {
                // Any exception leaves _typeBuilder null instead of failing the constructor or
                // setter.
                _typeBuilder = TypeBuilderEx.GetInstance(_snvtFile);
            }
            catch
            {
                _typeBuilder = null;
            }
		}

        /// <summary>
        /// This function remaps the old point mappings to new point mappings
        /// </summary>
        /// <param setName="oldKey">Old point key</param>
        /// <returns>The new point key if an old point key was passed in or the old point is not an NVO
        /// thereby not existing the configured apdfile, if an old-style point key was not passed in
        /// the original key is returned.</returns>
        private string  _getNewKey(string oldKey)
        {
            string      strReturn   = oldKey;
            
            // Only keys starting with "P" are treated as old-style; all others are returned
            // unchanged.
            if (oldKey.StartsWith("P"))
            {
                strReturn       = "";
                // Example: "P\NVS\NV3\Field" splits into P, NVS, NV3 and Field; "NV3".Substring(2)
                // is "3", so n is 2 and the result is _netProfile.NVs[2].PointKey + ".Field".
                string[]    ss  = oldKey.Split('\\');
                string      s0  = ss[1];
                // The number is 1-based in the old key. Fewer than three segments or a non-numeric
                // suffix throws, and that exception leaves LoadApd or SaveApd.
                int         n   = Int32.Parse(ss[2].Substring(2)) - 1;
                // "NVS" selects the NVs list; any other second segment selects CPs.
                if (s0 == "NVS")
                    strReturn = _netProfile.NVs[n].PointKey;
                else
                    strReturn = _netProfile.CPs[n].PointKey;
                // Segments after the third are joined onto the new point key with ".".
                for (int i = 3; i < ss.Length; i++)
                {
                    strReturn += "." + ss[i];
                }
            }
            return strReturn;
        }

        /// <summary>
        /// This function will remap the event items into the new event items with valid point keys.
        /// </summary>
		private void    _remapEventsOnNetworkProfile()
		{
			string	iKey	= "";
			foreach(BaseEvent evBase in _events)
			{
				// EventMngrNodeBase builds the user events as UserLogicEvent, of which SystemEvent
				// is a subclass.
				if(evBase is UserLogicEvent && !(evBase is SystemEvent))
				{
					UserLogicEvent	e1	= (UserLogicEvent)evBase;
					iKey			= e1.EventKey;
					e1.EventKey = _getNewKey(e1.EventKey);
				}
			}
		}

        /// <summary>
        /// This function remaps trends on the configured apd file profile.
        /// </summary>
        private void    _remapTrendsOnNetworkProfile()
        {
            foreach (Trend tRow in _trends)
            {
                // The trend key and the linked keys of both start and stop conditions are
                // remapped; a condition with a null linked key would make _getNewKey throw.
                tRow.Key = _getNewKey(tRow.Key);
                if (tRow.StartCondition != null)
                {
                    tRow.StartCondition.LinkedItemKey = _getNewKey(tRow.StartCondition.LinkedItemKey);
                }
                if (tRow.StopCondition != null)
                {
                    tRow.StopCondition.LinkedItemKey = _getNewKey(tRow.StopCondition.LinkedItemKey);
                }
            }
        }

		/// <summary>
		/// This function will create the events.
		/// </summary>
		/// <param setName="device">The device.</param>
		/// <param setName="eventElement">The event element.</param>
		/// <returns>The event collection.</returns>
		private EventsCollection	GetTheEvents(Device device, XmlElement eventElement, out SystemEvent systemEvent)
		{
			EventsCollection	collection	= null;
            systemEvent     = null;
            EventMngrNodeBase   nodeBuilder;
			// A device with system event support gets a system event built from its event
			// settings, and the event builder receives it.
			if(device.SystemEventSupported)
			{
                systemEvent = _systemEventBuilder.BuildSystemEvent(device.EventSettings);
                nodeBuilder             = new EventMngrNodeBase(systemEvent);
			}
			else
                nodeBuilder     = new EventMngrNodeBase();
            // The collection is null only if Build returns null; LoadApd stores it as given.
            collection      = nodeBuilder.Build(eventElement);
			return collection;
		}


        #region OnLoading

        /// <summary>
        /// Delegate for Converter.OnLoading
        /// </summary>
        /// <param setName="e"></param>
        protected virtual void OnLoading(LoadingEventArgs e)
        {
            // Does nothing when there are no subscribers; it is virtual, so a subclass can
            // intercept progress.
            if (Loading != null)
            {
                Loading(this, e);
            }
        }
        #endregion

        #endregion
    }
}
