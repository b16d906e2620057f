/*
 * Holds the fixed settings for one trend upload (the device, whether to clear its buffer, and a
 * target folder and time) and builds the output file path from them.
 */
using System;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    public class TrendUploadOptions
    {
        private IFxDevice _Device;
        private bool _bClearBuffer;
        private string _FilePath;
        private DateTime _TimeStamp;
        /// <summary>
        /// Internal, so only code in this assembly creates instances; there are no setters, so the
        /// values stay as given here.
        /// </summary>
        internal TrendUploadOptions(IFxDevice device, bool EnableClearBuffer, string FilePath, DateTime TimeStamp)
        {
            this._Device = device;
            this._bClearBuffer = EnableClearBuffer;
            this._FilePath = FilePath;
            this._TimeStamp = TimeStamp;
        }
        public IFxDevice Device { get { return this._Device; } }
        public bool ClearBufferEnabled { get { return this._bClearBuffer; } }
        public string FileName
        {
            get
            {
                // The device must also be an IN2Device or the cast throws. The day and month names
                // follow the current culture, and the time uses an underscore because colons are
                // not allowed in Windows file names.
                string trendPrpName = _FilePath + "\\" + ((IN2Device)_Device).Name + "_" + ((IN2Device)_Device).N2Address + " - " + _TimeStamp.ToString("dddd dd MMMM yyyy")
                                        + " - " + _TimeStamp.ToString("HH_mm") + ".jtf";
                return trendPrpName;
            }
        }
    }
}
