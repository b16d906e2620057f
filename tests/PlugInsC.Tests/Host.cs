using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace PlugInsC.Tests
{
    /// <summary>
    /// What the tests need of FX Builder: its database, the sample application and a user for the plug-in's modal
    /// window.
    /// </summary>
    static class Host
    {
        public static readonly string DataPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");

        public static readonly string SampleApd = Path.Combine(DataPath, "Samples", "AHUSample.apd");

        /// <summary>
        /// What the last action threw (the window is then closed): the test rethrows it once the modal call returns.
        /// </summary>
        public static Exception Failure;

        /// <summary>
        /// Runs action on the first open form of type T once the modal call has shown it; closes every open form if
        /// the action throws or no such form appears within 20 seconds.
        /// </summary>
        public static void WhenShown<T>(Action<T> action) where T : Form
        {
            Failure = null;
            Timer timer = new Timer();
            DateTime started = DateTime.Now;
            timer.Interval = 100;
            timer.Tick += delegate
            {
                T form = Application.OpenForms.OfType<T>().FirstOrDefault();
                if (form != null && form.Visible)
                {
                    timer.Stop();
                    try
                    {
                        action(form);
                    }
                    catch (Exception e)
                    {
                        Failure = e;
                        CloseAll();
                    }
                }
                else if ((DateTime.Now - started).TotalSeconds > 20)
                {
                    timer.Stop();
                    Failure = new TimeoutException(typeof(T).Name + " was not shown");
                    CloseAll();
                }
            };
            timer.Start();
        }

        public static void ThrowIfFailed()
        {
            if (Failure != null)
                throw new InvalidOperationException("The window's user failed", Failure);
        }

        /// <summary>
        /// Calls the control's own event handler, as the control's event would.
        /// </summary>
        public static void Call(object control, string handler, params object[] args)
        {
            control.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, args);
        }

        private static void CloseAll()
        {
            foreach (Form open in Application.OpenForms.Cast<Form>().ToArray())
            {
                open.DialogResult = DialogResult.Cancel;
                open.Dispose();
            }
        }
    }
}
