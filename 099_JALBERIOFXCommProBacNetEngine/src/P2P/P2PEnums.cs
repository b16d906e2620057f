/*
 * Enumerations for P2P binding diagnostics and configuration: the binding state and sub-state, the
 * error type, a general error class and code, and separate code lists for abort, reject,
 * wrong-answer and internal errors, whose names match members of eErrorType, plus the push or pull
 * direction.
 */
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    /// <summary>
    /// Values run from 0 to 4 in declaration order, so inserting a member renumbers every member
    /// after it.
    /// </summary>
    public enum eABORT_Code
    {
        OTHER,
        BUFFER_OVERFLOW,
        INVALID_APDU_IN_THIS_STATE,
        PREEMPTED_BY_HIGHER_PRIORITY_TASK,
        SEGMENTATION_NOT_SUPPORTED
    }
    public enum eCurrentState
    {
        P2P_CONFIG,
        P2P_PUSH,
        P2P_PULL_COV,
        P2P_PULL_RPM,
        P2P_PULL_RP,
        P2P_OFFLINE
    }

    public enum eCurrentSubState
    {
        P2P_SUB_IDLE,
	    P2P_SUB_WAIT_RESPONSE,
        P2P_SUB_WAIT_STATUS,
        P2P_SUB_WAIT_VALUE,
        P2P_SUB_STATUS_RECEIVED
    }

    public enum eErrorClass
    {
        DEVICE,
        OBJECT,
        PROPERTY,
        RESOURCES,
        SECURITY,
        SERVICES,
        VT
    }

    /// <summary>
    /// Names are mostly alphabetical and explicit values fix the numbers. An unnumbered member
    /// takes the previous value plus one, so FILE_ACCESS_DENIED is 5 after
    /// DYNAMIC_CREATION_NOT_SUPPORTED=4, and NO_VT_SESSIONS_AVAILABLE reaches 21. No two members
    /// share a value and 33 is unused, so moving or adding a member can shift later values.
    /// </summary>
    public enum eErrorCode
    {
        OTHER,
        AUTHENTICATION_FAILED,
        CHARACTER_SET_NOT_SUPPORTED=41,
        CONFIGURATION_IN_PROGRESS=2,
        DATATYPE_NOT_SUPPORTED=47,
        DEVICE_BUSY=3,
        DUPLICATE_NAME=48,
        DUPLICATE_OBJECT_ID=49,
        DYNAMIC_CREATION_NOT_SUPPORTED=4,
        FILE_ACCESS_DENIED,
        INCOMPATIBLE_SECURITY_LEVELS,
        INCONSISTENT_PARAMETERS,
        INCONSISTENT_SELECTION_CRITERION,
        INVALID_ARRAY_INDEX=42,
        INVALID_CONFIGURATION_DATA=46,
        INVALID_DATATYPE=9,
        INVALID_FILE_ACCESS_METHOD,
        INVALID_FILE_START_POSITION,
        INVALID_OPERATOR_NAME,
        INVALID_PARAMETER_DATATYPE,
        INVALID_TIME_STAMP,
        KEY_GENERATION_ERROR,
        MISSING_REQUIRED_PARAMETER,
        NO_OBJECTS_OF_SPECIFIED_TYPE,
        NO_SPACE_FOR_OBJECT,
        NO_SPACE_TO_ADD_LIST_ELEMENT,
        NO_SPACE_TO_WRITE_PROPERTY,
        NO_VT_SESSIONS_AVAILABLE,
        OBJECT_DELETION_NOT_PERMITTED = 23,
		OBJECT_IDENTIFIER_ALREADY_EXISTS,
		OPERATIONAL_PROBLEM,
		OPTIONAL_FUNCTIONALITY_NOT_SUPPORTED=45,
		PASSWORD_FAILURE=26,
		PROPERTY_IS_NOT_A_LIST = 22,
		PROPERTY_IS_NOT_AN_ARRAY=50,
		READ_ACCESS_DENIED=27,
		SECURITY_NOT_SUPPORTED,
		SERVICE_REQUEST_DENIED,
		TIMEOUT,
		UNKNOWN_OBJECT,
		UNKNOWN_PROPERTY,
		UNKNOWN_VT_CLASS = 34,
		UNKNOWN_VT_SESSION,
		UNSUPPORTED_OBJECT_TYPE,
		VALUE_OUT_OF_RANGE,
		VT_SESSION_ALREADY_CLOSED,
		VT_SESSION_TERMINATION_FAILURE,
		WRITE_ACCESS_DENIED,
        COV_SUBSCRIPTION_FAILED =43,
        NOT_COV_PROPERTY
    }

    public enum eErrorType
    {
        /// <summary>
        /// Listed first, so it is 0 and the default value of an eErrorType field.
        /// </summary>
        NO_ERROR,
        ERROR,
        REJECT,
        ABORT,
        NO_ANSWER,
        WRONG_ANSWER_RECEIVED,
        INTERNAL_ERROR
    }

    public enum eINTERNAL_ERROR_Code
    {
        UNKNOWN_OBJECT,
        UNKNOWN_PROPERTY,
        WRITE_ACCESS_DENIED,
        BAC_OPERATIONAL_PROBLEM
    }

    

    public enum eP2PDirection
    {
        /// <summary>
        /// Pull is 0, so it is the default for an unset eP2PDirection.
        /// </summary>
        Pull,
        Push,
    }

    public enum eREJECT_Code
    {
        OTHER,
		BUFFER_OVERFLOW,
		INCONSISTENT_PARAMETERS,
		INVALID_PARAMETER_DATA_TYPE,
		INVALID_TAG,
		MISSING_REQUIRED_PARAMETER,
		PARAMETER_OUT_OF_RANGE,
		TOO_MANY_ARGUMENTS,
		UNDEFINED_ENUMERATION,
		UNRECOGNIZED_SERVICE
    }

    public enum eWRONG_ANSWER_RECEIVED_Code
    {
        INVALID_DATA_TYPE,
        VALUE_OUT_OF_RANGE,
        UNDEFINED_ENUMERATION,
        INVALID_CONFIGURATION_DATA
    }

}
