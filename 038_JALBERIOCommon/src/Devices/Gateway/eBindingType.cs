/*
 * Binding kinds IN, OUT and ATT, with the default values 0, 1 and 2.
 */
using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    public enum eBindingType
    {
        IN,
        OUT,
        ATT,
    }
}
