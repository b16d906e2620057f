/*
 * Shows one watched point's value as text in a grid cell and keeps it current. The cell subscribes
 * to the point's operation-status and network-status events. An operation change re-renders the
 * value through _updateCell, and a network change replaces it with the offline text. Both handlers
 * marshal to the grid's thread when they are raised on another thread. Rendering needs the cell to
 * belong to a grid, so a cell built before it is added shows the offline text until Refresh or
 * UpdateUoM runs.
 */
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.Common.Network.BACnet;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using System.Resources;
using JALBERIO.Common.UoM;

namespace JALBERIO.FXCommProN2.UI
{
    class WatchedPointDataCell : DataGridViewTextBoxCell
    {
        /// <summary>
        /// Null only for cells built with the constructor that takes just the resource manager;
        /// such a cell always shows the offline text in red.
        /// </summary>
        ICommProN2Point _point = null;
        bool _isEditable = false;
        eMeasureSystem _measureSystem;
        ResourceManager _rsm;
        /// <summary>
        /// Compared against the text of the point's value, not looked up as a resource key; a match
        /// is treated the same as an unreliable point.
        /// </summary>
        string KEY_VALUE_INVALID = "Invalid";
        string KEY_VALUE_UNRELIABLE = "KEY_VALUE_UNRELIABLE";
        string KEY_VALUE_OFFLINE = "KEY_VALUE_OFFLINE";

        internal WatchedPointDataCell(ResourceManager rsm)
        {
            _rsm = rsm;
            _initCell();
        }

        internal WatchedPointDataCell(ICommProN2Point point, eMeasureSystem ms, ResourceManager rsm) 
        {
            _rsm = rsm;
            _point = point;
            _measureSystem = ms;
            // The handlers stay attached until Dispose, so the point holds a reference to this
            // cell until then.
            _point.OperationStatusChangedEvent += new OperationStatusHandler(point_OperationStatusChangedEvent);
            _point.NetworkStatusChangedEvent += new NetworkStatusHandler(point_NetworkStatusChangedEvent);
            _initCell();
        }

        internal ICommProN2Point Point
        {
            get
            {
                return _point;
            }
        }

        internal bool IsEditable
        {
            get
            {
                return _isEditable;
            }
        }

        /// <summary>
        /// Shows the localized offline text in red and blocks editing; that text stays until the
        /// next successful update.
        /// </summary>
        internal void Invalidate()
        {
            _isEditable = false;
           this.Value = Utils.GetTextFromKey(_rsm, KEY_VALUE_OFFLINE);
            this.Style.ForeColor = Color.Red;
        }

        internal void Refresh()
        {
            _updateCell();
        }

        internal void UpdateUoM(eMeasureSystem ms)
        {
            _measureSystem = ms;
            Refresh();
        }

        void point_NetworkStatusChangedEvent(object sender)
        {
            if (this.DataGridView != null && this.DataGridView.InvokeRequired)
            {
                this.DataGridView.Invoke(new UpdateCellCallBack(this.Invalidate));
                return;
            }
            this.Invalidate();
            
        }

        void point_OperationStatusChangedEvent(object sender, OperationEventArgs oea)
        {
            _updateCell();
        }

        void _initCell()
        {
            this.Style.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            if (_point != null)
            {
                _updateCell();
            }
            else
            {
                this.Invalidate();
            }
        }

        delegate void UpdateCellCallBack();

        /// <summary>
        /// An unreliable point, or one whose value text equals KEY_VALUE_INVALID, gets the
        /// unreliable text; otherwise a numeric value is switched to the current measure system
        /// before formatting. The text is written only when IsValueValid holds, and the offline
        /// text is shown otherwise. _updateColor runs after the text, so its colour replaces any
        /// red left from an earlier Invalidate.
        /// </summary>
        void _updateCell()
        {
            if (this.DataGridView != null && _point != null)
            {
                // Re-enters itself on the grid's thread through a blocking Invoke, so the rest of
                // the method touches the cell only on that thread.
                if (this.DataGridView.InvokeRequired)
                {
                    UpdateCellCallBack cb = new UpdateCellCallBack(_updateCell);
                    this.DataGridView.Invoke(cb);
                    return;
                }
                string val = string.Empty;

               
                if (!_point.IsReliable || _point.Value.ToString() == KEY_VALUE_INVALID)
                {
                    try
                    {
                        // Any exception from the reset is discarded, so the cell still shows the
                        // unreliable text.
                        _point.Item.ResetToInvalid();
                    }
                    catch { };
                    val = Utils.GetTextFromKey(_rsm, KEY_VALUE_UNRELIABLE);
                }
                else
                {
                    // Sets System on the object returned by Value, so the following ToString
                    // formats it in the chosen measure system.
                    if (_point.Value is INumericValue)
                    {
                        (_point.Value as INumericValue).System = _measureSystem;
                    }
                    val = _point.Value.ToString();
                }
                if (_point.IsValueValid)
                {
                    this.Value = val;
                    _isEditable = true;
                }
                else
                {
                    this.Invalidate();

                }
                _updateColor();
            }
            else
            {
                this.Invalidate();
                _updateColor();
            }
        }

        /// <summary>
        /// Red applies when there is no point or the value is invalid. Otherwise blue marks an
        /// overridden point, brown an unreliable or 'Invalid' value, and black everything else; an
        /// overridden point that is also unreliable therefore shows blue.
        /// </summary>
        void _updateColor()
        {
            if (_point == null || !_point.IsValueValid)
            { 
                this.Style.ForeColor = Color.Red;
            }
            else
            {
                if (_point.IsOverridden)
                { 
                    this.Style.ForeColor = Color.Blue;
                }
                else
                {
                    if (!_point.IsReliable || _point.Value.ToString() == KEY_VALUE_INVALID)
                    {    
                        this.Style.ForeColor = Color.Brown;
                    }
                    else
                    { 
                        this.Style.ForeColor = Color.Black;
                    }
                }
            }
        }



        /// <summary>
        /// Removing new delegate instances detaches the handlers because delegates compare equal
        /// when their target and method match.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (_point != null)
            {
                _point.OperationStatusChangedEvent -= new OperationStatusHandler(point_OperationStatusChangedEvent);
                _point.NetworkStatusChangedEvent -= new NetworkStatusHandler(point_NetworkStatusChangedEvent);
            }
        }
    }
}
