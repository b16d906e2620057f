/*
 * N2 read modes numbered from 1, so the default value 0 matches no member.
 */
using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    public enum eN2ReadMode
    {
        COS_READING = 1,
        SLOW_POLL = 2,
        FAST_POLL = 3
    }
}
