/*
 * Event data carrying one profile object to handlers; the object is stored as given, with no null
 * check, and exposed read-only through Object.
 */
using System;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
    public class ProfileControlEventArgs : EventArgs
    {
        // Fields
        private ICommProObject _commProObj;
        
        // Constructors
        public ProfileControlEventArgs(ICommProObject obj)
        {
            _commProObj = obj;
        }

        // Properties
        public ICommProObject Object
        {
            // Returns the same reference passed to the constructor; the class offers no way to
            // replace it.
            get { return _commProObj; }
        }
    }
}
