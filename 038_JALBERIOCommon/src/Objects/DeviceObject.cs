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
        Gateway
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
		AOSetup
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
        Is_Internal_Connected
    }
    public enum ePLCType
    {
        /// <summary>
        /// The values 0 to 3 are written out explicitly, so keep them stable.
        /// </summary>
        PLC_NONE = 0x0,
        PLC_Ladder = 0x1,
        PLC_IL = 0x2,
        PLC_FSM = 0x3
    }

    public enum eOptimizedCode
    {
        Not_Optimized = 0,
        Optimized
    }

    public enum eOutputValueType
    {
        Numeric_Value = 1,
        Internal_Variable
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
        Close_Parenthesis
    }

    public enum eUserCodePosition
    {
        During_Output_Update = 0,
        Before_Test,
        After_Test
    }

    public enum eCompileType
    {
        Simple = 0,
        DebugList
    }

    public enum eChannelSetupType
    {
        Unknown,
        AnalogInput,
        AnalogOutput,
        DigitalInput,
        DigitalOutput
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
        ADB
    }

}
