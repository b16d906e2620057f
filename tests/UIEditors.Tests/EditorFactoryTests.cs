using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.UI.Editors;
using JALBERIO.UI.UserControls.TableDataGridView;
using Xunit;

namespace UIEditors.Tests
{
    public class EditorFactoryTests
    {
        static EditorFactoryTests()
        {
            // The UoM manager reads Units.xml from the data folder.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(EditorFactoryTests).Assembly.Location), "Data"));
        }

        static Item Leaf(string name, TypeBase type, object value)
        {
            return new Item(name, type) { Value = type.CreateValue(value) };
        }

        static IItemEditor Edit(IItem item)
        {
            IItemEditor editor = new EditorFactory().CreateEditor(eMeasureSystem.SI, item);
            ((Form)editor).Show();
            return editor;
        }

        [Fact]
        public void CreateEditorGivesTheDialogOfTheEditingKind()
        {
            EnumType pump = new EnumType("DIGITAL", eEditingType._SIGNAL_ASSIGNMENT, "Off", "On") { ChannelType = eChannelType.DIGITAL };
            NumType sensor = new NumType("N2_Region_2", eEditingType._SIGNAL_ASSIGNMENT, 0, 100) { ChannelType = eChannelType.ANALOG };
            var items = new[]
            {
                Tuple.Create((IItem)Leaf("setpoint", new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 100), 21), "FrmNumeric"),
                Tuple.Create((IItem)Leaf("address", new NumType("N2_Region_2", eEditingType._IP_NUMERIC, 0, uint.MaxValue), 0), "FrmIPAddress"),
                Tuple.Create((IItem)Leaf("mode", new EnumType("SNVT_108", eEditingType._ENUM, "Auto", "Heat"), 0), "FrmEnum"),
                Tuple.Create((IItem)Leaf("location", new TextType("SNVT_36", 31), "hall"), "FrmText"),
                Tuple.Create((IItem)Leaf("alarms", new NumType("N2_Region_2", eEditingType._BITFIELD, 0, 255) { Length = 1 }, 5), "FrmBitfield"),
                Tuple.Create((IItem)new StructItem("loop", new StructType("SNVT_95", eEditingType._STRUCT, new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 100))), "FrmStructItem"),
                Tuple.Create(ItemBuilder.Build("switch", TypeBuilder.GetInstance().Build("95")), "FrmStructItem"),
                Tuple.Create((IItem)new StructItem("pid", new StructType("PID", eEditingType._PID, new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 100))), "FrmStructItem"),
                Tuple.Create((IItem)new StructItem("program", SchedulerTests.OnOffType()), "FrmSchedulerEditor"),
                Tuple.Create((IItem)Leaf("pump", pump, 1), "FrmDigital"),
                Tuple.Create((IItem)Leaf("sensor", sensor, 20), "FrmAnalog"),
            };
            foreach (var item in items)
                Assert.Equal(item.Item2, new EditorFactory().CreateEditor(eMeasureSystem.SI, item.Item1).GetType().Name);

            Assert.Throws<ArgumentException>(() => new EditorFactory().CreateEditor(eMeasureSystem.SI, Leaf("x", new EnumType("X", eEditingType._UNKNOWN), 0)));
        }

        [Fact]
        public void ValuesEnteredInTheDialogsComeBackToTheItems()
        {
            Item address = Leaf("address", new NumType("N2_Region_2", eEditingType._IP_NUMERIC, 0, uint.MaxValue), 0);
            IItemEditor editor = Edit(address);
            UiDriver.Find<TextBox>((Form)editor, "txtIP").Text = "192.168.1.10";
            UiDriver.Click((Form)editor, "btnOK");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            address.Value = editor.Value;
            Assert.Equal(IPAddress.Parse("192.168.1.10").Address, (long)((INumericValue)address.Value).InternalValue);

            Item mode = Leaf("mode", new EnumType("SNVT_108", eEditingType._ENUM, "Auto", "Heat", "Cool"), 1);
            editor = Edit(mode);
            ComboBox states = UiDriver.Find<ComboBox>((Form)editor, "cmbStates");
            Assert.Equal("Heat", states.SelectedItem);
            states.SelectedIndex = 2;
            UiDriver.Click((Form)editor, "setValueBt");
            mode.Value = editor.Value;
            Assert.Equal(2, ((IEnumValue)mode.Value).ToNumeric());

            // A shipped enum type (SNVT_occupancy) makes the value from the text its list shows.
            IItem occupancy = ItemBuilder.Build("occupancy", TypeBuilder.GetInstance().Build("109"));
            editor = Edit(occupancy);
            UiDriver.Find<ComboBox>((Form)editor, "cmbStates").SelectedIndex = 3;
            UiDriver.Click((Form)editor, "setValueBt");
            Assert.Equal(3, ((IEnumValue)editor.Value).ToNumeric());

            Item location = Leaf("location", new TextType("SNVT_36", 31), "hall");
            editor = Edit(location);
            TextBox text = UiDriver.Find<TextBox>((Form)editor, "txtValue");
            Assert.Equal(new object[] { "hall", 31 }, new object[] { text.Text, text.MaxLength });
            text.Text = "boiler room";
            UiDriver.Click((Form)editor, "setValueBt");
            location.Value = editor.Value;
            Assert.Equal("boiler room", ((ITextValue)location.Value).ValueAsString);

            Item pump = Leaf("pump", new EnumType("DIGITAL", eEditingType._SIGNAL_ASSIGNMENT, "Off", "On") { ChannelType = eChannelType.DIGITAL }, 0);
            editor = Edit(pump);
            UiDriver.Find<RadioButton>((Form)editor, "rdbtnOn").Checked = true;
            UiDriver.Click((Form)editor, "btnOK");
            pump.Value = editor.Value;
            Assert.Equal(1, ((IEnumValue)pump.Value).ToNumeric());
        }

        [Fact]
        public void StructDialogEditsAFieldWithItsOwnDialog()
        {
            StructItem loop = new StructItem("loop", new StructType("PID", eEditingType._PID,
                new EnumType("SNVT_108", eEditingType._ENUM, "Auto", "Heat", "Cool") { FieldName = "mode" },
                new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 100) { FieldName = "gain" }));
            IItemEditor editor = Edit(loop);
            DataGridView grid = UiDriver.Find<JALBERIOGrid>((Form)editor).InnerGrid;
            Assert.Equal(new object[] { "mode", "gain" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value).ToArray());

            // The user double-clicks the mode row and picks Cool in the dialog that opens.
            Timer answer = new Timer { Interval = 50 };
            answer.Tick += delegate
            {
                Form nested = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "FrmEnum");
                if (nested == null)
                    return;
                answer.Stop();
                UiDriver.Find<ComboBox>(nested, "cmbStates").SelectedIndex = 2;
                UiDriver.Click(nested, "setValueBt");
            };
            answer.Start();
            typeof(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new DataGridViewCellEventArgs(1, 0) });

            Assert.Equal("Cool", grid.Rows[0].Cells[1].Value.ToString());
            UiDriver.Click((Form)editor, "setValueBt");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            Assert.Equal(2, ((IEnumValue)((IStructValue)editor.Value).Fields[0]).ToNumeric());
        }
    }
}
