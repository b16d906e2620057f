using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Types
{
    public enum eN2Type // means N2 region, name need to avoid confused with ObjType
    {
        /// <summary>
        /// Undefined is 0; Region_1 to Region_7 follow as 1 to 7.
        /// </summary>
        Undefined = 0,

        // frequently used
        [EnumAttribute("AI")] Region_1,   // dv object region Analog_Input        ( ExpressRef == "AI" )
        /// <summary>
        /// EnumAttribute gives each region its short display name.
        /// </summary>
        [EnumAttribute("BI")] Region_2,   // dv object region Binary_Input         ( ExpressRef == "BI" )
        [EnumAttribute("AO")] Region_3,   // dv object region Analog_Output        ( ExpressRef == "AO" )
        [EnumAttribute("BO")] Region_4,   // dv object region Binary_Output        ( ExpressRef == "BO" )
        /// <summary>
        /// Values continue implicitly: Region_5 is 5.
        /// </summary>
        [EnumAttribute("ADF")] Region_5,   // dv object region Analog_Floating
        [EnumAttribute("ADI")] Region_6,   // dv object region Analog_Integer
        /// <summary>
        /// Region_7 is 7.
        /// </summary>
        [EnumAttribute("BD")] Region_7,   // dv object region Binary_Value       ( ExpressRef == "BD" )

        //IOM
        [EnumAttribute("Custom Point")]
        Record=100,

        // Members the callers use under these names.
        AI = Region_1,
        AO = Region_2,
        BI = Region_3,
        BO = Region_4,
        AV = Region_5,
        BV = Region_6,
        MV = Region_7,
        CUSTOM = Record,
        FLOAT = Region_1,
        SIGNED_INT = Region_3,
        INCR = Region_5,
        TIME = Region_6,
        UNSIGNED_INT = Region_2,
        DATE = Region_4,
        ENUM = Region_7,
        N2_ARRAY = 112,
        Analog_In = Region_1,
        Digital_In = Region_2,
        Analog_Out = Region_3,
        Digital_Out = Region_4,
        Analog_DefaultFloating_In = Region_5,
        Analog_DefaultInteger_In = Region_6,
        Binary_Default_In = Region_7,
        AnalogInput = Region_1,
        BinaryInput = Region_2,
        BinData = Region_7,
        AnalogOutput = Region_3,
        BinaryOutput = Region_4,
        AnalogDataEntry = Region_5,
        AnalogDataInput = Region_6,
        BinaryDataEntry = Region_7,
        AnalogFloat = Region_5,
        AnalogInt = Region_6,
        analog = Region_1,
        binary = Region_2,
        multi = Region_3,
        pulseAccum = Region_4,
        genericAccum = Region_5,
        trend = Region_6,
        sequence = Region_7,
        extend = N2_ARRAY,
        DigitalInput = Region_1,
    }
}
