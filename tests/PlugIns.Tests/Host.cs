using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;

namespace PlugIns.Tests
{
    /// <summary>
    /// What the tests need of FX Builder: its database, the sample application's profile as it hands it over, and a
    /// user for the plug-in's modal window.
    /// </summary>
    static class Host
    {
        public static readonly string DataPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data");

        /// <summary>
        /// The sample's ApplicationProfile with the item key of each point beside its point key.
        /// </summary>
        public static string SampleProfile()
        {
            XmlDocument app = new XmlDocument();
            app.Load(Path.Combine(DataPath, "Samples", "AHUSample.apd"));
            XmlElement profile = (XmlElement)app.SelectSingleNode("/*/ApplicationProfile");
            foreach (XmlElement point in profile.SelectNodes("ApPoint"))
                point.SetAttribute("ItemKey", point.GetAttribute("Key"));
            return profile.OuterXml;
        }

        /// <summary>
        /// The sample .apd as FX Builder hands it over: the main device application's key (D1), the item key of each
        /// application point beside its point key, and its services area with the address book (empty here).
        /// </summary>
        public static XmlDocument SampleApplication()
        {
            XmlDocument app = new XmlDocument();
            app.Load(Path.Combine(DataPath, "Samples", "AHUSample.apd"));
            app.DocumentElement.AppendChild(app.CreateElement("Key")).InnerText = "D1";
            foreach (XmlElement point in app.SelectNodes("/*/ApplicationProfile/ApPoint"))
                point.SetAttribute("ItemKey", point.GetAttribute("Key"));
            if (app.SelectSingleNode("/*/Services_Area") == null)
                app.DocumentElement.AppendChild(app.CreateElement("Services_Area")).AppendChild(app.CreateElement("AddressBook"));
            return app;
        }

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

        /// <summary>
        /// Answers the next message box with the button of this text (Mono raises a modal form's closing events as
        /// soon as a button sets its DialogResult, so a window that asks before closing asks then). Stop the timer
        /// returned where no box may come.
        /// </summary>
        public static Timer AnswerMessageBox(string button)
        {
            Timer timer = new Timer();
            timer.Interval = 100;
            timer.Tick += delegate
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && f.Visible);
                if (box != null)
                {
                    timer.Stop();
                    box.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick();
                }
            };
            timer.Start();
            return timer;
        }

        public static void ThrowIfFailed()
        {
            if (Failure != null)
                throw new InvalidOperationException("The window's user failed", Failure);
        }

        private static void CloseAll()
        {
            foreach (Form open in Application.OpenForms.Cast<Form>().ToArray())
            {
                open.DialogResult = DialogResult.Cancel;
                open.Dispose();
            }
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).First();
        }
    }
}
