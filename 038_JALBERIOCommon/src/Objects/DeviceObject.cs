#region Using directives

using System;

#endregion

namespace JALBERIO.Common.Objects
{
	public enum eAttributeType
	{
		None,
		Standard,
		UnitDependent,
		Behavior,
		DeviceDependent,
        Gateway,

        // Members the callers use under these names.
        Attribute = 6,
        Configured = 7,
        Configuration = 8,
        NotAttribute = 10,
	}

	/// <summary>
	/// Hardware attribute kinds; None is used for attributes shown in the global GUI.
	/// </summary>
	public enum eHwAttributeType
	{
		None,
		AIChannel,
		AOChannel,
		DIChannel,
		DOChannel,
		AISetup,
		AOSetup,
	}

    //Action
    public enum eIntVarType
    {
        /// <summary>
        /// Values are explicit and not consecutive (3, 4, 5, 8); keep them when adding members.
        /// </summary>
        Int_Constant = 3,
        Int_Bit = 4,
        Int_Byte = 5,
        Int_Bitfield = 8,

        // Members the callers use under these names.
        Int32 = 9,
        Bit = 10,
        InternalTimer = 11,
    }

    //CA-addon
    public enum ePLCConnectionType
    {
        /// <summary>
        /// Is_Not_Connected is 0; the members after it count up to 3.
        /// </summary>
        Is_Not_Connected = 0,
        Is_External_Connected,
        Is_Macro_Connected,
        Is_Internal_Connected,

        // Members the callers use under these names.
        Empty = 4,
        DDB = 5,
        SNVT = 6,
        VarField2 = 7,
        Internal = 8,
    }
    public enum ePLCType
    {
        /// <summary>
        /// The values 0 to 3 are written out explicitly, so keep them stable.
        /// </summary>
        PLC_NONE = 0x0,
        PLC_Ladder = 0x1,
        PLC_IL = 0x2,
        PLC_FSM = 0x3,
    }

    public enum eOptimizedCode
    {
        Not_Optimized = 0,
        Optimized,
    }

    public enum eOutputValueType
    {
        Numeric_Value = 1,
        Internal_Variable,

        // Members the callers use under these names.
        NONE = 0,
    }

    public enum eLinkElementType
    {
        /// <summary>
        /// Expression tokens start at 1, so 0 is not a valid token.
        /// </summary>
        Unary_Operator = 1,
        Binary_Operator,
        Variable,
        Open_Parenthesis,
        Close_Parenthesis,

        // Members the callers use under these names.
        NONE = 0,
    }

    public enum eUserCodePosition
    {
        During_Output_Update = 0,
        Before_Test,
        After_Test,
    }

    public enum eCompileType
    {
        Simple = 0,
        DebugList,

        // Members the callers use under these names.
        BuildEntirely = 2,
    }

    public enum eChannelSetupType
    {
        Unknown,
        AnalogInput,
        AnalogOutput,
        DigitalInput,
        DigitalOutput,

        // Members the callers use under these names.
        AI = 5,
        AO = 6,
        DI = 7,
        DO = 8,
    }

    //CA-addon end

    //IOM - extra
    public enum eFwDBType
    {
        /// <summary>
        /// Implicit values 0 to 3; changing the order changes the numbers.
        /// </summary>
        CDB,
        DDB,
        SDB,
        ADB,

        // Members the callers use under these names.
        EepromOrBackup = 4,
        FromObject = 5,
        DI = 6,
        DO = 7,
        AI = 8,
        Output = 13,
        Attribute = 14,
    }

}
