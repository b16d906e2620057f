/*
 * Four int figures; CDB and DDB are settable, SDB and ShDB read-only.
 */
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface IFwDimension
    {
        int CDB
        { get; set;}

        int DDB
        { get; set;}

        int SDB
        { get;}

        int ShDB 
        { get;}
    }
}
