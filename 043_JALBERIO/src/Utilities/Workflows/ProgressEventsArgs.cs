using System;

namespace JALBERIO.Utilities.Workflows
{
    /// <summary>
    /// Progress of a step's running action: a percentage and a message.
    /// </summary>
    public class ProgressEventsArgs : EventArgs
    {
        private int mPercent;
        private string mMessage;

        public ProgressEventsArgs(int percent, string message)
        {
            mPercent = percent;
            mMessage = message;
        }

        public int Percent
        {
            get { return mPercent; }
        }

        public string Message
        {
            get { return mMessage; }
        }
    }
}
