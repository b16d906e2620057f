/*
 * Display model limits for enabling conditions and enabling-condition states.
 */
namespace JALBERIO.Common.Displays.Folders
{
    public interface IEnableConditionsInfo
    {
        int MaxEnablingConditions
        {
            get;
        }

        int MaxEnablingConditionStates
        {
            get;
        }
    }
}
