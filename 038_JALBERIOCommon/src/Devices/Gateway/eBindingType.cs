using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// Members carry implicit values 0, 1, 2 in declaration order, so reordering them changes any
    /// stored numeric value.
    /// </summary>
    public enum eBindingType
    {
        IN,
        OUT,
        ATT,

        // Members the callers use under these names.
        bbInput = 3,
        bbOutput = 4,
        bbAttribute = 5,
        INP_BINDING = 6,
        OUT_BINDING = 7,
        ATT_BINDING = 8,
        Input = 9,
        Output = 10,
        Variable = 11,
        PollingReadBinding = 12,
        WriteBinding = 13,
        ReadBinding = 14,
    }
}
