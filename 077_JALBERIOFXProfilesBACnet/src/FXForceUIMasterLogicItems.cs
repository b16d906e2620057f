namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Positions, in the FX objects' input and output lists, of the items BACnet objects map to.
    /// </summary>
    internal enum FXForceUIMasterLogicItems
    {
        ANALOG_INPUT_CMD = FXAIObjectInfo.EFFECTIVE_VALUE_OUT_INDX,
        ANALOG_OUTPUT_CMD = FXAOObjectInfo.EFFECTIVE_VALUE_OUT_INDX,
        DIGITAL_INPUT_CMD = FXBIObjectInfo.EFFECTIVE_LOGIC_OUT_INDX,
        TIME_COMMAND = FXDTObjectInfo.DAYLIGHT_SAVING_OUT_INDX,
        ALTERNATE_EVENT_STATE = FXDTObjectInfo.UTC_DIFFERENCE_OUT_INDX,
        DATE = FXSchedulersObjectInfo.EXCEPTION_DATE_OUT_INDX,
    }
}
