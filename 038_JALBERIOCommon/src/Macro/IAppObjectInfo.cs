/*
 * Read-only summary of an object: name, SwId and instance count.
 */
namespace JALBERIO.Common.Macro
{
    public interface IAppObjectInfo
    {
        string Name
        { get;}

        string SwId
        { get;}

        int NumOfInstances
        { get;}
    }
}
