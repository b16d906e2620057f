/*
 * Gives names to the int codes the driver's services return, so a result can be cast to
 * BacNetStandardError and compared. Positive values 1 to 50 are BACnet error codes. The values 0,
 * 51 to 53 and -1000 to -1002 are the driver's own results. The remaining negative values are
 * lower-level stack errors, grouped in blocks with gaps between them.
 */
using System.Collections.Generic;

namespace JALBERIO.FxCommProBACnet.Driver
{
    /// <summary>
    /// List of BACnet standard error return by services response
    /// </summary>
    public enum BacNetStandardError
    {
        //BACnet Return error 
        Authentication_Failed = 1,
        Configuration_In_Progress  = 2,
        Device_Busy  = 3,
        Dynamic_Creation_Not_Supported  = 4,
        File_Access_Denied  = 5,
        Incompatible_Security_Levels  = 6,
        Inconsistent_Parameters  = 7,
        Inconsistent_Selection_Criterion  = 8,
        Invalid_Data_Type  = 9,
        Invalid_File_Access_Method  = 10,
        Invalid_File_Start_Position  = 11,
        Invalid_Operator_Name  = 12,
        Invalid_Parameter_Data_Type  = 13,
        Invalid_Time_Stamp  = 14,
        Key_Generation_Error  = 15,
        Missing_Required_Parameter  = 16,
        No_Objects_Of_Specified_Type  = 17,
        No_Space_For_Object  = 18,
        No_Space_To_Add_List_Element  = 19,
        No_Space_To_Write_Property  = 20,
        No_Vt_Sessions_Available  = 21,
        Property_Is_Not_A_List  = 22,
        Object_Deletion_Not_Permitted  = 23,
        Object_Identifier_Already_Exists  = 24,
        Operational_Problem  = 25,
        Password_Failure  = 26,
        Read_Access_Denied  = 27,
        Security_Not_Supported  = 28,
        Service_Request_Denied  = 29,
        Timeout  = 30,
        Unknown_Object  = 31,
        Unknown_Property  = 32,
        /// <summary>
        /// No member has the value 33, so casting 33 yields an unnamed value whose ToString is
        /// "33".
        /// </summary>
        Unknown_Vt_Class  = 34, 
        Unknown_Vt_Session  = 35,
        Unsupported_Object_Type  = 36,
        Value_Out_Of_Range  = 37,
        Vt_Session_Already_Closed  = 38,
        Vt_Session_Termination_Failure  = 39,
        Write_Access_Denied  = 40,
        Character_Set_Not_Supported  = 41,
        Invalid_Array_Index  = 42,
        Cov_Subscription_Failed  = 43,
        Not_Cov_Property = 44,
        Optional_Functionality_Not_Supported = 45,
        Invalid_Configuration_Data = 46,
        Datatype_not_supported = 47,
        Duplicate_name = 48,
        Duplicate_object_id = 49,
        Property_is_not_an_array = 50,

        //DLL return error code
        Service_Successful = 0,
        /// <summary>
        /// These follow the BACnet codes at 51 to 53, so they cannot collide with the 1 to 50
        /// range.
        /// </summary>
        ReadMultiple_Error = 51,
        Service_Polling_TimeOut  = 52,
        Jalberio_TimeOut = 53,
        /// <summary>
        /// Shares -1000 with UnknownOS, so the two are equal and ToString of -1000 may give either
        /// name.
        /// </summary>
        Jalberio_Unknow_Error = -1000,
        Jalberio_Error = -1001,
        Jalberio_Aborted = -1002,

        //BACnet return error 
        NoFreeTimers = -100,
        /// <summary>
        /// Codes -103 and -104 are unassigned, as are -112, -113 and -129 below.
        /// </summary>
        CantCreateWindow = -101,
        FailedClassRegistration = -102,
        MACPNotInstalled = -105,
        UnknownPDUType = -106,
        InvalidPDUType = -107,
        InvalidRequestThisState = -108,
        NoFreeSpaceAvailable = -109,
        NoFreeInvokeIDs = -110,
        ADPU_Timeout = -111,
        InvalidDestinationAddr = -114,
        InvalidResponse = -115,
        AbortReceived = -116,
        RejectReceived = -117,
        ErrorReceived = -118,
        NoMoreSegments  = -119,
        CannotSendSegmentedCACK = -120,
        TransmitPacketTooLarge  = -121,
        NoPacketsAvailable = -122,
        InvalidRequestHandle = -123,
        NoFreeCacheSlots = -124,
        InvalidTag = -125,
        InvalidPassword = -126,
        BIPInitFailed = -127,
        BIPCantLocateSubnetMask = -128,
        
        /// <summary>
        /// Codes -130 to -134 follow the IP block, after the unassigned -129.
        /// </summary>
        MSTPInitFailed = -130,
        TooManyPeers = -131,
        PeerAlreadyKnown = -132,
        MACorRouterAddressTooLong = -133,
        NotImplemented = -134,

        PTPInitFailed = -135,
        InvalidRequest = -136,
        NoListProvided = -137,
        InvalidAccessType = -138,
        BIPIPorMaskNotInitialized = -139,
        UnknownMultiServer = -140,

        /// <summary>
        /// This block starts at -204; -200 to -203 have no member.
        /// </summary>
        NoNALSpacketinResult = -204,
        NoAPDUinResult = -205,
        BufferSizeExceeded = -206,
        InhibitTX = -998,
        /// <summary>
        /// Equals Jalberio_Unknow_Error at -1000, so a switch with a case for each of the two would
        /// not compile because the labels would duplicate.
        /// </summary>
        UnknownOS  = -1000,

        /// <summary>
        /// Preset in a request before the read, so an entry the reply leaves untouched counts as failed.
        /// </summary>
        SOFTWARE_RESET_FAILURE = -1003,
    }
}
