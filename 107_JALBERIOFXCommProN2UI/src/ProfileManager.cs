/*
 * Base class for derived classes, holding a profile, a list of selected points and the device name
 * and address. LoadProfile and ClearProfile only swap the profile reference and leave the points
 * and device fields as they are.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    internal class ProfileManager
    {
        protected ICommProN2Profile _Profile;
        protected List <ICommProN2Point> _SelPoints;
        protected string _DevName;
        protected string _DevAddress;

        public ProfileManager()
        {
            // The selection list starts empty rather than null.
            this._SelPoints = new List<ICommProN2Point>(); 
        }

        protected void LoadProfile(ICommProN2Profile N2Profile)
        {
            this._Profile = N2Profile;
        }

        protected void ClearProfile()
        {
            this._Profile = null;
        }

        public string DeviceName
        {
            get { return this._DevName; }
        }

        /// <summary>
        /// Returns null unless a derived class sets the address field.
        /// </summary>
        public string DeviceAdress
        {
            get { return this._DevAddress; }
        }

    }
}
