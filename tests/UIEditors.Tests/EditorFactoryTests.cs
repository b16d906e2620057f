/*
 * Tests EditorFactory against types built from the shipped database: each type ID should yield a
 * named dialog class, and two dialogs are driven through their controls with UiDriver. The enum
 * test picks a state and reads the value back. The struct test opens a field's nested dialog by a
 * double-click, answers it from a timer, then applies the whole struct.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.Common;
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
        /// <summary>
        /// A static constructor runs before any static member is used, so SchedulerTests calling
        /// Type also get the Data folder next to the test assembly set up first.
        /// </summary>
        static EditorFactoryTests()
        {
            // The UoM manager reads Units.xml from the data folder.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(EditorFactoryTests).Assembly.Location), "Data"));
        }

        /// <summary>
        /// A type of the shipped database, built as the program builds it.
        /// </summary>
        internal static IType Type(string id)
        {
            return TypeBuilder.GetInstance().Build(id);
        }

        static IItemEditor Edit(IItem item)
        {
            // The editor is shown modeless so the test keeps running and can drive its controls;
            // the cast needs every editor from the factory to be a Form.
            IItemEditor editor = new EditorFactory().CreateEditor(eMeasureSystem.SI, item);
            ((Form)editor).Show();
            return editor;
        }

        [Fact]
        public void CreateEditorGivesTheDialogOfTheEditingKind()
        {
            var items = new[]
            {
                Tuple.Create("105", "FrmNumeric"),
                Tuple.Create("108", "FrmEnum"),
                Tuple.Create("40062", "FrmStructItem"),
                Tuple.Create("95", "FrmStructItem"),
                Tuple.Create("40060", "FrmSchedulerEditor"),
            };
            // The runtime class name is compared, so a renamed dialog class fails here even if it
            // still edits the type.
            foreach (var item in items)
                Assert.Equal(item.Item2, new EditorFactory().CreateEditor(eMeasureSystem.SI, ItemBuilder.Build("point", Type(item.Item1))).GetType().Name);
        }

        [Fact]
        public void ValuesEnteredInTheDialogsComeBackToTheItems()
        {
            // SNVT_hvac_mode: the list shows the item's state (value, name) and makes the value from the one picked.
            IItem mode = ItemBuilder.Build("mode", Type("108"));
            mode.Value = mode.Type.CreateValue(1);
            IItemEditor editor = Edit(mode);
            ComboBox states = UiDriver.Find<ComboBox>((Form)editor, "cmbStates");
            Assert.Equal("(1,HVAC_HEAT)", states.Text);
            states.SelectedIndex = 3;
            UiDriver.Click((Form)editor, "setValueBt");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            // The test copies the editor's value into the item itself before reading the state
            // back.
            mode.Value = editor.Value;
            Assert.Equal("HVAC_COOL", ((IEnumValue)mode.Value).ToState().Name);
        }

        [Fact]
        public void StructDialogEditsAFieldWithItsOwnDialog()
        {
            // SNVT_switch: a level and a switch state.
            IItem sw = ItemBuilder.Build("switch", Type("95"));
            IItemEditor editor = Edit(sw);
            DataGridView grid = UiDriver.Find<JALBERIOGrid>((Form)editor).InnerGrid;
            Assert.Equal(new object[] { "value", "state" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value).ToArray());

            // The user double-clicks the state row and picks SW_ON in the dialog that opens.
            Timer answer = new Timer { Interval = 50 };
            // A WinForms timer ticks through this thread's message loop, so it can answer the
            // nested dialog while the double-click call below has not returned; it checks every 50
            // ms until a form named FrmEnum is open and stops itself then.
            answer.Tick += delegate
            {
                Form nested = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "FrmEnum");
                if (nested == null)
                    return;
                answer.Stop();
                UiDriver.Find<ComboBox>(nested, "cmbStates").SelectedIndex = 1;
                UiDriver.Click(nested, "setValueBt");
            };
            answer.Start();
            // OnCellDoubleClick is protected, so it is called by reflection; the arguments are
            // column 1 and row 1, the value cell of the state row.
            typeof(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(grid, new object[] { new DataGridViewCellEventArgs(1, 1) });

            Assert.Equal("(1,SW_ON)", grid.Rows[1].Cells[1].Value.ToString());
            UiDriver.Click((Form)editor, "setValueBt");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            // Field 1 is the state, and the SW_ON choice is numeric 1.
            Assert.Equal(1, ((IEnumValue)((IStructValue)editor.Value).Fields[1]).ToNumeric());
        }
    }
}
