/*
 * Kinds of target a task acts on, read from ITask.TargetType.
 */
namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
    public enum TargetTypeEnum
    {
        Point,
        Page,
        NoTarget
    }
}
