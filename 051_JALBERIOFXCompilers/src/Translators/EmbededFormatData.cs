using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// Extended-area codes of the data embedded in the flash database.
    /// </summary>
    internal static class EmbededFormatData
    {
        /// <summary>
        /// Code of the trends area and its fixed and variable subareas (0x43).
        /// </summary>
        internal const int PLCcode = (int)eExtendedAreaId.Trends;
    }
}
