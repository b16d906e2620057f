using System.Xml;

using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// The [Factory] implementation of IDisplayApplicationFactory that FactoryRepository finds in
    /// this assembly: the applications loaders create and serialize displays through it.
    /// </summary>
    public class DisplayApplicationFactory : IDisplayApplicationFactory
    {
        public IDisplayApplication CreateDisplayApplication(IDisplayTemplate oDisplayTemplate, string strLanguage, IDisplayControlApplication oDisplayControlApplication, eFXDisplayMode FXDisplayMode)
        {
            return new DisplayApplicationBuilder().Build(oDisplayTemplate, strLanguage, oDisplayControlApplication, FXDisplayMode);
        }

        public IDisplayApplication CreateDisplayApplication(XmlNode oXmlNode, IDisplayControlApplication oDisplayControlApplication)
        {
            return new DisplayApplicationBuilder().Build(oXmlNode, oDisplayControlApplication);
        }

        public IDisplayAppSerializer CreateDisplayAppSerializer()
        {
            return new DisplayApplicationBuilder();
        }
    }
}
