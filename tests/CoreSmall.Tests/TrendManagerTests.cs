/*
 * Round-trips trends through the two XML layouts the trend managers read. TrendMngrAttrBase writes
 * a TrendsCollection into a Trends_Area node and builds it back, and TrendMngrNodeBase builds
 * trends from a hand-written, element-based area that has XML comments mixed in. The tests compare
 * keys, display names, modes, sample periods and start and stop conditions. They also check that a
 * missing condition stays null and that an area without Trends gives null.
 */
using System.Xml;
using JALBERIO.Common.Trends;
using JALBERIO.FX.Trends;
using Xunit;

namespace CoreSmall.Tests
{
    public class TrendManagerTests
    {
        [Fact]
        public void SavedTrendsAreReadBackThroughTheAttributeLayout()
        {
            TrendsCollection trends = new TrendsCollection();
            // The second trend below is On_Change with period 0 and no conditions; it checks that
            // absent conditions read back as null rather than as empty ones.
            Trend supply = new Trend("Supply temp", eTrendMode.Periodic_Sample, 60);
            supply.Key = "D1/AI1";
            // Start and stop name the same item but differ in trigger type and value, so the
            // read-back asserts show each condition is stored on its own. The value 3 returns
            // through ValueAsByte.
            supply.StartCondition = new TriggerCondition("D1/BI2", eTriggerConditionType.High, 3);
            supply.StopCondition = new TriggerCondition("D1/BI2", eTriggerConditionType.Equal, 0);
            Trend fan = new Trend("Fan", eTrendMode.On_Change, 0);
            fan.Key = "D1/BO1";
            trends.Add(supply);
            trends.Add(fan);

            XmlDocument doc = new XmlDocument();
            // The area is built with the given document but is not attached to it, so it is
            // appended as the root before Build reads from DocumentElement. The third argument
            // reappears as the TrendUoM attribute.
            XmlNode area = new TrendMngrAttrBase().SaveTrends(doc, trends, "SI");
            doc.AppendChild(area);
            Assert.Equal("Trends_Area", area.Name);
            Assert.Equal("SI", area.Attributes["TrendUoM"].Value);

            TrendsCollection read = new TrendMngrAttrBase().Build(doc.DocumentElement);

            Assert.Equal(2, read.Count);
            Assert.Equal("D1/AI1", read[0].Key);
            Assert.Equal("Supply temp", read[0].DisplayName);
            Assert.Equal(eTrendMode.Periodic_Sample, read[0].Mode);
            Assert.Equal(60, read[0].SamplePeriod);
            Assert.Equal("D1/BI2", read[0].StartCondition.LinkedItemKey);
            Assert.Equal(eTriggerConditionType.High, read[0].StartCondition.TriggerConditionType);
            Assert.Equal(3, read[0].StartCondition.ValueAsByte);
            Assert.Equal(eTriggerConditionType.Equal, read[0].StopCondition.TriggerConditionType);
            Assert.Equal(eTrendMode.On_Change, read[1].Mode);
            Assert.Null(read[1].StartCondition);
            Assert.Null(read[1].StopCondition);
        }

        [Fact]
        public void ElementLayoutSkipsCommentsAndClearsConditionsPerTrend()
        {
            XmlDocument doc = new XmlDocument();
            // In this layout the trend mode and trigger are numbers. The asserts map TrendType 1
            // to On_Change and TriggerType 3 to Low, and both comment nodes must be passed over
            // without breaking the order of the trends.
            doc.LoadXml(
                "<Trends_Area><Trends>" +
                "<Trend><ItemKey>D1/AI1</ItemKey><DisplayText>Supply</DisplayText><TrendType>1</TrendType>" +
                "<SamplePeriod>30</SamplePeriod><!-- start on fan -->" +
                "<StartCondition><ItemKey>D1/BO1</ItemKey><TriggerType>3</TriggerType><Value>5</Value></StartCondition></Trend>" +
                "<!-- second trend -->" +
                "<Trend><ItemKey>D1/AI2</ItemKey><DisplayText>Return</DisplayText><TrendType>0</TrendType></Trend>" +
                "</Trends></Trends_Area>");

            TrendsCollection read = new TrendMngrNodeBase().Build(doc.DocumentElement);

            Assert.Equal(2, read.Count);
            Assert.Equal("Supply", read[0].DisplayName);
            Assert.Equal(eTrendMode.On_Change, read[0].Mode);
            Assert.Equal(30, read[0].SamplePeriod);
            Assert.Equal("D1/BO1", read[0].StartCondition.LinkedItemKey);
            Assert.Equal(eTriggerConditionType.Low, read[0].StartCondition.TriggerConditionType);
            Assert.Equal("D1/AI2", read[1].Key);
            // The second trend has no StartCondition element; null here shows the first trend's
            // condition is not carried into the next one.
            Assert.Null(read[1].StartCondition);

            // No Trends element: nothing to read.
            doc.LoadXml("<Trends_Area/>");
            // Without a Trends element Build gives null, not an empty collection, so a caller must
            // check for null.
            Assert.Null(new TrendMngrNodeBase().Build(doc.DocumentElement));
        }
    }
}
