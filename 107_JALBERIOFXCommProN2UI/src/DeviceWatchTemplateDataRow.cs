/*
 * Represents one device as a grid row whose first two cells show the device name and N2 address.
 * Further columns hold watched-point cells placed by column index. The constructor adds the two
 * text cells, and AddWatchToRow then overwrites the cell already present at a given index, so that
 * index must exist in Cells. UpdateUoM stores the new measure system for watches added later and
 * pushes it into every existing watched-point cell; UpdateDeviceInfo rewrites only the name cell.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Common.UoM;

namespace JALBERIO.FXCommProN2.UI
{
    class DeviceWatchTemplateDataRow : DataGridViewRow
    {
        IFxDevice _device;
        ResourceManager _rsm;
        eMeasureSystem _measureSystem;

        /// <summary>
        /// The device, measure system and resources are stored before _init runs, because _init
        /// reads the device name and address.
        /// </summary>
        internal DeviceWatchTemplateDataRow(IFxDevice device, eMeasureSystem ms, ResourceManager rsm)
        {
            _device = device;
            _measureSystem = ms;
            _rsm = rsm;

            this._init();
        }

        public IFxDevice Device
        {
            get { return _device; }
        }

        internal void AddWatchToRow(Int32 colIndx)
        {
            WatchedPointDataCell cell = null;

            cell = new WatchedPointDataCell(_rsm);
            this._addCellToRow(cell, colIndx);
        }

        internal void AddWatchToRow(Int32 colIndx, ICommProN2Point point)
        {
            WatchedPointDataCell cell = null;

            cell = new WatchedPointDataCell(point, _measureSystem, _rsm);
            this._addCellToRow(cell, colIndx);
            cell.Refresh();
        }

        /// <summary>
        /// The cast requires the cell at colIndx to be a WatchedPointDataCell; it is disposed where
        /// it stands, not taken out of Cells.
        /// </summary>
        internal void RemoveWatchToRow(Int32 colIndx)
        {
            WatchedPointDataCell cell = null;

            cell = (WatchedPointDataCell)this.Cells[colIndx];
            cell.Dispose();
        }

        internal void UpdateUoM(eMeasureSystem ms)
        {
            _measureSystem = ms;
            WatchedPointDataCell wpDataCell = null;

            foreach (DataGridViewCell c in this.Cells)
            {
                wpDataCell = c as WatchedPointDataCell;

                if (wpDataCell != null)
                {
                    wpDataCell.UpdateUoM(ms);
                }
            }
        }

        internal void UpdateDeviceInfo()
        {
            this.Cells[0].Value = _device.Name;
        }

        private void _init()
        {
            /* hardcode */
            DataGridViewCell cell = null;

            cell = new DataGridViewTextBoxCell();
            cell.Value = _device.Name;
            this.Cells.Add(cell);

            cell = new DataGridViewTextBoxCell();
            cell.Value = _device.N2Address;
            this.Cells.Add(cell);
        }

        private void _addCellToRow(WatchedPointDataCell c, Int32 colIndx)
        {
            this.Cells[colIndx] = c;
        }
    }
}
