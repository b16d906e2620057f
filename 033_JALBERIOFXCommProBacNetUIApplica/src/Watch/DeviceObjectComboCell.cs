/*
 * Shows the present state of one binary (BI, BO, BV) or multistate (MSV) object as a combo cell
 * with a status image. The constructor stores the object, subscribes to its change event and fills
 * the item list: state texts if the object is explored, otherwise a single placeholder. Each
 * change event or Validate call runs UpdateCell, which moves to the grid's UI thread through
 * Invoke. It then resolves the present value to an item and sets the status image. Binary values
 * index the items from 0, while multistate values count from 1. The item list is rebuilt when the
 * object's inactive text or number of states no longer matches it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine;

using JALBERIO.BACnet.Core;


namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
	class DeviceObjectComboCell : JALBERIO.UI.DataGridViewCells.DataGridViewImageComboBoxCell
	{

        /// <summary>
        /// Lets UpdateCell call itself again on the grid's UI thread.
        /// </summary>
        protected delegate void UpdateCellCallBack();

		protected ICommProObject	_obj;
		private DeviceObjectImageList _imageList;

        protected string KEY_VALUE_UNRELIABLE = "INVALID";
        protected string KEY_VALUE_INVALID = " - ";
        
        public DeviceObjectComboCell(ICommProObject obj) : base()
		{
			_obj		= obj;
			// The bound object is also reachable through the standard cell Tag.
			this.Tag	= obj;
	
			// Get the image list reference.  DO NOT DISPOSE THIS OBJECT
			_imageList	= DeviceObjectImageList.Instance();

            // Must be undone with UnRegisterObjectValueChangedEvent, or the object keeps this cell
            // alive and keeps updating it.
            _obj.ObjectValueChangedEvent += new ObjectValueChangedHandler(_objectValueChangedEvent);
            
            _Init();
        }

        private void _objectValueChangedEvent(object sender)
        {
            UpdateCell();
        }
    
    
	  	public ICommProObject Object { get { return(_obj); } }
		
		public void Validate()
		{
			UpdateCell();
		}

        public void UnRegisterObjectValueChangedEvent()
        {
            // Removal works with a new delegate because delegates compare equal when their target
            // and method match.
            _obj.ObjectValueChangedEvent -= new ObjectValueChangedHandler(_objectValueChangedEvent);
        }

		private void _Init()
		{
		
			this.Style.Font		= new Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.ReadOnly		= false;

            // A combo cell's Value has to be one of its Items, so an unexplored object gets the
            // placeholder as both its only item and its value.
            if (_obj.IsExplored)
            {
                string[] states = _GetStates();

                this.Items.AddRange(states);
                _UpdateValue();
            }
            else
            {
                this.Items.Add(KEY_VALUE_INVALID);
                this.Value = KEY_VALUE_INVALID;
            }		
		}

        protected void UpdateCell()
        {
            // A cell not yet added to a grid has no control to marshal to, so the update is
            // skipped until Validate is called later.
            if (this.DataGridView != null)
            {
                // Has an invoke request been made?
                if (this.DataGridView.InvokeRequired)
                {
                    UpdateCellCallBack cb = new UpdateCellCallBack(UpdateCell);
                    // Invoke blocks until the UI thread has run UpdateCell, so the cell is never
                    // touched from the event's thread.
                    this.DataGridView.Invoke(cb);
                }
                else
                {
                    // Update the value, this should only be done when the value text is not in edit mode
                    if ((_obj != null) && (_obj.FailureState == false) && (_obj.IsExplored == true) && (this.IsInEditMode == false))
                    {
                        // Skipped while the user is editing so a pending selection is not
                        // overwritten; the image below is still refreshed.
                        this.Value = _UpdateValue();
                    }

                    // Update the image
                    this.SetImage(_UpdateImage());
                }
            }
        }

		protected string _UpdateValue()
		{
			string result = string.Empty;

			// For a binary object the present value is 0 or 1, and for a multistate object it is
			// the state number counting from 1.
			int valueIndex = Convert.ToInt32(this._obj[eBACnetPropertyIdentifier.PresentValue].Value);

			eBACnetObjectTypes type = this._obj.Type();
			switch (type)
			{
				case eBACnetObjectTypes.BI :
				case eBACnetObjectTypes.BO :
				case eBACnetObjectTypes.BV :
				{
					DataGridViewComboBoxCell cB	= this;

                    // Rebuild the states when the inactive text no longer matches the first item
                    string newStateText = this._obj[eBACnetPropertyIdentifier.InactiveText].Value.ToLower();
                    string iText = string.Empty;
                    if (cB.Items.Count > 0)
                    {
                        iText = ((string)(cB.Items[0])).ToLower();
                    }
                    // Example: items {"Off","On"} with InactiveText now "Closed" gives "closed"
                    // against "off", so the list is rebuilt. An inactive text that _GetStates
                    // replaced with "0" never matches, so that list is rebuilt on every update.
                    if (newStateText.CompareTo(iText) != 0)
                    {
                        cB.Items.Clear();
                        cB.Items.AddRange(_GetStates());
                    }
				
					if (valueIndex <= this.Items.Count)
					{
						// Example: a present value of 1 selects Items[1], the active text.
						result = this.Items[valueIndex].ToString();
					}
					break;
				}

				case eBACnetObjectTypes.MSV :
				{
					DataGridViewComboBoxCell cB	= this;

                    int itemCount       = Convert.ToInt32(this._obj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                    
                    // Rebuilds when the count differs from NumberOfStates or the unexplored
                    // placeholder is still the first item.
                    if (cB.Items.Count != itemCount || cB.Items[0].ToString() == KEY_VALUE_INVALID )
                    {

                        cB.Items.Clear();
                        cB.Items.AddRange(_GetStates());
                    }

                    // A value of 0 is shown as the first state.
                    if (valueIndex == 0)
                    {
                        valueIndex = 1;
                    }

                    if (valueIndex <= cB.Items.Count)
                    {
                        // Example: a present value of 3 selects Items[2].
                        result = cB.Items[valueIndex-1].ToString();
                    }

					break;
				}

                default:
                break;
			}
			
			return(result);
		}

        protected Image _UpdateImage()
        {
            Image result = null;

            // An offline owning device shows the not-operational icon whatever its status flags
            // say.
            if (_obj.Owner.NetworkStatus == NetworkStatus.Offline)
            {
                // If the device is not operational, display the not operational icon
                result = _imageList.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.NotOperational);
            }
            else
            {
                // EventEnrollment objects get no image, so null is returned.
                if (_obj.Type() != eBACnetObjectTypes.EventEnrollment)
                {
                    string val = _obj[eBACnetPropertyIdentifier.StatusFlags].Value;
                    result = _imageList.StatusImage(val);
                }
            }

            return (result);
        }

		private string[] _GetStates()
		{
			string[] result = null;
			
			eBACnetObjectTypes type = this._obj.Type();
			switch (type)
			{
				case eBACnetObjectTypes.BI :
				case eBACnetObjectTypes.BO :
				case eBACnetObjectTypes.BV :
				{
					bool isSupported = true;
					// Both texts must be supported to be used; otherwise the labels fall back to
					// "0" and "1".
					isSupported &= this._obj[eBACnetPropertyIdentifier.InactiveText].CommissioningQualifiers.IsSupported;
					isSupported &= this._obj[eBACnetPropertyIdentifier.ActiveText].CommissioningQualifiers.IsSupported;

					if (isSupported)
					{
						string inActiveText			= this._obj[eBACnetPropertyIdentifier.InactiveText].Value;
						string activeText			= this._obj[eBACnetPropertyIdentifier.ActiveText].Value;

						result		= new string[2];
                        
						result[0]	= inActiveText;
						result[1]	= activeText;
                        for (int i = 0; i < result.Length; ++i )
                        {
                            // Example: an empty or "-" active text becomes "1", its index.
                            if ((result[i] == string.Empty) || (result[i] == "-"))
                            {
                                result[i] = i.ToString();
                            }
                        }
					}
					else
					{
						result		= new string[2];
						result[0]	= "0";
						result[1]	= "1";
					}
				
					break;
				}
				
				case eBACnetObjectTypes.MSV :
				{
                    bool hasStateArray = this._obj[eBACnetPropertyIdentifier.StateText].CommissioningQualifiers.IsSupported;
                    if (hasStateArray == true)
                    {
                        // If we support state array
                        string valueString	=  this._obj[eBACnetPropertyIdentifier.StateText].Value;
                        // The state text arrives as one comma-separated string, so "Low,,High"
                        // becomes {"Low","2","High"}, with an empty entry replaced by its 1-based
                        // position.
                        result		= valueString.Split(',');
                        for (int i = 0; i < result.Length; ++i )
                        {
                            if (result[i] == string.Empty)
                            {
                                result[i] = (i + 1).ToString();
                            }
                        }
					}
                    else
                    {
                        // Without state texts the labels are the state numbers, so 3 states give
                        // {"1","2","3"}.
                        bool hasNumberOfStates = this._obj[eBACnetPropertyIdentifier.NumberOfStates].CommissioningQualifiers.IsSupported;
                        if (hasNumberOfStates == true)
                        {
                            // If we support number of states
                            int numStates	= Convert.ToInt32(this._obj[eBACnetPropertyIdentifier.NumberOfStates].Value);
                            result		= new string[numStates];
                            for (int i = 0; i < numStates; ++i)
                            {
                                int stateValue  = i+1;
                                result[i]       = stateValue.ToString();
                            }
                        }
                    }

					break;
				}
                default:
                break;
			}

            return (result);
		}

	}
}
