using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ComponentGo.Calendars;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.UI.Editors;
using Xunit;

// The forms and calendars draw through one GDI+; tests run one after the other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace UIEditors.Tests
{
    public class SchedulerTests
    {
        static readonly DateTime Day = new DateTime(2000, 1, 1);

        /// <summary>
        /// Weekly occupancy: 25 records of group, hour, minute, status and day mask.
        /// </summary>
        internal static IStructType OccupancyType()
        {
            IStructType record = new StructType("SNVT_40052", eEditingType._STRUCT,
                new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 4), new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 24),
                new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 59),
                new EnumType("SNVT_109", eEditingType._ENUM, "OC_OCCUPIED", "OC_UNOCCUPIED", "OC_BYPASS", "OC_STANDBY"),
                new EnumType("DAY_MASK", eEditingType._ENUM));
            return new StructType("SNVT_40050", eEditingType._SCHEDULER, Enumerable.Repeat((IType)record, 25).ToArray());
        }

        /// <summary>
        /// On/off events: 10 records of begin hour and minute, end hour and minute, status and day
        /// mask.
        /// </summary>
        internal static IStructType OnOffType()
        {
            NumType hour = new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 24);
            NumType minute = new NumType("N2_Region_2", eEditingType._NUMERIC, 0, 59);
            IStructType record = new StructType("SNVT_40062", eEditingType._STRUCT, hour, minute, hour, minute,
                new EnumType("SNVT_109", eEditingType._ENUM, "OC_OCCUPIED", "OC_UNOCCUPIED", "OC_BYPASS", "OC_STANDBY"),
                new EnumType("DAY_MASK", eEditingType._ENUM));
            return new StructType("SNVT_40060", eEditingType._SCHEDULER, Enumerable.Repeat((IType)record, 10).ToArray());
        }

        static IStructValue EmptyOccupancy(IStructType type)
        {
            return (IStructValue)type.CreateValue(Enumerable.Range(0, 25).Select(i =>
                (IValue)((IStructType)type.Fields[i]).CreateValue(new object[] { i / 5, 0, 0, 255, 0 }
                    .Select((v, f) => ((IStructType)type.Fields[i]).Fields[f].CreateValue(v)).ToArray())).ToList());
        }

        static int[] Record(IValue value, int index)
        {
            return ((IStructValue)((IStructValue)value).Fields[index]).Fields
                .Select(f => f is IEnumValue ? ((IEnumValue)f).ToNumeric() : (int)((INumericValue)f).ToNumeric()).ToArray();
        }

        [Fact]
        public void OccupancySchedulerTurnsTheDrawnAndMovedEventIntoWeeklyRecords()
        {
            var scheduler = JALBERIO.FX.UI.Schedulers.SchedulerBuilder.GetScheduler(EmptyOccupancy(OccupancyType()));
            UserControl control = (UserControl)scheduler;
            using (Form host = new Form())
            {
                host.Controls.Add(control);
                host.Show();
                // Group 1 holds Monday and Tuesday.
                UiDriver.Find<CheckBox>(control, "checkBox_00").Checked = true;
                UiDriver.Find<CheckBox>(control, "checkBox_01").Checked = true;
                ResourceScheduler calendar = UiDriver.Find<ResourceScheduler>(control);

                UiDriver.Drag(calendar, UiDriver.Cell(calendar, 0, Day.AddHours(8)), UiDriver.Cell(calendar, 0, Day.AddHours(11.5)));
                UiDriver.ChooseStatus(control, 0);
                Appointment drawn = calendar.Appointments.Cast<Appointment>().Single();
                Assert.Equal(new[] { Day.AddHours(8), Day.AddHours(12) }, new[] { drawn.DateBegin, drawn.DateEnd });

                // Dragged one hour later.
                Point inside = UiDriver.Cell(calendar, 0, Day.AddHours(10));
                UiDriver.Drag(calendar, inside, new Point(inside.X + 2 * calendar.CellWidth, inside.Y));
                Assert.Equal(new[] { Day.AddHours(9), Day.AddHours(13) }, new[] { drawn.DateBegin, drawn.DateEnd });

                IValue value = scheduler.NewValue;
                Assert.Equal("SNVT_40050", value.Type.ID);
                // Group, hour, minute, status (0 occupied, 1 unoccupied, 255 none), days (Mon 2 + Tue 4).
                Assert.Equal(new[] { 0, 9, 0, 0, 6 }, Record(value, 0));
                Assert.Equal(new[] { 0, 13, 0, 1, 6 }, Record(value, 1));
                Assert.Equal(new[] { 0, 0, 0, 255, 0 }, Record(value, 2));
                Assert.Equal(new[] { 4, 0, 0, 255, 0 }, Record(value, 24));
            }
        }

        [Fact]
        public void OnOffSchedulerOfTheEditorWritesOneEventForTheDaysWithTheSameTimes()
        {
            StructItem item = new StructItem("Heating program", OnOffType());
            IItemEditor editor = new EditorFactory().CreateEditor(eMeasureSystem.SI, item);
            Form form = (Form)editor;
            Assert.Equal("FrmSchedulerEditor", form.GetType().Name);
            form.Show();
            ResourceScheduler calendar = UiDriver.Find<ResourceScheduler>(form);
            UserControl scheduler = (UserControl)calendar.Parent;

            // Wednesday and Thursday, 07:00 to 09:00, in the second status (Standby, 3).
            foreach (int day in new[] { 2, 3 })
            {
                UiDriver.Drag(calendar, UiDriver.Cell(calendar, day, Day.AddHours(7)), UiDriver.Cell(calendar, day, Day.AddHours(8.5)));
                UiDriver.ChooseStatus(scheduler, 1);
            }
            Assert.Equal(2, calendar.Appointments.Count);

            UiDriver.Click(form, "btnApply");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            // Begin hour and minute, end hour and minute, status, days (Wed 8 + Thu 16).
            Assert.Equal(new[] { 7, 0, 9, 0, 3, 24 }, Record(item.Value, 0));
            Assert.Equal(new[] { 0, 0, 0, 0, 255, 0 }, Record(item.Value, 1));
            Assert.Same(item.Value.Type, editor.Value.Type);
        }
    }
}
