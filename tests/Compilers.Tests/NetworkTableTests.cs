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
    public class NetworkTableTests
    {
        /// <summary>
        /// The sample application with the given element (network profiles, services area) after its application
        /// profile, loaded as an .apd and compiled for a standalone device (as the Express size check does): its main area.
        /// </summary>
        internal static IDBArea Compile(string element)
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(NetworkTableTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(data);
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(data, "Samples", "AHUSample.apd"));
            XmlDocumentFragment fragment = apd.CreateDocumentFragment();
            fragment.InnerXml = element;
            apd.DocumentElement.InsertAfter(fragment, apd.SelectSingleNode("Configuration/ApplicationProfile"));
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(apd.OuterXml)), new ParseContext(true), null);

            IApplicationCompiler compiler = FactoryRepository.GetFactory<ICompilerFactory>().CreateCompiler(eCDBApplicationFormat.Standalone, app);
            compiler.Compile();
            return ((FwDatabase)compiler.GetResult(eResultFormat.FwDatabase)).GetArea(eDBArea.MainDB);
        }

        /// <summary>
        /// The N2 profile becomes the standard N2 table: counts of AO, BI and AI, then one record per slot.
        /// </summary>
        [Fact]
        public void AnApplicationWithAnN2ProfileCompilesItsPointsIntoTheStandardN2Table()
        {
            string table = ((DBTable)Compile("<NetworkProfiles><N2Profile><Region ID=\"1\">" +
                "<Point Number=\"0\" SName=\"OSPPLYTM\" LName=\"nvoSupplyTemp\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" />" +
                "<Point Number=\"2\" SName=\"OVLVePos\" LName=\"nvoValvePos\" PointKey=\"PGeneric_Profile\\NVS\\NV3\" />" +
                "</Region></N2Profile></NetworkProfiles>").GetTable(eDBTable.N2)).GetHexValue();

            // AI holds object numbers 0 and 2: three slots, the empty one compiled as zeros.
            Assert.Equal("000003", table.Substring(0, 6));
            Assert.Equal((3 + 3 * 4) * 2, table.Length);
            Assert.Equal("00000000", table.Substring(14, 8));
        }

        /// <summary>
        /// The LON profile gives the LON table its NV and the header the profile's program ID.
        /// </summary>
        [Fact]
        public void AnApplicationWithALonProfileCompilesItsLonTableAndProgramID()
        {
            IDBArea main = Compile("<NetworkProfiles><LONProfile><Header ProgramID=\"9000110600040415\" Location=\"\" PlugInMappingMode=\"FastMap\" NodeSelfDocString=\"\" UserCPFile=\"\" />" +
                "<FuncBlocks /><Items><Item Name=\"nvoSupplyTemp\" Index=\"0\" IsSystem=\"0\" StorageClass=\"NV\" SNVT=\"105\" SelfDoc=\"\" Direction=\"Output\" RawValue=\"\" FuncBlockKey=\"\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" />" +
                "</Items></LONProfile></NetworkProfiles>");

            Assert.NotEqual(0, ((DBTable)main.GetTable(eDBTable.LON)).Size);
            Assert.EndsWith("9000110600040415", ((DBTable)main.GetTable(eDBTable.Header)).GetHexValue());
        }
    }
}
