/*
 * Instance count for one setup id and its enum setup value.
 */
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Objects
{
    public interface IHwObjectSetupInfo
    {
        int SetupID
        { get; }

        IEnumValue SetupValue
        { get; }

        int NumOfInstances
        { get; }
    }
}
