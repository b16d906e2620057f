/*
 * Drives an N2 point-mapping editor: it loads or builds an N2 profile, fills a standard-point grid
 * and a custom-point grid, and keeps the profile and the grid cells in step as the user edits.
 * Execute must run first, because it sets the profile and both grid fields that every other public
 * method reads. Edits to names, numbers and regions go through duplicate searches over the
 * profile's regions, and a Yes/No prompt decides whether the other point loses its value. In the
 * standard grid, column 5 holds the short name, 6 the long name, 7 the region and 8 the one-based
 * number. The object number sits one below the displayed value, and POINT_NOT_VALID shows as a
 * blank cell.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;

namespace JALBERIO.FX.UI.N2
{
    public class Controller
    {
        /// <summary>
        /// Marks an object number as unassigned. Points with it are left out of the on-network
        /// counts, and column 8 shows them blank.
        /// </summary>
        public const UInt16 POINT_NOT_VALID = UInt16.MaxValue;
        public const UInt16 PRN_NOT_VALID = 0;

        /// <summary>
        /// Both grids come from the form in Execute; pGetRow searches the standard grid, so nothing
        /// can look rows up before then.
        /// </summary>
        private GridStandardPoint _gridStandardPoint;
        private GridCustomPoint _gridCustomPoint;

        /// <summary>
        /// Stays null until Execute runs, and every region walk in this class dereferences it.
        /// </summary>
        private IN2FXProfile _profile = null;
        private INetworkProfile _networkProfile = null;
        private MeasureSystem _measureSystem;
        private string _deviceName;
        private string _firmware;

        public Controller(INetworkProfile networkProfile, string deviceName, string firmware, MeasureSystem measureSystem)
        {
            _networkProfile = networkProfile;
            _deviceName = deviceName;
            _firmware = firmware;
            _measureSystem = measureSystem;
        }

        public IN2FXProfile Profile
        {
            get { return _profile; }
        }

        public string DeviceName
        {
            get { return _deviceName; }
        }

        public MeasureSystem MeasureSystem
        {
            get { return _measureSystem; }
        }

        /// <summary>
        /// Opens the editor on the application's N2 profile, or on one fast-mapped from the network
        /// profile when the application has none: one standard row per point and per item without
        /// one, one custom row per structured item. The edited profile comes back when the editor
        /// is closed with OK, null otherwise.
        /// </summary>
        public IN2FXProfile Execute()
        {
            // The application's own N2 profile is preferred, and the builder runs only when the
            // network profile carries none.
            _profile = ((NetworkProfile)_networkProfile).ProtocolProfile as IN2FXProfile;
            if (_profile == null)
                _profile = new N2FXProfileBuilder(_deviceName, _firmware).Build(_networkProfile);

            // The grid fields must be captured before any rows are added, because pAddPoint writes
            // to _gridStandardPoint directly.
            N2PlugInForm form = new N2PlugInForm(this);
            _gridStandardPoint = form.GridStandardPoint;
            _gridCustomPoint = form.GridCustomPoint;

            foreach (IN2Region region in _profile.Regions)
            {
                foreach (IN2Point point in region.Points)
                {
                    _gridStandardPoint.Rows.Add(new DataGridViewRowN2Point(point, _measureSystem, _deviceName, _firmware));
                }
            }
            foreach (INetworkItem item in _networkProfile.NetworkItems)
            {
                if (pIsCustomPoint(item))
                {
                    // A custom point keyed by the item is reused when one exists. Otherwise the
                    // row is built from the bare item, and EnableCustomPoint creates the point the
                    // first time it is toggled.
                    ICustomPoint customPoint = _profile.CustomPoints[item.Key];
                    if (customPoint != null)
                        _gridCustomPoint.Rows.Add(new DataGridViewRowCustomPoint(customPoint, _measureSystem));
                    else
                        _gridCustomPoint.Rows.Add(new DataGridViewRowCustomPoint(item, _measureSystem));
                }
                // Runs for every item, custom or not. Structured items recurse into their fields,
                // so their leaf fields still get standard rows when no point exists for them.
                pAddPoint(_profile, item, _measureSystem);
            }

            // Any result other than OK returns null. The profile objects may already have been
            // changed by the edits, because the grid handlers write into them directly.
            if (form.ShowDialog() != DialogResult.OK)
                return null;
            return _profile;
        }

        /// <summary>
        /// Renumbers every region from 0 in the order its points are stored. ClearNumber runs
        /// first, so pGetPointsOnTheNetwork counts only points numbered during this pass. Example:
        /// with MaxPointsSupported 3 and four points on the network, the first three get 0, 1 and
        /// 2. For the fourth the count is 3, which is not below 3, so it gets POINT_NOT_VALID.
        /// Points not on the network keep POINT_NOT_VALID and do not advance the counter.
        /// </summary>
        public void RecalculateNumber()
        {
            ClearNumber();
            UInt16 number;
            UInt32 maxPoints;
            UInt32 onTheNetwork;
            foreach (IN2Region region in _profile.Regions)
            {
                number = 0;
                foreach (IN2Point point in region.Points)
                {
                    if (point.OnTheNetwork)
                    {
                        DataGridViewRowN2Point row = pGetRow(point.Item.PointKey);
                        maxPoints = (UInt32)point.Region.RegionCapabilities.MaxValueSupported;
                        onTheNetwork = pGetPointsOnTheNetwork(point.Region);
                        if ((number <= maxPoints) &&
                            (onTheNetwork < point.Region.RegionCapabilities.MaxPointsSupported))
                        {
                            point.ObjectNumber = number;
                            row.Cells[8].Value = point.PRNNumber;
                        }
                        else
                        {
                            point.ObjectNumber = POINT_NOT_VALID;
                            row.Cells[8].Value = "";
                        }
                        // The counter advances even for a point marked invalid, so later points in
                        // the same region keep their positional numbers.
                        number++;
                    }
                }
            }
        }

        /// <summary>
        /// Blanks the short name of every point, on the network or not, in both the profile and
        /// column 5.
        /// </summary>
        public void ClearShortName()
        {
            foreach (IN2Region region in _profile.Regions)
            {
                foreach (IN2Point point in region.Points)
                {
                    point.ShortName = "";
                    DataGridViewRowN2Point row = pGetRow(point.Item.PointKey);
                    row.Cells[5].Value = "";
                }
            }
        }

        /// <summary>
        /// Blanks the long name of every point in the profile and in column 6.
        /// </summary>
        public void ClearLongName()
        {
            foreach (IN2Region region in _profile.Regions)
            {
                foreach (IN2Point point in region.Points)
                {
                    point.LongName = "";
                    DataGridViewRowN2Point row = pGetRow(point.Item.PointKey);
                    row.Cells[6].Value = "";
                }
            }
        }

        /// <summary>
        /// Marks every object number invalid and blanks column 8. RecalculateNumber depends on this
        /// reset to get its running counts.
        /// </summary>
        public void ClearNumber()
        {
            foreach (IN2Region region in _profile.Regions)
            {
                foreach (IN2Point point in region.Points)
                {
                    point.ObjectNumber = POINT_NOT_VALID;
                    DataGridViewRowN2Point row = pGetRow(point.Item.PointKey);
                    row.Cells[8].Value = "";
                }
            }
        }

        /// <summary>
        /// The flag comes from the XML configuration instance selected by device name and firmware.
        /// </summary>
        public bool IsCustomPointsTabVisible()
        {
            XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
            return n2Profile.IsCustomPointsTabVisible;
        }
        /// <summary>
        /// Only points on the network are checked. Each needs a non-empty short name, a non-empty
        /// long name and an assigned number, and the first one that lacks any of these makes the
        /// profile invalid.
        /// </summary>
        public bool IsValidProfile()
        {
            foreach (IN2Region region in _profile.Regions)
            {
                foreach (IN2Point point in region.Points)
                {
                    if (point.OnTheNetwork)
                    {
                        if (point.LongName == "" ||
                            point.ShortName == "" ||
                            point.ObjectNumber == POINT_NOT_VALID)
                        {
                            return false;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Handles a checkbox toggle on a standard row. A row that already has a point just flips
        /// its network flag and unlocks or locks columns 5 to 8. A row with no point builds one
        /// from the item in its Tag and fills the cells.
        /// </summary>
        public void EnablePoint(DataGridViewRowN2Point row, bool enable)
        {
            IN2Point duplicatePoint;
            if (row.Point != null)
            {
                row.Point.OnTheNetwork = enable;
                if (enable)
                {
                    // An empty short name gets a generated unique one. A name that collides with
                    // another point is blanked, so the user must type a new one before
                    // IsValidProfile passes.
                    if (row.Point.ShortName == "")
                    {
                        row.Point.ShortName = Utility.CalculateShortNameUnique(_profile, row.Point.Item, row.Point.Item.PointKey);
                    }
                    else
                    {
                        duplicatePoint = pGetDuplicateShortName(row.Point, row.Point.ShortName);
                        if (duplicatePoint != null)
                        {
                            row.Point.ShortName = "";
                        }
                    }
                    row.Cells[5].Value = row.Point.ShortName;
                    pEnableCell(row.Cells[5], true);

                    if (row.Point.LongName == "")
                    {
                        row.Point.LongName = Utility.CalculateLongNameUnique(_profile, row.Point.Item.CompleteName, row.Point.Item.PointKey);
                    }
                    else
                    {
                        duplicatePoint = pGetDuplicateLongName(row.Point, row.Point.LongName);
                        if (duplicatePoint != null)
                        {
                            row.Point.LongName = "";
                        }
                    }
                    row.Cells[6].Value = row.Point.LongName;
                    pEnableCell(row.Cells[6], true);

                    // The cast succeeds only when column 7 holds a combo box, which is built for
                    // output items with a region choice. A text cell throws, and the catch keeps
                    // that cell read-only.
                    try
                    {
                        DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)row.Cells[7];
                        pEnableCell(row.Cells[7], true);
                    }
                    catch
                    {
                        pEnableCell(row.Cells[7], false);
                    }

                    // The duplicate search compares against the one-based displayed number, so the
                    // stored number is shifted up by one. An unassigned number is passed as
                    // POINT_NOT_VALID, which the search treats as having no duplicate.
                    duplicatePoint = pGetDuplicateNumberForRegion(row.Point, row.Point.Region.Index,
                        row.Point.ObjectNumber == POINT_NOT_VALID ? POINT_NOT_VALID : (UInt16)(row.Point.ObjectNumber + 1));
                    if (duplicatePoint != null)
                    {
                        row.Point.ObjectNumber = POINT_NOT_VALID;
                        row.Cells[8].Value = "";
                    }
                    pEnableCell(row.Cells[8], true);
                }
                else
                {
                    pEnableCell(row.Cells[5], false);
                    pEnableCell(row.Cells[6], false);
                    pEnableCell(row.Cells[7], false);
                    pEnableCell(row.Cells[8], false);
                }
            }
            else
            {
                string[] regions = null;
                DataGridViewCell DataGridCell;
                
                // pBuildPoint returns null when the item's native region has no capabilities. The
                // row is then left unchanged with no point.
                row.Point = pBuildPoint((INetworkItem)row.Tag);
                if (row.Point == null)
                {
                    return;
                }
                pEnableCell(row.Cells[5], true);
                pEnableCell(row.Cells[6], true);

                // Only output items can offer a region choice, and only when the configuration
                // lists regions for the item.
                if(row.Point.Item.Direction == eDirection.Output)
                {
                    XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
                    regions = n2Profile.GetRegionSupportedByItem(row.Point.Item);
                }

                if (regions != null)
                {
                    DataGridCell = new DataGridViewComboBoxCell();
                    for (int i = 0; i < regions.Length; i++)
                    {
                         ((DataGridViewComboBoxCell)DataGridCell).Items.Add(regions[i]);
                    }

                    DataGridCell.Value = row.Point.Region.Name;
                    row.Cells[7] = (DataGridViewComboBoxCell)DataGridCell;
                    pEnableCell(row.Cells[7], true);
                }
                else
                {
                    DataGridCell = new DataGridViewTextBoxCell();
                    row.Cells[7] = (DataGridViewTextBoxCell)DataGridCell;
                    DataGridCell.Value = row.Point.Region.Name;

                    pEnableCell(row.Cells[7], false);
                }

                pEnableCell(row.Cells[8], true);

                row.Cells[5].Value = row.Point.ShortName;
                row.Cells[6].Value = row.Point.LongName;
                // The region cell is written again after a possible cell replacement, so column 7
                // always shows the point's current region.
                row.Cells[7].Value = row.Point.Region.Name;
                // Unassigned numbers show blank, and assigned ones show the displayed PRN number.
                row.Cells[8].Value = row.Point.ObjectNumber == POINT_NOT_VALID ? "" : Convert.ToString(row.Point.PRNNumber);
            }
        }

        /// <summary>
        /// A clash with another point prompts only when both points are on the network. Yes blanks
        /// the other point's name; No puts back the row's old name. In every other clash the new
        /// name is accepted, so points off the network may share a name.
        /// </summary>
        public void UpdateShortName(DataGridViewRowN2Point row, string newValue)
        {
            IN2Point duplicatePoint = pGetDuplicateShortName(row.Point, newValue);
            if (duplicatePoint != null)
            {
                if (duplicatePoint.OnTheNetwork && row.Point.OnTheNetwork)
                {
                    if (pForceOperation() == DialogResult.Yes)
                    {
                        duplicatePoint.ShortName = "";
                        DataGridViewRowN2Point rowDuplicate = pGetRow(duplicatePoint.Item.PointKey);
                        if (rowDuplicate != null)
                        {
                            rowDuplicate.Cells[5].Value = duplicatePoint.ShortName;
                        }
                    }
                    else
                    {
                        newValue = row.Point.ShortName;
                    }
                }
            }
            row.Point.ShortName = newValue;
            row.Cells[5].Value = row.Point.ShortName;
        }

        /// <summary>
        /// Same flow as UpdateShortName, applied to the long name and column 6.
        /// </summary>
        public void UpdateLongName(DataGridViewRowN2Point row, string newValue)
        {
            IN2Point duplicatePoint = pGetDuplicateLongName(row.Point, newValue);
            if (duplicatePoint != null)
            {
                if (duplicatePoint.OnTheNetwork && row.Point.OnTheNetwork)
                {
                    if (pForceOperation() == DialogResult.Yes)
                    {
                        duplicatePoint.LongName = "";
                        DataGridViewRowN2Point rowDuplicate = pGetRow(duplicatePoint.Item.PointKey);
                        if (rowDuplicate != null)
                        {
                            rowDuplicate.Cells[6].Value = duplicatePoint.LongName;
                        }
                    }
                    else
                    {
                        newValue = row.Point.LongName;
                    }
                }
            }
            row.Point.LongName = newValue;
            row.Cells[6].Value = row.Point.LongName;
        }

        /// <summary>
        /// Takes the one-based number the user typed. A value of 0 skips the range check, because 0
        /// - 1 wraps to 65535 in the default unchecked context. It then ends as POINT_NOT_VALID,
        /// with a blank cell, so entering 0 clears the number.
        /// </summary>
        public void UpdateNumber(DataGridViewRowN2Point row, UInt16 newValue)
        {
            UInt16 value = (UInt16)(newValue - 1);                      // Convert the values from 1 <-> 255, into 0 <-> 254
            UInt32 maxPoints = (UInt32)row.Point.Region.RegionCapabilities.MaxPointsSupported;
            // Example: with MaxValueSupported 254, an entry of 256 gives 255, which is above the
            // limit. The cell is then reset to the point's previous value.
            if (value > row.Point.Region.RegionCapabilities.MaxValueSupported && newValue != 0)
            {
                MessageBox.Show("The Point Address exceeds the limits (1 to 255)!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                if (row.Point.ObjectNumber == POINT_NOT_VALID)
                    row.Cells[8].Value = "";
                else
                    row.Cells[8].Value = Convert.ToString(row.Point.PRNNumber);
                return;
            }

            IN2Point duplicatePoint = pGetDuplicateNumberForRegion(row.Point, row.Point.Region.Index, newValue);

            if (duplicatePoint != null)
            {
                if (duplicatePoint.OnTheNetwork && row.Point.OnTheNetwork)
                {
                    if (pForceOperation() == DialogResult.Yes)
                    {
                        duplicatePoint.ObjectNumber = POINT_NOT_VALID;
                        DataGridViewRowN2Point rowDuplicate = pGetRow(duplicatePoint.Item.PointKey);
                        if (rowDuplicate != null)
                        {
                            rowDuplicate.Cells[8].Value = "";
                        }
                    }
                    else
                    {
                        // Declining restores the old number through the final assignment. An old
                        // value of POINT_NOT_VALID plus one wraps to 0, and 0 - 1 wraps back to
                        // POINT_NOT_VALID.
                        newValue = (UInt16)(row.Point.ObjectNumber + 1);
                    }
                }
            }

            // it is not necessary check the "onTheNetwork", because if == 65535 is a point not previously present on the network
            UInt32 onTheNetwork = pGetPointsOnTheNetwork(row.Point.Region);
            // The region limit applies only when a point that has no number is about to receive
            // one. Renumbering a point that already has a number does not change the count.
            if (row.Point.ObjectNumber == POINT_NOT_VALID  && onTheNetwork >= maxPoints)
            {
                MessageBox.Show("The number of points for the Point Type exceeds the limit!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                row.Cells[8].Value = "";
                return;
            }
            row.Point.ObjectNumber = (UInt16)(newValue - 1);
            row.Cells[8].Value = (newValue == 0) ? "" : Convert.ToString(row.Point.PRNNumber);
        }

        /// <summary>
        /// Moves a point to another region after three checks. First the number must fit the new
        /// region's value limit. Next, if the new region is full and the point has a number, the
        /// user may keep the move and drop the number. Last, a clashing number in the new region
        /// needs the user's consent. Each refusal puts the old region name back into column 7.
        /// </summary>
        public void UpdateRegion(DataGridViewRowN2Point row, eN2Type region, UInt16 objectNumber)
        {
            IN2Region oldRegion, newRegion;

            oldRegion = row.Point.Region;
            newRegion = pGetRegion(region);
            UInt32 onTheNetwork = pGetPointsOnTheNetwork(newRegion);

            if (objectNumber > newRegion.RegionCapabilities.MaxValueSupported &&
                objectNumber != POINT_NOT_VALID)
            {
                MessageBox.Show("The Point Address exceeds the Point Type limit!", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                row.Cells[7].Value = oldRegion.Name;
                return;
            }

            if (onTheNetwork + 1 > newRegion.RegionCapabilities.MaxPointsSupported &&
                row.Point.ObjectNumber != POINT_NOT_VALID)
            {
                DialogResult dialog = MessageBox.Show("The number of points for the Point Type exceeds the limit! Do you want continue?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (dialog == DialogResult.Yes)
                {
                    row.Point.ObjectNumber = POINT_NOT_VALID;
                    row.Cells[8].Value = "";
                }
                else
                {
                    row.Cells[7].Value = oldRegion.Name;
                    return;
                }
            }

            IN2Point duplicatePoint = pGetDuplicateNumberForRegion(row.Point, region, objectNumber);

            if (duplicatePoint != null)
            {
                if (duplicatePoint.OnTheNetwork && row.Point.OnTheNetwork && row.Point.ObjectNumber != POINT_NOT_VALID)
                {
                    if (pForceOperation() == DialogResult.Yes)
                    {
                        duplicatePoint.ObjectNumber = POINT_NOT_VALID;
                        DataGridViewRowN2Point rowDuplicate = pGetRow(duplicatePoint.Item.PointKey);
                        if (rowDuplicate != null)
                        {
                            rowDuplicate.Cells[8].Value = "";
                        }
                    }
                    else
                    {
                        row.Cells[7].Value = oldRegion.Name;
                        return;
                    }
                }
            }

            // The point is taken out of the old region's list and added to the new one, so the
            // region walks elsewhere see it only once.
            row.Point.Region = newRegion;
            row.Cells[7].Value = newRegion.Name;
            oldRegion.RemovePoint(row.Point);
            _profile.GetN2Region(newRegion.Name).AddPoint(row.Point);
        }
        
        /// <summary>
        /// The first toggle creates the custom point from the item in the row's Tag and adds it to
        /// the profile, even when the toggle disables it. Later toggles only change its network
        /// flag.
        /// </summary>
        public void EnableCustomPoint(DataGridViewRowCustomPoint row, bool enable)
        {
            if (row.CustomPoint != null)
            {
                row.CustomPoint.OnTheNetwork = enable;
            }
            else
            {
                row.CustomPoint = new N2Factory().CreateCustomPoint((INetworkItem)row.Tag);
                row.CustomPoint.OnTheNetwork = enable;
                _profile.CustomPoints.Add(row.CustomPoint);
            }
        }

        /// <summary>
        /// Shows a modal summary of the current profile; Execute must have run first.
        /// </summary>
        public void showSummary()
        {
            SummaryForm form = new SummaryForm(_profile, _deviceName, _firmware);
            form.ShowDialog();
        }




        /// <summary>
        /// A cell is disabled by making it read-only and painting it with the button-face colour;
        /// enabling restores the window colour and allows editing.
        /// </summary>
        private void pEnableCell(DataGridViewCell cell, bool enable)
        {
            cell.Style.BackColor = enable ? SystemColors.Window : SystemColors.ButtonFace;
            cell.ReadOnly = !enable;
        }

        /// <summary>
        /// Builds a point in the item's native region, puts it on the network and gives it the
        /// first free number. Example: MaxPointsSupported 10 gives a limit of 9, so free numbers 0
        /// to 8 are kept and 9 or more becomes POINT_NOT_VALID. The OverflowException raised for a
        /// region with no capabilities is caught, and null is returned.
        /// </summary>
        private IN2Point pBuildPoint(INetworkItem item)
        {
            IN2Point point = null;
            IN2Region region = ((JALBERIO.FX.Profiles.N2.N2Profile)_profile).GetRegionFromIndex((N2Types)item.Type.TypeInfo.N2NativeRegion);
            try
            {
                UInt16 nextNumber = pGetFirstFreeNumber(region);
                UInt32 maxPoints = 0;

                IN2RegionCapabilities regionCapabilities = region.RegionCapabilities;
                maxPoints = (UInt32)regionCapabilities.MaxPointsSupported;
                if (maxPoints != 0)
                {
                    maxPoints--;
                }

                point = new N2Point(item);
                point.OnTheNetwork = true;
                point.Region = region;
                point.ObjectNumber = nextNumber < maxPoints ? nextNumber : POINT_NOT_VALID;
                // The point is added to the region before its names are generated, so the
                // uniqueness helpers already see it in the profile.
                region.AddPoint(point);
                point.ShortName = Utility.CalculateShortNameUnique(_profile, point.Item, point.Item.PointKey);
                point.LongName = Utility.CalculateLongNameUnique(_profile, point.Item.CompleteName, point.Item.PointKey);
            }
            catch (OverflowException) { }
            return point;
        }

        private DialogResult pForceOperation()
        {
            return MessageBox.Show("There is another N2Point with the same data. Do you want force the operation?", "Question",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }

        /// <summary>
        /// Linear search of the standard grid by point key. Rows whose point is not yet built are
        /// skipped, and null is returned when nothing matches.
        /// </summary>
        private DataGridViewRowN2Point pGetRow(string pointKey)
        {
            for (int i = 0; i < _gridStandardPoint.Rows.Count; i++)
            {
                IN2Point point = ((DataGridViewRowN2Point)_gridStandardPoint.Rows[i]).Point;
                if (point != null)
                {
                    if (point.Item.PointKey == pointKey)
                    {
                        return ((DataGridViewRowN2Point)_gridStandardPoint.Rows[i]);
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Returns null when no region of the profile has the given type.
        /// </summary>
        private IN2Region pGetRegion(eN2Type eRegion)
        {
            foreach (IN2Region region in _profile.Regions)
            {
                if (region.Index == eRegion)
                {
                    return region;
                }
            }
            return null;
        }

        /// <summary>
        /// Struct items take their field count from the child nodes of the configured
        /// structured-item node and recurse into that many fields. A struct type with no node adds
        /// nothing. Leaf items get a standard row only when the profile has no point for their key.
        /// </summary>
        private void pAddPoint(IN2Profile profile, INetworkItem item, MeasureSystem measureSystem)
        {
            XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
            if (item.Type is IStructType)
            {
                XmlNode parent = n2Profile.GetNodeStructuredItem(Convert.ToString(item.Type.NumericID));
                if (parent != null)
                {
                    for (int i = 0; i < parent.ChildNodes.Count; i++)
                    {
                        pAddPoint(profile, (NetworkItem)((IStructItem)item).Fields[i], measureSystem);
                    }
                }
            }
            else
            {
                IN2Point n2Point = ((N2Profile)profile).GetPointFromKey(item.PointKey);
                if (n2Point == null)
                {
                    _gridStandardPoint.Rows.Add(new DataGridViewRowN2Point(item, measureSystem));
                }
            }
        }

        /// <summary>
        /// An empty name never counts as a duplicate. Otherwise the first other point in any region
        /// with the same name is returned, whether or not it is on the network.
        /// </summary>
        private IN2Point pGetDuplicateShortName(IN2Point n2Point, string shortName)
        {
            if (shortName != "")
            {
                foreach (IN2Region region in _profile.Regions)
                {
                    foreach (IN2Point point in region.Points)
                    {
                        if (point.ShortName == shortName && !point.Equals(n2Point))
                        {
                            return point;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Same search as pGetDuplicateShortName, over long names.
        /// </summary>
        private IN2Point pGetDuplicateLongName(IN2Point n2Point, string longName)
        {
            if (longName != "")
            {
                foreach (IN2Region region in _profile.Regions)
                {
                    foreach (IN2Point point in region.Points)
                    {
                        if (point.LongName == longName && !point.Equals(n2Point))
                        {
                            return point;
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Searches only the named region, comparing the one-based PRN number. POINT_NOT_VALID
        /// always yields no duplicate.
        /// </summary>
        private IN2Point pGetDuplicateNumberForRegion(IN2Point n2Point, eN2Type region, UInt16 number)
        {
            if (number != POINT_NOT_VALID)
            {
                foreach (IN2Region n2Region in _profile.Regions)
                {
                    if (n2Region.Index == region)
                    {
                        foreach (IN2Point point in n2Region.Points)
                        {
                            if (point.PRNNumber == number && !point.Equals(n2Point))
                            {
                                return point;
                            }
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// An item counts as custom when the configuration has a structured-item node for its
        /// type's numeric ID.
        /// </summary>
        private bool pIsCustomPoint(INetworkItem item)
        {
            XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
            XmlNode node = n2Profile.GetNodeStructuredItem(Convert.ToString(item.Type.NumericID));

            if (node != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Marks the slots taken by on-network points in an array sized to the highest used number,
        /// then returns the first empty slot. If every slot is taken, it returns one past the end.
        /// Example: numbers 0, 1 and 3 give slot 2; numbers 0, 1 and 2 give 3; an empty region
        /// gives 0.
        /// </summary>
        private UInt16 pGetFirstFreeNumber(IN2Region region)
        {
            IN2RegionCapabilities regionCapabilities = region.RegionCapabilities;
            if (regionCapabilities == null)
            {
                // Used as a signal that pBuildPoint catches.
                throw new OverflowException();
            }
            int nMaxUsedIndex = pGetHighPointIntoRegion(region);
            IN2Point[] ptUsedIndex = new IN2Point[nMaxUsedIndex + 1];

            foreach (IN2Point point in region.Points)
            {
                if (point.OnTheNetwork)
                {
                    ptUsedIndex[point.ObjectNumber] = point;
                }
            }

            for (UInt16 i = 0; i < ptUsedIndex.Length; i++)
            {
                if (ptUsedIndex[i] == null) return i;
            }

            return Convert.ToUInt16(ptUsedIndex.Length);
        }

        /// <summary>
        /// Starts from 0, so an empty region and a region whose only number is 0 both return 0.
        /// </summary>
        private int pGetHighPointIntoRegion(IN2Region region)
        {
            int nMaxUsedIndex = 0;
            foreach (IN2Point point in region.Points)
            {
                if (point.OnTheNetwork && point.ObjectNumber > nMaxUsedIndex)
                {
                    nMaxUsedIndex = point.ObjectNumber;
                }
            }
            return nMaxUsedIndex;
        }

        /// <summary>
        /// Counts points that are on the network and have an assigned number, which is the count
        /// the region limits are checked against.
        /// </summary>
        private UInt32 pGetPointsOnTheNetwork(IN2Region region)
        {
            UInt32 cntOnTheNetwork = 0;
            foreach (IN2Point point in region.Points)
            {
                if (point.OnTheNetwork && point.ObjectNumber != POINT_NOT_VALID)
                {
                    cntOnTheNetwork++;
                }
            }
            return cntOnTheNetwork;
        }
    }
}
