using System;

namespace JALBERIO.CommPro.VMA
{
    /// <summary>
    /// Class for passing data from Offline to NetworkForm.
    /// </summary>
    public class VMAPBarEventArgs : System.EventArgs
    {
        /// <summary>
        /// href="Value of ProgressBar"
        /// </summary>
        private int _progressBarValue;
        /// <summary>
        /// Free-form payload for handlers. It stays null unless set, because the constructor takes
        /// only the progress-bar value.
        /// </summary>
        private object _userData;

        /// <summary>
        /// Class constructor.
        /// </summary>
        /// <param name="val">Value of ebProgress</param>
        public VMAPBarEventArgs(int val)
        {
            _progressBarValue = val;
        }

        /// <summary>
        /// ProgressBarValue's property.
        /// </summary>
        public int ProgressBarValue
        {
            get
            {
                return _progressBarValue;
            }
            set
            {
                _progressBarValue = value;
            }
        }

        public object UserData
        {
            get { return _userData; }
            set { _userData = value; }
        }
    }
}
