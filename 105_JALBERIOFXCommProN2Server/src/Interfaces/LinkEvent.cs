/*
 * Names why a link event fires: dropped link or arriving data.
 */
namespace JALBERIO.FXCommProN2.Server.Interfaces
{
    public enum LinkEvent
    {
        LINK_DROPPED     = 0,
        DATA_AVAILABLE   = 1,
    }
}
