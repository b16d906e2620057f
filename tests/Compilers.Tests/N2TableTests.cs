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
    public class N2TableTests
    {
        /// <summary>
        /// The Express size check compiles an application for a CCP device (standalone database); its
        /// N2 profile becomes the standard N2 table: counts of AO, BI and AI, then one record per slot.
        /// </summary>
        [Fact]
        public void AnApplicationWithAnN2ProfileCompilesItsPointsIntoTheStandardN2Table()
        {
            string data = Path.Combine(Path.GetDirectoryName(typeof(N2TableTests).Assembly.Location), "Data");
            DBConnections.CreateInstance(data);
            XmlDocument apd = new XmlDocument();
            apd.Load(Path.Combine(data, "Samples", "AHUSample.apd"));
            XmlDocumentFragment n2 = apd.CreateDocumentFragment();
            n2.InnerXml = "<NetworkProfiles><N2Profile><Region ID=\"1\">" +
                "<Point Number=\"0\" SName=\"OSPPLYTM\" LName=\"nvoSupplyTemp\" PointKey=\"PGeneric_Profile\\NVS\\NV2\" />" +
                "<Point Number=\"2\" SName=\"OVLVePos\" LName=\"nvoValvePos\" PointKey=\"PGeneric_Profile\\NVS\\NV3\" />" +
                "</Region></N2Profile></NetworkProfiles>";
            apd.DocumentElement.InsertAfter(n2, apd.SelectSingleNode("Configuration/ApplicationProfile"));
            IApplication app = new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(apd.OuterXml)), new ParseContext(true), null);

            IApplicationCompiler compiler = FactoryRepository.GetFactory<ICompilerFactory>().CreateCompiler(eCDBApplicationFormat.MINI3_SX_FullVersatility, app);
            compiler.Compile();
            FwDatabase db = (FwDatabase)compiler.GetResult(eResultFormat.FwDatabase);
            string table = ((DBTable)db.GetArea(eDBArea.MainDB).GetTable(eDBTable.N2)).GetHexValue();

            // AI holds object numbers 0 and 2: three slots, the empty one compiled as zeros.
            Assert.Equal("000003", table.Substring(0, 6));
            Assert.Equal((3 + 3 * 4) * 2, table.Length);
            Assert.Equal("00000000", table.Substring(14, 8));
        }
    }
}
