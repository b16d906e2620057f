/*
 * Protocol encoding modes: ASCII is 0 and so the default, HEX is 1.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eProtocolMode
    {
        ASCII = 0,
        HEX = 1
    }
}
