/*
 * Main window of the generic device plug-in, which shows a device's network profile in the profile
 * browser set up by the designer partial. Exploration events and the form becoming visible both
 * pass a profile and its asynchronous value provider to _setNewNetworkProfile, which moves the
 * update onto the browser's UI thread before assigning them.
 */
using System;

using JALBERIO.PlugIns.LON.FXPlugIn;
using JALBERIO.Network.LON;
using JALBERIO.PlugIns.LON.Common;
using JALBERIO.Network;

namespace JALBERIO.PlugIns.LON.GenericPlugIn
{
    /// <summary>
    /// Matches the signature of _setNewNetworkProfile so that method can re-invoke itself through
    /// Control.Invoke.
    /// </summary>
    delegate void UpdateNetworkProfile(ILonProfile profile, IAsynchValueProvider asynchValueProvider);
    /// <summary>
    /// Generic device's plug-in main window.
    /// </summary>
    public partial class GenericPlugInMainForm : CommGalvoZoPlugInMainForm
    {
        public GenericPlugInMainForm(PlugIn plugIn)
        {
            InitializeComponent();
            base.plugIn = (CommGalvoZoPlugIn)plugIn;
        }

        /// <summary>
        /// The base handler runs first, then the args are cast to LonPlugInEventArgs, so any other
        /// EventArgs type throws here.
        /// </summary>
        protected override void OnLonPlugInEvent(object sender, EventArgs e)
        {
            base.OnLonPlugInEvent(sender, (EventArgs)e);
            LonPlugInEventArgs eventArgs = (LonPlugInEventArgs)e;
            switch (eventArgs.action)
            {
                // Initialization stages do nothing; they are listed only to keep them out of the
                // default branch.
                case LonPlugInOperationStatus.DEVICE_INIT_BEGIN:	/// Initialization started
                    break;
                case LonPlugInOperationStatus.DEVICE_INIT_ABORT:	/// Initialization ended because of a fatal error
                    break;
                case LonPlugInOperationStatus.DEVICE_INIT_END:		/// Initialization ended sucessfuly
                    break;
                // Begin and abort share a branch and take the profile from the event's own device,
                // while the end case reads it from the plug-in's network engine.
                case LonPlugInOperationStatus.DEVICE_EXPLORE_BEGIN: /// Network exploration started
                case LonPlugInOperationStatus.DEVICE_EXPLORE_ABORT: /// Network exploration aborted
                    _setNewNetworkProfile(eventArgs.device.getProfile(true), eventArgs.device.asynchDataProvider);
                    break;
                case LonPlugInOperationStatus.DEVICE_EXPLORE_END:   /// Network exploration ended sucessfuly                    
                    _setNewNetworkProfile(((ISynchLonNetworkDeviceEngine)plugIn.networkEngine).getProfile(true), plugIn.networkEngine.asynchDataProvider);
                    break;
                default:
                    setStatusMessage("unhandled message");
                    break;
            }
        }

        /// <summary>
        /// Set a new network profile overriding the NV browser settings
        /// </summary>
        private void _setNewNetworkProfile(ILonProfile profile, IAsynchValueProvider asynchValueProvider)
        {
            // Off the UI thread, the call is marshalled synchronously to the control's thread and
            // this invocation returns without touching the control.
            if (netProfileBrowserCtrl.InvokeRequired)
            {
                netProfileBrowserCtrl.Invoke(new UpdateNetworkProfile(_setNewNetworkProfile), new object[] { profile, asynchValueProvider });
                return;
            }
            // Status shows a running short command while profile and provider are swapped, then
            // goes back to idle.
            uiUpdateCommandStatus(EngineStatus.RUNNING_SHORT_COMMAND);
            netProfileBrowserCtrl.netProfile = (ILonProfile)profile;
            netProfileBrowserCtrl.asynchValueProvider = (IAsynchValueProvider)asynchValueProvider;
            uiUpdateCommandStatus(EngineStatus.IDLE);
        }


        private void GenericPlugInMainForm_VisibleChanged(object sender, EventArgs e)
        {
            if (this.Visible)
            {
                // On becoming visible, a profile is loaded only if the engine reports the network
                // as already explored; hiding the form does nothing.
                if (((ISynchLonNetworkDeviceEngine)plugIn.networkEngine).blockingIsExplored())
                    _setNewNetworkProfile(((ISynchLonNetworkDeviceEngine)plugIn.networkEngine).getProfile(true), plugIn.networkEngine.asynchDataProvider);
            }
        }
    }
}
