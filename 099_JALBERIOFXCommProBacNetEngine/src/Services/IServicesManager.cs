using System;
using System.Collections.Generic;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    /// <summary>
    /// Defines the services that are exposed by the Service Manager
    /// </summary>
    public interface IServicesManager
    {
        /// <summary>
        /// Defines the event to be fired when an operation's progress is changed
        /// </summary>
        event EventHandler<ServiceEventArgs> ServiceCompletedEvent;

        /// <summary>
        /// Event to be fired when an explore profile is requested.
        /// </summary>
        event EventHandler<ExploreProfileArgs> ExploreProfileEvent;

        /// <summary>
        /// Event to be fired when a remove profile is requested.
        /// </summary>
        event EventHandler<ServiceEventArgs> RemoveProfileEvent;

        /// <summary>
        /// Allow the Download Application operation to download the application
        /// database
        /// </summary>
        bool EnableApplicationDatabaseDownload { set; get; }

        /// <summary>
        /// Allow the Download Application operation to check the application
        /// compatibility
        /// </summary>
        bool EnableApplicationCompatibilityCheck { set; get; }

        /// <summary>
        /// Explore the profile for a FX controller
        /// </summary>
        /// <param name="c">The FX controller instance</param>
        /// <param name="pCallBack">The progress event callback</param>
        /// <returns>false if the IApplicationFile member is null</returns>
        bool ExploreControllerProfile(IController c, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Explore the profile of a list of FX controllers
        /// </summary>
        /// <param name="cList">The list of FX controllers</param>
        /// <param name="pCallBack">The progress event callback</param>
        /// <returns>false if the IApplicationFile member is null</returns>
        bool ExploreControllerProfile(IList<IController> cList, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Synchronize the time of a FX controller with the system time
        /// </summary>
        /// <param name="controller">
        /// The instance of the controller to sincronize the time
        /// </param>
        /// <returns>false if communication fails</returns>
        bool TimeSynchronization(IController controller, bool UTC);

        /// <summary>
        /// Reinitialize an instance of a device
        /// </summary>
        /// <param name="controller">The instance of the controller to reinitialize</param>
        /// <param name="type">The type of reinitializacion to perform</param>
        /// <returns>false if communication fails</returns>
        bool ReinitializeDevice(IController controller, ReinitializeDeviceType type);

        /// <summary>
        /// Defines the application compatibility manager used to check the compatibility
        /// between the application and the controllers
        /// </summary>
        IAppCompatibilityManager AppCompatibilityManager { get; }

        /// <summary>
        /// Set the application compatibility manager to use
        /// </summary>
        /// <param name="manager">The instance of the application compatibility manager</param>
        void SetAppCompatibilityManager(IAppCompatibilityManager manager);

        /// <summary>
        /// Create an instance of an interface that defines a controller's compatibility state
        /// This interface pairs a controller with an IAppCompatibleState
        /// </summary>
        /// <param name="controller">the controller to associate</param>
        /// <returns>the instance of the controller compatibility state</returns>
        IControllerCompatibilityState CreateControllerCompatibilityState(IController controller);

        /// <summary>
        /// Create an interface that defines the controllers that share the same application file
        /// </summary>
        /// <param name="controllers">The list of controllers to associate with the application file</param>
        /// <param name="appFilePath">The path to an FX application file</param>
        /// <returns>The interface that defines a list of controllers and an application file</returns>
        IControllerDownloadList CreateControllerDownloadList(List<IController> controllers, string appFilePath);

        /// <summary>
        /// Check the application compatibility with a list of controllers
        /// and the application file
        /// </summary>
        /// <param name="controllers">The list of controllers to check the compatibility with</param>
        /// <param name="appFilePath">The path to the application file</param>
        void CheckApplicationCompatibility(List<IControllerCompatibilityState> controllers, string appFilePath);

        /// <summary>
        /// Check the application compatibility with a controller and the application file
        /// </summary>
        /// <param name="controller">The controller to check the compatibility with</param>
        /// <param name="appFilePath">The path to the application file</param>
        /// <returns>The result of checking the compatibility</returns>
        AppCompatibleState CheckApplicationCompatibility(IController controller, string appFilePath);

        /// <summary>
        /// Download an FX application to a list of controllers
        /// </summary>
        /// <param name="downloadList">The list of controllers and application files</param>
        /// <param name="pCallback">The callback to report the progress of the download operation</param>
        /// <returns>true if the download was successful</returns>
        bool DownloadApplication(List<IControllerDownloadList> downloadList, OperationServiceProgressCallBack pCallBack);
        

        /// <summary>
        /// Download an FX application to a list of controllers
        /// </summary>
        /// <param name="controller">The list of controllers to download the application to</param>
        /// <param name="appFilePath">The path to the application to download</param>
        /// <param name="pCallback">The callback to report the progress of the download operation</param>
        /// <returns>true if the download was successful</returns>
        bool DownloadApplication(List<IController> controllers, string appFilePath, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Download an FX application to a list of controllers
        /// </summary>
        /// <param name="controller">The controller to download the application to</param>
        /// <param name="appFilePath">The path to the application file to download</param> 
        /// <returns>true if the download was successful</returns>
        bool DownloadApplication(List<IController> controllers, string appFilePath);
        
        /// <summary>
        /// Upload an FX application from a controller
        /// </summary>
        /// <param name="controller">The controller to upload the application from</param>
        /// <param name="appFilePath">The path to the application file to upload</param>
        /// <param name="pCallback">The callback to report the progress of the download operation</param>
        /// <returns>true if the upload was successful</returns>
        bool UploadApplication(IController controller, string appFilePath, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Download a P2P table to the client Fx Controller
        /// </summary>
        /// <param name="streamTableP2P">A stream of bytes that define a P2P table</param>
        /// <param name="pCallBack">The callback to report the progress</param>
        /// <returns>
        /// true if the download was successful
        /// false otherwise
        /// </returns>
        bool P2PDownloadTable(byte[] streamTableP2P, OperationServiceProgressCallBack pCallBack);
        
        /// <summary>
        /// Download a P2P table to the client Fx Controller
        /// </summary>
        /// <param name="streamTableP2P">A stream of bytes that define a P2P table</param>
        /// <returns>
        /// true if the download was successful
        /// false otherwise
        /// </returns>
        bool P2PDownloadTable(byte[] streamTableP2P);
        
        /// <summary>
        /// Upload the table of a FX client controller
        /// </summary>
        /// <param name="uploadDiagnostics">True to upload diagnostics or not</param>
        /// <returns>true if the OK button is pressed of the form where the values of the table is being shown</returns>
        bool P2PUploadTable(bool uploadDiagnostics);

        /// <summary>
        /// Upload the table of a FX Controller
        /// uploadDiagnostics parameter indicates if i need to upload diagnostics
        /// </summary>
        bool P2PUploadTable(bool uploadDiagnostics, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Defines the P2P Manager
        /// </summary>
        IP2PManager P2PManager { get; }

        /// <summary>
        /// Retrieve the controller information of all supported objects in a FX controller
        /// </summary>
        /// <param name="controllers">The FX controller</param>
        /// <param name="pCallBack">The progress event callback</param>
        /// <returns>true if the operation goes well</returns>
        bool RetrieveControllerP2PInfo(IController controllers, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Retrieve the controller information of all supported objects in a FX controller
        /// </summary>
        /// <param name="controllerInfos">The P2P controller information</param>
        /// <param name="pCallBack">The progress event callback</param>
        /// <returns>true if the operation goes well</returns>
        bool RetrieveControllerP2PInfo(IP2PControllerInfo controllerInfos, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Frees the resources used for the P2P built in objects from the engine
        /// </summary>
        void P2PFreeResources();

        /// <summary>
        /// Download an FX firmware to a list of controllers
        /// </summary>
        /// <param name="controller">The list of controllers to download the application to</param>
        /// <param name="appFilePath">The path to the application to download</param>
        /// <param name="pCallback">The callback to report the progress of the download operation</param>
        /// <returns>true if the download was successful</returns>
        bool DownloadFirmware(List<IController> controllers, string appFilePath, OperationServiceProgressCallBack pCallBack);

        /// <summary>
        /// Read an object from the Fx Controller that is not part of the fx controller engine by default
        /// </summary>
        /// <param name="customItem"> The custom item to be read from the Fx Controller</param>
        bool ReadFxCustomItem(IFxCustomItem customItem);

        /// <summary>
        /// Method used to write back the current offline value to the object
        /// in the Fx Controller.
        /// The value stored in the offline engine is the new (to be written in the Fx) one
        /// </summary>
        /// <param name="customItem">The Fx Custom Item with the value to be written</param>
        /// <returns>true if the write operation was successful</returns>
           bool WriteFxCustomItem(IFxCustomItem customItem);
        
        /// <summary>
        /// Aborts the current service
        /// </summary>
        void AbortCurrentService();

        /// <summary>
        /// Aborts the enqueud services
        /// </summary>
        void AbortEnqueuedService();
    }

    /// <summary>
    /// Delegate definition to be defined by interested parties in 
    /// reporting the progress of operations associated with the 
    /// download and upload application operations of a controller
    /// </summary>
    public delegate void OperationServiceProgressCallBack(ServiceProgressEventArgs e);
}
