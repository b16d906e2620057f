/*
 * One output setting of a state: name, key, value type and string value.
 */
namespace JALBERIO.Common.Objects
{
    public interface IFSMStateOutConfig
    {
        string Name
        { get; }

        string Key
        { get; }

        eOutputValueType Type
        { get; }

        string Value
        { get; }
    }
}
