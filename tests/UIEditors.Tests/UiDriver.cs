using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ComponentGo.Calendars;

namespace UIEditors.Tests
{
    /// <summary>
    /// Drives forms and calendars as a user does: clicks, mouse drags and context-menu choices.
    /// </summary>
    static class UiDriver
    {
        public static T Find<T>(Control root, string name) where T : Control
        {
            return (T)root.Controls.Find(name, true).Single();
        }

        public static T Find<T>(Control root) where T : Control
        {
            foreach (Control child in root.Controls)
            {
                if (child is T)
                    return (T)child;
                T inner = Find<T>(child);
                if (inner != null)
                    return inner;
            }
            return null;
        }

        public static void Click(Control root, string button)
        {
            Find<Button>(root, button).PerformClick();
        }

        public static void Mouse(Control control, string what, int x, int y)
        {
            typeof(Control).GetMethod("OnMouse" + what, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
        }

        public static void Drag(Control control, Point from, Point to)
        {
            Mouse(control, "Down", from.X, from.Y);
            Mouse(control, "Move", to.X, to.Y);
            Mouse(control, "Up", to.X, to.Y);
        }

        /// <summary>
        /// A point inside the cell of the row that begins at time: the column from the calendar's
        /// hit test, the row from where a click selects it.
        /// </summary>
        public static Point Cell(ResourceScheduler scheduler, int row, DateTime time)
        {
            int x = Enumerable.Range(0, scheduler.Width).First(px => scheduler.HitDateTimeTest(new Point(px, scheduler.Height - 1)) == time) + 1;
            foreach (int y in Enumerable.Range(0, scheduler.Height))
            {
                Mouse(scheduler, "Down", x, y);
                Mouse(scheduler, "Up", x, y);
                if (scheduler.SelectedResource == row && scheduler.SelectedDateBegin == time)
                    return new Point(x, y + scheduler.RowHeight / 2);
            }
            throw new InvalidOperationException("No cell for row " + row);
        }

        /// <summary>
        /// Picks a status in the menu the scheduler shows over a selection.
        /// </summary>
        public static void ChooseStatus(UserControl scheduler, int status)
        {
            System.Type type = scheduler.GetType();
            while (type.GetField("StatusContextMenu", BindingFlags.Instance | BindingFlags.NonPublic) == null)
                type = type.BaseType;
            ContextMenu menu = (ContextMenu)type.GetField("StatusContextMenu", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(scheduler);
            menu.MenuItems[0].MenuItems[status].PerformClick();
        }
    }
}
