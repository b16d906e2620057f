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
    public class LonTableTests
    {
        /// <summary>
        /// A standalone compile of an application with a LON profile: the LON table holds its NV and the
        /// header carries the profile's program ID.
        /// </summary>
        [Fact]
        public void AnApplicationWithALonProfileCompilesItsLonTableAndProgramID()
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(LonTableTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(data);
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(data, "Samples", "AHUSample.apd"));
            XmlDocumentFragment lon = apd.CreateDocumentFragment();
            lon.InnerXml = "<NetworkProfiles><LONProfile><Header ProgramID=\"9000110600040415\" Location=\"\" PlugInMappingMode=\"FastMap\" NodeSelfDocString=\"\" UserCPFile=\"\" />" +
                "<FuncBlocks /><Items><Item Name=\"nvoSupplyTemp\" Index=\"0\" IsSystem=\"0\" StorageClass=\"NV\" SNVT=\"105\" SelfDoc=\"\" Direction=\"Output\" RawValue=\"\" FuncBlockKey=\"\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" />" +
                "</Items></LONProfile></NetworkProfiles>";
            apd.DocumentElement.InsertAfter(lon, apd.SelectSingleNode("Configuration/ApplicationProfile"));
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(apd.OuterXml)), new ParseContext(true), null);

            IApplicationCompiler compiler = FactoryRepository.GetFactory<ICompilerFactory>().CreateCompiler(eCDBApplicationFormat.Standalone, app);
            compiler.Compile();
            IDBArea main = ((FwDatabase)compiler.GetResult(eResultFormat.FwDatabase)).GetArea(eDBArea.MainDB);

            Assert.NotEqual(0, ((DBTable)main.GetTable(eDBTable.Lon)).Size);
            Assert.EndsWith("9000110600040415", ((DBTable)main.GetTable(eDBTable.Header)).GetHexValue());
        }
    }
}
