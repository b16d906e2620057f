using System;
using System.IO;
using System.Xml;
using System.Xml.Linq;
using JALBERIO.FX.Interop.Iom;
using Xunit;

namespace PlugInsC.Tests
{
    public class IomTests
    {
        private const string IOM_DEV =
            "<IomDev Key='IOM1' SubType='XM07' ApplicationID='9000070100' FwVersion='1.0' UserName='AHU inputs' N2Address='3'>" +
            "<IomObjects><IomObj IomObjID='1' ExtendedKey='O12' /></IomObjects>" +
            "<IomInternalObjects><IomInternalObj Key='K1' SwID='O_iom_ai_id' Channel='2' Linked='1' IsOnCanvas='1' IsDisplayable='1' ExtendedKey='O13' /></IomInternalObjects>" +
            "</IomDev>";

        /// <summary>
        /// 069 IomInterop as FX Builder calls it: the module of the application becomes the FX Builder's Iom/IomDev
        /// (LoadIomXml), and saving it back at another address gives the application's node again with that address.
        /// </summary>
        [Fact]
        public void IomXmlRoundTrips()
        {
            IomInterop iom = new IomInterop();
            iom.Init(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"), "SI", "FX15", "V2_0");

            string fxBuilderXml = iom.LoadIomXml(IOM_DEV);
            XmlDocument fx = new XmlDocument();
            fx.LoadXml(fxBuilderXml);
            XmlElement dev = (XmlElement)fx.SelectSingleNode("Iom/IomDev");
            Assert.Equal("AHU inputs", dev.GetAttribute("Name"));
            Assert.Equal("XM07", dev.GetAttribute("Type"));
            Assert.Equal("2", ((XmlElement)dev.SelectSingleNode("IomInternalObjects/IomInternalObj")).GetAttribute("Channel"));

            string apdXml = iom.SaveIomXml(fxBuilderXml, 5);

            Assert.True(XNode.DeepEquals(XElement.Parse(IOM_DEV.Replace("N2Address='3'", "N2Address='5'")), XElement.Parse(apdXml)), apdXml);
        }
    }
}
