/*
 * Tab kinds, with Unknown at -1 so Standard is the zero value.
 */
namespace JALBERIO.Skin.Core
{
    public enum TabModel
    {
        Unknown = -1,
        Standard,
        Scheduler,
        Summary,
        Custom,
    }
}
