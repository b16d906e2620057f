using System;
using System.Collections.Generic;
using System.IO;
using System.Data.OleDb;
using System.Linq;
using System.Windows;
using JALBERIO.CommPro.Device.Motorola;

namespace JALBERIO.CommPro.Compatibility
{
    /// <summary>
    /// Defines the status values returned from the compatibility manager to the caller,
    /// after testing the compatibility between an application and a device.
    /// </summary>
    public enum AppCompatibleState
    {
        /// <summary>
        /// Indeterminate 
        /// </summary>
        Unknown,

        /// <summary>
        /// The application is compatible with the device firmware.
        /// </summary>
        Compatible,

        /// <summary>
        /// The application is not compatible with the device firmware.
        /// </summary>
        FirmwareNotCompatible,

        /// <summary>
        /// The application is for a device that is different than the one connected.
        /// </summary>
        DeviceMismatch,

        /// <summary>
        /// The customer for which the application was created on is different than the one set for the device.
        /// </summary>
        CustomerMismatch,

        /// <summary>
        /// The application compatibility info is invalid.
        /// </summary>
        ApplicationError,

        /// <summary>
        /// The device compatibility info is invalid.
        /// </summary>
        DeviceError,
    }

    /// <summary>
    /// Defines a set of methods and properties that support the configuration of the compatibility manager component
    /// </summary>
    public interface IAppCompatibilityManager
    {
        /// <summary>
        /// Gets a value that indicates if the database has been opened
        /// </summary>
        bool IsDatabaseOpen
        {
            get;
        }

        /// <summary>
        /// Gets or sets the full path of the compatibility database.
        /// </summary>
        string DatabasePath
        {
            get;
            set;
        }

        /// <summary>
        /// Opens the database with the fully qualified path provided using the 
        /// OLE DB provider.
        /// </summary>
        /// <param name="filePath">Complete file path.</param>
        void OpenDatabase(string filePath);

        /// <summary>
        /// Opens the database whose path is already assigned, using the OLE DB provider.
        /// </summary>
        void OpenDatabase();

        /// <summary>
        /// Creates an application parameters object using the information contained 
        /// in the specified file.
        /// </summary>
        /// <param name="appFilePath">Path of the xml file contained within the jalberio file.</param>
        /// <returns>An object that implements IAppCompatibilityParams interface.</returns>
        IAppCompatibilityParams CreateAppParams(string appFilePath);

        /// <summary>
        /// Creates an empty application parameters object.
        /// </summary>
        /// <returns>An object that implements IAppCompatibilityParams interface.</returns>
        IAppCompatibilityParams CreateAppParams();

        /// <summary>
        /// Creates an empty device parameters object.
        /// </summary>
        /// <returns>An object that implements IDeviceCompatibilityParams interface.</returns>
        IDeviceCompatibilityParams CreateDeviceParams();

        /// <summary>
        /// Tests the compatibility between an application contained within the specified file and 
        /// the device whose information is sent as the input parameter.
        /// </summary>
        /// <param name="appFilePath">Path of the xml file contained within the jalberio file.</param>
        /// <param name="devParams">Device parameters object with the set values.</param>
        /// <returns>An application compatibility state.</returns>
        AppCompatibleState CheckApplicationCompatibility(string appFilePath, 
                                                        IDeviceCompatibilityParams devParams);

        /// <summary>
        /// Tests the compatibility between the application and the device whose information is
        /// sent in the parameters. The contents of both objects must be set correctly.
        /// </summary>
        /// <param name="appParams">Application parameters object with the set values.</param>
        /// <param name="devParams">Device parameters object with the set values.</param>
        /// <returns>An application compatibility state.</returns>
        AppCompatibleState CheckApplicationCompatibility(IAppCompatibilityParams appParams,
                                                        IDeviceCompatibilityParams devParams);

        /// <summary>
        /// Gets the list of firmware revisions the application is compatible with, for the given family
        /// identifier and firmware version.
        /// </summary>
        /// <param name="familyID">Family identifier with which the application was created.</param>
        /// <param name="fwVersion">Firmware version the application was created with.</param>
        /// <returns>List of compatible firmware revisions as System.String.</returns>
        List<String> GetAppFirmwareRevisions(UInt16 familyID, string fwVersion);
    }


    /// <summary>
    /// Provides the parameters which make up the compatibility criteria for the application.
    /// </summary>
    public interface IAppCompatibilityParams : ICompatibilityParams
    {
        /// <summary>
        /// Gets or sets the firmware version the application was created for.
        /// </summary>
        string  FwVersion
        {
            get; 
            set; 
        }
    }

    /// <summary>
    /// Provides the set of parameters which make up the compatibility criteria for the device.
    /// </summary>
    public interface IDeviceCompatibilityParams : ICompatibilityParams
    {
        /// <summary>
        /// Gets or sets the current device firmware revision.
        /// </summary>
        string FwRevision
        {
            get;    
            set; 
        }
    }

    /// <summary>
    /// Defines the basic set of properities required for a compatibility state.
    /// </summary>
    public interface ICompatibilityParams
    {
	    /// <summary>
	    /// Gets or sets family identifier the compatibility criteria applies to.
	    /// </summary>
        UInt16 FamilyID
        {
		    get; 
            set; 
        }

	    /// <summary>
	    /// Gets or sets the customer identifier the compatibility criteria applies to.
	    /// </summary>
        UInt16 CustomerID
        {
		    get;
            set; 
       }
   }
}
