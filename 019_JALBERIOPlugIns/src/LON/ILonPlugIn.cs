/*
 * Status codes, download outcomes and the contract for a plug-in that attaches to a LON device by
 * Neuron ID.
 */
using System;

namespace JALBERIO.PlugIns.LON
{
    public enum LonPlugInOperationStatus
    {
        DOWNLOAD_START, DOWNLOAD_FAILED, DOWNLOAD_COMPLETED, DOWNLOAD_ABORTED, 
        DOWNLOAD_PROGRESS , PROFILE_CHANGING,PROFILE_CORRUPTED, PROFILE_CHANGED, DEVICE_ABSENT,
        // Members the callers use under these names.
        
        
        
        INTERNAL_OPERATION_PROGRESS_UPDATE = 9, APP_INFO_UPDATED, DEVICE_INIT_BEGIN, DEVICE_INIT_END, DEVICE_INIT_ABORT,
        /// <summary>
        /// DOWNLOAD_START through DEVICE_ABSENT take 0 to 8, so the explicit 9 continues the run
        /// and the members after it count on from 10.
        /// </summary>
        DEVICE_EXPLORE_BEGIN, DEVICE_EXPLORE_END, DEVICE_EXPLORE_ABORT, Skipped, Mismatch, DateTimeNotSet
    
    }
    /// <summary>
    /// Failures are negative (-1 to -4); COMPLETED is 0, and SKIPPED, NOT_EXECUTED and STARTED
    /// follow as 1, 2 and 3.
    /// </summary>
    public enum DownloadResult { ABORTED =-1 , FAILED=-2, COMPLETED = 0, SKIPPED, NOT_EXECUTED, STARTED,
        // Members the callers use under these names.
        
        FAILED_NO_DEVICE_FOUND = -3, FAILED_OPERATION_ALREADY_RUNNING = -4 }
    public interface ILonPlugIn : IPlugIn
    {
        bool attachToNID(string neuronID);
        DownloadResult downloadApplication(string applicationFileName);
        DownloadResult downloadGWFirmware(string gwFirmwareFileName);
        string neuronID { get; }
        bool
        operationRunning { get; }
        event EventHandler lonPlugInEvent;
        event EventHandler progress;
        int MeasurementSystemIndex { set; get; }
        /// <summary>
        /// Hides IPlugIn.plugInType with the LON descriptor type, so implementers must supply both.
        /// </summary>
        new ILonPlugInInfo plugInType { get; }
    }
}
