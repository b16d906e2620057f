/*
 * Holds the target device, application file name, blocking flag and subscribers for a download of
 * an application file to a device. The helper methods do four things: check that the file exists,
 * build a network profile from the first "Profile" child of an XML root, send progress to a
 * listener, and turn a long-operation result into a plug-in status before raising the result
 * event. The private fields are the shared state, and derived classes use device and _progress
 * directly.
 */
using System;
using System.Xml;
using System.IO;
using System.Diagnostics;
using System.Runtime.CompilerServices;

using JALBERIO.Network.LON.LoomWrapper;
using JALBERIO.PlugIns.LON.Common;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Common;
using JALBERIO.Common;
using JALBERIO.FX.Types;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    /// <summary>
    /// This class allows to download an apd onto a vav controller
    /// </summary>
    public class FXAPDDownloader
    {
        #region apd downloader
        /// <summary>
        /// Write-only: the value goes into the protected device field for derived code.
        /// </summary>
        public LoomNetworkDevice networkDevice
        {
            set { device = value; }
        }
        public String applicationFileName
        {
            get { return _apdFileName; }
            set { _apdFileName = value; }
        }
        /// <summary>
        /// Kept in _bSynchronous. Nothing in this class reads it.
        /// </summary>
        public Boolean BlockingDownload
        {
            get { return _bSynchronous; }
            set { _bSynchronous = value; }
        }
        public event LongOperationExecutionResult result
        {
            // Synchronized add and remove lock on the instance, so concurrent subscriptions do not
            // overwrite each other's change to the delegate chain. The progress accessors take no
            // such lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { _executionResult += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { _executionResult -= value; }
        }
        public event LongOperationProgressUpdate progress
        {
            add { _progress += value; }
            remove { _progress -= value; }
        }
        public LongOperationResult operationStatus
        {
            get
            {
                throw new Exception("TO BE IMPLEMENTED");
            }
        }
        #endregion
        #region Privates/Protected
        protected const String XML_ELEM_PROFILE = "Profile";
        protected const String XML_EXPORT_SECTION = "Export";
        protected const String XML_EXPORT_DISPLAY = "Display";
        protected const String DB_TYPE_PATH_DATABASE_RELATIVE = "DataBase\\Types";
        protected const String SNVT_FILE = "SNVTs.xml";
        private LongOperationExecutionResult _executionResult;
        protected LongOperationProgressUpdate _progress;
        private Boolean _bSynchronous;
        protected LoomNetworkDevice device;
        private String _apdFileName;
        #endregion
        #region Longoperation requirements
        /// <summary>
        /// Completion callback for the asynchronous operation. It sends the raw result and, in the
        /// resultData slot, the converted plug-in status; the incoming resultData is not passed on.
        /// With no result subscriber it does nothing.
        /// </summary>
        protected void longDownloadAsynchresult(Object sender, LongOperationResult operationResult, Object resultData)
        {
            if (_executionResult != null)
            {
                System.Diagnostics.Trace.WriteLine("apd download completed event tid=" + System.Threading.Thread.CurrentThread.GetHashCode());
                _executionResult(this, operationResult, convertLongOperationResult2LonPlugInOperationResult(operationResult));
            }
        }

        #endregion
        #region Operatives
        /// <summary>
        /// Wraps the value and message in a LongOperationProgress and passes it to the given
        /// listener. A null listener makes this a no-op.
        /// </summary>
        protected void progrUpdate(LongOperationProgressUpdate progrListener, Int32 progress, String msg)
        {
            if (progrListener != null)
            {
                LongOperationProgress progr = new LongOperationProgress();
                progr.actionDescr = msg;
                progr.progress = progress;
                progrListener(this, progr);
            }
        }
        /// <summary>
        /// Returns true only when a file exists at the path. The file's contents are not opened or
        /// checked here.
        /// </summary>
        protected Boolean loadAPD(String apdFileName)
        {
            Boolean bSuccess = false;
            if (System.IO.File.Exists(apdFileName))
            {
                bSuccess = true;
            }
            return (bSuccess);
        }
        /// <summary>
        /// Type definitions come from DataBase\Types\SNVTs.xml under the application base
        /// directory, obtained through TypeBuilderEx.GetInstance.
        /// </summary>
        protected NetworkProfile createNetProfile(XmlElement rootEl)
        {
            TypeBuilderEx typeBuilder = TypeBuilderEx.GetInstance(System.IO.Path.Combine(
                System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DB_TYPE_PATH_DATABASE_RELATIVE), SNVT_FILE));

            ApdNetworkProfileBuilder withExplicitLinkAssoc = new ApdNetworkProfileBuilder(typeBuilder);
            XmlElement networkProfileElem = null;
            // The loop casts every child node to XmlElement, so a text or comment node among the
            // children throws InvalidCastException. If no child is named Profile, Build receives
            // null.
            foreach(XmlElement el in rootEl.ChildNodes)
            {
                if (el.Name == XML_ELEM_PROFILE)
                {
                    networkProfileElem = el;
                    break;
                }
            }
            return withExplicitLinkAssoc.Build(networkProfileElem);
        }
        #endregion
        #region Conversions
        /// <summary>
        /// Four results map one to one, for example DevnotManageable to Mismatch. Every other value
        /// becomes DOWNLOAD_FAILED.
        /// </summary>
        protected LonPlugInOperationStatus convertLongOperationResult2LonPlugInOperationResult(LongOperationResult longOpRes)
        {
            switch (longOpRes)
            {
                case LongOperationResult.Skipped: return LonPlugInOperationStatus.Skipped;
                case LongOperationResult.DevnotManageable: return LonPlugInOperationStatus.Mismatch;
                case LongOperationResult.UserDateTimeNotEqualDeviceDateTime: return LonPlugInOperationStatus.DateTimeNotSet;
                case LongOperationResult.SUCCESS: return LonPlugInOperationStatus.DOWNLOAD_COMPLETED;
                default: return LonPlugInOperationStatus.DOWNLOAD_FAILED;
            }
        }
        #endregion
    }
}
