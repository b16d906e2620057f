/*
 * Lays out LCD pages where each point takes a pair of rows. The label sits at column 0 of an even
 * row and the value label sits on the row below. A numeric point's unit label sits on the label's
 * row, one column after the label text. Requested rows are snapped down to even, and row counting
 * and last-row math use a step of two. Overlap is tested label-by-label between the new point and
 * each existing one, with a separator's value label left out. A detected occupation is also
 * flagged as SUPERPOSITION, and the error action cancels the add and throws.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;


namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    internal class LCDPage : Page
    {
        internal LCDPage(string name, IPageType type, IState defaultState, ITimeout defaultTimeout, DisplayApplication appl)
            : base(name, type, defaultState, defaultTimeout, appl)
        {
        }

        /// <summary>
        /// Counts points whose label starts on the given row pair; only the label's row is
        /// compared, not the value label's. For example, row 3 is treated as row 2, so it counts
        /// labels on row 2.
        /// </summary>
        protected internal override int CountPointOnRow(int row)
        {
            int r = 0;

            // Odd rows hold value labels, so an odd row is moved to the even label row above it.
            if (row % 2 == 1) row--;

            foreach (IPoint ip in _points)
            {
                if (ip.PointLabel.CurrentLocation.Y == row) r++;
            }
            return r;
        }

        /// <summary>
        /// Each point uses two rows: one for its label and one for its value.
        /// </summary>
        public override int GetRowIncrement()
        {
            return 2;
        }

        public override IPoint CheckAdding(IPoint ip, out PointAddingErrors err)
        {
            IPoint r = base.CheckAdding(ip, out err);
            // Whenever the base check reports the location as occupied, SUPERPOSITION is added to
            // the same flags, so callers see both bits set.
            if ((err & PointAddingErrors.LOCATION_OCCUPIED) == PointAddingErrors.LOCATION_OCCUPIED)
            {
                err |= PointAddingErrors.SUPERPOSITION;
            }
            return r;
        }

        /// <summary>
        /// Returns the first existing point whose labels collide with those of ip, or null when
        /// none do. The foreach casts every stored point to InfoPoint.
        /// </summary>
        protected override IPoint IsPointOverlapped(IPoint ip)
        {
            ILocalizedLabel lbl = ip.PointLabel;
            ILocalizedLabel valLbl = ip.PointValueLabel;

            IPoint p = null;
            foreach (InfoPoint ipoint in _points)
            {
                if (_checkPointsOverlapping(ipoint, ip))
                {
                    p = ipoint;
                    break;
                }
            }
            return p;
        }

        /// <summary>
        /// ip1 is the stored point and ip2 is the candidate. All four labels are cast to
        /// LocalizedLabel, and IsOverlapped is called on them. All four pairings are computed up
        /// front, and the type checks below choose which ones count.
        /// </summary>
        private bool _checkPointsOverlapping(IPoint ip1, IPoint ip2)
        {
            LocalizedLabel l1 = ip2.PointLabel as LocalizedLabel;
            LocalizedLabel v1 = ip2.PointValueLabel as LocalizedLabel;
            LocalizedLabel l2 = ip1.PointLabel as LocalizedLabel;
            LocalizedLabel v2 = ip1.PointValueLabel as LocalizedLabel;

            bool r1 = l1.IsOverlapped(l2);
            bool r2 = l1.IsOverlapped(v2);
            bool r3 = v1.IsOverlapped(l2);
            bool r4 = v1.IsOverlapped(v2);

            // A separator's value label is not taken into account. With two separators only the
            // labels are compared (r1). With one separator, its label is checked against both
            // labels of the other point (r1 with r2, or r1 with r3).
            if (ip2.Type.Id == PointTypeEnum.SEPARATOR)
            {
                if (ip1.Type.Id == PointTypeEnum.SEPARATOR) return r1;
                return r1 || r2;
            }

            if (ip1.Type.Id == PointTypeEnum.SEPARATOR)
            {
                return r1 || r3;
            }
            return r1 || r2 || r3 || r4;
        }

        /// <summary>
        /// Moves the point's labels to valid places from its requested label location. For example,
        /// a label "Temp" requested at (5,3) goes to (0,2), its value to (0,3), and for a numeric
        /// point the unit label goes to (5,2).
        /// </summary>
        protected internal override void SetValidPointLocation(IPoint ip)
        {
            Location output;
            Location start = ip.PointLabel.CurrentLocation;
            output = GetInitLocation(start);

            LocalizedLabel ppd = ip.PointLabel as LocalizedLabel;
            ppd.CurrentLocation = output;

            // The value label always starts at column 0 of the odd row directly under the label.
            Location ploc = new Location(0, output.Y + 1);
            LocalizedLabel pvd = ip.PointValueLabel as LocalizedLabel;
            pvd.CurrentLocation = ploc;

            NumericPoint np = ip as NumericPoint;
            if (np != null)
            {
                // output.X is always 0 here, so the unit starts at the label's length plus 1,
                // leaving one blank column after the label text.
                Location uloc = new Location(output.X + ip.PointLabel.Value.Length + 1, output.Y);
                LocalizedLabel nd = np.UoMLabel as LocalizedLabel;
                nd.CurrentLocation = uloc;
            }
        }

        /// <summary>
        /// Shortens a status name in two steps. First a leading "LOG_" is dropped. Then, if
        /// underscores remain, the result is the first character of the second-to-last part
        /// followed by the last part. For example, "LOG_ALARM_HIGH" becomes "ALARM_HIGH" and then
        /// "AHIGH". A name with no underscore is returned after prefix removal only.
        /// </summary>
        protected internal override string FilterStatus(IEnumStatus status)
        {
            string s = base.FilterStatus(status);
            if (s.StartsWith("LOG_")) s = s.Substring(4);

            string[] v = s.Split('_');
            if (v.Length > 1)
            {
                s = v[v.Length - 2].Substring(0, 1) + v[v.Length - 1];
            }
            return s;
        }

        #region PROTECTED INTERNAL METHODS PERFORMED BY ADDPOINT METHOD

        /// <summary>
        /// Any requested column is discarded. The row is rounded down to even, so Y=5 gives (0,4)
        /// and Y=4 stays (0,4).
        /// </summary>
        protected internal override Location GetInitLocation(Location start)
        {
            Location output = new Location(0, 0);
            output.X = 0;
            int row = start.Y;
            if (row % 2 == 1) row--;
            output.Y = row;

            return output;
        }

        protected internal override int GetLastUsedRow(Location startLocation, int pointsToAdd)
        {
            // Adds two rows per point. For example, start row 2 with 3 points gives 8, the row
            // just after the pairs 2-3, 4-5 and 6-7.
            int r = startLocation.Y + (2 * pointsToAdd);
            return r;
        }

        /// <summary>
        /// Whatever the error code, the collection change is cancelled through args before the
        /// DisplayException is thrown.
        /// </summary>
        protected internal override void PerformErrorAction(PointAddingErrors errCode, NotifyCollectionEventArgs args)
        {
            args.Cancel = true;
            throw new DisplayException("The point cannot be added to this page");
        }
        #endregion
    }
}
