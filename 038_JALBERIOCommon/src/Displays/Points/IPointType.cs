/*
 * Identifies a point type by its enum ID and a name.
 */
namespace JALBERIO.Common.Displays.Points
{
    public interface IPointType
    {
        PointTypeEnum Id { get; }
        string Name { get; }
    }
}
