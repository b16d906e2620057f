using System.Windows.Forms;
using System.Xml;
using JALBERIO.FX.Interop.Trends;
using JALBERIO.FX.UI.Trends;
using Xunit;

namespace PlugIns.Tests
{
    /// <summary>
    /// The trends plug-in as FX Builder runs it (018 TrendsInterop): Initialize with the device, LaunchPlugIn (the
    /// trends window) gives the trends area back.
    /// </summary>
    public class TrendsTests
    {
        [Fact]
        public void TrendsEditedInTheWindowComeBackWithTheTrendEvent()
        {
            TrendsInterop trends = new TrendsInterop();
            trends.Initialize(Host.DataPath, "FX15", "V2_0");
            Host.WhenShown<frmMain>(form =>
            {
                // Columns: point, data type, unit, user name, mode, sample period, start and stop condition.
                DataGridView grid = Host.Find<DataGridView>(form, "dgvTrends");
                grid.Rows[0].Cells[3].Value = "SupplyTempLog";
                Host.Find<Button>(form, "btnOK").PerformClick();
            });

            string trendStream = "";
            trends.LaunchPlugIn(Host.SampleApplication().OuterXml, ref trendStream);
            Host.ThrowIfFailed();

            XmlDocument area = new XmlDocument();
            area.LoadXml(trendStream);
            XmlElement renamed = (XmlElement)area.SelectSingleNode("Trends_Area/Trends/Trend[@DisplayName='SupplyTempLog']");
            Assert.Equal("PGeneric_Profile\\NVS\\NV2", renamed.GetAttribute("ItemKey"));
            Assert.Equal("60", renamed.GetAttribute("SamplePeriod"));
            // The analog point's log-on-change trend keeps its mode and its start condition.
            XmlElement onChange = (XmlElement)area.SelectSingleNode("Trends_Area/Trends/Trend[@ItemKey='PGeneric_Profile\\NVS\\NV1']");
            Assert.Equal("1", onChange.GetAttribute("TrendMode"));
            Assert.NotNull(onChange.SelectSingleNode("StartCondition[@ItemKey='PGeneric_Profile\\CPS\\CP2']"));
            Assert.Equal("90", area.SelectSingleNode("Trends_Area/TrendEvent/States/State/Parameters/Param[@Key='10']/@Value").Value);
        }
    }
}
