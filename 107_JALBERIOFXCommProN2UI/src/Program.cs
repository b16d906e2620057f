/*
 * Starts the Windows Forms application. It registers two handlers that show any unhandled
 * exception in an ExceptionDialog, loads the available plugins, then runs MainUI until that form
 * closes.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.Utilities;

namespace JALBERIO.FXCommProN2.UI
{
    static class Program
    {
        private static Utilities.Tracer.LogTracer trace = new Utilities.Tracer.LogTracer(Properties.Settings.Default.NEW_LOG_SESSION, Properties.Settings.Default.ENABLE_LOG_FILE);
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {

            //UnhandledException 중간에 걸리는 예외를 처리하는 핸들러입니다.
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(_currentDomain_UnhandledException);
            //Main TREAD (GUI ) 예외처리 핸들러 입니다.
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(_application_ThreadException);

            // Runs before any form exists, so an exception here reaches the handlers registered
            // above.
            PluginManager.ReadAvailablePlugins();
            Application.EnableVisualStyles();
            // This must be called before the first window is created, or Windows Forms throws
            // InvalidOperationException.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainUI());
        }
        private static void _currentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // ExceptionObject is typed as object, so a thrown value that is not an Exception
            // leaves ex null and the dialog receives null.
            Exception ex = e.ExceptionObject as Exception;
            JALBERIO.UI.Controls.ExceptionDialog ed = new JALBERIO.UI.Controls.ExceptionDialog();
            ed.Exception = ex;
            ed.ShowDialog();
        }
        private static void _application_ThreadException(object sender, System.Threading.ThreadExceptionEventArgs e)
        {
            JALBERIO.UI.Controls.ExceptionDialog ed = new JALBERIO.UI.Controls.ExceptionDialog();
            ed.Exception = e.Exception;
            ed.ShowDialog();
        }
    }
}
