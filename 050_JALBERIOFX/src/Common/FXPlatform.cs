/*
 * Serves as a process-wide entry point to the device catalogue. It lists the device templates and
 * devices found as subfolders of the database's devices folder, supplies the supported IOM models
 * and the external device repository, and maps device names to device types by prefix. One
 * instance is kept in a static field, created lazily by GetInstance or CreateInstance and dropped
 * by FreeInstance. Constructing it also fills the static connection field that both loaders read.
 * No list property caches anything, so each read goes back to the factory or rescans the disk.
 */
using System.Collections.Generic;
using JALBERIO.Common;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Devices;
using System.IO;
using JALBERIO.Common.Devices.IOMs;

namespace JALBERIO.FX.Common
{
    public class FXPlatform
    {
        /// <summary>
        /// Sets the static m_db on every construction, so after FreeInstance a new GetInstance
        /// fetches it again from DBConnections.
        /// </summary>
        private FXPlatform()
        {
            m_db = DBConnections.GetInstance();
        }

        private static FXPlatform _theInstance;

        private const string FX05_NAME_PREFIX = "FX05";
        private const string FX10_NAME_PREFIX = "FX10";
        private const string FX15_NAME_PREFIX = "FX15";

        private const string FX06_NAME_PREFIX = "FX06";
        private const string FX07_NAME_PREFIX = "FX07";
        private const string FX14_NAME_PREFIX = "FX14";
        private const string FXVMA_NAME_PREFIX = "FXVMA";
        private const string FXZAN_NAME_PREFIX = "FXZAN";

        private const string FX16_NAME_PREFIX = "FX16";
        private const string MD_NAME_PREFIX = "MD";

        private static DBConnections m_db;

