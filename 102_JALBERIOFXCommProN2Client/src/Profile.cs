using System;
using System.Collections.Generic;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Holds the regions of one device profile. The region list is created by derived classes, so
    /// Attach and Detach throw on a bare instance.
    /// </summary>
    internal class GenericN2Profile
    {
        protected String _deviceName;
        protected List<ICommProN2Region> _regions; // will be initialized with a correct count in inherited classes

        /// <summary>
        /// Constructeur GenericN2Profile
        /// </summary>
        /// <param name="DeviceName"></param>
        public GenericN2Profile(String DeviceName)
        {
            _deviceName = DeviceName;
        }

        /// <summary>
        /// Setter Attach/Detach (chaque point de chaque région)
        /// </summary>
        internal void AttachPoints()
        {
            foreach (ICommProN2Region cpRegion in _regions)
            {
                foreach (ICommProN2Point cpPoint in cpRegion.N2Points)
                {
                    (cpPoint as GenericN2Point).IsAttached = true; // ouverture des threads
                }
            }
        }

        /// <summary>
        /// Setter Attach/Detach (chaque point de chaque région)
        /// </summary>
        internal void DetachPoints()
        {
            foreach (ICommProN2Region cpRegion in _regions)
            {
                foreach (ICommProN2Point cpPoint in cpRegion.N2Points)
                {
                    (cpPoint as GenericN2Point).IsAttached = false; // fermeture des threads
                }
            }
        }
    }

    /// <summary>
    /// A profile holding up to seven regions by default capacity; the list can still grow past
    /// that.
    /// </summary>
    internal class CommProN2Profile : GenericN2Profile, ICommProN2Profile
    {
        /// <summary>
        /// Constructeur CommProN2Profile
        /// </summary>
        /// <param name="DeviceName"></param>
        public CommProN2Profile(String DeviceName)
            : base(DeviceName)
        {
            _regions = new List<ICommProN2Region>(7);
        }

        /// <summary>
        /// setter DeviceName et dispatching
        /// </summary>
        public String DeviceName
        {
            get { return _deviceName; }

            // The new name goes to every region point and, for FX profiles, to every custom point.
            // The custom points are set once per region, so repeatedly when there are several
            // regions, and not at all when there are none.
            set
            {
                _deviceName = value;
                if (_regions.Count > 0)
                {
                    foreach (ICommProN2Region cpRegion in _regions)
                    {
                        if (cpRegion.N2Points.Count > 0)
                        {
                            foreach (ICommProN2Point cpPoint in cpRegion.N2Points)
                            {
                                cpPoint.DeviceName = _deviceName;
                            }
                        }
                        if (this is IFXCommProN2Profile)
                        {
                            foreach (ICommProCustomPoint cpPoint in (this as IFXCommProN2Profile).CustomPoints)
                            {
                                cpPoint.DeviceName = _deviceName;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// getter sur les régions du profile
        /// </summary>
        public List<ICommProN2Region> Regions
        {
            get { return _regions; }
        }

        /// <summary>
        /// méthode pour ajouter une région
        /// </summary>
        /// <param name="region"></param>
        public void AddRegion(ICommProN2Region region)
        {
            _regions.Add(region);
        }
        
        /// <summary>
        /// Met le même système de mesure pour toutes les régions
        /// </summary>
        /// <param name="MS"></param>
        public void PropagateMeasurementSystem(eMeasureSystem MS)
        {
            if (_regions.Count > 0)
            {
                for (int i = 0; i < _regions.Count; ++i)
                {
                    if (_regions[i].N2Points.Count > 0)
                    {
                        for (int j = 0; j < _regions[i].N2Points.Count; ++j)
                        {
                            (_regions[i].N2Points[j] as GenericN2Point).SetMeasurementSystem(MS);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// A profile that also carries custom points, kept apart from the regions.
    /// </summary>
    internal class FXCommProN2Profile : CommProN2Profile, IFXCommProN2Profile
    {
        private List<ICommProCustomPoint> _customPoints; // the list of custom points inside the profile

        /// <summary>
        /// FXCommProN2Profile constructor.
        /// </summary>
        /// <param name="DeviceName"></param>
        public FXCommProN2Profile(String DeviceName)
            : base(DeviceName)
        {
            _customPoints = new List<ICommProCustomPoint>();
        }

        /// <summary>
        /// getter to CustomPoint list
        /// </summary>
        public List<ICommProCustomPoint> CustomPoints
        {
            get { return _customPoints; }
        }

        /// <summary>
        /// Add a custom point to CustomPoint List
        /// </summary>
        /// <param name="customPoint"></param>
        public void AddCustomPoint(ICommProCustomPoint customPoint)
        {
            _customPoints.Add(customPoint);
        }
    }

    /// <summary>
    /// Wraps an IN2Region and collects its points; the capacity of 255 is only a starting size.
    /// </summary>
    internal class CommProN2Region : ICommProN2Region, IRegion
    {
        private IN2Region _region;
        private List<ICommProN2Point> _points;

        /// <summary>
        /// CommProN2Region constructor.
        /// </summary>
        /// <param name="region"></param>
        public CommProN2Region(IN2Region region)
        {
            _region = region;
            _points = new List<ICommProN2Point>(255);
        }

        /// <summary>
        /// Name's getter
        /// </summary>
        public String Name
        {
            get { return _region.Name; }
        }

        /// <summary>
        /// Description's getter
        /// </summary>
        public String Description
        {
            get { return _region.Description; }
        }

        /// <summary>
        /// Index's getter
        /// </summary>
        public eN2Type Index
        {
            get { return _region.Index; }
        }

        /// <summary>
        /// getter to N2Points list
        /// </summary>
        public List<ICommProN2Point> N2Points
        {
            get { return _points; }
        }

        /// <summary>
        /// Add a new N2Point to N2Point's list
        /// </summary>
        /// <param name="point"></param>
        public void AddN2Point(ICommProN2Point point)
        {
            _points.Add(point);
        }
    }
}
