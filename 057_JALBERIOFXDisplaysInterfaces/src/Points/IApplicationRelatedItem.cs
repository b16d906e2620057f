/*
 * Base for control application items and string data points, keyed by ItemKey.
 */
namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface IApplicationRelatedItem
    {
        string ItemKey { get; }
    }
}
