/*
 * A labelled block of user code held as separate lines.
 */
namespace JALBERIO.Common.Objects
{
    public interface IFSMUserCode
    {
        string Label
        { get; }

        string[] CodeLines
        { get; }
    }
}
