/*
 * Presents a parsed PRN file as an N2 profile: its header, its region list and a separate list of
 * extra points, which starts empty. The region list is the one passed in, not a copy, so AddRegion
 * also changes the caller's list. Setting DeviceName copies the new name onto every point in every
 * region; points added only through AddPoint are not touched.
 */
using System.Collections.Generic;

using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// The DeviceName argument of the constructor goes to the base class; the parser passes the
    /// device address here.
    /// </summary>
    class PRNProfile : GenericN2Profile, IPRNCommProN2Profile
    {
        //fields
        protected IPRNHeader _header;
        protected List<ICommProN2Point> _points;

        //constructors
        public PRNProfile(string DeviceName, IPRNHeader Header, List<ICommProN2Region> Regions):base(DeviceName)
        {
            _header = Header;
            _regions = Regions;
            _points = new List<ICommProN2Point>();
        }


        public string DeviceName
        { 
            get
            {
                return _deviceName;
            }
            // Changes the name on the region's point objects themselves, which are the same
            // objects any other holder of these regions sees.
            set
            {
                _deviceName = value;
                if (_regions.Count > 0)
                {
                    foreach (ICommProN2Region region in _regions)
                    {
                        if (region.N2Points.Count > 0)
                        {
                            foreach (ICommProN2Point point in region.N2Points)
                            {
                                point.DeviceName = _deviceName;
                            }
                        }
                    }
                }
            }
        }


        public IPRNHeader Header
        { 
            get
            {
                return _header;
            }
        } 

        public List<ICommProN2Region> Regions
        { 
            get
            {
                return _regions;
            }


        }//read-only

        public List<ICommProN2Point> Points
        { 
            get
            {
                return _points;
            }
        }//read -only


        public void AddRegion(ICommProN2Region region)
        {
            _regions.Add(region);
        }

        public void AddPoint(ICommProN2Point point)
        {
            _points.Add(point);
        }

    }
}
