using System;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Drawing;
using JALBERIO.UI.DataGridViewCells;
using System.Resources;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;
using JALBERIO.FXCommProBacNet.UI.Application.Graphics;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    /// <summary>
    /// This class represents a row in the <see cref="WatchedObjectDataGridView"/> control.
    /// </summary>
    class WatchedObjectDataRow : DataGridViewRow
    {
        /// <summary>
        /// Rows are built through WatchRowMaker, which gives binary and multi-state objects the
        /// combo subclass and analog objects this class; the constructor subscribes to the object's
        /// value-changed event, so UnRegisterObjectValueChangedEvent must be called when the row is
        /// dropped or the object keeps it alive and keeps updating it.
        /// </summary>
        protected ResourceManager _rsm;
        protected ICommProObject _obj;
        protected bool _isEditable;
        protected bool _isHighlighted;

        protected DataGridViewImageCell _objectImageCell;
        protected DataGridViewImageCell _statusImageCell;
        protected DataGridViewTextBoxCell _uomCell;
        protected DataGridViewTextBoxCell _pollingRateCell;
        protected DataGridViewCell _valueCell;

        /// <summary>
        /// KEY_VALUE_UNRELIABLE is shown when the present value reads as a NaN text;
        /// KEY_VALUE_INVALID is the placeholder for any cell without a usable value.
        /// </summary>
        protected string KEY_VALUE_UNRELIABLE = "INVALID";
        protected string KEY_VALUE_INVALID = " - ";
        private ImageListBuilder _imageBuilder;

        /// <summary>
        /// Creates a row that contains a watch item for the specified <see cref="ICommProObject"/>.
        /// </summary>
        /// <param name="rsm">The resource manager.</param>
        /// <param name="obj">The owner of this row.</param>
        public WatchedObjectDataRow(ResourceManager rsm, ICommProObject obj)
            : base()
        {
            _obj = obj;
            _rsm = rsm;
            _imageBuilder = ImageListBuilder.Instance();

            _isHighlighted = false;

            ((IPollableItem)_obj).ObjectValueChangedEvent += new ObjectValueChangedHandler(_objectValueChangedEvent);

            // _Init is called from the base constructor, so subclass overrides of the build
            // methods run before the subclass constructor body and may only use fields set above.
            _Init();
        }

        private void _objectValueChangedEvent(object sender)
        {
            _UpdateRow();
        }

        /// <summary>
        /// Gets the <see cref="ICommProObject"/> that owns this row.
        /// </summary>
        public ICommProObject Object
        {
            get { return _obj; }
        }

        /// <summary>
        /// Gets whether or not this item is editable. (Value = read-only)
        /// </summary>
        public bool IsEditable
        {
            get { return _isEditable; }
        }

        /// <summary>
        /// Refreshes the row.
        /// </summary>
        public void Refresh()
        {
            _UpdateRow();
        }

        /// <summary>
        /// Marks the row as editable and refreshes it.
        /// </summary>
        public void Validate()
        {
            _valueCell.Style.ForeColor = Color.Black;
            _isEditable = true;
            _UpdateRow();
        }

        /// <summary>
        /// Stops listening to value changes of the owning object.
        /// </summary>
        public void UnRegisterObjectValueChangedEvent()
        {
            ((IPollableItem)_obj).ObjectValueChangedEvent -= new ObjectValueChangedHandler(_objectValueChangedEvent);
        }

        /// <summary>
        /// Gets and sets whether the row is highlighted.
        /// </summary>
        public bool Highlighted
        {
            get
            {
                return _isHighlighted;
            }

            set
            {
                if (value)
                {
                    foreach (DataGridViewCell cell in Cells)
                    {
                        cell.Style.BackColor = Color.LightSteelBlue;
                    }
                }
                else
                {
                    foreach (DataGridViewCell cell in Cells)
                    {
                        cell.Style.BackColor = Color.White;
                    }
                }

                _isHighlighted = value;
            }
        }

        #region Private Members
        /// <summary>
        /// Initializes the watch item.
        /// </summary>
        private void _Init()
        {
            // The cells are appended in column order: name, address, icons, value, unit, poll
            // rate; changing this order misaligns the row with the grid columns.
            _BuildObjectNameCell();
            _BuildDeviceAddressCell();

            // The object icon is inserted at its column index rather than appended, so it relies
            // on the name and address cells already existing in front of it.
            _BuildIconCells();
            _BuildValueCell();
            _BuildUoMCell();
            _BuildPollCell();

            // Validate also runs the first _UpdateRow, which fills the value, unit and status icon
            // before the row is added to a grid.
            Validate();
        }

        /// <summary>
        /// Sets the row read-only and blanks the editable cells; _Init only calls Validate, so this
        /// reset is for callers that explicitly invalidate.
        /// </summary>
        protected virtual void _invalidate()
        {
            _isEditable = false;

            _valueCell.Value = KEY_VALUE_INVALID;
            _uomCell.Value = KEY_VALUE_INVALID;
            _pollingRateCell.Value = KEY_VALUE_INVALID;
        }

        /// <summary>
        /// Builds the cells that contain the icons that represent the object and status.
        /// </summary>
        protected void _BuildIconCells()
        {
            _objectImageCell = new DataGridViewImageCell();
            _objectImageCell.Value = _imageBuilder.GetObjectImage(_obj.Type());

            Cells.Insert(Convert.ToInt32(WatchedObjectDataGridView.eColumnHeader.KEY_COLUMN_OBJICON), _objectImageCell);

            _statusImageCell = new DataGridViewImageCell();
            _statusImageCell.Value = _imageBuilder.GetStateImage(ImageListBuilder.eStatusIconKey.Normal);

            Cells.Add(_statusImageCell);
        }

        /// <summary>
        /// Builds the cell that contains the device address.
        /// </summary>
        protected void _BuildDeviceAddressCell()
        {
            DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();

            string strVal = _obj.Owner.MacAddress.ToString();

            // An empty MAC string shows the placeholder instead of a blank cell.
            if (strVal == string.Empty)
                strVal = KEY_VALUE_INVALID;

            cell.Value = strVal;

            Cells.Add(cell);
            cell.ReadOnly = true;
        }

        /// <summary>
        /// Builds the cell that contains the object name.
        /// </summary>
        protected void _BuildObjectNameCell()
        {
            DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();

            string strVal = _obj.Name();

            // Without a name the instance number from the object identifier is shown instead.
            if (strVal == string.Empty)
                strVal = CommProUtility.GetObjInstanceFromObjIdentifier(_obj.BACnetObjectIdentifier()).ToString();

            cell.Value = strVal;

            Cells.Add(cell);
            cell.ReadOnly = true;
        }

        /// <summary>
        /// Builds the cell that contains the value.
        /// </summary>
        protected virtual void _BuildValueCell()
        {
            // The numeric cell is typed as Single, but it is first given the text placeholder
            // until the first update writes the present value.
            _valueCell = new DataGridViewNumericCell(typeof(Single));
            _valueCell.Style.Font = new Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            _valueCell.Value = KEY_VALUE_INVALID;

            Cells.Add(_valueCell);
            _valueCell.ReadOnly = false;
        }

        /// <summary>
        /// Builds the cell that contains the units of measurement.
        /// </summary>
        protected virtual void _BuildUoMCell()
        {
            _uomCell = new DataGridViewTextBoxCell();
            _uomCell.Value = KEY_VALUE_INVALID;

            Cells.Add(_uomCell);
            _uomCell.ReadOnly = true;
        }

        /// <summary>
        /// Builds the cell that contains the poll rate.
        /// </summary>
        protected void _BuildPollCell()
        {
            _pollingRateCell = new DataGridViewTextBoxCell();
            _pollingRateCell.Value = ((IPollableItem)_obj).PollingRate.ToString();

            Cells.Add(_pollingRateCell);

            _pollingRateCell.ReadOnly = false;
        }

        protected delegate void UpdateRowCallBack();

        /// <summary>
        /// Row Handler.
        /// </summary>
        protected virtual void _UpdateRow()
        {
            // Until the row belongs to a grid only the status icon is refreshed, since the value
            // cell's edit state and the grid's thread cannot be checked.
            if (DataGridView != null)
            {
                // Value-changed events can arrive on a polling thread; the update is marshalled
                // synchronously to the grid's UI thread and re-enters this method there.
                if (DataGridView.InvokeRequired)
                {
                    UpdateRowCallBack d = new UpdateRowCallBack(_UpdateRow);
                    DataGridView.Invoke(d);
                }

                else
                {
                    // Value, unit and poll rate are left as they are while the object is failed or
                    // not yet explored, but the status icon is still updated so a failure shows.
                    if ((!_obj.FailureState) && (_obj.IsExplored))
                    {
                        //Only update if not in edit mode
                        if (!_valueCell.IsInEditMode)
                        {
                            _valueCell.Value = _UpdateValue();
                        }
                        _uomCell.Value = _UpdateUoM();
                        _pollingRateCell.Value = ((IPollableItem)_obj).PollingRate.ToString();
                    }

                    _UpdateIconAndColor();
                }
            }
            else
            {
                _UpdateIconAndColor();
            }
        }

        protected virtual string _UpdateValue()
        {
            //Update the Present Value
            string val = _obj[eBACnetPropertyIdentifier.PresentValue].Value;

            // A present value of "1.#QNAN" is the NaN text form and is shown as unreliable rather
            // than as a number.
            if (_obj[eBACnetPropertyIdentifier.PresentValue].Value.CompareTo("1.#QNAN") == 0)
                val = KEY_VALUE_UNRELIABLE;

            return val;
        }

        protected virtual string _UpdateUoM()
        {
            return UIPropertyTableConverter.Instance().GetUIFormatValue(_obj[eBACnetPropertyIdentifier.Units]);
        }

        protected virtual void _UpdateIconAndColor()
        {
            // Event enrollment objects have no status-flags icon here, so the status cell is
            // cleared for them.
            Image statusIcon = null;
            //Update the Status Property and Icon
            if (_obj.Owner.NetworkStatus == NetworkStatus.Offline)
            {
                statusIcon = _imageBuilder.GetStateImage(ImageListBuilder.eStatusIconKey.NotOperational); 
            }
            else if (_obj.Type() != eBACnetObjectTypes.EventEnrollment)
            {
                // Get the status flags

                string stateFlag = _obj[eBACnetPropertyIdentifier.StatusFlags].Value;

                // Set the state image based on the first flag, this is interated though to get the highest priority.
                bool defaultHighFlag = false;

                // Status flags are read as a string of 0/1 characters in the order in-alarm,
                // fault, overridden, out-of-service; the first set flag wins, e.g. "0110" shows
                // the fault icon.
                for (int i = 0; i < stateFlag.Length; i++)
                {
                    string flag = stateFlag.Substring(i, 1);

                    try
                    {
                        if (Convert.ToInt32(flag) == 1)
                        {
                            defaultHighFlag = true;

                            statusIcon = _imageBuilder.GetStateImage(_getIconKeyByIndx(i));

                            break;
                        }
                    }
                    catch (Exception)
                    {
                        // A non-digit character ends the scan; if nothing was set before it the
                        // normal icon is used.
                        break;
                    }
                }

                if (!defaultHighFlag)
                {
                    statusIcon = _imageBuilder.GetStateImage(ImageListBuilder.eStatusIconKey.Normal);
                }
            }

            _statusImageCell.Value = statusIcon;
        }

        /// <summary>
        /// Indexes outside 0 to 3 fall back to the normal icon.
        /// </summary>
        private ImageListBuilder.eStatusIconKey _getIconKeyByIndx(int indx)
        {
            ImageListBuilder.eStatusIconKey key = ImageListBuilder.eStatusIconKey.Normal;

            switch(indx)
            {//inAlarm, fault, overridden outOfService
                case 0: key = ImageListBuilder.eStatusIconKey.InAlarm; break;
                case 1: key = ImageListBuilder.eStatusIconKey.Fault; break;
                case 2: key = ImageListBuilder.eStatusIconKey.Overridden; break;
                case 3: key = ImageListBuilder.eStatusIconKey.OutOfService; break;
            }

            return key;
        }

        #endregion
    }
}
