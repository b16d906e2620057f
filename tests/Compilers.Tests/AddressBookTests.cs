using System.IO;
using System.Text;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Database;
using Xunit;

namespace Compilers.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class AddressBookTests
    {
        /// <summary>
        /// The sample application, with the given services area, loaded as an .apd and compiled for a standalone
        /// device (as the Express size check does): the hex of its main area.
        /// </summary>
        private static string Compile(string servicesArea)
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(AddressBookTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(data);
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(data, "Samples", "AHUSample.apd"));
            XmlDocumentFragment services = apd.CreateDocumentFragment();
            services.InnerXml = servicesArea;
            apd.DocumentElement.InsertAfter(services, apd.SelectSingleNode("Configuration/ApplicationProfile"));
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(apd.OuterXml)), new ParseContext(true), null);

            IApplicationCompiler compiler = FactoryRepository.GetFactory<ICompilerFactory>().CreateCompiler(eCDBApplicationFormat.Standalone, app);
            compiler.Compile();
            return ((FwDatabase)compiler.GetResult(eResultFormat.FwDatabase)).GetArea(eDBArea.MainDB).GetHexValue();
        }

        /// <summary>
        /// A contact with an e-mail address and an SMS number: both services of the FX15 export the address book, and
        /// the application compiles as it does without the contact.
        /// </summary>
        [Fact]
        public void AContactOfTheMailAndSmsServicesCompilesInTheStandardFormat()
        {
            string withContact = Compile("<Services_Area><AddressBook><Contact><Name>Ann</Name><Properties>" +
                "<Property><ServiceID>F3</ServiceID><Address>ann@example.com</Address></Property>" +
                "<Property><ServiceID>F4</ServiceID><Address>5550100</Address></Property>" +
                "</Properties></Contact></AddressBook></Services_Area>");

            Assert.Equal(Compile("<Services_Area />"), withContact);
        }
    }
}
