using System;
using System.Diagnostics;
using System.IO;

namespace JALBERIO.Utilities.Tracer
{
    /// <summary>
    /// Program log. Messages go to the Trace listeners; the instance a program creates at start-up
    /// adds a log file beside the program (&lt;program&gt;.log).
    /// </summary>
    public class LogTracer
    {
        private static TextWriterTraceListener m_fileListener;

        /// <summary>
        /// With enableLogFile the log file is opened, emptied first when newLogSession is set and
        /// appended to otherwise. Without it, messages reach only the other Trace listeners.
        /// </summary>
        public LogTracer(bool newLogSession, bool enableLogFile)
        {
            if (enableLogFile && m_fileListener == null)
            {
                string program = Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName);
                string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, program + ".log");
                m_fileListener = new TextWriterTraceListener(new StreamWriter(path, !newLogSession));
                Trace.Listeners.Add(m_fileListener);
                Trace.AutoFlush = true;
            }
            WriteMessage("Log session started");
        }

        public static void WriteMessage(string message)
        {
            Write("INFO", message);
        }

        public static void WriteWarning(string message)
        {
            Write("WARNING", message);
        }

        public static void WriteError(string message)
        {
            Write("ERROR", message);
        }

        /// <summary>
        /// The message followed by the exception with its stack trace and inner exceptions.
        /// </summary>
        public static void WriteException(string message, Exception ex)
        {
            Write("EXCEPTION", message + Environment.NewLine + ex);
        }

        private static void Write(string level, string message)
        {
            Trace.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " [" + level + "] " + message);
        }
    }
}
