using System;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Base of the explorers' command arguments: the command, and whether a handler allows it.
    /// CanExecute starts false, so a command runs only when a preview handler grants it (or the
    /// explorer invokes it without preview).
    /// </summary>
    public class CommandEventArgs : EventArgs
    {
        private CommandType mCommandType;
        private bool mCanExecute = false;
        private IDisplayApplication mApplication;

        public CommandEventArgs(CommandType commandType)
        {
            mCommandType = commandType;
        }

        public CommandEventArgs(CommandType commandType, IDisplayApplication application)
            : this(commandType)
        {
            mApplication = application;
        }

        /// <summary>
        /// The application, when the command is on the application node.
        /// </summary>
        public IDisplayApplication Application
        {
            get { return mApplication; }
        }

        public CommandType CommandType
        {
            get { return mCommandType; }
            set { mCommandType = value; }
        }

        public bool CanExecute
        {
            get { return mCanExecute; }
            set { mCanExecute = value; }
        }
    }
}
