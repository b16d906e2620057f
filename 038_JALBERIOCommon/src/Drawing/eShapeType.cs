/*
 * Shapes a graphic object can take: Rectangle 0, RoundRectangle 1 and Oval 2.
 */
namespace JALBERIO.Common.Drawing
{
    public enum eShapeType
    {
        Rectangle = 0,
        RoundRectangle,
        Oval
    }
}
