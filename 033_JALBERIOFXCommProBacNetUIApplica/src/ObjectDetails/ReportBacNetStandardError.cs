/*
 * Maps numeric service result codes to readable names. There is a block of standard BACnet error
 * names numbered 1 to 50, success at 0, three tool-specific codes from 51 to 53, and negative
 * codes for stack, transport and internal failures. Casting an integer result to this type and
 * calling ToString gives the member name, or the bare digits when no member has that value.
 */
namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails
{
   public enum ReportBacNetStandardError
   {
      /// <summary>
      /// Members after this one take the previous value plus one, so Timeout is 30 and
      /// Unknown_Property is 32.
      /// </summary>
      Authentication_Failed=1,
      Configuration_In_Progress,
      Device_Busy,
      Dynamic_Creation_Not_Supported,
      File_Access_Denied,
      Incompatible_Security_Levels,
      Inconsistent_Parameters,
      Inconsistent_Selection_Criterion,
      Invalid_Data_Type,
      Invalid_File_Access_Method,
      Invalid_File_Start_Position,
      Invalid_Operator_Name,
      Invalid_Parameter_Data_Type,
      Invalid_Time_Stamp,
      Key_Generation_Error,
      Missing_Required_Parameter,
      No_Objects_Of_Specified_Type,
      No_Space_For_Object,
      No_Space_To_Add_List_Element,
      No_Space_To_Write_Property,
      No_Vt_Sessions_Available,
      Property_Is_Not_A_List,
      Object_Deletion_Not_Permitted,
      Object_Identifier_Already_Exists,
      Operational_Problem,
      Password_Failure,
      Read_Access_Denied,
      Security_Not_Supported,
      Service_Request_Denied,
      Timeout,
      Unknown_Object,
      Unknown_Property,
      /// <summary>
      /// Set explicitly to 34, which leaves 33 without a name; counting resumes from here, so
      /// Unknown_Vt_Session is 35 and Property_is_not_an_array is 50.
      /// </summary>
      Unknown_Vt_Class=34,
      Unknown_Vt_Session,
      Unsupported_Object_Type,
      Value_Out_Of_Range,
      Vt_Session_Already_Closed,
      Vt_Session_Termination_Failure,
      Write_Access_Denied,
      Character_Set_Not_Supported,
      Invalid_Array_Index,
      Cov_Subscription_Failed,
      Not_Cov_Property,
      Optional_Functionality_Not_Supported,
      Invalid_Configuration_Data,
      Datatype_not_supported,
      Duplicate_name,
      Duplicate_object_id,
      Property_is_not_an_array,
      /// <summary>
      /// An explicit 0 placed after the run does not renumber anything before it, and
      /// ReadMultiple_Error picks up at 51, so no positive value is reused.
      /// </summary>
      Service_Successful=0,
      ReadMultiple_Error=51,
      Service_Polling_TimeOut=52,
      Jalberio_TimeOut=53,
      /// <summary>
      /// Jalberio_Unknow_Error and UnknownOS share the value -1000. ToString on that value returns
      /// only one of the two names, and which one is not defined.
      /// </summary>
      Jalberio_Unknow_Error = -1000,
      Jalberio_Error=-1001,
      /// <summary>
      /// Every negative code is explicit and the sequence has gaps such as -103 and -104; ToString
      /// on a value with no member returns its digits, for example "-103".
      /// </summary>
      NoFreeTimers=-100,
      CantCreateWindow=-101,
      FailedClassRegistration=-102,
      MACPNotInstalled=-105,
      UnknownPDUType=-106,
      InvalidPDUType=-107,
      InvalidRequestThisState=-108,
      NoFreeSpaceAvailable=-109,
      NoFreeInvokeIDs=-110,
      ADPU_Timeout=-111,
      InvalidDestinationAddr=-114,
      InvalidResponse=-115,
      AbortReceived=-116,
      RejectReceived=-117,
      ErrorReceived=-118,
      NoMoreSegments=-119,
      CannotSendSegmentedCACK=-120,
      TransmitPacketTooLarge=-121,
      NoPacketsAvailable=-122,
      InvalidRequestHandle=-123,
      NoFreeCacheSlots=-124,
      InvalidTag=-125,
      InvalidPassword=-126,
      BIPInitFailed=-127,
      BIPCantLocateSubnetMask=-128,
      MSTPInitFailed=-130,
      TooManyPeers=-131,
      PeerAlreadyKnown=-132,
      MACorRouterAddressTooLong=-133,
      NotImplemented=-134,
      PTPInitFailed=-135,
      InvalidRequest=-136,
      NoListProvided=-137,
      InvalidAccessType=-138,
      BIPIPorMaskNotInitialized=-139,
      UnknownMultiServer=-140,
      NoNALSpacketinResult=-204,
      NoAPDUinResult=-205,
      BufferSizeExceeded=-206,
      InhibitTX=-998,
      UnknownOS=-1000
   }
}
