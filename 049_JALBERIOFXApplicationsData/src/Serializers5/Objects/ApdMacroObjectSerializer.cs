/*
 * Serializes a nested macro object by viewing it as an IContainerElement and running a new
 * ApdMacroSerializer on it. The returned element is therefore a full O_Macro tree, and nested
 * macros recurse.
 */
using System.Xml;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data.Serializers5.Objects
{
    public class ApdMacroObjectSerializer : ApdAppObjectSerializer
    {
        public override XmlElement Serialize(XmlDocument destDoc, IApplicationElement oElement)
        {
            XmlElement ret = base.Serialize(destDoc, oElement);
            IContainerElement oCont = oElement as IContainerElement;
            ApdMacroSerializer oSer = new ApdMacroSerializer();
            return oSer.Serialize(destDoc, oCont);
        }
    }
}
