/*
 * Tests the schedule editors by drawing and moving appointments on the ResourceScheduler calendar
 * with UiDriver and reading the records they write. EmptyOccupancy builds a blank week_occupancy
 * value for the occupancy scheduler, and Record flattens one record to integers for comparison.
 * The on/off tests go through the standalone control and through EditorFactory's
 * FrmSchedulerEditor.
 */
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
        /// <summary>
        /// Only the time of day matters: cell positions are looked up as this date plus hours, so
        /// every time in the tests is built from it.
        /// </summary>
        static readonly DateTime Day = new DateTime(2000, 1, 1);

        static IStructValue EmptyOccupancy(IStructType type)
        {
            // Record i gets group i / 5, hour 0, minute 0, status 255 and day mask 0, so records 0
            // to 4 are group 0 and record 24 is group 4; each field of the type must be a
            // five-field struct.
            return type.CreateValue(Enumerable.Range(0, 25).Select(i =>
                (IValue)((IStructType)type.Fields[i]).CreateValue(new object[] { i / 5, 0, 0, 255, 0 }
                    .Select((v, f) => ((IStructType)type.Fields[i]).Fields[f].CreateValue(v)).ToArray())).ToList());
        }

        static int[] Record(IValue value, int index)
        {
            // Enum fields give their numeric state and numeric fields are cast to int, so one
            // array covers every field of a record.
            return ((IStructValue)((IStructValue)value).Fields[index]).Fields
                .Select(f => f is IEnumValue ? ((IEnumValue)f).ToNumeric() : (int)((INumericValue)f).ToNumeric()).ToArray();
        }

        [Fact]
        public void OccupancySchedulerTurnsTheDrawnAndMovedEventIntoWeeklyRecords()
        {
            // week_occupancy: 25 records of group, hour, minute, status and day mask.
            var scheduler = JALBERIO.FX.UI.Schedulers.SchedulerBuilder.GetScheduler(EmptyOccupancy((IStructType)EditorFactoryTests.Type("40050")));
            UserControl control = (UserControl)scheduler;
            // The control sits in a shown form so the pixel-based UiDriver calls meet a laid-out
            // calendar; disposing the form at the end of the block disposes the control with it.
            using (Form host = new Form())
            {
                host.Controls.Add(control);
                host.Show();
                // Group 1 holds Monday and Tuesday.
                UiDriver.Find<CheckBox>(control, "checkBox_00").Checked = true;
                UiDriver.Find<CheckBox>(control, "checkBox_01").Checked = true;
                ResourceScheduler calendar = UiDriver.Find<ResourceScheduler>(control);

                // The drag ends in the cell that begins at 11:30 and the appointment includes that
                // cell, so it ends at 12:00.
                UiDriver.Drag(calendar, UiDriver.Cell(calendar, 0, Day.AddHours(8)), UiDriver.Cell(calendar, 0, Day.AddHours(11.5)));
                UiDriver.ChooseStatus(control, 0);
                Appointment drawn = calendar.Appointments.Cast<Appointment>().Single();
                Assert.Equal(new[] { Day.AddHours(8), Day.AddHours(12) }, new[] { drawn.DateBegin, drawn.DateEnd });

                // Dragged one hour later.
                Point inside = UiDriver.Cell(calendar, 0, Day.AddHours(10));
                // Moving by two cell widths shifts the appointment one hour, from 8–12 to 9–13, so
                // each column is half an hour.
                UiDriver.Drag(calendar, inside, new Point(inside.X + 2 * calendar.CellWidth, inside.Y));
                Assert.Equal(new[] { Day.AddHours(9), Day.AddHours(13) }, new[] { drawn.DateBegin, drawn.DateEnd });

                IValue value = scheduler.NewValue;
                Assert.Equal("SNVT_40050", value.Type.ID);
                // Group, hour, minute, status (0 occupied, 1 unoccupied, 255 none), days (Mon 2 + Tue 4).
                Assert.Equal(new[] { 0, 9, 0, 0, 6 }, Record(value, 0));
                // The end of the appointment is written as a record of its own in status 1, and
                // record 2 keeps the blank values.
                Assert.Equal(new[] { 0, 13, 0, 1, 6 }, Record(value, 1));
                Assert.Equal(new[] { 0, 0, 0, 255, 0 }, Record(value, 2));
                // Record 24 is never touched and keeps group 24 / 5 = 4 from EmptyOccupancy.
                Assert.Equal(new[] { 4, 0, 0, 255, 0 }, Record(value, 24));
            }
        }

        [Fact]
        public void OnOffSchedulerShowsTheHolidayRowAgainForAScheduleWithHolidays()
        {
            JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler scheduler = new JALBERIO.UI.Editors.Items.Schedulers.OnOffScheduler();
            ResourceScheduler calendar = UiDriver.Find<ResourceScheduler>(scheduler);
            // The alternate schedule (40061) has no holiday row; the plain one (40060) has.
            scheduler.HideHoliday = true;
            Assert.Equal(7, calendar.Resources.Count);
            scheduler.HideHoliday = false;
            Assert.Equal(8, calendar.Resources.Count);
            scheduler.DayNames = new[] { "Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun", "Hol" };
            Assert.Equal("Hol", calendar.Resources[7].Text);
        }

        [Fact]
        public void OnOffSchedulerOfTheEditorWritesOneEventForTheDaysWithTheSameTimes()
        {
            // on_off: 10 records of begin hour and minute, end hour and minute, status and day mask.
            IItem item = ItemBuilder.Build("Heating program", EditorFactoryTests.Type("40060"));
            IItemEditor editor = new EditorFactory().CreateEditor(eMeasureSystem.SI, item);
            Form form = (Form)editor;
            Assert.Equal("FrmSchedulerEditor", form.GetType().Name);
            form.Show();
            ResourceScheduler calendar = UiDriver.Find<ResourceScheduler>(form);
            // ChooseStatus needs the scheduler control that owns the status menu, which is the
            // calendar's parent here.
            UserControl scheduler = (UserControl)calendar.Parent;

            // Wednesday and Thursday, 07:00 to 09:00, in the second status (Standby, 3).
            foreach (int day in new[] { 2, 3 })
            {
                // Drawn from the 07:00 cell to the 08:30 cell, so the event ends at 09:00.
                UiDriver.Drag(calendar, UiDriver.Cell(calendar, day, Day.AddHours(7)), UiDriver.Cell(calendar, day, Day.AddHours(8.5)));
                UiDriver.ChooseStatus(scheduler, 1);
            }
            // One appointment per day; on apply the two with the same times go into record 0, and
            // record 1 stays blank.
            Assert.Equal(2, calendar.Appointments.Count);

            // Apply is expected to write into the item itself: unlike the enum dialog test,
            // nothing is copied from editor.Value before item.Value is read.
            UiDriver.Click(form, "btnApply");
            Assert.Equal(DialogResult.OK, editor.DialogResult);
            // Begin hour and minute, end hour and minute, status, days (Wed 8 + Thu 16).
            Assert.Equal(new[] { 7, 0, 9, 0, 3, 24 }, Record(item.Value, 0));
            Assert.Equal(new[] { 0, 0, 0, 0, 255, 0 }, Record(item.Value, 1));
            // The editor's value uses the item's own type instance.
            Assert.Same(item.Value.Type, editor.Value.Type);
        }
    }
}
