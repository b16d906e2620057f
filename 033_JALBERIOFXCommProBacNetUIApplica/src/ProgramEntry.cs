#region Using Directives

using System;
using System.Windows.Forms;
using System.Threading;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;

using JALBERIO.UI.Controls;

using JALBERIO.FXCommProBacNet.UI.Application.Forms;
#endregion

namespace JALBERIO.FXCommProBacNet.UI.Application
{
    static class ProgramEntry
    {
        /// <summary>
        /// trace object
        /// </summary>
        private static LogTracer trace = new LogTracer(Properties.Settings.Default.NEW_LOG_SESSION,
            Properties.Settings.Default.ENABLE_LOG_FILE);
        #region Methods
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // add an handler for trapping unhandled exception for the whole domain
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(_currentDomain_UnhandledException);

            // add an handler for trapping unhandled exception for the UI thread
            System.Windows.Forms.Application.ThreadException += new ThreadExceptionEventHandler(_application_ThreadException);

            // enable the visual style and create the main form
            System.Windows.Forms.Application.EnableVisualStyles();
            // This must be called before any window is created, which is why it runs ahead of Run.
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
            System.Windows.Forms.Application.Run(new MainForm());
        }
        #endregion
		#region Handlers

        /// <summary>
        /// For a non-Exception object, ex is null, and null is what gets logged and shown.
        /// </summary>
        private static void _currentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Exception ex = e.ExceptionObject as Exception;

            // The exception is logged before the dialog, so it is recorded even if showing the
            // dialog fails.
            LogTracer.WriteException("CurrentDomain_UnhandledException ", ex);
            
            // creates the dialog box.
            ExceptionDialog ed = new ExceptionDialog();
            ed.Exception = ex;
            
            // start the dialog
            ed.ShowDialog();

            // terminate the application
            System.Windows.Forms.Application.Exit();
        }

        /// <summary>
        /// Catches exceptions raised on the UI thread. After showing the dialog it exits the
        /// application rather than carrying on.
        /// </summary>
        private static void _application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            LogTracer.WriteException("Application_ThreadException ", e.Exception);
            
            // creates the dialog box.
            ExceptionDialog ed = new ExceptionDialog();
            ed.Exception = e.Exception;
            
            // start the dialog
            ed.ShowDialog();

            // terminate the application
            System.Windows.Forms.Application.Exit();
        }

		#endregion
	}
}
