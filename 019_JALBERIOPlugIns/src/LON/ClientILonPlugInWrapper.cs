/*
 * Client-side wrapper that exposes a LON plug-in through ILonPlugIn. Each member shown here
 * forwards to the wrapped instance held by the base wrapper. The two events are not forwarded
 * directly; they are registered through the base class's event proxy under the event's name.
 * LonPlugInsManager creates these wrappers with a null sponsor.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.PlugIns.LON
{
    public class ClientILonPlugInWrapper : ClientIPlugInWrapper, ILonPlugIn
    {
        /// <summary>
        /// Shared by all wrappers; each construction adds one.
        /// </summary>
        internal static int activeClientILonPlugInWrappers = 0;

        public ClientILonPlugInWrapper(ILonPlugIn plugIn,
            PlugInSponsor sponsor) :
            base(plugIn, sponsor)
        {
            activeClientILonPlugInWrappers++;
        }
        /// <summary>
        /// Hides the base property so members here see the wrapped object as ILonPlugIn; the cast
        /// throws if the base holds any other type.
        /// </summary>
        protected new ILonPlugIn theRemotePlugIn
        {
            get
            {
                return (ILonPlugIn)base.theRemotePlugIn;
            }
        }

        public bool attachToNID(string neuronID)
        {
            return (theRemotePlugIn as ILonPlugIn).attachToNID(neuronID);
        }

        public ILonPlugInInfo plugInType
        {
            get
            {
                return (theRemotePlugIn as ILonPlugIn).plugInType;
            }
        }

        public string neuronID
        {
            get
            {
                return (theRemotePlugIn as ILonPlugIn).neuronID;
            }
        }

        public bool operationRunning
        {
            get
            {
                return (theRemotePlugIn as ILonPlugIn).operationRunning;
            }
        }

        public int MeasurementSystemIndex
        {
            get
            {
                return (theRemotePlugIn as ILonPlugIn).MeasurementSystemIndex;
            }
            set
            {
                (theRemotePlugIn as ILonPlugIn).MeasurementSystemIndex = value;
            }

        }
        
        public DownloadResult downloadApplication(string applicationFileName)
        {
            return (theRemotePlugIn as ILonPlugIn).downloadApplication(applicationFileName);
        }

        public DownloadResult downloadGWFirmware(string gwFirmwareFilename)
        {
            return (theRemotePlugIn as ILonPlugIn).downloadGWFirmware(gwFirmwareFilename);
        }

        public event EventHandler lonPlugInEvent
        {
            // Subscriptions go through the base proxy under the event's own name, while removal
            // passes only the handler.
            add { addEventProxy("lonPlugInEvent", value); }
            remove { removeEventProxy(value); }
        }

        public event EventHandler progress
        {
            add { addEventProxy("progress", value); }
            remove { removeEventProxy(value); }
        }
    }
}
