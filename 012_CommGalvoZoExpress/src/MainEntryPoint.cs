using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Threading;

namespace CommGalvoZoExpress
{
    /// <summary>
    /// Summary description for MainEntryPoint.
    /// </summary>
    public class MainEntryPoint
    {
        /// <summary>
        /// Windows Forms needs a single-threaded apartment for dialogs and COM controls.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // A thread's name can be set only once, so it is set here first.
            Thread.CurrentThread.Name = "MainGUI";
            
            mainGuiMainLoop();

        }
        /// <summary>
        /// Application.Run blocks until the main form closes, which is why Stop comes after it.
        /// </summary>
        static void mainGuiMainLoop()
        {
            // Catch unhandled exceptions and dispay a dialog to the user
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(Application_ThreadException);

            // Create the LON Application Engine
            Engine processLonProApp = new Engine();

            // Start the Application
            processLonProApp.Start();

            // Run in foreground
            Application.Run(processLonProApp.MainForm);

            // Capture the application exit, and stop the processing
            processLonProApp.Stop();

            return;

        }

        /// <summary>
        /// This only fires for exceptions raised on the UI thread during the message loop, so it
        /// must be hooked before Application.Run.
        /// </summary>
        private static void Application_ThreadException(object sender,System.Threading.ThreadExceptionEventArgs e)
        {

            DialogResult result = MessageBox.Show(e.Exception.Message + "\n" 
                + e.Exception.StackTrace, "General Unhandled Error", 
                MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop);
            
            
            // Retry and Ignore both just return and keep the message loop running. Abort closes
            // the forms so Application.Run returns, and Stop still runs.
            if (result == DialogResult.Abort)
                            Application.Exit();
        }

    }
}
