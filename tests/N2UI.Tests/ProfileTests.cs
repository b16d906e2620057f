using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.UI;
using JALBERIO.Skin.Core.UI.Controls;
using Xunit;

namespace N2UI.Tests
{
    [Collection("N2 program")]
    public class ProfileTests
    {
        private readonly N2Program _app;

        public ProfileTests(N2Program app)
        {
            _app = app;
            _app.ConnectAndScan();
        }

        [Fact]
        public void ExploredPrnFillsTheProfileTreeWithTheDevicePoints()
        {
            _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
            _app.DeviceMenu("1", "KEY_CM_DEV_EXPLORE_PROFILE");

            TreeView tree = N2Program.Get<TreeView>(_app.Get<object>("_UIProfMngr"), "_tvN2Points");
            string[] points = null;
            _app.Run(() => points = _all(tree.Nodes).Select(n => n.Text).ToArray());
            Assert.Contains(points, p => p.Contains("nvoSupplyTemp"));
        }

        /// <summary>
        /// A commissioning skin as the skin compiler makes one: one tab over the supply temperature
        /// of the FX15's profile (ADF 2).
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
            base.Initialize(""1.0.0.0"", ""1.0.0.0"", ""Tests"", ""{0B5E3F0C-2D41-4C7A-9E0B-5A1D7C3E2F40}"");
            Tabs.Add(new SupplyTab(ConditionStore));
        }
    }

    public class SupplyUnit : EditableUnit
    {
        public SupplyUnit(ConditionStore store) : base(store) { }

        protected override string[] GetPropertiesOrder() { return new string[] { ""Supply"" }; }

        [DisplayDetails(""n2://prn?adf=2"", ""Supply temperature"", true, null, false)]
        [Primary(-40, 100, 0.1, 1, false, ""°C"")]
        [Secondary(-40, 212, 1, 0, false, ""°F"")]
        [TypeConverter(typeof(FloatConverter))]
        public float Supply
        {
            get { return Convert.ToSingle(Read(""Supply"", ""n2://prn?adf=2"")); }
        }
    }

    public class SupplyTab : Tab
    {
        public SupplyTab(ConditionStore store) : base(""Supply"", ""Supply air"", ""Supply temperature"", 0)
        {
            SetEditableUnit(new SupplyUnit(store));
        }
    }
}";

        [Fact]
        public void GraphicCommissioningRunsTheSkinOnTheExploredDevice()
        {
            string skc = Path.Combine(Path.GetTempPath(), "N2UI." + Guid.NewGuid().ToString("N") + ".skc");
            CompilerParameters parameters = new CompilerParameters(new[] { "System.dll", "System.Drawing.dll", "System.Windows.Forms.dll",
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JALBERIO.Skin.Core.dll"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JALBERIO.Common.dll") });
            parameters.OutputAssembly = skc;
            using (CodeDomProvider compiler = CodeDomProvider.CreateProvider("CSharp"))
                Assert.False(compiler.CompileAssemblyFromSource(parameters, SKIN_SOURCE).Errors.HasErrors);
            try
            {
                _app.Select("1");
                _app.AnswerFileDialog(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Samples", "FX15.PRN"));
                _app.Operate(eUIOperationType.ExploreProfile);

                _app.AnswerFileDialog(skc);
                _app.Operate(eUIOperationType.GraphicCommissioning);

                SkinManager skin = null;
                _app.Run(() => skin = Application.OpenForms.Cast<Form>().SelectMany(f => f.Controls.OfType<SkinManager>()).FirstOrDefault());
                Assert.True(skin != null, string.Join(" | ", _app.Messages));
                string tab = null;
                _app.Run(() => tab = skin.Skin.Tabs.SelectedTab.Name);
                Assert.Equal("Supply", tab);
                _app.Run(() => skin.FindForm().Close());
            }
            finally
            {
                File.Delete(skc);
            }
        }

        private static TreeNode[] _all(TreeNodeCollection nodes)
        {
            return nodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(_all(n.Nodes))).ToArray();
        }
    }
}
