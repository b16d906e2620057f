using System.Collections.Generic;

using JALBERIO.Common.Application;

namespace JALBERIO.Common.Objects
{
    // Base interface for any native I/O Module object
    public interface IIOMObject : IExternalObject
    {
        IList<IIOMVirtualObject> InnerObjects
        { get; set; }
    }
}
