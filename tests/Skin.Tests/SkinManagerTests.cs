/*
 * Compiles a small skin source into a skin file in a temporary folder, then runs it through
 * SkinManager against the in-memory provider from the core tests. The test checks the loaded
 * skin's identity and shown tab, forces an out-of-range setpoint back into range, and reads and
 * exports the summary. The assembly attribute makes this test assembly the plug-in named by the
 * skin's third tab. ExtensionTab records the instance asked for its context in a static field, so
 * the test can see the tab was listed.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Units;
using JALBERIO.Skin.Core;
using JALBERIO.Skin.Core.UI.Controls;
using JALBERIO.Skin.Core.UI.Controls.Summary;
using Xunit;

// The test assembly is also the extension tab plug-in the test skin names (found beside it in bin/).
[assembly: EntryPoint("Skin.Tests.ExtensionTab")]

namespace Skin.Tests
{
    /// <summary>
    /// Listed is static and keeps the last instance whose context was taken, from any test.
    /// </summary>
    public class ExtensionTab : SkinTabBase
    {
        public override string Assembly { get { return "Skin.Tests"; } }
        public override System.Drawing.Icon Icon { get { return System.Drawing.SystemIcons.Application; } }
        public static ExtensionTab Listed;
        public override UserControl GetContext() { Listed = this; return new UserControl(); }
    }

    public class SkinManagerTests
    {
        /// <summary>
        /// Spliced into the skin source's Initialize call and compared with the loaded skin's
        /// ApplicationId.
        /// </summary>
        private const string APPLICATION_ID = "{6F1C2A40-3B7E-4D0A-9C51-0D2E8B7A9F10}";

        /// <summary>
        /// A skin as the skin compiler makes one: JALBERIO.MainSkin with a setpoint tab and a
        /// summary tab over the same reference.
        /// </summary>
        private const string SKIN_SOURCE = @"
using System;
using System.ComponentModel;
using JALBERIO.Skin.Core;

namespace JALBERIO
{
    public class MainSkin : SkinBase
    {
        public override void Initialize()
        {
            base.Initialize(""1.0.0.0"", ""1.2.0.0"", ""Tests"", """ + APPLICATION_ID + @""");
            Tabs.Add(new SetpointTab(ConditionStore, ""Setpoint"", ""Room setpoint"", 0));
            Tabs.Add(new SetpointTab(ConditionStore, ""Overview"", ""Summary"", 2));
            Tabs.Add(new ExtensionTabDefinition(ConditionStore));
        }
    }

    public class ExtensionTabDefinition : SetpointTab
    {
        public ExtensionTabDefinition(ConditionStore store) : base(store, ""Charts"", ""Extension"", 3)
        {
            SetAssembly(""Skin.Tests"");
        }
    }

    public class SetpointUnit : EditableUnit
    {
        public SetpointUnit(ConditionStore store) : base(store) { }

        protected override string[] GetPropertiesOrder() { return new string[] { ""Setpoint"" }; }

        [DisplayDetails(""nviSetpoint"", ""Comfort setpoint"", false, null, false)]
        [Primary(10, 30, 0.5, 1, false, ""°C"")]
        [Secondary(50, 86, 1, 0, false, ""°F"")]
        [TypeConverter(typeof(FloatConverter))]
        public float Setpoint
        {
            get { return Convert.ToSingle(Read(""Setpoint"", ""nviSetpoint"")); }
            set { Write(""Setpoint"", ""nviSetpoint"", value); }
        }
    }

    public class SetpointTab : Tab
    {
        public SetpointTab(ConditionStore store, string name, string description, int model)
            : base(name, description, ""Comfort temperature"", model)
        {
            SetEditableUnit(new SetpointUnit(store));
        }
    }
}";

        /// <summary>
        /// Compiles against the framework assemblies and the two core assemblies beside the test
        /// assembly, writing Test.skc into the given folder; on failure the assertion message
        /// carries the first compiler error.
        /// </summary>
        private static string CompileSkin(string folder)
        {
            string bin = Path.GetDirectoryName(typeof(SkinManagerTests).Assembly.Location);
            CompilerParameters parameters = new CompilerParameters(new string[] {
                "System.dll", "System.Drawing.dll", "System.Windows.Forms.dll",
                Path.Combine(bin, "JALBERIO.Skin.Core.dll"), Path.Combine(bin, "JALBERIO.Common.dll") });
            parameters.OutputAssembly = Path.Combine(folder, "Test.skc");
            using (CodeDomProvider compiler = CodeDomProvider.CreateProvider("CSharp"))
            {
                CompilerResults results = compiler.CompileAssemblyFromSource(parameters, SKIN_SOURCE);
                Assert.False(results.Errors.HasErrors, results.Errors.Count > 0 ? results.Errors[0].ToString() : "");
            }
            return parameters.OutputAssembly;
        }

        /// <summary>
        /// Depth-first: each child and all of its descendants are searched before its next sibling,
        /// and the first match wins; null when nothing matches.
        /// </summary>
        private static T Find<T>(Control parent) where T : Control
        {
            foreach (Control child in parent.Controls)
            {
                T found = child as T ?? Find<T>(child);
                if (found != null) return found;
            }
            return null;
        }

        [Fact]
        public void SkinManagerRunsASkinFileAsBuilderExpressDrivesIt()
        {
            // A unique folder per run holds the compiled skin and the export; the finally block
            // removes it with everything in it.
            string folder = Path.Combine(Path.GetTempPath(), "skin-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                ItemsProvider provider = new ItemsProvider();
                IItem setpoint = provider.Add("nviSetpoint", "105");
                // 35 lies above the 10 to 30 range that the skin's Primary attribute gives the
                // setpoint.
                setpoint.Value = ((INumericType)setpoint.Type).CreateValue(35.0);
                CustomEnumsFactory.Clear();

                SkinManager manager = new SkinManager();
                // With Primary selected, the °C range and unit apply rather than the °F ones; all
                // settings are given before StartTest loads the skin.
                manager.Unit = MeasurementSystem.Primary;
                manager.SkinFile = CompileSkin(folder);
                manager.PollingInterval = 0;
                manager.Provider = provider;
                manager.StartTest();

                Assert.Equal(APPLICATION_ID, manager.Skin.ApplicationId);
                // The second version string passed to Initialize in the skin source.
                Assert.Equal(new Version(1, 2, 0, 0), manager.Skin.SkinVersion);
                SkinTab shown = Find<SkinTab>(manager);
                // The first tab added, "Setpoint", is the one shown and selected.
                Assert.Equal("Setpoint", shown.Tab.Name);
                Assert.Same(shown.Tab, manager.Skin.Tabs.SelectedTab);
                // The custom tab comes from the plug-in assembly the skin names, listed beside the others.
                Assert.Equal("Charts", ExtensionTab.Listed.Tab.Name);

                // 35 °C is above the setpoint's 30 °C limit: forcing writes the limit to the device.
                Assert.False(manager.CheckConsistence());
                Assert.True(manager.ForceConsistency());
                // Forcing writes the upper limit, 30, compared to three decimal places.
                Assert.Equal(30.0, ((INumericValue)setpoint.Value).ToNumeric(), 3);

                SummaryTabs summaries = manager.GetSummaryTabs();
                // Only one of the three tabs yields a summary, titled with the description
                // "Summary" given to the "Overview" tab.
                Assert.Equal(1, summaries.Count);
                Assert.Equal("Summary", summaries[0].Title);
                // The name comes from DisplayDetails; the value is formatted "0.0" in the current
                // culture, followed by the unit.
                Assert.Equal(new[] { "Comfort setpoint", 30.0f.ToString("0.0") + " °C" }, new[] { summaries[0][0].Name, summaries[0][0].Value });

                string export = Path.Combine(folder, "summary.txt");
                manager.ExportSummaryTabs(export);
                // The exported lines are the summary title, the tab's third constructor argument,
                // then name and value each followed by a tab, and a final empty line.
                Assert.Equal(new[] { "Summary", "Comfort temperature", "Comfort setpoint\t" + 30.0f.ToString("0.0") + " °C\t", "" }, File.ReadAllLines(export));

                manager.Stop();
                // Stop unloads the skin and removes the tab control from the manager; the manager
                // is disposed only afterwards.
                Assert.Null(manager.Skin);
                Assert.Null(Find<SkinTab>(manager));
                manager.Dispose();
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
