/*
 * A physical button of a display model, with a numeric id, name, group and icon id, plus flags
 * that say whether password protection and autorepeat are allowed on it.
 */
namespace JALBERIO.Common.Displays.Buttons
{
    public interface IButton
    {
        /// <summary>
        /// Gets Button Identifier
        /// </summary>
        int Id
        {
            get;
        }

        string Name
        {
            get;
        }

        int Group
        {
            get;
        }

        int IconId
        {
            get;
        }

        bool AllowsPasswordProtection
        {
            get;
        }

        bool AllowsAutorepeat
        {
            get;
        }
    }
}
