/*
 * Turns a display application into a string representation.
 */
namespace JALBERIO.Common.Displays
{
    public interface IDisplayAppSerializer
    {
        string Serialize(IDisplayApplication oDisplayApplication);
    }
}
