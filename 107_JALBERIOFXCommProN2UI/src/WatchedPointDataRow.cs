/*
 * Represents one watched point as a grid row of eight cells: status image, padded device address,
 * long name, value with unit, object number, region abbreviation, type number and polling rate.
 * The constructor subscribes to the point's events, and _init builds the cells in that fixed
 * order, so the grid's columns must match it. Operation changes, Refresh, Validate and a new
 * measurement system all re-render through _updateRow, which refreshes the polling rate, value
 * text and colour. A network change shows the offline text instead. Both paths marshal to the
 * grid's thread, and Dispose detaches the handlers.
 */
using System;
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
    class WatchedPointDataRow : DataGridViewRow
    {
        ICommProN2Point _point;
        /// <summary>
        /// Input points become Attribute when their item is permanent; the value is set once in
        /// _init and never changes.
        /// </summary>
        eType _type;
        ImageList _imageList;
        DataGridViewImageCell _imageCell;
        DataGridViewTextBoxCell _valueCell;
        DataGridViewTextBoxCell _pollingRateCell;
        bool _isEditable = false;
        ResourceManager _rsm;
        bool _isHighlighted;
        eMeasureSystem _measureSystem;
        string KEY_VALUE_UNRELIABLE = "KEY_VALUE_UNRELIABLE";
        string KEY_VALUE_OFFLINE = "KEY_VALUE_OFFLINE";
        /// <summary>
        /// Compared with the text of the point's value, not used as a resource key; a match is
        /// treated as unreliable.
        /// </summary>
        string KEY_VALUE_INVALID = "Invalid";

        public WatchedPointDataRow(ImageList imageList, ResourceManager rsm, ICommProN2Point point)
        {
            _point = point;
            _rsm = rsm;
            _isHighlighted = false;
            // Handlers are attached before _init builds the cells, and the point holds a reference
            // to this row until Dispose.
            _point.OperationStatusChangedEvent += new OperationStatusHandler(_point_OperationStatusChangedEvent);
            _point.NetworkStatusChangedEvent += new NetworkStatusHandler(_point_NetworkStatusChangedEvent);
            _init(imageList);
        }



        public ICommProN2Point Point
        {
            get
            {
                return _point;
            }
        }

        public bool IsEditable
        {
            get
            {
                return _isEditable;
            }
        }

        public eType Type
        {
            get
            {
                return _type;
            }
        }

        /// <summary>
        /// Set-only; each assignment re-renders the row, so numeric values and unit labels follow
        /// the new system.
        /// </summary>
        public eMeasureSystem MeasurementSystem
        {
            set
            {
                _measureSystem = value;
                _updateRow();
            }
        }

        public void Refresh()
        {
            _updateRow();
        }

        void _point_OperationStatusChangedEvent(object sender, OperationEventArgs oea)
        {
            _updateRow();
        }

        void _point_NetworkStatusChangedEvent(object sender)
        {
            DataGridView grid = this.DataGridView;
            if (grid != null && grid.InvokeRequired)
            {
                // Invoke blocks the raising thread until Invalidate has run on the grid's thread.
                grid.Invoke(new UpdateRowCallBack(this.Invalidate));
                return;
            }
            this.Invalidate();
         
        }

        /// <summary>
        /// Shows the localized offline text in red and blocks editing; the text stays until the
        /// next successful _updateRow.
        /// </summary>
        public void Invalidate()
        {
            _isEditable = false;    
            _valueCell.Value = Utils.GetTextFromKey(_rsm, KEY_VALUE_OFFLINE);
            _valueCell.Style.ForeColor = Color.Red;
        }

        public void Validate()
        {
            _updateRow();
        }

        public bool Highlighted
        {
            get
            {
                return _isHighlighted;
            }
            // Applies the back colour to the cells present at the moment of setting: true gives
            // LightSteelBlue and false gives White.
            set
            {
                if (value)
                {
                    foreach (DataGridViewCell cell in this.Cells)
                    {
                        cell.Style.BackColor = Color.LightSteelBlue;
                    }

                }
                else
                {
                    foreach (DataGridViewCell cell in this.Cells)
                    {
                        cell.Style.BackColor = Color.White;
                    }
                }
                _isHighlighted = value;
            }

        }

        private void _init(ImageList imageList)
        {
            _imageList = imageList;

            
                if (_point.Direction == eDirection.Input)
                {
                    _type = eType.Input;

                    // The cast to object forces a plain reference null test and bypasses any
                    // overloaded equality operator on the item's type.
                    if ((object)_point.Item != null)
                    {
                        if ((_point.Item as IApplicationItem).IsPermanent == true)
                        {
                            _type = eType.Attribute;
                        }
                    }
                }
                else
                {
                    _type = eType.Output;
                }

                _imageCell = new DataGridViewImageCell();
                this.Cells.Add(_imageCell);

                DataGridViewTextBoxCell deviceAddressCell = new DataGridViewTextBoxCell();
                string deviceAddress = string.Empty;
                // Left-pads to three characters, so "5" becomes "005" and "42" becomes "042"; an
                // address of any other length, including a longer one, leaves the cell empty.
                int devicelenght = _point.DeviceAddress.Length;
                switch (devicelenght)
                {
                    case 1:
                        deviceAddress = "00"+_point.DeviceAddress;
                        break;
                    case 2:
                        deviceAddress = "0" + _point.DeviceAddress;
                        break;
                    case 3:
                        deviceAddress = _point.DeviceAddress;
                        break;
                    default:
                        break;
                }

                deviceAddressCell.Value = deviceAddress;
                this.Cells.Add(deviceAddressCell);

                DataGridViewTextBoxCell longName = new DataGridViewTextBoxCell();
                longName.Value = _point.LongName;
                this.Cells.Add(longName);

                _valueCell = new DataGridViewTextBoxCell();
                _valueCell.Style.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
                this.Cells.Add(_valueCell);

                DataGridViewTextBoxCell pointInstanceCell = new DataGridViewTextBoxCell();
                pointInstanceCell.Value = _point.ObjectNumber.ToString();
                this.Cells.Add(pointInstanceCell);

                DataGridViewTextBoxCell regionTypeCell = new DataGridViewTextBoxCell();
                regionTypeCell.Value =_setRegionName(_point);      
                this.Cells.Add(regionTypeCell);

                DataGridViewTextBoxCell type = new DataGridViewTextBoxCell();
                string sType = _point.Type.ID;
                // Only type IDs that start with SNVT, compared ordinally, show their numeric ID;
                // every other type shows a dash.
                if (!sType.StartsWith("SNVT", StringComparison.Ordinal))
                {
                    sType = "-";
                }
                else
                {
                    sType = _point.Type.NumericID.ToString();
                }

                type.Value = sType;
                this.Cells.Add(type);

                _pollingRateCell = new DataGridViewTextBoxCell();
                _pollingRateCell.Value = _point.PollingRate.ToString();
                this.Cells.Add(_pollingRateCell);

                // The row is not yet in a grid here, so _updateRow takes its no-grid branch. The
                // value cell therefore starts with the offline text until a later re-render.
                this.Validate();
            
        }

        /// <summary>
        /// Maps RegionIndex 1 to 7 onto AI, BI, AO, BO, ADF, ADI and BD in that order; any other
        /// value, for example 0, gives an empty string.
        /// </summary>
        private string _setRegionName(ICommProN2Point point)
        {
              string pointInstance;
              switch (Convert.ToInt32(point.RegionIndex))
                {
                    case 1:
                            pointInstance = "AI";
                        break;
                    case 2:
                            pointInstance = "BI";
                        break;
                    case 3:
                            pointInstance = "AO";
                        break;
                    case 4:
                            pointInstance = "BO";
                        break;
                    case 5:
                        pointInstance = "ADF";
                        break;
                    case 6:
                        pointInstance = "ADI";
                        break;
                    case 7:
                        pointInstance = "BD";
                        break;
                    default:
                        pointInstance = "";
                        break;
                }
                
                return pointInstance;
        }

        private delegate void UpdateRowCallBack();

        /// <summary>
        /// Refreshes the polling rate first, then chooses the value text. An unreliable point, or
        /// one whose value text equals KEY_VALUE_INVALID, gets the unreliable text with no unit. A
        /// numeric value is switched to the current measurement system and supplies its unit label.
        /// The text is written only when IsValueValid holds, the offline text is shown otherwise,
        /// and _updateColor always runs last.
        /// </summary>
        private void _updateRow()
        {
            if (this.DataGridView != null)
            {
                // Re-enters itself on the grid's thread, so every cell write happens there.
                if (this.DataGridView.InvokeRequired)
                {
                    UpdateRowCallBack cb = new UpdateRowCallBack(_updateRow);
                    this.DataGridView.Invoke(cb);
                    return;
                }
                string uomlabel = "";
                string val = "";
                _pollingRateCell.Value = _point.PollingRate.ToString();


                if ((!_point.IsReliable) || (_point.Value.ToString() == KEY_VALUE_INVALID))
                {
                    try
                    {
                        // Exceptions from the reset are discarded, so the row still shows the
                        // unreliable text.
                        _point.Item.ResetToInvalid();
                    }
                    catch { }
                    val = Utils.GetTextFromKey(_rsm, KEY_VALUE_UNRELIABLE);
                    uomlabel = "";
                }
                else
                {
                    if (_point != null)
                    {

                        // Setting System before reading Unit.Label and calling ToString makes both
                        // the number and its label follow the chosen measurement system.
                        if (_point.Value is INumericValue)
                        {
                            (_point.Value as INumericValue).System = _measureSystem;
                            uomlabel = (_point.Value as INumericValue).Unit.Label;
                            val = (_point.Value as INumericValue).ToString() ;
                        }
                        else
                        {
                            val = _point.Value.ToString();
                        }
                    }
                    else
                    {
                        val = _point.Value.ToString();
                        uomlabel = (_point as JALBERIO.Common.Network.N2.IPRNPoint).UoMLabel; 
                    }
                }
                if (_point.IsValueValid)
                {
                    // A unit label containing # is dropped. For example, "72.5" with the label
                    // "°F" shows "72.5 °F", while the unreliable path leaves the label empty and
                    // gives the text plus a trailing space.
                    if (uomlabel.Contains("#"))
                    {
                        uomlabel = string.Empty;
                    }
                    _valueCell.Value = val + " " + uomlabel;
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
        /// Red marks an invalid value. Otherwise blue marks an overridden point, brown an
        /// unreliable or 'Invalid' value, and black everything else; an overridden point that is
        /// also unreliable shows blue.
        /// </summary>
        void _updateColor()
        {
            if (!Point.IsValueValid)
            {

                _valueCell.Style.ForeColor = Color.Red;
            }
            else
            {
                if (_point.IsOverridden)
                {

                    _valueCell.Style.ForeColor = Color.Blue;
                }
                else
                {
                    if ((!_point.IsReliable) || (_point.Value.ToString() == KEY_VALUE_INVALID))
                    {
                        _valueCell.Style.ForeColor = Color.Brown;
                    }
                    else
                    {
                        _valueCell.Style.ForeColor = Color.Black;
                    }
                }
            }

            // Sets the status image to the first image on every pass, so the image list needs at
            // least one image.
            _imageCell.Value = _imageList.Images[0];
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
                _point.OperationStatusChangedEvent -= new OperationStatusHandler(_point_OperationStatusChangedEvent);
                _point.NetworkStatusChangedEvent -= new NetworkStatusHandler(_point_NetworkStatusChangedEvent);
            }
        }
    }
}
