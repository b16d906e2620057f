/*
 * A link condition identified by key and name, typed by eLinkElementType.
 */
namespace JALBERIO.Common.Objects
{
    public interface IFSMLinkCondition
    {
        string Key
        { get; }

        string Name
        { get; }

        eLinkElementType Type
        { get; }
    }
}
