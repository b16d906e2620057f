''' <summary>
''' Firmware IDs of the sensor signals the simulator cannot convert (HwIoConverter has no converter for
''' them; its converters use the IDs 1 to 11).
''' </summary>
Public Enum eSignalFwId
    eConditioner_Outside_Temperature = 12
    eAnalog_Out_Control_Loop_Setpoint = 13
    eConditioner_Rh = 14
End Enum
