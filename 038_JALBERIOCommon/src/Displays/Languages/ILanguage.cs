/*
 * A language offered by a display, with an id, a description, a default-master flag and an in-use
 * flag.
 */
namespace JALBERIO.Common.Displays.Languages
{
    public interface ILanguage
    {
        string Id
        {
            get;
        }

        string Description
        {
            get;
        }

        bool IsDefaultMaster
        {
            get;
        }

        bool InUse
        {
            get;
        }
    }
}
