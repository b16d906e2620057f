/*
 * String constants for SwID values of application objects, including IO module variants.
 */
namespace JALBERIO.Common.Objects
{
    public static class AppObjectSwID
    {
        /// <summary>
        /// These are const, so their values are compiled into each caller; changing one means
        /// rebuilding every assembly that reads it.
        /// </summary>
        public const string K_XT_XP = "O_XT9100_ID";
        public const string K_PLC = "O_PLC_ID";
        public const string K_GATEWAY = "O_GATEWAY_ID";
        public const string K_ROOM_SENSOR = "O_NRMSENS_ID";
        public const string K_MACRO = "O_MACRO";  
        public const string K_CONSTANT = "O_CONST_ID";
        public const string K_FAILSAFE_REALAY = "O_FAILREL_ID";

        // IO Module
        public const string K_IOM_AI = "O_IOM_AI_ID";
        public const string K_IOM_DI = "O_IOM_DI_ID";
        public const string K_IOM_AO = "O_IOM_AO_ID";
        public const string K_IOM_DO = "O_IOM_DO_ID";
        /// <summary>
        /// K_IOM_INPUTCOUNTER and K_INPUTCOUNTER hold different strings, so a comparison against
        /// one never matches the other.
        /// </summary>
        public const string K_IOM_INPUTCOUNTER = "O_INPCNTX_ID";
        public const string K_IOM = "O_IOM_ID";

        public const string K_INPUTCOUNTER = "O_INPCNTR_ID";
        public const string K_BOX_FLOW_TEST = "O_BOXFTEST_ID";
        public const string K_BALANCE_OVVERIDE = "O_BALOV_ID";
        public const string K_FAN_COMMAND  = "O_FANCMD_ID";
    }
}