        /// <summary>
        /// Get or create a platform instance.
        /// </summary>
        public static FXPlatform GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new FXPlatform();
            }
            return _theInstance;
        }

        /// <summary>
        /// Creates an instance of the platform.
        /// </summary>
        public static FXPlatform CreateInstance()
        {
            // Behaves exactly like GetInstance: an existing instance is returned rather than
            // replaced.
            if (_theInstance == null)
            {
                _theInstance = new FXPlatform();
            }
            return _theInstance;
        }


        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceTemplate> SupportedFXDeviceTemplates
        {
            get
            {
                // Each read rescans the devices folder and wraps a fresh list, so results can
                // differ between reads if the folder changes.
                List<IDeviceTemplate> devices = LoadDeviceTemplates();
                return new ReadOnlyList<IDeviceTemplate>(devices);
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMModel> SupportedIOM
        {
            get
            {
                // The IOM list comes from a repository requested from the factory on each read.
                IIOMRepository iomRepo = FactoryRepository.GetFactory<IDeviceFactory>().CreateIOMRepository();

                return iomRepo.SupportedIOMs;
            }
        }


        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDevice> SupportedFXDevices
        {
            get
            {
                // Holds one entry per template and supported firmware version; see LoadDevices.
                List<IDevice> devices = LoadDevices();
                return new ReadOnlyList<IDevice>(devices);

            }
        }

        public IExternalDeviceRepository ExternalDeviceRepository
        {
            get
            {
                IDeviceFactory factory = FactoryRepository.GetFactory<IDeviceFactory>();
                // Nothing is cached here; every read asks the factory again.
                return factory.CreateExternalDeviceRepository();
            }
        }

        /// <summary>
        /// Tests prefixes in a fixed order with case-sensitive StartsWith. "FX16" or "MD" map to
        /// FX14; "FX06", "FX14", "FX07", "FXVMA" or "FXZAN" map to FX06; "FX05", "FX10" or "FX15"
        /// map to FX15; any other name keeps the FX16 default. For example, "FX10-24" returns FX15
        /// and "ABC" returns FX16, while a null name throws NullReferenceException.
        /// </summary>
        public static eDeviceType RetriveDeviceType(string sName)
        {
            eDeviceType eRet = eDeviceType.FX16;

            if (sName.StartsWith(FX16_NAME_PREFIX) || sName.StartsWith(MD_NAME_PREFIX))
            {
                eRet = eDeviceType.FX14;
            }
            else
            {
                if (sName.StartsWith(FX06_NAME_PREFIX) ||
                   sName.StartsWith(FX14_NAME_PREFIX) ||
                   sName.StartsWith(FX07_NAME_PREFIX) ||
                   sName.StartsWith(FXVMA_NAME_PREFIX) ||
                   sName.StartsWith(FXZAN_NAME_PREFIX))
                {
                    eRet = eDeviceType.FX06;
                }
                else
                {
                    if (sName.StartsWith(FX05_NAME_PREFIX) ||
                       sName.StartsWith(FX10_NAME_PREFIX) ||
                       sName.StartsWith(FX15_NAME_PREFIX))
                    {
                        eRet = eDeviceType.FX15;
                    }
                }
            }
            return eRet;
        }


        public static void FreeInstance()
        {
            // Only clears the reference; the static m_db keeps its value until a new instance is
            // constructed.
            _theInstance = null;
        }  
   
        /// <summary>
        /// Load device templates contained in Db subdirectory.
        /// </summary>
        private List<IDeviceTemplate> LoadDeviceTemplates()
        {
            List<IDeviceTemplate> deviceList = new List<IDeviceTemplate>();


            // Search Device databases and load the template.
            string sPath = m_db.DevicesPath;
            // Only immediate subfolders are examined, and a missing devices folder makes
            // Directory.GetDirectories throw.
            string[] subdirs = Directory.GetDirectories(sPath);
            IDeviceFactory factory = FactoryRepository.GetFactory<IDeviceFactory>();
            foreach (string sDir in subdirs)
            {
                DirectoryInfo dir = new DirectoryInfo(sDir);
                // Check the content first
                string[] files = Directory.GetFiles(sDir, "*.xml");
                // A folder counts as a device template only if it has at least one .xml file
                // directly inside, since GetFiles searches the top level only. The folder's name
                // becomes the template name.
                if (files.Length > 0 && files[0].StartsWith(sDir)) // the file must be on root of the device template directory
                {
                    deviceList.Add(factory.CreateDeviceTemplate(dir.Name));
                }
            }
            // order the devices by name.
            deviceList.Sort();

            // The list was sorted with the templates' default comparer, so the order is whatever
            // that template type's comparison defines.
            return deviceList;
        }

        /// <summary>
        /// Load devices contained in Db subdirectory.
        /// </summary>
        private List<IDevice> LoadDevices()
        {
            List<IDevice> deviceList = new List<IDevice>();


            // Search Device databases and load the devices with all their firmware versions
            string sPath = m_db.DevicesPath;
            string[] subdirs = Directory.GetDirectories(sPath);
            IDeviceFactory factory = FactoryRepository.GetFactory<IDeviceFactory>();
            foreach (string sDir in subdirs)
            {
                DirectoryInfo dir = new DirectoryInfo(sDir);
                // Check the content first
                string[] files = Directory.GetFiles(sDir, "*.xml");
                if (files.Length > 0 && files[0].StartsWith(sDir)) // the file must be on root of the devices directory. This means that the exported index is the correct device template directory 
                {
                    IDeviceTemplate template = factory.CreateDeviceTemplate(dir.Name);
                    string devName = dir.Name;
                    // Expands each template into one device per supported firmware version; for
                    // example, a template with two firmware codes adds two devices. Unlike the
                    // templates, this list is left unsorted.
                    foreach (IFwVersion v in template.SupportedFWVersions)
                    {
                        string sFw = v.Code;
                        deviceList.Add(factory.CreateDevice(devName, sFw));

                    }
                }
            }

            return deviceList;
        }
    }
}
