/*
 * A task definition with an id, a name, a fixed-task flag and the TargetTypeEnum kind of target it
 * works on.
 */
namespace JALBERIO.Common.Displays.Buttons
{
    public interface ITask 
    {
        int Id
        {
            get;
        }

        string Name
        {
            get;
        }

        bool IsFixedTask
        {
            get;
        }

        TargetTypeEnum TargetType
        {
            get;
        }
    }

} // End of namespace JALBERIO.Common.Displays.Buttons
