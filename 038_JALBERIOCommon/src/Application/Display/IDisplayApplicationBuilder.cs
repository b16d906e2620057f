/*
 * Builds display applications from an XML node or a display template, serializes them to a string,
 * and rewrites keys inside a serialized stream through a compiling dictionary.
 */
using System.Xml;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Application;

namespace JALBERIO.Common.Application.Display
{ 
    public interface IDisplayApplicationBuilder
    {
        IDisplayApplication Build(XmlNode displayNode, IDisplayControlApplication ctrApp);
        IDisplayApplication Build(IDisplayTemplate displayTemplate, string language, IDisplayControlApplication ctrApp, eFXDisplayMode mode);
        string Serialize(IDisplayApplication app);
        string RemapKeys(string displApplStream, ICompilingDictionary mappingDictionary);
    }

}
