/*
 * Lays out seven-segment pages, where each point owns one whole row. Only the label is positioned:
 * it goes to column 0 of the requested row, with the row kept as is. A new point overlaps an
 * existing one whenever their labels share a row, whatever their columns. Status names are
 * shortened the same way as on LCD pages. An occupied location also raises SUPERPOSITION, and a
 * failed add is cancelled and throws.
 */
using System;
using JALBERIO.FX.Displays.Points;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Collections;

namespace JALBERIO.FX.Displays.Pages
{
    [Serializable]
    internal class SevenSegmentPage : Page
    {
        internal SevenSegmentPage(string name, IPageType type, IState defaultState, ITimeout defaultTimeout, DisplayApplication appl)
            : base(name, type, defaultState, defaultTimeout, appl)
        {
        }

        protected internal override string FilterStatus(IEnumStatus status)
        {
            string s = base.FilterStatus(status);
            // Drops a leading "LOG_", then keeps the first letter of the second-to-last part plus
            // the last part. For example, "LOG_ALARM_HIGH" gives "AHIGH".
            if (s.StartsWith("LOG_")) s = s.Substring(4);

            string[] v = s.Split('_');
            if (v.Length > 1)
            {
                s = v[v.Length - 2].Substring(0, 1) + v[v.Length - 1];
            }
            return s;
        }

        public override IPoint CheckAdding(IPoint ip, out PointAddingErrors err)
        {
            IPoint p = base.CheckAdding(ip, out err);
            // Tests the LOCATION_OCCUPIED bit and, when set, adds SUPERPOSITION to the same flags.
            if ((err & PointAddingErrors.LOCATION_OCCUPIED) > 0)
            {
                err |= PointAddingErrors.SUPERPOSITION;
            }
            return p;
        }

        /// <summary>
        /// Only the label rows are compared. Columns and value labels play no part, so any two
        /// points on the same row collide.
        /// </summary>
        protected override IPoint IsPointOverlapped(IPoint ip)
        {
            IPoint p = null;
            LocalizedLabel ls = ip.PointLabel as LocalizedLabel;
            foreach (InfoPoint ipoint in _points)
            {
                Location l = ipoint.PointLabel.CurrentLocation;
                if (l.Y == ls.CurrentLocation.Y)
                {
                    p = ipoint;
                    break;
                }
            }
            return p;
        }

        /// <summary>
        /// Only the label is moved. Value and unit labels keep whatever location they already had.
        /// </summary>
        protected internal override void SetValidPointLocation(IPoint ip)
        {
            Location output;
            Location start = ip.PointLabel.CurrentLocation;
            output = GetInitLocation(start);

            LocalizedLabel ppd = ip.PointLabel as LocalizedLabel;
            ppd.CurrentLocation = output;
        }

        #region PROTECTED INTERNAL METHODS PERFORMED BY ADDPOINT METHOD

        /// <summary>
        /// The row is kept exactly as requested, with no snapping to even rows as on LCD pages, and
        /// the column becomes 0.
        /// </summary>
        protected internal override Location GetInitLocation(Location start)
        {
            Location output = new Location(0, 0);
            output.X = 0;
            int row = start.Y;
            output.Y = row;

            return output;
        }

        /// <summary>
        /// Cancels the collection change through args, then throws, for every error code.
        /// </summary>
        protected internal override void PerformErrorAction(PointAddingErrors errCode, NotifyCollectionEventArgs args)
        {
            args.Cancel = true;
            throw new DisplayException("The point cannot be added to this page");
        }
        #endregion
    }
}
