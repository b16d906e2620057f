/*
 * Loads the sample application file through ApdManager, takes the local display of device D1 and
 * checks the model that comes back: folders, pages, points, buttons, LEDs, events and templates.
 * Several tests first change the sample text with plain string replacements, write it to a
 * temporary .apd, load it and delete the file, then check what the loader keeps, drops or
 * replaces. Compiling goes through DisplaysCompiler with an empty point dictionary, and the
 * uppercase hex stream and the text log are checked with regular expressions. Serialization uses a
 * factory from FactoryRepository, which is why the class sits in a shared xUnit collection.
 */
using System.Linq;
using System.Text.RegularExpressions;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.Common.Items;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Common;
using JALBERIO.FX.Compilers.Displays;
using JALBERIO.FX.Displays;
using Xunit;

namespace Displays.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class DisplaysCompilerTests
    {
        /// <summary>
        /// The parse context is built with true, and the result is the Locale display of the device
        /// keyed "D1", so every file passed here must hold a device with that key.
        /// </summary>
        private static IDisplayApplication LoadDisplay(string apd)
        {
            IApplication app = new ApdManager().LoadApplication(apd, new ParseContext(true), null);
            return app.DeviceApplications["D1"].Displays.Locale;
        }

        /// <summary>
        /// The round-trip test compares two outputs of this method as strings, so equal models must
        /// serialize to identical text, attribute order included.
        /// </summary>
        private static string Serialize(IDisplayApplication display)
        {
            return FactoryRepository.GetFactory<IDisplayApplicationFactory>().CreateDisplayAppSerializer().Serialize(display);
        }

        [Fact]
        public void TheSampleDisplayLoadsAndCompilesToHexWithItsLog()
        {
            IDisplayApplication display = LoadDisplay(Sample.File);

            Assert.Equal("MUI", display.Display.Name);
            IPage page = display.Folders.Single().Pages.Single();
            // Point types are compared in page order, so the page must list the text, then the N2
            // setpoint, then the enum point.
            Assert.Equal(new[] { PointTypeEnum.Text, PointTypeEnum.N2, PointTypeEnum.Enum }, page.Points.Select(p => p.Type.Id).ToArray());
            Assert.Equal("Supply temp", page.Points[1].DataPoint.PointLabel);
            // Only the enum statuses marked as selected are taken, in list order; the sample
            // selects the values 0, 1, 3 and 6.
            Assert.Equal(new[] { 0, 1, 3, 6 }, ((IEnumDataPoint)page.Points[2].DataPoint).EnumStatuses.Where(s => s.IsSelected).Select(s => s.Value).ToArray());
            // Assert.Same requires button 5's first press task to target the page instance itself,
            // so references in the file must resolve to the loaded objects.
            Assert.Same(page, display.ApplicationButtons.Single(b => b.Buttons[0].Id == 5).TaskOnPress[0].Target);
            Assert.Same(page, display.ApplicationLeds.Single(l => l.Led.Id == 1).LedConditions.Single().Source);

            // "<Points/>" is a dictionary with no points, and "GUID" is passed as given.
            DisplaysCompiler compiler = new DisplaysCompiler(display, new CompileDictionary("<Points/>"), "GUID");
            string stream = compiler.Compile(true);

            // The stream must be whole bytes written as uppercase hex pairs: an odd length,
            // lowercase digits or an empty string fail the match.
            Assert.Matches(new Regex("^([0-9A-F]{2})+$"), stream);
            string log = compiler.GetLog(eLogFormat.Txt).ToString();
            // The N2 area holds the supply temperature and the logic area the mode.
            Assert.Matches(new Regex(@"N2Area \([1-9]\d*\) = [0-9A-F]+"), log);
            Assert.Matches(new Regex(@"LogicArea \([1-9]\d*\) = [0-9A-F]+"), log);
        }

        [Fact]
        public void AnLedLitByTwoControllerItemsIsWrittenOnceInTheLedArea()
        {
            // A second mode item, and LED 1 lit by both mode items as well as by the page.
            string apd = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + ".apd");
            // The replacements must match the sample text exactly, leading spaces included; if
            // either finds nothing, the file loads unchanged and the count of three conditions
            // below fails.
            System.IO.File.WriteAllText(apd, System.IO.File.ReadAllText(Sample.File)
                .Replace("  </ApplicationProfile>", @"    <ApPoint Key=""PGeneric_Profile\CPS\CP3"" Name=""nciOccMode"" Direction=""In"" Type=""108"" Value=""1"" Permanent=""1"" />
  </ApplicationProfile>")
                .Replace(@"<Condition SourceId=""F1/P1"">", @"<Condition SourceId=""PGeneric_Profile\CPS\CP2""><Modes><Mode BlinkingId=""3"" Value=""1"" /></Modes></Condition>
            <Condition SourceId=""PGeneric_Profile\CPS\CP3""><Modes><Mode BlinkingId=""3"" Value=""1"" /></Modes></Condition>
            <Condition SourceId=""F1/P1"">"));
            IDisplayApplication display = LoadDisplay(apd);
            System.IO.File.Delete(apd);
            Assert.Equal(3, display.ApplicationLeds.Single(l => l.Led.Id == 1).LedConditions.Count);

            DisplaysCompiler compiler = new DisplaysCompiler(display, new CompileDictionary("<Points/>"), "GUID");
            compiler.Compile(true);

            // One LED: the area id 14, the count 1 and a single record.
            Assert.Matches(new Regex(@"Led Area \(8\) = 1401[0-9A-F]{12}\r?\n"), compiler.GetLog(eLogFormat.Txt).ToString());
        }

        [Fact]
        public void TheDisplayIsSerializedAndBuiltBackEqual()
        {
            IDisplayApplication display = LoadDisplay(Sample.File);
            string xml = Serialize(display);

            // As the display plug-in manager builds it: the display stream on the application stream.
            IDisplayApplication rebuilt = new DisplayApplicationBuilder().Build(xml, System.IO.File.ReadAllText(Sample.File));

            // Equality as strings means every attribute has to survive serialization and the
            // rebuild.
            Assert.Equal(xml, Serialize(rebuilt));
        }

        [Fact]
        public void ANewDisplayApplicationHasTheHomeFolderTheDefaultsAndTheControllerEvents()
        {
            string apd = Sample.File;

            // As the display plug-in manager creates one: display model and firmware, on the application stream.
            IDisplayApplication display = new DisplayApplicationBuilder().Build("MUI", "1.0", "en", System.IO.File.ReadAllText(apd), JALBERIO.Common.Devices.FXDisplayMode.Local);

            Assert.Equal(PageTypeEnum.Home, display.Folders.Single().Pages.Single().Type.Id);
            Assert.Equal(5, display.ApplicationButtons.Count);
            Assert.Equal(2, display.ApplicationLeds.Count);
            Assert.Equal(new[] { "HeatingMode", "Trend Event" }, display.ApplicationLogicEvents.Select(e => e.Text).ToArray());
            // A new display with no user pages must still compile to a non-empty hex stream.
            Assert.Matches(new Regex("^([0-9A-F]{2})+$"), new DisplaysCompiler(display, new CompileDictionary("<Points/>"), "GUID").Compile(false));
        }

        /// <summary>
        /// The temporary file is deleted as soon as it is loaded; if the text is not found, the
        /// sample loads unchanged and the test's own assertion is the only thing that shows it.
        /// </summary>
        private static IDisplayApplication LoadDisplayWith(string text, string replacement)
        {
            string apd = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + ".apd");
            System.IO.File.WriteAllText(apd, System.IO.File.ReadAllText(Sample.File).Replace(text, replacement));
            IDisplayApplication display = LoadDisplay(apd);
            System.IO.File.Delete(apd);
            return display;
        }

        [Fact]
        public void ControlPointsAddedTogetherOnADisplayWithAStartingRowTakeARowEach()
        {
            IDisplayApplication display = LoadDisplay(Sample.File);
            IPointsInfo info = display.Display.PointsInfo;
            // A display model whose points start on row 1.
            System.Reflection.FieldInfo startingRow = info.GetType().GetField("_startingRow", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            startingRow.SetValue(info, 1);
            try
            {
                IPage page = display.Folders[0].Pages[0];
                // ToArray takes a snapshot first, because removing items while enumerating the
                // live collection would invalidate the enumeration.
                foreach (IPoint point in page.Points.ToArray())
                    page.Points.Remove(point);
                // As the page designer adds the setpoint and the mode chosen together, from row 1.
                PointCreationErrors errors;
                System.Collections.Generic.IList<IApplicationItem> errorItems;
                // All permanent items are placed starting at column 0, row 1; the errors and error
                // items are not checked, only the rows that come back, one row per point: 1, then
                // 2.
                System.Collections.Generic.IList<IPoint> points = display.BuildersPool.GetBuilder<IPointsBuilder>().CreatePoints(new Location(0, 1), false,
                    display.ControlApplication.PermanentItems.ToList(), page, out errors, out errorItems);
                Assert.Equal(new[] { 1, 2 }, points.Select(p => p.PointLabel.CurrentLocation.Y).ToArray());
            }
            finally
            {
                startingRow.SetValue(info, 0);
            }
        }

        [Fact]
        public void AFolderKeepsAMenuNameThatDiffersFromItsName()
        {
            // Only user text 1 changes, so the folder keeps its own name AHU while its menu name
            // reads the changed text.
            IDisplayApplication display = LoadDisplayWith(@"<UserText Id=""1"" Text=""AHU"" />", @"<UserText Id=""1"" Text=""Air unit"" />");

            Assert.Equal("AHU", display.Folders[0].Name);
            Assert.Equal("Air unit", display.Folders[0].MenuName);
        }

        [Fact]
        public void ALanguagesReportOfATextWithAnAmpersandIsAWorkbookThatLoads()
        {
            // The file holds &amp;, so the loaded text is "Supply & return"; for the report to
            // load, its writer must escape the ampersand again.
            IDisplayApplication display = LoadDisplayWith(@"Text=""Supply air""", @"Text=""Supply &amp; return""");
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + ".xml");

            display.BuildersPool.GetBuilder<IApplicationLanguagesReportBuilder>().SaveLanguagesReport(display, file);

            System.Xml.XmlDocument report = new System.Xml.XmlDocument();
            report.Load(file);
            Assert.Contains("Supply & return", report.DocumentElement.InnerText);
            System.IO.File.Delete(file);
        }

        [Fact]
        public void ATemplateEnumPointOnAMissingItemBecomesAPlaceholder()
        {
            IDisplayApplication display = LoadDisplay(Sample.File);
            // As the display plug-in manager opens it: with its compiler.
            display.AcceptCompiler(new DisplaysCompiler(display, new CompileDictionary("<Points/>"), "GUID"));
            string file = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + ".display");
            ITemplateBuilder templates = display.BuildersPool.GetBuilder<ITemplateBuilder>();
            display.SaveTemplate(templates.BuildTemplate("AHU", "", file));
            // The enum point of the saved template is pointed at CP9, a key the sample's
            // controller does not have.
            System.IO.File.WriteAllText(file, System.IO.File.ReadAllText(file).Replace(@"AppItemKey=""PGeneric_Profile\CPS\CP2""", @"AppItemKey=""PGeneric_Profile\CPS\CP9"""));

            display.LoadTemplate(templates.BuildTemplate("AHU", "", file));

            // The third point comes back as a text point in place of the enum, keeping the other
            // two as they were.
            Assert.Equal(new[] { PointTypeEnum.Text, PointTypeEnum.N2, PointTypeEnum.Text }, display.Folders[0].Pages[0].Points.Select(p => p.Type.Id).ToArray());
            System.IO.File.Delete(file);
        }

        [Fact]
        public void APointOnAnItemTheControllerNoLongerHasIsLeftOut()
        {
            // With the setpoint's key changed to NV9, the N2 point is dropped and the text and
            // enum points stay in order.
            IDisplayApplication display = LoadDisplayWith(@"AppItemKey=""PGeneric_Profile\NVS\NV2""", @"AppItemKey=""PGeneric_Profile\NVS\NV9""");

            Assert.Equal(new[] { PointTypeEnum.Text, PointTypeEnum.Enum }, display.Folders[0].Pages[0].Points.Select(p => p.Type.Id).ToArray());
        }

        [Fact]
        public void TheTrendMenusAreaGivesItsSizeInBytes()
        {
            // A display model that has the trends and trend logs folders and the trend logs menu
            // page, beside the one of the sample.
            string models = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Sample.File)), "Displays");
            string model = System.IO.Path.Combine(models, "MUITrends");
            System.IO.Directory.CreateDirectory(model);
            foreach (string file in System.IO.Directory.GetFiles(System.IO.Path.Combine(models, "MUI")))
            {
                System.IO.File.Copy(file, System.IO.Path.Combine(model, System.IO.Path.GetFileName(file).Replace("MUI_", "MUITrends_")), true);
            }
            // Two folder types and a page type with FWCode 7 are added to the copied model file.
            System.IO.File.WriteAllText(System.IO.Path.Combine(model, "MUITrends_1.0.xml"), System.IO.File.ReadAllText(System.IO.Path.Combine(model, "MUITrends_1.0.xml"))
                .Replace("</FolderTypes>", @"<FolderType Type=""TRENDS_FOLDER"" MaxPages=""1"" /><FolderType Type=""TREND_LOGS_FOLDER"" MaxPages=""1"" /></FolderTypes>")
                .Replace("</PageTypes>", @"<PageType Type=""TREND_LOGS_MENU"" FWCode=""7"" DefaultEntryStateID=""1"" /></PageTypes>"));
            string log;
            try
            {
                string apd = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid() + ".apd");
                // The display is pointed at the new model, and folders F2 and F3 with type ids 25
                // and 26 are added, F3 holding one page of type 18.
                System.IO.File.WriteAllText(apd, System.IO.File.ReadAllText(Sample.File)
                    .Replace(@"Name=""MUI""", @"Name=""MUITrends""")
                    .Replace("      </Folders>", @"        <Folder Id=""F2"" Name=""Trends"" TypeId=""25"" MenuNameId=""1"" IsVisibleInMenu=""False"" PwdLevelId=""0"" OrderInMenu=""2"" />
        <Folder Id=""F3"" Name=""Logs"" TypeId=""26"" MenuNameId=""1"" IsVisibleInMenu=""False"" PwdLevelId=""0"" OrderInMenu=""3"">
          <Pages><Page Id=""P1"" Name=""Logs"" MenuNameId=""0"" TypeId=""18"" EntryStateId=""1"" TimeOutId=""0"" /></Pages>
        </Folder>
      </Folders>"));
                IDisplayApplication display = LoadDisplay(apd);
                System.IO.File.Delete(apd);
                DisplaysCompiler compiler = new DisplaysCompiler(display, new CompileDictionary("<Points/>"), "GUID");
                compiler.Compile(true);
                log = compiler.GetLog(eLogFormat.Txt).ToString();
            }
            finally
            {
                // The copied model is deleted even when loading or compiling throws.
                System.IO.Directory.Delete(model, true);
            }

            // The area id 43, a zero byte, the size, then a zero byte and one menu; the size counts
            // the bytes of the whole area, as its log does.
            Match area = Regex.Match(log, @"Trends Area \((\d+)\) = 2B00([0-9A-F]{4})0001[0-9A-F]{6}\r?\n");
            // Here the line holds exactly 18 hex digits: 2B, 00, two size bytes, 00, 01 and three
            // more bytes, so 9 bytes, for example "Trends Area (9) = 2B0000090001" followed by six
            // digits.
            Assert.True(area.Success, log);
            // The size in parentheses is read as decimal and the one inside the stream as hex, so
            // 9 must appear as 0009.
            Assert.Equal(int.Parse(area.Groups[1].Value), System.Convert.ToInt32(area.Groups[2].Value, 16));
        }
    }
}
