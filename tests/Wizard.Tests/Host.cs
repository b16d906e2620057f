/*
 * Tests drive windows that block while modal: a WinForms timer polls the open forms until the
 * wanted one is visible, then runs the test's steps on it.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Wizard.Tests
{
    /// <summary>
    /// A user for the modal windows: the buttons' own click handlers, run once the window shows.
    /// </summary>
    static class Host
    {
        internal static void Click(Form form, string button)
        {
            // Finds the handler by name convention, so the method and the control must share the
            // name. A missing one throws instead of passing silently.
            form.GetType().GetMethod(button + "_Click", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(form, new object[] { form.Controls.Find(button, true)[0], EventArgs.Empty });
        }

        internal static void WhenShown<T>(Action<T> action, string typeName = null) where T : Form
        {
            Timer timer = new Timer();
            timer.Interval = 100;
            timer.Tick += delegate
            {
                T form = Application.OpenForms.OfType<T>().FirstOrDefault(f => typeName == null || f.GetType().Name == typeName);
                if (form != null && form.Visible)
                {
                    // The timer is stopped before the action runs, because a modal window opened
                    // inside the action would keep ticking and match again.
                    timer.Stop();
                    action(form);
                }
            };
            timer.Start();
        }
    }
}
