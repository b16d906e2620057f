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
        N2_ARRAY = 112,
    }
}
