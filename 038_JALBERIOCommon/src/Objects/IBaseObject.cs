/*
 * Common identity: read-only Name with settable UserName, Description and Key strings.
 */
using JALBERIO.Common.Drawing;

namespace JALBERIO.Common.Objects
{
    public interface IBaseObject
    {
        string Name
        { get; }

        string UserName
        { get; set; }

        string Description
        { get; set; }

        string Key
        { get; set; }
    }
}
