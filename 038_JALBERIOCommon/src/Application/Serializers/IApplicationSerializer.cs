/*
 * Turns an IApplication into an XmlDocument in one Serialize call.
 */
using System.Xml;

using JALBERIO.Common.Application;

namespace JALBERIO.Common.Application.Serializers
{
    public interface IApplicationSerializer
    {
        XmlDocument Serialize(IApplication oApplication);
    }
}
