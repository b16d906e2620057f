using System;

namespace JALBERIO.FXCommProN2.Client
{
    public enum ProcedureResult : int
    {
        Success,
        Unsuccess
    }

    public enum ProcedureStatus : int
    {
        Completed,
        Cancelled
    }

    public enum AppDownloadCheckFailure : int
    {
        FamilyID_Devices_Mismatch,
        CustomerID_Devices_Mismatch,
        /// <summary>
        /// The file's own comment here refers to the App File loaded before the check.
        /// </summary>
        FamilyID_ByteStream_Mismatch, //Mismatch with the preloaded App File
        CustomerID_ByteStream_Mismatch, //Mismatch with the preloaded App File
        ApplicationError,
        IOFailure, //Failure when reaading APD File
        APD_Version_Too_Old,
        NoDeviceSelected,
    }

    public enum Action
    {
        DisablePassthru
    }
}
